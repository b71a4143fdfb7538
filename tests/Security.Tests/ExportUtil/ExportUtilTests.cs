using System.IO;
using System.Linq;
using Xunit;

namespace Security.Tests.ExportUtil
{
    public class ExportUtilTests
    {
        // Nodes 1 Assets and 2 Templates come with the schema; 3 is a template folder with a
        // template computer (4), then PC-01 (5) and PC-02 (6) under Assets and a server (7).
        const string Assets = @"
insert into tblClass (intClassId) values (8);
insert into tblDict (lintClassId, txtText) values (8, 'Server');
insert into tblKind (txtName) values ('Výrobní číslo'), ('Price');
select spCreateNodeFromTemplate(2, 'Office', 2, null, 0, null);
select spCreateNodeFromTemplate(5, 'Computer', 3, null, 0, null);
select spCreateNodeFromTemplate(5, 'PC-01', 1, null, 0, null);
select spCreateNodeFromTemplate(5, 'PC-02', 1, null, 0, null);
select spCreateNodeFromTemplate(8, 'SRV-01', 1, null, 0, null);
insert into tblProperty (lintNodeId, lintKindId, txtValue) values (5, 1, 'SN-1'), (5, 2, '1200'), (6, 1, 'SN-2'), (7, 1, 'SN-3');";

        static string[] Export(MimerexDatabase db, string arguments)
        {
            var dir = TestEnv.NewTempDir();
            var run = TestEnv.Run("ExportUtil.exe", "/csv out.csv /server . /db " + db.Name + " " + arguments, workDir: dir);
            Assert.True(run.ExitCode == 0, run.Output);
            return File.ReadAllLines(Path.Combine(dir, "out.csv"));
        }

        [Fact]
        public void ExportsTheActiveObjectsWithTheirProperties()
        {
            using (var db = new MimerexDatabase("111sp1", Assets))
            {
                var csv = Export(db, "/cols \"@id,@name,[vyrobni cislo],[PRICE]\" /where \"[@class] LIKE N'computer'\"");
                Assert.Equal("@id,@name,Výrobní číslo,Price", csv[0]);
                Assert.Equal(new[] { "5,PC-01,SN-1,1200", "6,PC-02,SN-2," }, csv.Skip(1).OrderBy(l => l));
            }
        }

        [Fact]
        public void NotEmptyAndTemplateFolderNarrowTheObjects()
        {
            using (var db = new MimerexDatabase("111sp1", Assets))
            {
                Assert.Equal(new[] { "@name", "PC-01" }, Export(db, "/cols @name /NotEmpty price"));
                Assert.Equal(new[] { "@name", "PC-01", "PC-02" }, Export(db, "/cols @name /TemplateFolder office").OrderBy(l => l));
            }
        }

        [Fact]
        public void RefusesAnotherDatabaseVersionAndAMissingParameter()
        {
            using (var db = new MimerexDatabase("112", ""))
            {
                var run = TestEnv.Run("ExportUtil.exe", "/csv out.csv /con \"" + db.ConnectionString + "\" /cols @name", workDir: TestEnv.NewTempDir());
                Assert.Equal(1, run.ExitCode);
                Assert.Contains("Error: Database is version 112, program requires version 111sp1", run.Output);
                Assert.Contains("Error: Missing parameter 'cols'", TestEnv.Run("ExportUtil.exe", "/csv out.csv /server . /db " + db.Name).Output);
                db.Query("delete from tDb");
                Assert.Contains("Error: Database is version , program requires version 111sp1", TestEnv.Run("ExportUtil.exe", "/csv out.csv /server . /db " + db.Name + " /cols @name", workDir: TestEnv.NewTempDir()).Output);
            }
        }
    }
}
