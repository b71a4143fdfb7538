using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using STATUS.Processors;
using SYTAREX.UI.HTML;
using ZedGraph;

namespace STATUS
{
    /// <summary>
    /// The HTML report: 026's HTMLBuilder for the text and tables; each Init…Chart prepares one chart
    /// (drawn by ZedGraph with System.Drawing) that ChartToHTML writes into the page as a PNG image.
    /// </summary>
    public class ReportBuilder : HTMLBuilder
    {
        static readonly Color PODColor = Color.Blue;
        static readonly Color BoundColor = Color.Purple;
        GraphPane chart;

        public static string Makeaxx(double pod) => "a" + (pod * 100).ToString("0.##");

        public static string Makeaxxyy(double pod, double confidence) => Makeaxx(pod) + "/" + (confidence * 100).ToString("0.##");

        public void ChartToHTML(int width, int height)
        {
            chart.Rect = new RectangleF(0, 0, width, height);
            chart.AxisChange();
            using (var image = chart.GetImage(width, height, 96))
                Image(image);
        }

        public void OutputInspectionData()
        {
            H2("Inspection Data");
            AddTable(Model.Data);
        }

        public void InitPODBinaryChart(double[] a, double[] pod, ConfidencePoint[] cl, double[] depths, double[] y,
            Dictionary<double, double> podThresholds, Dictionary<ConfidenceThreshold, double> clThresholds)
            => InitPODChart(a, pod, cl, depths, y, podThresholds, clThresholds, false);

        public void InitPODBinaryChartLog(double[] a, double[] pod, ConfidencePoint[] cl, double[] depths, double[] y,
            Dictionary<double, double> podThresholds, Dictionary<ConfidenceThreshold, double> clThresholds)
            => InitPODChart(a, pod, cl, depths, y, podThresholds, clThresholds, true);

        public void InitPODAVSAChart(double[] a, double[] pod, ConfidencePoint[] cl, double[] depths,
            Dictionary<double, double> podThresholds, Dictionary<ConfidenceThreshold, double> clThresholds)
            => InitPODChart(a, pod, cl, depths, null, podThresholds, clThresholds, false);

        public void InitPODAVSAChartLog(double[] a, double[] pod, ConfidencePoint[] cl, double[] depths,
            Dictionary<double, double> podThresholds, Dictionary<ConfidenceThreshold, double> clThresholds)
            => InitPODChart(a, pod, cl, depths, null, podThresholds, clThresholds, true);

        /// <summary>POD curve and its confidence bound over the flaw sizes; hits at 1 and misses at 0 when
        /// given; the sizes at the POD levels and at the POD levels with confidence marked.</summary>
        void InitPODChart(double[] a, double[] pod, ConfidencePoint[] cl, double[] depths, double[] hits,
            Dictionary<double, double> podThresholds, Dictionary<ConfidenceThreshold, double> clThresholds, bool log)
        {
            NewChart("", "Flaw size, a", "POD");
            chart.AddCurve("POD", a, pod, PODColor, SymbolType.None).Line.Width = 2;
            chart.AddCurve("Confidence bound", cl.Select(p => p.a).ToArray(), cl.Select(p => p.POD).ToArray(), BoundColor, SymbolType.None).Line.Width = 2;
            if (hits != null)
            {
                Points("Hit", depths.Where((d, i) => hits[i] > 0).ToArray(), 1, Color.Green);
                Points("Miss", depths.Where((d, i) => hits[i] <= 0).ToArray(), 0, Color.Blue);
            }
            var left = log ? a.Where(v => v > 0).DefaultIfEmpty(1).Min() : a.Min();
            foreach (var kv in podThresholds.Where(kv => !double.IsNaN(kv.Value)))
            {
                var line = chart.AddCurve(Makeaxx(kv.Key) + " = " + kv.Value.ToString("0.###"),
                    new[] { left, kv.Value, kv.Value }, new[] { kv.Key, kv.Key, 0 }, Color.Gray, SymbolType.None);
                line.Line.Style = DashStyle.Dash;
            }
            foreach (var kv in clThresholds.Where(kv => !double.IsNaN(kv.Value)))
            {
                var dot = chart.AddCurve(Makeaxxyy(kv.Key.Threshold, kv.Key.ConfidenceLevel) + " = " + kv.Value.ToString("0.###"),
                    new[] { kv.Value }, new[] { kv.Key.Threshold }, Color.Red, SymbolType.Diamond);
                dot.Symbol.Fill = new Fill(Color.Red);
            }
            chart.XAxis.Type = log ? AxisType.Log : AxisType.Linear;
            Range(chart.XAxis, left, a.Max());
            Range(chart.YAxis, -0.05, 1.05);
        }

        public void InitPODThresholdsChart(double[] a, List<List<double>> pods, double[] thresholds)
        {
            NewChart("", "Flaw size, a", "POD");
            for (int i = 0; i < pods.Count; i++)
                chart.AddCurve("Threshold " + thresholds[i].ToString("0.###"), a, pods[i].ToArray(), Palette(i, pods.Count), SymbolType.None);
            Range(chart.XAxis, a.Min(), a.Max());
        }

        public void InitathChart(double[] thresholds, double[] sizes, string label)
        {
            NewChart("", "Threshold", label);
            for (int i = 0; i < thresholds.Length; i++)
                Points("", new[] { thresholds[i] }, sizes[i], Palette(i, thresholds.Length));
            chart.AddCurve(label, thresholds, sizes, Color.Gray, SymbolType.None);
        }

        public void InitConvergenceChart(List<double> values, string label) => InitIterationChart(values, label);

        public void InitLikelihootChart(List<double> values, string label) => InitIterationChart(values, label);

        void InitIterationChart(List<double> values, string label)
        {
            NewChart("", "Iteration", label);
            chart.AddCurve(label, Enumerable.Range(0, values.Count).Select(i => (double)i).ToArray(), values.ToArray(), PODColor, SymbolType.Circle);
        }

        /// <summary>The points and their least-squares line.</summary>
        public void InitRegressionChart(double[] x, double[] y, string xTitle, string yTitle, int pointColor, int lineColor)
        {
            NewChart("", xTitle, yTitle);
            Points("Data", x, y, Palette(pointColor, 2));
            var b0 = ESstatsmath.LregressionIntercept(x, y);
            var b1 = ESstatsmath.LregressionSlope(x, y);
            var ends = new[] { x.Min(), x.Max() };
            chart.AddCurve("Fit", ends, ends.Select(v => b0 + b1 * v).ToArray(), Palette(lineColor, 2), SymbolType.None).Line.Width = 2;
        }

        /// <summary>The density over the noise range, the area above the threshold as bars, and the
        /// a90, a95, a99 noise levels with the given marks as vertical lines.</summary>
        public void InitGenericFalseCallChart(double[] noiseSorted, double threshold, UINoiseStudy.DistributionX distribution, Dictionary<string, double> marks)
        {
            NewChart("", "Noise", "Probability density");
            var x = ESstatsmath.Intervalarray(noiseSorted.First(), noiseSorted.Last(), 200, 0.1);
            var density = x.Select(distribution.Distribution.Density).ToArray();
            var above = x.Where(v => v >= threshold).ToArray();
            chart.AddBar("PoFC", above, above.Select(distribution.Distribution.Density).ToArray(), BoundColor).Bar.Border.IsVisible = false;
            chart.BarSettings.MinClusterGap = 0;
            chart.AddCurve(distribution.Name + " PDF", x, density, Color.Black, SymbolType.None).Line.Width = 2;
            var lines = new Dictionary<string, double> { { "a90", distribution.InverseCDF(0.9) }, { "a95", distribution.InverseCDF(0.95) }, { "a99", distribution.InverseCDF(0.99) } };
            foreach (var kv in lines.Concat(marks))
                VerticalLine(kv.Key + " = " + kv.Value.ToString("0.##"), kv.Value, density.Max(), marks.ContainsKey(kv.Key) ? Color.Red : Color.Gray);
        }

        public void InitthFalseCallThresholdsChart(double[] noise, double[] thresholds, double[] PoF, Dictionary<string, double> marks)
        {
            NewChart("", "Noise threshold", "PoFC (%)");
            chart.AddCurve("PoFC", thresholds, PoF, PODColor, SymbolType.None).Line.Width = 2;
            foreach (var kv in marks)
                VerticalLine("PoFC " + kv.Key + " at " + kv.Value.ToString("0.##"), kv.Value, PoF.Max(), Color.Red);
            Range(chart.XAxis, noise.Min(), noise.Max());
        }

        /// <summary>Noise counts in bins centred at binCenters, and the density scaled to counts.</summary>
        public void InitHistogramChart(double[] noise, double[] binCenters, double[] frequency, double[] x, double[] density, int bins,
            string densityName, double densityScaling)
        {
            NewChart("", "Noise (" + noise.Length + " values, " + bins + " intervals)", "Frequency of occurrence");
            chart.AddBar("Frequency", binCenters, frequency, Color.SteelBlue);
            chart.BarSettings.MinClusterGap = 0.1f;
            chart.AddCurve(densityName, x, density.Select(d => d * densityScaling).ToArray(), Color.Black, SymbolType.None).Line.Width = 2;
        }

        public void InitResponseChart(double[] x, double[] y, double[] lineX, double[] lineY, string xTitle, string yTitle, string title, string lineName)
        {
            NewChart(title, xTitle, yTitle);
            Points("Data", x, y, PODColor);
            chart.AddCurve(lineName, lineX, lineY, Color.Black, SymbolType.None).Line.Width = 2;
        }

        void NewChart(string title, string xTitle, string yTitle)
        {
            chart = new GraphPane(new RectangleF(0, 0, 500, 430), title, xTitle, yTitle);
            chart.Title.IsVisible = title.Length > 0;
            chart.Legend.Position = LegendPos.Bottom;
            chart.Border.IsVisible = false;
        }

        static void Range(Axis axis, double min, double max)
        {
            axis.Scale.Min = min;
            axis.Scale.Max = max;
            axis.Scale.MinAuto = axis.Scale.MaxAuto = false;
        }

        void Points(string label, double[] x, double y, Color color) => Points(label, x, x.Select(v => y).ToArray(), color);

        void Points(string label, double[] x, double[] y, Color color)
        {
            var points = chart.AddCurve(label, x, y, color, SymbolType.Circle);
            points.Line.IsVisible = false;
            points.Symbol.Fill = new Fill(color);
            points.Symbol.Size = 5;
            points.Label.IsVisible = label.Length > 0;
        }

        void VerticalLine(string label, double x, double height, Color color)
        {
            var line = chart.AddCurve(label, new[] { x, x }, new[] { 0, height }, color, SymbolType.None);
            line.Line.Style = DashStyle.Dash;
        }

        static Color Palette(int index, int count) => Color.FromArgb(255, (int)(220.0 * index / Math.Max(count - 1, 1)), 60, (int)(220 - 220.0 * index / Math.Max(count - 1, 1)));
    }
}
