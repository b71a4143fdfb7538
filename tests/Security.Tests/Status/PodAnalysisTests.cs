using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using MathNet.Numerics.Distributions;
using STATUS;
using STATUS.Processors;
using Xunit;

namespace Security.Tests.Status
{
    /// <summary>The POD analyses as the main window runs them: data file, options, Controller, report;
    /// results checked against hand computations.</summary>
    public class PodAnalysisTests
    {
        static readonly double z95 = Normal.InvCDF(0, 1, 0.95), z90 = Normal.InvCDF(0, 1, 0.9);

        static string WriteCsv(string header, params string[] rows)
        {
            var file = Path.Combine(TestEnv.NewTempDir(), "data.csv");
            File.WriteAllLines(file, new[] { header }.Concat(rows));
            return file;
        }

        static AllProcessorData Run(string file, bool binary, ConfidenceMethods method, double threshold, double saturation, bool sweep = false, bool charts = false)
        {
            Model.Load(file);
            var data = new AllProcessorData { Calculations = binary ? PODModels.HitMiss(true, method) : PODModels.AhatVsA(method) };
            data.DisplayOptions.ModelName = binary ? "Logit Hit/Miss" : "â vs. a";
            data.DisplayOptions.BinaryModel = binary;
            data.DisplayOptions.ShowThresholdChart = sweep;
            data.DisplayOptions.ShowRegressionChart = data.DisplayOptions.ShowStatisticalChart = charts;
            var options = data.DataOptions;
            options.Threshold = threshold;
            options.Saturation = saturation;
            options.UseThresholdForHitMiss = binary;
            options.ThetaDim = binary ? 2 : 3;
            options.lnahat_enabled = !binary;
            Controller.CurrentProcessor = null;
            Controller.ProcessorData = data;
            Controller.RefreshCurrentProcessor(true, null);
            return data;
        }

        /// <summary>100 flaws of size 1 with 10 hits and 100 of size 3 with 90: the logit fits exactly,
        /// b1 = ln 9, b0 = -2 ln 9, so a50 = 2, a90 = 3; the information is 9·Σ[1 a; a a²].</summary>
        static string HitMissFile() => WriteCsv("ActualSize,Amplitude",
            Enumerable.Range(0, 200).Select(i => (i < 100 ? "1," : "3,") + (i % 100 < (i < 100 ? 10 : 90) ? 1 : 0)).ToArray());

        [Fact]
        public void HitMissAnalysisGivesTheSizesOfTheLogitFitAndItsWaldBound()
        {
            var data = Run(HitMissFile(), true, ConfidenceMethods.Wald, 0, 1);

            var p = data.Result.DParams;
            Assert.Equal(Math.Log(9), p.b1, 6);
            Assert.Equal(-2 * Math.Log(9), p.b0, 6);
            Assert.Equal(2, data.BatchResults.PODThresholds[0.5], 6);
            Assert.Equal(3, data.BatchResults.PODThresholds[0.9], 6);
            // a80/95: the lower bound b0 + b1·a − z95·sqrt(v(a)) reaches logit(0.8), with
            // v(a) = (90 − 72a + 18a²)/324 from the inverse information; a quadratic in a.
            double d = -2 * Math.Log(9) - Math.Log(4), b1 = Math.Log(9), k = z95 * z95 / 324;
            double A = b1 * b1 - 18 * k, B = 2 * b1 * d + 72 * k, C = d * d - 90 * k;
            var a8095 = (-B + Math.Sqrt(B * B - 4 * A * C)) / (2 * A);
            Assert.Equal(a8095, data.BatchResults.CLThresholds[0.8], 3);
            Assert.True(double.IsNaN(data.BatchResults.CLThresholds[0.9]));
            Assert.Contains(">NA<", Controller.Report.GetHTML());
        }

        const double Threshold = 10, Saturation = 100;
        static readonly double[] X = { 1, 2, 3, 4, 5, 6 }, Y = { 14, 22, 27, 41, 46, 58 };

        [Fact]
        public void SignalResponseAnalysisGivesTheSizesOfTheRegressionAndItsBounds()
        {
            var file = WriteCsv("ActualSize,Amplitude", X.Select((x, i) => x + "," + Y[i]).ToArray());
            var data = Run(file, false, ConfidenceMethods.Wald, Threshold, Saturation);

            // No response is censored: the fit is least squares with δ² = SSE/n.
            int n = X.Length;
            double mx = X.Average(), my = Y.Average();
            double sxx = X.Sum(x => (x - mx) * (x - mx)), sxy = X.Select((x, i) => (x - mx) * (Y[i] - my)).Sum();
            double b1 = sxy / sxx, b0 = my - b1 * mx;
            double tau = Math.Sqrt(X.Select((x, i) => Math.Pow(Y[i] - b0 - b1 * x, 2)).Sum() / n);
            double mu = (Threshold - b0) / b1, sigma = tau / b1;
            // Covariance of b0, b1 is δ²(XᵀX)⁻¹, var δ = δ²/2n; by the delta method onto μ and σ.
            double vb0 = tau * tau * X.Sum(x => x * x) / (n * sxx), vb1 = tau * tau / sxx, cb = -tau * tau * mx / sxx, vtau = tau * tau / (2 * n);
            double vmu = (vb0 + 2 * mu * cb + mu * mu * vb1) / (b1 * b1);
            double cov = (sigma * cb + mu * sigma * vb1) / (b1 * b1);
            double vsigma = (sigma * sigma * vb1 + vtau) / (b1 * b1);

            var p = data.Result.DParams;
            Assert.Equal(b0, p.b0, 6);
            Assert.Equal(b1, p.b1, 6);
            Assert.Equal(tau, p.delta, 6);
            Assert.Equal(mu, data.BatchResults.PODThresholds[0.5], 6);
            Assert.Equal(mu + z90 * sigma, data.BatchResults.PODThresholds[0.9], 6);
            Assert.Equal(mu + z90 * sigma + z95 * Math.Sqrt(vmu + 2 * z90 * cov + z90 * z90 * vsigma), data.BatchResults.CLThresholds[0.9], 6);
            Assert.Contains("a90/95", Controller.Report.GetHTML());

            // Cheng & Iles: z-hat ± sqrt(χ²₂(0.90)·Var ẑ).
            var h = ConfidenceBounds.ChengIles(p)(0, z90).h;
            Assert.Equal(Math.Sqrt(4.605170186 * (vmu + 2 * z90 * cov + z90 * z90 * vsigma)) / sigma, h, 6);
        }

        [Fact]
        public void ThresholdSweepRefitsAtFourteenThresholdsAndKeepsTheUsersOwn()
        {
            var file = WriteCsv("ActualSize,Amplitude", Enumerable.Range(0, 40).Select(i => (0.2 * i + 0.5) + "," + (5 + 10 * (0.2 * i + 0.5) + 6 * Math.Sin(i))).ToArray());
            var plain = Run(file, false, ConfidenceMethods.Wald, 20, Saturation);
            var data = Run(file, false, ConfidenceMethods.Wald, 20, Saturation, sweep: true);

            var thresholds = data.BatchResults._ROCPoints.Select(r => r.Threshold).ToArray();
            Assert.Equal(14, thresholds.Length);
            Assert.Equal(10, thresholds.First(), 9);
            Assert.Equal(80, thresholds.Last(), 9);
            var a50s = data.BatchResults._ROCPoints.Select(r => r.a50).ToArray();
            Assert.True(a50s.Zip(a50s.Skip(1), (a, b) => b > a).All(up => up));
            Assert.Equal(20, data.DataOptions.Threshold);
            Assert.Equal(plain.BatchResults.PODThresholds[0.5], data.Result.PODCalc(0.5), 9);
            Assert.Contains("Threshold Optimization Plot", Controller.Report.GetHTML());
        }

        [Fact]
        public void ReportIsSavedAsHtmlWithItsChartsAsImages()
        {
            Run(HitMissFile(), true, ConfidenceMethods.ChengIles, 0, 1, charts: true);
            var file = Path.Combine(TestEnv.NewTempDir(), "report.html");
            Controller.Report.Save(file);

            var images = Regex.Matches(File.ReadAllText(file), "data:image/png;base64,([^\"]+)").Cast<Match>().ToList();
            // 2 POD charts, 4 regression charts, β0, β1 and likelihood convergence.
            Assert.Equal(9, images.Count);
            using (var chart = new Bitmap(new MemoryStream(Convert.FromBase64String(images[0].Groups[1].Value))))
                Assert.Equal(new Size(500, 430), chart.Size);
        }

        [Fact]
        public void DataFileWithAMissingColumnOrTooFewPointsIsRefused()
        {
            var error = Assert.Throws<ArgumentException>(() => Model.Load(WriteCsv("ActualSize,Noise", "1,2", "2,3")));
            Assert.Contains("Amplitude", error.Message);

            var data = Run(WriteCsv("ActualSize,Amplitude", "1.5,30"), false, ConfidenceMethods.Wald, Threshold, Saturation);
            Assert.Null(data.Result);
            Assert.Contains("requires at least 2 samples", Controller.Report.GetHTML());
        }

        [Fact]
        public void MainWindowLoadsTheFileRunsAndShowsTheReport()
        {
            using (var form = new MainForm(HitMissFile()))
            {
                form.Show();
                Application.DoEvents();
                Controls(form).OfType<Button>().Single(b => b.Text == "Run").PerformClick();

                Assert.Equal(200, Controls(form).OfType<DataGridView>().Single().Rows.Count);
                Assert.Contains("Logit Hit/Miss POD Curve", Controller.Report.GetHTML());
                Assert.True(Controls(form).OfType<HtmlView.HtmlViewer>().Single().AutoScrollMinSize.Height > 500);
            }
        }

        static System.Collections.Generic.IEnumerable<Control> Controls(Control parent)
            => parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(Controls(c)));
    }
}
