using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using SYTAREX.Services;
using SYTAREX.UI;
using SYTAREX.UI.Containers;
using SYTAREX.UI.Dialogs;
using SYTAREX.UI.Graphite;
using SYTAREX.UI.HTML;
using SYTAREX.UI.Lists;
using SYTAREX.UI.Services;
using SYTAREX.UI.WebUpdate;
using Xunit;

namespace Security.Tests.Sytarex
{
    // 026_SYTAREXUI: FilterBuilder's SQL, HTMLBuilder's and HTMLChartBuilder's output, the error
    // report sent to the telemetry service and the web update of a resource (windows under Xvfb).
    public class ControlsTests
    {
        static FilterBuilder NewFilter()
        {
            var filter = new FilterBuilder();
            filter.AddField("Name");
            filter.AddField("Depth", FieldTypes.Number);
            filter.AddField("Inspected", FieldTypes.DateType);
            filter.AddField("InspectedOn", FieldTypes.DateInt);
            filter.AddField("Detected", FieldTypes.Bool);
            return filter;
        }

        [Fact]
        public void FilterBuilderMakesTheWhereClauseOfItsCriteria()
        {
            var filter = NewFilter();
            Assert.Equal("", filter.Where);
            filter.SetCriteria("Name", "O'Brien;Pit");
            filter.SetCriteria("Depth", "1");
            filter.SetCriteria("Depth", "2.5");
            filter.SetCriteria("Inspected", "2024-03-05");
            filter.SetCriteria("InspectedOn", "2024-03-05");
            filter.SetCriteria("Detected", "");
            Assert.Equal("(Name = 'O''Brien' OR Name = 'Pit') AND Depth = 2.5 AND (Inspected >= '2024-03-05' AND Inspected < '2024-03-06')"
                + " AND InspectedOn = 20240305 AND Detected = 1", filter.Where);

            // A value that is no number or date is left out; the operator decides the SQL.
            var item = filter.FilterBuilderItems().First(i => i.FieldName == "Depth");
            item.Value = "deep";
            item = filter.FilterBuilderItems().First(i => i.FieldName == "Name");
            item.Operator = "Starts With";
            item.Value = "Cr";
            Assert.StartsWith("Name LIKE 'Cr%' AND (Inspected >=", filter.Where);
        }

        [Fact]
        public void StackLayoutKeepsBottomDockedControls()
        {
            using (var form = new Form())
            {
                var panel = new StackLayoutPanel { Size = new System.Drawing.Size(200, 150) };
                var bottom = new Panel { Height = 30, Dock = DockStyle.Bottom };
                panel.Controls.Add(new Panel { Height = 40 });
                panel.Controls.Add(bottom);
                form.Controls.Add(panel);
                form.Show();
                panel.AutoSizeHeightToFitContents(true);
                panel.AutoSizeHeightToFitContents(true);
                Assert.Equal(new System.Drawing.Rectangle(0, 40, 200, 30), bottom.Bounds);
                Assert.Equal(70, panel.Height);
            }
        }

        [Fact]
        public void FilterBuilderReadsCriteriaStringsAndKeepsItsXml()
        {
            var filter = NewFilter();
            filter.LoadCriteriaString("Name SW Cr;Depth > 2&&3;Detected FALSE;Unknown = 1");
            Assert.Equal("Name LIKE 'Cr%' AND (Depth > 2 OR Depth > 3) AND (Detected = 0 OR Detected IS NULL)", filter.Where);

            var copy = NewFilter();
            copy.XML = filter.XML;
            Assert.Equal(filter.Where, copy.Where);
            Assert.Contains("<Field FieldName=\"Name\" Operator=\"Starts With\" Value=\"Cr\" />", filter.XML);
        }

        [Fact]
        public void HtmlBuilderWritesAReport()
        {
            var table = new DataTable();
            table.Columns.Add("UUID");
            table.Columns.Add("Name");
            table.Columns.Add("Depth", typeof(double));
            table.Columns.Add("InspectionDate", typeof(int));
            table.Rows.Add("id-1", "Weld <7>", 1234.5, 20240305);
            table.Rows.Add("id-2", "(12)", 2.0, 20240306);

            var html = new HTMLBuilder();
            html.HTMLStart("Inspections");
            html.P(string.Empty, "<b>{0}</b>", "Tested");
            html.P("Pit \U0001F600");
            html.AddTable(table);
            html.SQL("SELECT Name FROM Welds WHERE Depth > 2");
            html.HTMLEnd();
            var text = html.ToString();

            Assert.Contains("<title>Inspections</title>", text);
            Assert.Contains(".HD1 {", text);
            Assert.DoesNotContain("id-1", text);
            Assert.Contains("<b>Name</b>", text);
            Assert.Contains(">Weld &lt;7&gt;</TD>", text);
            Assert.Contains(" align=\"right\"", text);
            Assert.Contains(">1,234.5</TD>", text);
            Assert.Contains(">2024.03.05</TD>", text);
            // A text cell that reads as a number in any style is written as one, and the table goes on.
            Assert.Contains(">-12</TD>", text);
            Assert.Contains(">2024.03.06</TD>", text);
            Assert.Contains("<P>Pit &#128512;</P>", text);
            Assert.Contains("<span style=\"color:Blue\">SELECT</span> Name", text);
            Assert.EndsWith("</BODY>" + Environment.NewLine + "</HTML>" + Environment.NewLine, text);
        }

        [Fact]
        public void FieldListShowsAGroupPerObjectEvenWithoutMembers()
        {
            using (var list = new FieldList())
            {
                list.LoadObjectFields(false, new object(), new System.Drawing.Point());
                Assert.Equal(new[] { "Object:", "Point:", "Empty", "IsEmpty", "X", "Y", "Global:" }, list.Controls.Cast<Control>().Select(c => c.Text));
            }
        }

        class Weld
        {
            public string Name { get; set; } = "Weld 7";
            public long Inspected { get; set; } = 20240305;
        }

        [Fact]
        public void ObjectBinderFillsEveryBoundControl()
        {
            var name = new TextBox();
            var inspected = new DateTimePicker();
            var binder = new ObjectBinder();
            binder.SetProperty(name, "Name");
            binder.SetProperty(inspected, "Inspected");

            // A yyyyMMdd date held in a long is shown as that date, not as today.
            binder.Select(new Weld());
            Assert.Equal(new DateTime(2024, 3, 5), inspected.Value.Date);

            // A control without a binding is passed over, not the end of the list.
            binder.CopyObjectToControl(new Weld { Name = "Weld 8" }, new TextBox(), name);
            Assert.Equal("Weld 8", name.Text);
        }

        [Fact]
        public void ChartBuilderWritesAChartJsConfiguration()
        {
            var table = new DataTable();
            table.Columns.Add("Month");
            table.Columns.Add("Hits", typeof(int));
            table.Columns.Add("Misses", typeof(int));
            table.Rows.Add("Jan", 3, 1);
            table.Rows.Add("Feb", 5, 0);

            var html = new HTMLBuilder();
            new HTMLChartBuilder(html).GenerateBarChartRow(table, "Results", true);
            var text = html.ToString();

            Assert.Contains("var config = { type: 'bar', ", text);
            Assert.Contains("labels: ['Jan','Feb']", text.Replace(", ", ","));
            Assert.Contains("label: 'Misses',", text);
            Assert.Contains("backgroundColor: 'rgb(255, 99, 132)',", text);
            Assert.Contains("scales: { xAxes: [{ stacked: true }], yAxes: [{ stacked: true }] }", text);
            Assert.Contains("Chart.js v2.9.4", HTMLChartBuilder.ChartJSBundleScript);
        }

        [Fact]
        public void ErrorReportGoesToTheTelemetryService()
        {
            var reports = TestEnv.NewTempDir();
            using (var server = TestEnv.StartServer("telemetry.py", $"--port 18026 --dir {reports}", 18026))
            {
                try
                {
                    sytarexRegistry.AppSetting.Save("PangeaWebApiUri", "http://127.0.0.1:18026");
                    const string key = @"HKEY_CURRENT_USER\Software\Error\";
                    Registry.SetValue(key, "ErrorAutoSend", "1");
                    Registry.SetValue(key, "ErrorUserName", "Ana Ruiz");
                    Registry.SetValue(key, "ErrorUserEMail", "ana@example.test");
                    OperationalContext.OpInfo = "loading welds";

                    // Continue is clicked once the dialog shows; with ErrorAutoSend it sends the report.
                    var timer = new System.Windows.Forms.Timer { Interval = 200 };
                    timer.Tick += (s, e) =>
                    {
                        var form = Application.OpenForms.OfType<ErrorMessage>().FirstOrDefault();
                        if (form == null)
                            return;
                        timer.Stop();
                        ((Button)form.Controls["cmdOK"]).PerformClick();
                    };
                    timer.Start();
                    ErrorMessage.ShowException(new InvalidOperationException("Depth out of range"));
                    Registry.SetValue(key, "ErrorAutoSend", "0");

                    var json = new WebClient().DownloadString("http://127.0.0.1:18026/ErrorReports");
                    Assert.Contains("\"ErrorMessage\": \"Depth out of range\\r\\nOpInfo: loading welds\"", json);
                    Assert.Contains("\"UserFullName\": \"Ana Ruiz\"", json);
                    Assert.Contains("\"UserEmail\": \"ana@example.test\"", json);
                    Assert.Contains("\"Status\": \"Reported\"", json);
                    Assert.Contains("System.InvalidOperationException: Depth out of range", json);
                }
                finally { server.Kill(); server.WaitForExit(); }
            }
        }

        [Fact]
        public void NewerResourceIsDownloadedAndInstalled()
        {
            var dir = TestEnv.NewTempDir();
            var file = Path.Combine(dir, "charts.dat");
            var target = Path.Combine(dir, "installed") + "/";
            Directory.CreateDirectory(target);
            File.WriteAllText(Path.Combine(target, "charts.dat"), "chart data 2");
            using (var server = TestEnv.StartServer("webupdate.py", $"--port 18027 --product Charts --version 1.0.0.0 --file {file} --resource ChartPack --resource-version 3", 18027))
            {
                try
                {
                    // The server has no file to send yet: nothing is installed, and the error message is closed once it shows.
                    var timer = new System.Windows.Forms.Timer { Interval = 200 };
                    timer.Tick += (s, e) => Application.OpenForms.OfType<Form>().FirstOrDefault(f => f.Modal)?.Close();
                    timer.Start();
                    CheckForResourceUpdate();
                    timer.Stop();
                    Assert.Equal("chart data 2", File.ReadAllText(Path.Combine(target, "charts.dat")));

                    File.WriteAllText(file, "chart data 3");
                    CheckForResourceUpdate();
                    Assert.Equal("chart data 3", File.ReadAllText(Path.Combine(target, "charts.dat")));
                }
                finally { server.Kill(); server.WaitForExit(); }
            }

            void CheckForResourceUpdate()
            {
                using (var owner = new Form())
                {
                    var handle = owner.Handle;
                    var update = new sytarexWebResourceUpdate(owner, "Chart pack", "Charts", "1.0.0.0", "ChartPack", 2, target,
                        "http://127.0.0.1:18027/update.xml", "", Utility.UpdateCompareLevel.Build, true);
                    var check = new Thread(() => update.CheckForUpdate(true));
                    check.Start();
                    var until = DateTime.Now.AddSeconds(60);
                    while (check.IsAlive && DateTime.Now < until)
                    {
                        Application.DoEvents();
                        Thread.Sleep(20);
                    }
                    Assert.False(check.IsAlive);
                }
            }
        }
    }
}
