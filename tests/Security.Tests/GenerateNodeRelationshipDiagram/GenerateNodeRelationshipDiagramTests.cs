using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace Security.Tests.GenerateNodeRelationshipDiagram
{
    public class GenerateNodeRelationshipDiagramTests
    {
        [Fact]
        public void DrawsTheNodeWithItsNeighboursAndLinks()
        {
            // Under Assets (1): Prague (3) holding PC-01 (4), PC-02 (5) and SRV-01 (6). PC-01 depends
            // on SRV-01 (type 2), SRV-01 is connected to PC-02 (type 3); PC-02 depends on PC-01, a
            // link among the drawn nodes that is added too.
            using (var db = new MimerexDatabase("112", @"
select spCreateNodeFromTemplate(2, 'Prague', 1, null, 0, null);
select spCreateNodeFromTemplate(5, 'PC-01', 3, null, 0, null);
select spCreateNodeFromTemplate(5, 'PC-02', 3, null, 0, null);
select spCreateNodeFromTemplate(5, 'SRV-01', 3, null, 0, null);
insert into NodeRelation (BeginNodeId, EndNodeId, NodeRelationTypeId) values (4, 6, 2), (6, 5, 3), (5, 4, 2);"))
            {
                var dir = TestEnv.NewTempDir();
                var run = TestEnv.Run("GenerateNodeRelationshipDiagram.exe", "/Conn \"" + db.ConnectionString + "\" /NodeId 6 /Mode ContextDiagram", workDir: dir);
                Assert.True(run.ExitCode == 0, run.Output);

                var svg = XDocument.Load(Path.Combine(dir, "Drawing1.svg")).Root;
                XNamespace ns = svg.Name.Namespace;
                var nodes = svg.Elements(ns + "g").Select(g => string.Join("|", g.Elements(ns + "text").Select(t => t.Value))).OrderBy(n => n);
                Assert.Equal(new[] { "PC-01|Class: Computer|Path: /Assets/Prague/", "PC-02|Class: Computer|Path: /Assets/Prague/",
                    "Prague|Class: Folder|Path: /Assets/", "SRV-01|Class: Computer|Path: /Assets/Prague/" }, nodes);
                var links = svg.Elements(ns + "line").Select(l => (string)l.Attribute("stroke") + " " + (string)l.Attribute("stroke-dasharray")).OrderBy(l => l);
                Assert.Equal(new[] { "rgb(0,0,0) ", "rgb(0,96,192) 8,4", "rgb(192,0,0) ", "rgb(192,0,0) " }, links);
            }
        }

        [Fact]
        public void ImpactDiagramStopsAtTheNeighboursOfAChainWithACycle()
        {
            // PC-01 (3) depends on PC-02 (4); PC-02 and SRV-01 (5) depend on each other.
            using (var db = new MimerexDatabase("112", @"
select spCreateNodeFromTemplate(5, 'PC-01', 1, null, 0, null);
select spCreateNodeFromTemplate(5, 'PC-02', 1, null, 0, null);
select spCreateNodeFromTemplate(5, 'SRV-01', 1, null, 0, null);
insert into NodeRelation (BeginNodeId, EndNodeId, NodeRelationTypeId) values (3, 4, 2), (4, 5, 2), (5, 4, 2);"))
            {
                var dir = TestEnv.NewTempDir();
                var run = TestEnv.Run("GenerateNodeRelationshipDiagram.exe", "/Conn \"" + db.ConnectionString + "\" /NodeId 3 /Mode ImpactDiagram", workDir: dir);
                Assert.True(run.ExitCode == 0, run.Output);

                var svg = XDocument.Load(Path.Combine(dir, "Drawing1.svg")).Root;
                XNamespace ns = svg.Name.Namespace;
                Assert.Equal(new[] { "PC-01", "PC-02" }, svg.Elements(ns + "g").Select(g => g.Elements(ns + "text").First().Value).OrderBy(n => n));
                Assert.Single(svg.Elements(ns + "line"));
            }
        }

        [Fact]
        public void RefusesAnotherDatabaseVersionAndAMissingParameter()
        {
            using (var db = new MimerexDatabase("111sp1", ""))
            {
                var run = TestEnv.Run("GenerateNodeRelationshipDiagram.exe", "/conn \"" + db.ConnectionString + "\" /nodeId 1", workDir: TestEnv.NewTempDir());
                Assert.Equal(1, run.ExitCode);
                Assert.Contains("Error: Database is version 111sp1, program requires version 112", run.Output);
                Assert.Contains("Error: Missing parameter 'conn'", TestEnv.Run("GenerateNodeRelationshipDiagram.exe", "/nodeId 1 /mode ImpactDiagram").Output);
            }
        }
    }
}
