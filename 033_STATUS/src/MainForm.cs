using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using HtmlView;
using STATUS.Processors;
using STATUS.Properties;

namespace STATUS
{
    /// <summary>
    /// The main window: the data grid and the report, beside the options of the chosen analysis. The
    /// POD analyses (hit/miss, signal response) have their options here; a processor with its own
    /// ProcessorUI (the noise study) is hosted in the processor place instead.
    /// </summary>
    public class MainForm : Form
    {
        const int HitMiss = 0, SignalResponse = 1, NoiseStudy = 2;
        readonly ComboBox cboAnalysis = List("Hit/Miss", "Signal Response (â vs a)", "Noise Study");
        readonly ComboBox cboModel = List("Logit", "Probit");
        readonly ComboBox cboMethod = List(ConfidenceBounds.ConfidenceMethodNames.ToArray());
        readonly ComboBox cboDatatype = List("Depth", "Height", "Width");
        readonly NumericUpDown numConfidence = Number(50, 99.9m, 95);
        readonly NumericUpDown numThreshold = Number(-1e6m, 1e6m, 0);
        readonly NumericUpDown numSaturation = Number(-1e6m, 1e6m, 100);
        readonly CheckBox chkLna = Check("ln(a)", false), chkLnahat = Check("ln(â)", false),
            chkThreshold = Check("Threshold / ROC sweep", false), chkRegression = Check("Regression charts", false),
            chkStatistical = Check("Convergence charts", false), chkDescription = Check("Chart descriptions", true),
            chkOutputData = Check("Inspection data in the report", false);
        readonly FlowLayoutPanel podOptions = Flow();
        readonly Panel processorPlace = new Panel { Width = 285, Height = 540 };
        readonly UINoiseStudy noiseStudy = new UINoiseStudy { Dock = DockStyle.Fill };
        readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
        readonly HtmlViewer report = new HtmlViewer { Dock = DockStyle.Fill };

        public MainForm(string fileName)
        {
            Text = "STATUS";
            Size = new Size(1400, 900);

            var menu = new MenuStrip();
            var file = new ToolStripMenuItem("&File");
            file.DropDownItems.Add("&Open Data...", Resources.FileOpen, (s, e) => OpenData());
            file.DropDownItems.Add("&Save Report As...", Resources.FileSave, (s, e) => SaveReport());
            file.DropDownItems.Add("E&xit", Resources.FileExit, (s, e) => Close());
            menu.Items.Add(file);

            var options = Flow();
            options.Dock = DockStyle.Fill;
            options.AutoScroll = true;
            Add(options, "Analysis", cboAnalysis);
            Add(podOptions, "Model", cboModel);
            Add(podOptions, "Confidence bound", cboMethod);
            Add(podOptions, "Confidence (%)", numConfidence);
            Add(podOptions, "Threshold", numThreshold);
            Add(podOptions, "Saturation", numSaturation);
            Add(podOptions, "Flaw size", cboDatatype);
            podOptions.Controls.AddRange(new Control[] { chkLna, chkLnahat, chkThreshold, chkRegression, chkStatistical, chkDescription, chkOutputData });
            processorPlace.Controls.Add(noiseStudy);
            var run = new Button { Text = "Run", Width = 120, Height = 28 };
            run.Click += (s, e) => Run();
            options.Controls.AddRange(new Control[] { podOptions, processorPlace, run });
            var left = new Panel { Dock = DockStyle.Left, Width = 310 };
            left.Controls.Add(options);

            var split = new SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal };
            split.Panel1.Controls.Add(grid);
            split.Panel2.Controls.Add(report);

            Controls.Add(split);
            Controls.Add(left);
            Controls.Add(menu);
            MainMenuStrip = menu;
            Load += (s, e) => split.SplitterDistance = 220;

            cboAnalysis.SelectedIndexChanged += (s, e) => ShowAnalysisOptions();
            ShowAnalysisOptions();
            Controller.ReportReady += ShowReport;
            FormClosed += (s, e) => Controller.ReportReady -= ShowReport;
            if (fileName != null)
                Shown += (s, e) => LoadData(fileName);
        }

        void ShowAnalysisOptions()
        {
            var analysis = cboAnalysis.SelectedIndex;
            podOptions.Visible = analysis != NoiseStudy;
            processorPlace.Visible = analysis == NoiseStudy;
            cboModel.Enabled = analysis == HitMiss;
            chkLnahat.Enabled = analysis == SignalResponse;
            // Nothing reruns on an option change until Run has started the newly chosen analysis.
            Controller.CurrentProcessor = null;
            Controller.ProcessorData = null;
        }

        void OpenData()
        {
            using (var dialog = new OpenFileDialog { Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*" })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    LoadData(dialog.FileName);
            }
        }

        void LoadData(string fileName)
        {
            try
            {
                Model.Load(fileName);
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, "The data file could not be read: " + ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            Text = "STATUS - " + fileName;
            grid.DataSource = Model.Data;
        }

        void Run()
        {
            var analysis = cboAnalysis.SelectedIndex;
            Model.OutputData = chkOutputData.Checked;
            noiseStudy.ShowChartDescription = chkDescription.Checked;
            Controller.CurrentProcessor = analysis == NoiseStudy ? noiseStudy : null;
            if (analysis != NoiseStudy)
            {
                var binary = analysis == HitMiss;
                var method = ConfidenceBounds.ConfidenceMethodTypes[cboMethod.SelectedIndex];
                var data = new AllProcessorData
                {
                    Calculations = binary ? PODModels.HitMiss(cboModel.SelectedIndex == 0, method) : PODModels.AhatVsA(method)
                };
                data.DisplayOptions.ModelName = binary ? cboModel.Text + " Hit/Miss" : "â vs. a";
                data.DisplayOptions.BinaryModel = binary;
                data.DisplayOptions.ShowThresholdChart = chkThreshold.Checked;
                data.DisplayOptions.ShowRegressionChart = chkRegression.Checked;
                data.DisplayOptions.ShowStatisticalChart = chkStatistical.Checked;
                data.DisplayOptions.ShowChartDescription = chkDescription.Checked;
                var options = data.DataOptions;
                options.Gama = (double)numConfidence.Value;
                options.Threshold = (double)numThreshold.Value;
                options.Saturation = (double)numSaturation.Value;
                options.UseThresholdForHitMiss = binary;
                options.ThetaDim = binary ? 2 : 3;
                options.lna = chkLna.Checked;
                options.lnahat_enabled = !binary;
                options.lnahat = !binary && chkLnahat.Checked;
                options.Datatype = cboDatatype.Text;
                Controller.ProcessorData = data;
            }
            Controller.RefreshCurrentProcessor(true, null);
        }

        void ShowReport(ReportBuilder builder)
        {
            report.DocumentText = builder.GetHTML();
        }

        void SaveReport()
        {
            if (Controller.Report == null)
                return;
            using (var dialog = new SaveFileDialog { Filter = "HTML files (*.html)|*.html", FileName = "Report.html" })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    Controller.Report.Save(dialog.FileName);
            }
        }

        static ComboBox List(params string[] items)
        {
            var list = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 160 };
            list.Items.AddRange(items);
            list.SelectedIndex = 0;
            return list;
        }

        static NumericUpDown Number(decimal min, decimal max, decimal value)
            => new NumericUpDown { Minimum = min, Maximum = max, Value = value, DecimalPlaces = 2, Width = 160 };

        static CheckBox Check(string text, bool value) => new CheckBox { Text = text, Checked = value, Width = 270 };

        static FlowLayoutPanel Flow() => new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, WrapContents = false, AutoSize = true };

        static void Add(FlowLayoutPanel panel, string caption, Control control)
        {
            var row = new FlowLayoutPanel { AutoSize = true, WrapContents = false };
            row.Controls.Add(new Label { Text = caption, Width = 105, TextAlign = ContentAlignment.MiddleLeft });
            row.Controls.Add(control);
            panel.Controls.Add(row);
        }
    }
}
