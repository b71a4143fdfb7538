using System.IO;
using Xunit;

namespace Security.Tests.ImportUtil
{
    public class ImportUtilTests
    {
        // PC-01 (3) has serial number SN-1; the file updates it, adds PC-02 and has one bad line.
        const string Assets = @"
insert into tblKind (txtName) values ('Serial number'), ('Price');
select spCreateNodeFromTemplate(5, 'PC-01', 1, null, 0, null);
insert into tblProperty (lintNodeId, lintKindId, txtValue) values (3, 1, 'SN-1');";

        static (int ExitCode, string Output) Import(MimerexDatabase db, string arguments)
        {
            var dir = TestEnv.NewTempDir();
            File.WriteAllText(Path.Combine(dir, "in.csv"), "Name;Serial number;Price\nPC-01;sn-1;1200\nPC-02;SN-2;900\n;SN-3;1\n");
            return TestEnv.Run("ImportUtil.exe", "-input in.csv -server . -db " + db.Name + " -class computer -keyfields \"serial number\" -separator ; " + arguments, workDir: dir);
        }

        [Fact]
        public void ChecksTheLinesAndStoresNothing()
        {
            using (var db = new MimerexDatabase("111sp1", Assets))
            {
                var run = Import(db, "");
                Assert.Contains("Database: " + db.Name + " on .", run.Output);
                Assert.Contains("Line 2: updates object 3", run.Output);
                Assert.Contains("Line 3: new object 'PC-02'", run.Output);
                Assert.Contains("Line 4: Error: A new object needs a name.", run.Output);
                Assert.Contains("Checked 3 lines: 1 new objects, 1 to update, 1 errors.", run.Output);
                Assert.Contains("Nothing imported", Import(db, "-import").Output);
                Assert.Equal("3|PC-01|SN-1", db.Query("select n.intNodeId, txtName, txtValue from tblNode n join tblProperty p on p.lintNodeId = n.intNodeId where n.intNodeId > 2"));
            }
        }

        [Fact]
        public void ImportStoresTheLinesWithoutErrors()
        {
            using (var db = new MimerexDatabase("111sp1", Assets))
            {
                var run = Import(db, "-import -force");
                Assert.Contains("Imported 2 objects.", run.Output);
                Assert.Equal("PC-01|/Assets|1200|sn-1\nPC-02|/Assets|900|SN-2", db.Query(@"select txtName, txtPath, string_agg(txtValue, '|' order by lintKindId desc)
                    from tblNode n join tblProperty p on p.lintNodeId = n.intNodeId where n.lintClassId = 5 group by txtName, txtPath order by txtName"));
            }
        }

        [Fact]
        public void RefusesAnotherDatabaseVersionAndAMissingParameter()
        {
            using (var db = new MimerexDatabase("112", ""))
            {
                var run = Import(db, "");
                Assert.Equal(1, run.ExitCode);
                Assert.Contains("Error: Database is version 112, program requires version 111sp1", run.Output);
                Assert.Contains("Error: Missing parameter 'input'", TestEnv.Run("ImportUtil.exe", "-conn \"" + db.ConnectionString + "\"").Output);
            }
        }
    }
}
