/*
 * Fits up to three continuous distributions to a column of noise readings and writes a report with
 * a summary table and five charts for each fitted distribution. InitProcessorParameters loads the
 * readings into the shared Noise array and ranges the threshold slider from them, so it has to run
 * before ExecuteCalculation, which reads that array. ExecuteCalculation fits each ticked
 * distribution, computes the shared histogram, evaluation grid and plotting positions once, and
 * hands them to the Add* methods through BuildTable. Any checkbox or slider change goes through
 * OptionsChanged, which asks the controller to run the processor again.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using SYTAREX.Extensions;
using MathNet.Numerics.Distributions;

namespace STATUS.Processors
{
    public partial class UINoiseStudy : ProcessorUI
    {
        /// <summary>
        /// When true, each table and chart is followed by an explanatory paragraph; every Add*
        /// method checks it before writing one.
        /// </summary>
        public bool ShowChartDescription;

        public UINoiseStudy()
        {
            InitializeComponent();
        }

        protected override void InitLayout()
        {
            base.InitLayout();
        }

        /// <summary>
        /// Makes the first parameter load reset the slider; later loads keep the user's threshold
        /// unless the data maximum changes.
        /// </summary>
        private bool firstLoad = true;
        /// <summary>
        /// Raw readings in row order, filled by InitProcessorParameters and read by the calculation
        /// and by the summary, histogram and optimization methods.
        /// </summary>
        private double[]  Noise;

        public override void InitProcessorParameters(ProcessorDataList Data)
        {
            // The array is rebuilt on every call, so readings added or removed between runs are
            // picked up.
            Noise = new double[Model.DataNoise.Rows.Count];
            int i = 0;
            foreach (DataRow row in Model.DataNoise.Rows)
            {
                // A row with no usable "Noise" value contributes 0, which still counts towards n
                // and the fits.
                Noise[i] = row.GetDouble("Noise", 0);
                i++;
            }
            // With no rows the array is empty and Max throws InvalidOperationException, so the
            // table must hold at least one reading.
            float max = (float)Noise.Max();
            // The threshold is reset only on the first load or when the data's maximum has
            // changed, so a user-chosen threshold survives reruns on the same data.
            if (firstLoad || valNoiseThreshold.Max != max)
            {
                firstLoad = false;
                // The default threshold is 75% of the largest reading: with a maximum of 40 the
                // slider starts at 30 and ranges up to 40.
                valNoiseThreshold.Value = max * 0.75f;
                valNoiseThreshold.Max = max;
            }
        }

        public override void ExecuteCalculation()
        {
            // Each ticked distribution is fitted to the noise by maximum likelihood and gets its summary
            // and five charts: histogram, quantile plot, false calls at the desired rate and at the
            // slider's threshold, and false calls over the whole noise range.
            var NoiseSorted = Noise.OrderBy(n => n).ToArray();
            // Each entry pairs a fitted distribution with its own inverse CDF, because the Weibull
            // case supplies a closed-form quantile function in place of a library method.
            var distributions = new List<DistributionX>();
            if (chkNormal.Checked)
            {
                var normal = Normal.Estimate(Noise);
                distributions.Add(new DistributionX { Distribution = normal, InverseCDF = normal.InverseCumulativeDistribution, Name = "Normal" });
            }
            if (chkLogNormal.Checked)
            {
                var logNormal = LogNormal.Estimate(Noise);
                distributions.Add(new DistributionX { Distribution = logNormal, InverseCDF = logNormal.InverseCumulativeDistribution, Name = "Log-Normal" });
            }
            if (chkweibull.Checked)
            {
                var weibull = Weibull.Estimate(Noise);
                // Closed-form Weibull quantile, Scale·(−ln(1−p))^(1/Shape): at p = 1 − e⁻¹ ≈ 0.632
                // the power term is 1 and the result equals Scale.
                distributions.Add(new DistributionX { Distribution = weibull, InverseCDF = p => weibull.Scale * Math.Pow(-Math.Log(1 - p), 1 / weibull.Shape), Name = "Weibull" });
            }

            // Going through decimal turns the float into its shortest decimal form, so a slider
            // value of 0.1F becomes 0.1 and not 0.100000001490116 in the double arithmetic and
            // titles.
            double threshold = (double)(decimal)valNoiseThreshold.Value;
            // Grid built from the smallest and largest reading; it supplies the x-values for the
            // density curve on the histogram and for the threshold optimization curve.
            var thint = ESstatsmath.Intervalarray(NoiseSorted.First(), NoiseSorted.Last(), 100, 0.1);
            const int bins = 6;
            // MathNet splits the range from the smallest to the largest reading into six
            // equal-width buckets, which is why the chart description promises six intervals.
            var histogram = new MathNet.Numerics.Statistics.Histogram(Noise, bins);
            var buckets = Enumerable.Range(0, bins).Select(b => histogram[b]).ToArray();
            // Bucket centres become the x-positions of the histogram columns, matched index by
            // index with the counts in frequency.
            var xc = buckets.Select(b => (b.LowerBound + b.UpperBound) / 2).ToArray();
            var frequency = buckets.Select(b => b.Count).ToArray();
            // Blom plotting positions for the quantile plots.
            var positions = Enumerable.Range(1, Noise.Length).Select(i => (i - 0.375) / (Noise.Length + 0.25)).ToArray();

            foreach (var distribution in distributions)
            {
                // Quantile scores: each plotting position mapped through the fitted inverse CDF,
                // in ascending order so they line up with NoiseSorted.
                var scores = positions.Select(distribution.InverseCDF).ToArray();
                // A straight line of scores against sorted noise gives the best-fit line drawn on
                // the quantile plot; its R² measures how well the distribution fits.
                var b0 = ESstatsmath.LregressionIntercept(NoiseSorted, scores);
                var b1 = ESstatsmath.LregressionSlope(NoiseSorted, scores);
                if (Summary.Checked)
                    AddSummary(Report, distribution, new[] { Tuple.Create("μ", distribution.Distribution.Mean), Tuple.Create("σ", distribution.Distribution.StdDev) });
                // The five chart builders are passed as deferred actions so BuildTable can open
                // each table cell before the chart's HTML is written into it.
                BuildTable(Report, new Action[]
                {
                    () => AddHistogram(Report, distribution, thint, bins, xc, frequency, thint.Select(distribution.Distribution.Density).ToArray(), Noise.Length * buckets[0].Width),
                    () => AddNoiseAnalysisPlot(Report, NoiseSorted, distribution, ESstatsmath.R_Squered(NoiseSorted, scores), scores, NoiseSorted.Select(n => b0 + b1 * n).ToArray()),
                    () => AddFalseCallChartByProbability(NoiseSorted, Report, distribution, (double)(decimal)valDesiredFalseCall.Value / 100, threshold),
                    () => AddFalseCallChartByThreshold(NoiseSorted, Report, distribution, Math.Round(100 * threshold / NoiseSorted.Last(), 2), threshold),
                    () => AddThresholdOptimization(Report, distribution, thint, threshold)
                });
            }
        }

        /// <summary>
        /// Lays actions out two per row, each chart in a narrow cell with a wide spacer cell
        /// between them.
        /// </summary>
        private void BuildTable(ReportBuilder reportBuilder, Action[] actions)
        {
            // Five actions give ⌈5/2⌉ = 3 rows; the last row's right cell stays empty.
            int numRowsOfTables = (int)Math.Ceiling((double)actions.Length / 2);
            reportBuilder.Table();
            // Skips indexes past the end of the array, which happens for the right-hand cell when
            // the action count is odd.
            Action<int> safeInvoke = j =>
            {
                if (j < actions.Length)
                {
                    actions[j]();
                }
            };
            for (var i = 0; i < numRowsOfTables; i++)
            {
                reportBuilder.TableRow();
                reportBuilder.TableCell("width=`1%`");
                safeInvoke(i * 2);
                reportBuilder.TableCell_();
                reportBuilder.TableCell("width=`100%`", "&nbsp;");
                reportBuilder.TableCell_();
                reportBuilder.TableCell("width=`1%`");
                safeInvoke((i * 2) + 1);
                reportBuilder.TableCell_();
                reportBuilder.TableRow_();
            }
            reportBuilder.Table_();
        }

        /// <summary>
        /// Binds a fitted distribution to the quantile function the report uses for it and to the
        /// display name used in every heading and description.
        /// </summary>
        public class DistributionX
        {
            public IContinuousDistribution Distribution;
            public Func<double, double> InverseCDF;
            public string Name;
        }

        /// <summary>
        /// Writes a two-row table: a header row and a value row whose cells must stay in the same
        /// order and number, four fixed thresholds plus one cell per fit parameter.
        /// </summary>
        private void AddSummary(ReportBuilder reportBuilder, DistributionX distribution, Tuple<string, double>[] fitParameters)
        {
            var distributionName = distribution.Name;
            reportBuilder.H2($"{distributionName} Distribution Noise Model Summary Table");
            reportBuilder.Table();
            reportBuilder.TableRow("class='HeaderSection'");
            reportBuilder.TableCell("", "<B>n</B>");
            reportBuilder.TableCell("", "<B>a90</B>");
            reportBuilder.TableCell("", "<B>a95</B>");
            reportBuilder.TableCell("", "<B>a99</B>");
            reportBuilder.TableCell("", "<B>a99.9</B>");
            foreach (var fitParameter in fitParameters)
            {
                reportBuilder.TableCell("", $"<B>{fitParameter.Item1}</B>");
            }
            reportBuilder.TableRow_();
            reportBuilder.TableRow("class='RowSection'");
            // n is the number of readings loaded, including any that defaulted to 0.
            reportBuilder.TableCell("", "{0:0}", Noise.Length);
            // a90 to a99.9 are the noise levels exceeded with probability 10%, 5%, 1% and 0.1%
            // under the fit; the two rarest are given one more decimal place.
            reportBuilder.TableCell("", "{0:0.00}", distribution.InverseCDF(0.9));
            reportBuilder.TableCell("", "{0:0.00}", distribution.InverseCDF(0.95));
            reportBuilder.TableCell("", "{0:0.000}", distribution.InverseCDF(0.99));
            reportBuilder.TableCell("", "{0:0.000}", distribution.InverseCDF(0.999));
            foreach (var fitParameter in fitParameters)
            {
                // For the Log-Normal and Weibull entries these are the fitted distribution's mean
                // and standard deviation, taken from its Mean and StdDev properties, not its
                // native parameters.
                reportBuilder.TableCell("", "{0:0.000}", fitParameter.Item2);
            }
            reportBuilder.TableRow_();
            reportBuilder.Table_();

            if (ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    $"This table lists key parameters obtained through {distributionName} distribution examination of the Noise data. These parameters include the number of noise data input, critical noise thresholds of a90, a95, a99 and a99.9 which lead to Probability of False Calls of 10%, 5%, 1% and 0.1% respectively and finally the average (μ) and standard deviation (σ) of the Noise Data.");
            }
        }

        private void AddFalseCallChartByProbability(double[] NoiseSorted, ReportBuilder reportBuilder,
            DistributionX distribution, double probabilityOfFalseCall, double primaryThreshold)
        {
            // The threshold for a wanted false-call rate is the quantile at 1 − rate: a 1% rate
            // reads the quantile at 0.99.
            double noiseThreshold = distribution.InverseCDF(1 - probabilityOfFalseCall);
            string PoFC = (probabilityOfFalseCall * 100).ToString(DisplayFormats.DefaultFormat2);
            string falseCallThreshold = noiseThreshold.ToString(DisplayFormats.DefaultFormat3);
            var distributionName = distribution.Name;
            // Label of the marker line, formed from the complementary percentage with default
            // number formatting, so its text depends on the floating-point result.
            string threshold = "a" +((1 - probabilityOfFalseCall) * 100).ToString();
            reportBuilder.H2("Probability of False Call (PoFC) - Probability Density Function");
            reportBuilder.H3("(A PoFC of " + PoFC + "% gives a noise threshold of " + falseCallThreshold + ")");
            
            // The single dictionary entry marks the computed threshold on the chart under its
            // label.
            reportBuilder.InitGenericFalseCallChart(NoiseSorted, noiseThreshold, distribution, new Dictionary<string, double>()
            {
                {threshold, noiseThreshold}
            });
            reportBuilder.ChartToHTML(500, 430);

            if (ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph provides an example of calculation of probability of false call and critical noise dependent flaw sizes based on the selection of the Noise threshold values. Data plotted in this graph is based on setting probability of a false call to " +
                    PoFC + "%. Using a " + distributionName +
                    " distribution this gives a noise value of " + falseCallThreshold +
                    ". The black curve is the " + distributionName +
                    " distribution probability density function. Probability of false call is defined as the area under the PDF curve, bounded between the selected threshold noise level (" +
                    falseCallThreshold + " in this case) and the maximum noise value.  This area is illustrated by purple column bars under the black PDF curve.  The vertical lines of a90, a95 and a99 represent noise values on the noise axis which lead to probability of false calls of about 10%, 5% and 1% respectively.");
            }
        }

        private void AddFalseCallChartByThreshold(double[] NoiseSorted, ReportBuilder reportBuilder, DistributionX distribution,
            double percentOfMaxValue, double NoiseThreshold)
        {
            var distributionName = distribution.Name;
            // False-call probability is the upper-tail area beyond the threshold, one minus the
            // CDF at that threshold.
            double falseCalc = 1 - distribution.Distribution.CumulativeDistribution(NoiseThreshold);
            string ProbabilityOfFalseCall = (falseCalc * 100).ToString(DisplayFormats.DefaultFormat2);
            // Default formatting of an already rounded value, so the heading shows up to two
            // decimals.
            var locationMultiplier = percentOfMaxValue.ToString();
            reportBuilder.H2("Probability of False Call For " + locationMultiplier + "% Maximum Noise (" +
                              string.Format("{0:0.00}", NoiseThreshold) + ") is " + ProbabilityOfFalseCall + "%");
            
            // An empty dictionary: this chart draws the threshold without an extra labelled
            // marker.
            reportBuilder.InitGenericFalseCallChart(NoiseSorted, NoiseThreshold, distribution, new Dictionary<string, double>());
            reportBuilder.ChartToHTML(500, 430);
            
            if (ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph provides an example of calculation of probability of false call and critical noise dependent flaw sizes based on the selection of the Noise threshold values. Data plotted in this graph is based on setting Noise Threshold value equal to " +
                    locationMultiplier + "% of the maximum noise data value (" +
                    string.Format("{0:0.00}", NoiseThreshold)+
                    " in this case) and " + distributionName +
                    " behavior assumption for the noise data. The black curve is the " + distributionName +
                    " distribution probability density function. Probability of false call is defined as the area under the PDF curve, bounded between the selected threshold noise level (" +
                    string.Format("{0:0.00}", NoiseThreshold) + " in this case) and the maximum noise value.  This area is illustrated by purple column bars under the black PDF curve. The calculated Probability of false call based on this area is " +
                    (falseCalc * 100).ToString(DisplayFormats.DefaultFormat2) + "% given in the chart title. The vertical lines of a90, a95 and a99 represent noise values on the noise axis which lead to probability of false calls of about 10%, 5% and 1% respectively.");
            }
        }

        private void AddThresholdOptimization(ReportBuilder reportBuilder, DistributionX distribution,double[] thint,
            double primaryThreshold)
        {
            var distributionName = distribution.Name;
            // PoF holds the false-call percentage at each grid value; it falls as the threshold
            // rises because the CDF is non-decreasing.
            double[] PoF = new double[thint.Length];
            for (int i = 0; i < thint.Length; i++)
                PoF[i] = 100 * (1 - distribution.Distribution.CumulativeDistribution(thint[i]));
            // Same upper-tail calculation at the slider threshold, giving the point highlighted on
            // the curve.
            double primaryProb = 100 * (1 - distribution.Distribution.CumulativeDistribution(primaryThreshold));
            string noiseProb = primaryProb.ToString(DisplayFormats.DefaultFormat2) + "%";
            reportBuilder.H2("Probability of False Call (PoFC) - Threshold Optimization Curve");
            reportBuilder.H3("(A noise value of " + primaryThreshold + " gives a PoFC of " + noiseProb + ")");

            // The marker is keyed by its formatted percentage text, which becomes its label on the
            // chart.
            reportBuilder.InitthFalseCallThresholdsChart(Noise, thint, PoF, new Dictionary<string, double>()
            {
                {noiseProb, primaryThreshold}
            });
            reportBuilder.ChartToHTML(500, 430);
            
            if (ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph illustrates the effect of selection of different noise thresholds within the range of the input noise data on the magnitude of the probability of false call calculated based on " +
                    distributionName + " distribution of the noise data. The curve represents that as the noise threshold decreases the probability of false call increases.<br/>The probablity of a false call for a noise value of " +
                    primaryThreshold + " is " + primaryProb.ToString(DisplayFormats.DefaultFormat3) + "%");
            }
        }

        /// <summary>
        /// d is the bucket count, and pdfScaling turns the density values into expected counts so
        /// the curve sits on the bars.
        /// </summary>
        private void AddHistogram(ReportBuilder reportBuilder, DistributionX distribution, double[] NoiseInt, int d, double[] xc, 
            double[] frequency, double[] distributionValues, double pdfScaling)
        {
            var distributionName = distribution.Name;
            reportBuilder.H2("Noise Histogram - " + distributionName + " Distribution");
            // xc and frequency draw the bars; NoiseInt and distributionValues, evaluated on the
            // same grid, draw the density curve.
            reportBuilder.InitHistogramChart(Noise, xc, frequency, NoiseInt, distributionValues, d,
                distributionName + " PDF", pdfScaling);
            reportBuilder.ChartToHTML(500, 430);
            
            if (ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph provides a visualization tool for " + distributionName +
                    " behaviour assessment of the noise data using histogram plot. Noise data is distributed in 6 intervals between the lowest and highest noise data values. The number of noise data within each interval  is plotted as a Frequency of Occurrence in histogram columns vs. noise values at the center of each interval. The black line illustrates " + distributionName + " probability density function (PDF) based on the Noise values. The PDF curve closely matching the histogram bars represents the " + distributionName + " behavior of the Noise data.");
            }
        }

        /// <summary>
        /// noise arrives sorted, so point i pairs the i-th smallest reading with the i-th score,
        /// and EstimatedNormal holds the regression line at the same x-values.
        /// </summary>
        private void AddNoiseAnalysisPlot(ReportBuilder reportBuilder, double[] noise, DistributionX distribution, double R2,
            double[] NormalScore, double[] EstimatedNormal)
        {
            var distributionName = distribution.Name;
            reportBuilder.H2("Noise Analysis - " + distributionName + " Distribution - R<sup>2</sup> = " +
                              string.Format("{0:0.000}", R2));
            // The same noise array is the x-axis for both series: the scores as points and the
            // regression line labelled "Best".
            reportBuilder.InitResponseChart(noise, NormalScore, noise, EstimatedNormal,
                "Noise", distributionName + " Score", "", "Best");
            reportBuilder.ChartToHTML(500, 430);
            
            if (ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph represents " + distributionName +
                    " distribution quantile plot. The " + distributionName +
                    " quantile plot examines whether a sample (Noise data) has come from a " + distributionName +
                    " distribution or not. In this plot the Noise data's statistical quantiles (" + distributionName +
                    " Score) is plotted vs. Noise data. Linearity of this plot indicates the " + distributionName +
                    " behaviour of the Noise data. Linearity of the plot is evaluated by calculating the coefficient of determination also known as R<sup>2</sup> parameter. R<sup>2</sup> values closer to 1 show that the fit is closer to a linear fit.");
            }
        }
        /// <summary>
        /// Shared handler for every checkbox's CheckedChanged and both sliders' Changed events, so
        /// any option change re-runs the processor and rebuilds the report.
        /// </summary>
        private void OptionsChanged(object sender, EventArgs e)
        {
            Controller.RefreshCurrentProcessor(false, null);
        }
    }
}
