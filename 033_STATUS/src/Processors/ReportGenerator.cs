/*
 * Renders a probability-of-detection (POD) report into a ReportBuilder from one AllProcessorData:
 * the fitted result, the batch threshold results and the data and display options. GenerateReport
 * is the entry point. It writes the POD curves on linear and log axes and the parameter table,
 * then calls the regression, threshold and statistical sections as the display flags ask. Each
 * section opens a table of rows and cells on the shared builder, and every opened table, row and
 * cell is closed again in the same order. Each chart cell gets a heading from AddPlotDescription
 * or AddPlotDescription2, an Init…Chart call followed by ChartToHTML(500, 430), and, when
 * ShowChartDescription is set, a paragraph explaining the chart.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace STATUS.Processors
{
    /// <summary>
    /// All members are static and keep no state between calls; everything they read comes from the
    /// AllProcessorData argument, and everything they write goes to the ReportBuilder argument.
    /// </summary>
    public class ReportGenerator
    {
        /// <summary>
        /// Writes a chart heading and a bold data-type line. When lnahat_enabled is set, the
        /// data-type label also replaces the model name in the heading.
        /// </summary>
        public static void AddPlotDescription(ReportBuilder reportBuilder, AllProcessorData data, string plotName)
        {
            string ModelName = data.DisplayOptions.ModelName;
            ProcessorDataOptions options = data.DataOptions;
            // With NordTest on and NumberOfBins = 10, the suffix is " (NordTest, 10 Bins)"; with
            // NordTest off, it is empty.
            string nordTestDesc = options.NordTest ? $" (NordTest, {options.NumberOfBins} Bins)" : "";
            string DataType = "";

            // Picks the data-type label from three flags. For example, lnahat_enabled = true,
            // lnahat = true and lna = false give "a - ln(â)". With lnahat_enabled = false, only
            // lna counts, giving "ln(a)" or "a".
            if (options.lnahat_enabled)
            {
                if (options.lnahat)
                    DataType = (options.lna ? "ln(a) - ln(â)" : "a - ln(â)");
                else
                    DataType = (options.lna ? "ln(a) - â" : "a - â");

                // Overwrites the local copy of the model name only, so
                // data.DisplayOptions.ModelName itself is not changed.
                ModelName = DataType;
            }
            else
                DataType = options.lna ? "ln(a)" : "a";

            // Example heading: ModelName "M", plotName "POD Curve" and 10 NordTest bins give "M
            // POD Curve (NordTest, 10 Bins)".
            reportBuilder.H2(ModelName + " " + plotName + nordTestDesc);
            reportBuilder.P("<B>Data Type: " + DataType + "</B>");
        }
        /// <summary>
        /// Same label logic as AddPlotDescription, but the heading leads with a caller-given
        /// quantity name and data type. The threshold section uses it for its a50, a90 and a90/Gama
        /// charts.
        /// </summary>
        public static void AddPlotDescription2(ReportBuilder reportBuilder, AllProcessorData data, string a, string plotName, string dataType)
        {
            ProcessorDataOptions options = data.DataOptions;
            int numberOfBins = data.DataOptions.NumberOfBins;
            string ModelName = data.DisplayOptions.ModelName;
            string nordTestDesc = options.NordTest ? $" (NordTest, {options.NumberOfBins} Bins)" : "";
            string DataType = "";

            if (options.lnahat_enabled)
            {
                if (options.lnahat)
                    DataType = (options.lna ? "ln(a) - ln(â)" : "a - ln(â)");
                else
                    DataType = (options.lna ? "ln(a) - â" : "a - â");

                ModelName = DataType;
            }
            else
                DataType = options.lna ? "ln(a)" : "a";

            // Example: a = "a50", dataType "X", ModelName "M", plotName "â vs. a - Threshold
            // Optimization Plot" and 10 NordTest bins give "a50 (X) - M - â vs. a - Threshold
            // Optimization Plot (NordTest, 10 Bins)".
            reportBuilder.H2(a + " (" + dataType + ") - " + ModelName + " - " + plotName + nordTestDesc);
            reportBuilder.P("<B>Data Type: " + DataType + "</B>");
        }
        /// <summary>
        /// Overload used for the parameter table. NordTest becomes a "NordTest " prefix with no bin
        /// count, and the given data type is appended in parentheses.
        /// </summary>
        public static void AddPlotDescription(ReportBuilder reportBuilder, AllProcessorData data, string plotName, string dataType)
        {
            string ModelName = data.DisplayOptions.ModelName;
            // Unlike the other two variants, the bin count is not shown here; the parameter table
            // has its own "Number of Bins" column instead.
            string nordTestDesc = data.DataOptions.NordTest ? "NordTest " : "";
            ProcessorDataOptions options = data.DataOptions;
            string DataType = "";

            if (options.lnahat_enabled)
            {
                if (options.lnahat)
                    DataType = (options.lna ? "ln(a) - ln(â)" : "a - ln(â)");
                else
                    DataType = (options.lna ? "ln(a) - â" : "a - â");

                ModelName = DataType;
            }
            else
                DataType = options.lna ? "ln(a)" : "a";

            // Example: NordTest on, ModelName "M", plotName "POD Parameters Table", dataType "X"
            // give "NordTest M POD Parameters Table (X)".
            reportBuilder.H2(nordTestDesc + ModelName + " " + plotName + " (" + dataType + ")");
            reportBuilder.P("<B>Data Type: " + DataType + "</B>");
        }
        /// <summary>
        /// Returns a composite format string whose precision depends on the magnitude of the value,
        /// so small values keep significant digits. For example, 0.05 gives "0.0500", 12.345 gives
        /// "12.35", 0.0004 gives "0.0004" and 2500 gives "2.5E+03".
        /// </summary>
        private static string GetDoubleFormat(double d)
        {
            // Any negative value is below 0.001 as well, so negatives always take this
            // three-significant-digit branch.
            if (d < 0.001) return "{0:G3}";
            if (d < 0.01) return "{0:0.00000}";
            if (d < 0.1) return "{0:0.0000}";
            if (d < 1) return "{0:0.000}";
            if (d < 1000) return "{0:0.00}";
            return "{0:G3}";
        }

        /// <summary>
        /// Builds the main report body. Nothing is written when there is no fitted result, and the
        /// optional sections after the parameter table each depend on their own display flag.
        /// </summary>
        public static void GenerateReport(ReportBuilder reportBuilder, AllProcessorData data)
        {
            // Returning here keeps every data.Result access below from running on a null result.
            if (data.Result == null)
            {
                return;
            }

            var result = data.Result;
            var ModelName = data.DisplayOptions.ModelName;
            var dataOptions = data.DataOptions;
            var variableNS = data.Result.DParams.N;
            var DParams = data.Result.DParams;



            // The outer table has two rows, each holding two chart cells. A 1%-width cell holds
            // each chart, and a 100%-width spacer cell sits between them.
            reportBuilder.Table();
            reportBuilder.TableRow();
            reportBuilder.TableCell("width='1%'");
            AddPlotDescription(reportBuilder, data, "POD Curve");

            // Re-keys the confidence-bound thresholds by ConfidenceThreshold so the chart can mark
            // them. Gama is a percentage, so Gama = 95 becomes a ConfidenceLevel of 0.95 on every
            // key.
            var thresholdDots = data.BatchResults.CLThresholds.ToDictionary(kv => new ConfidenceThreshold
            {
                ConfidenceLevel = (dataOptions.Gama / 100.0),
                Threshold = kv.Key
            }, kv => kv.Value);



            // The binary (hit/miss) chart also receives the response values ModelData.Y, so it can
            // plot the hit and miss points. The â vs. a chart gets only the sizes.
            if (data.DisplayOptions.BinaryModel)
            {
                reportBuilder.InitPODBinaryChart(result._PODCL_intervals, result._POD.ToArray(), result._CL.ToArray(), data.Result.ModelData.Depths, data.Result.ModelData.Y, data.BatchResults.PODThresholds, thresholdDots);

                reportBuilder.ChartToHTML(500, 430);
                if (data.DisplayOptions.ShowChartDescription)
                {
                    reportBuilder.P("class=`chart_description`",
                        "In the above graph, the probability of detection (POD) graph is plotted vs. flaw size in blue and the " +
                        "confidence bound is presented in purple. The POD curve is calculated based on Actual size and the selected " +
                        "threshold value. The confidence bound is plotted based on the selected confidence. The green circles" +
                        " on the graph represent flaw sizes which their corresponding amplitudes are larger than the selected threshold value (Hit) " +
                        "and the blue points represent flaw sizes with corresponding amplitudes less than the selected threshold value (Miss). " +
                        " Horizontal lines and vertical lines on the graph " +
                        "represent 50% and 90% probability of detections and their corresponding critical crack sizes respectively.");
                }
            }
            else
            {
                reportBuilder.InitPODAVSAChart(result._PODCL_intervals, result._POD.ToArray(), result._CL.ToArray(), data.Result.ModelData.Depths, data.BatchResults.PODThresholds, thresholdDots);

                reportBuilder.ChartToHTML(500, 430);
                if (data.DisplayOptions.ShowChartDescription)
                {
                    reportBuilder.P("class=`chart_description`",
                        "In The above graph probability of detection (POD) curve is plotted vs. flaw size in blue and the confidence bound " +
                        "is presented in purple. The POD curve is calculated based on Actual size and the selected saturation and " +
                        "threshold values. The confidence bound is plotted based on the selected confidence. " +
                        " Horizontal lines and vertical lines on the graph " +
                        "represent 50% and 90% probability of detections and their corresponding critical crack sizes respectively.");
                }
            }
            reportBuilder.TableCell_();
            // Spacer cell that separates the linear-scale cell from the log-scale cell in the same
            // row.
            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();


            // The log-scale cell takes the same arguments as the linear chart above. Only the
            // Init…Log call differs, and ChartToHTML is shared after the branch.
            reportBuilder.TableCell("width='1%'");
            AddPlotDescription(reportBuilder, data, "POD Curve - Log Scale ");
            if (data.DisplayOptions.BinaryModel)
            {
                reportBuilder.InitPODBinaryChartLog(result._PODCL_intervals, result._POD.ToArray(), result._CL.ToArray(), data.Result.ModelData.Depths, data.Result.ModelData.Y, data.BatchResults.PODThresholds, thresholdDots);
            }
            else
            {
                reportBuilder.InitPODAVSAChartLog(result._PODCL_intervals, result._POD.ToArray(), result._CL.ToArray(), data.Result.ModelData.Depths, data.BatchResults.PODThresholds, thresholdDots);
            }
            reportBuilder.ChartToHTML(500, 430);
            if (data.DisplayOptions.ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "The above graph represents the same curves as presented in the graph on the left, but on a " +
                    "Log-Scale a-axis.");
            }
            reportBuilder.TableCell_();


            reportBuilder.TableRow_();


            // Second row: the parameter summary table is nested inside the first cell.
            reportBuilder.TableRow();
            reportBuilder.TableCell("width='1%'");

            var dataType = data.DataOptions.Datatype;
            AddPlotDescription(reportBuilder, data, "POD Parameters Table", dataType);

            reportBuilder.Table();
            reportBuilder.TableRow("class='HeaderSection'");
            // The optional "Number of Bins" header is paired with the optional value cell written
            // when the same NordTest flag is set, which keeps the columns aligned.
            if (dataOptions.NordTest)
                reportBuilder.TableCell("", "<B>Number of Bins</B>");

            // Both threshold lists are sorted by key once and reused for the header row and the
            // value row. This keeps every value under its own header, and the columns run in
            // ascending key order.
            var podThresholds = data.BatchResults.PODThresholds.OrderBy(kv => kv.Key).ToList();
            var clThresholds = data.BatchResults.CLThresholds.OrderBy(kv => kv.Key).ToList();



            foreach (var kv in podThresholds)
            {
                reportBuilder.TableCell("", "<B>" + ReportBuilder.Makeaxx(kv.Key) + "</B>");
            }
            foreach (var kv in clThresholds)
            {
                // Each header is built from the threshold key and the confidence as a fraction, in
                // the same Gama/100 form used for the chart dots.
                reportBuilder.TableCell("", "<B>" + ReportBuilder.Makeaxxyy(kv.Key, dataOptions.Gama / 100.0) + "</B>");
            }

            reportBuilder.TableCell("", "<B>β<sub>0</sub></B>");
            reportBuilder.TableCell("", "<B>β<sub>1</sub></B>");

            // The δ column appears only when ThetaDim exceeds 2. The value row checks the same
            // condition, so the header and value rows keep the same number of cells.
            if (dataOptions.ThetaDim > 2)
            {
                reportBuilder.TableCell("", "<B>δ</B>");
            }

            reportBuilder.TableCell("", "<B>μ</B>");
            reportBuilder.TableCell("", "<B>σ</B>");
            reportBuilder.TableRow_();
            reportBuilder.TableRow("class='RowSection'");

            if (data.DataOptions.NordTest)
                reportBuilder.TableCell("", "{0}", data.DataOptions.NumberOfBins);

            // Writes one numeric cell. NaN is shown as "NA", and any other value uses the
            // magnitude-dependent format from GetDoubleFormat.
            Action<double> cellDouble = (d) =>
            {
                if (double.IsNaN(d))
                {
                    reportBuilder.TableCell("", "NA");
                    return;
                }
                else
                {
                    // For example, an a90 of 0.0731 falls in the under-0.1 band and prints as
                    // "0.0731", and 3.5 prints as "3.50".
                    reportBuilder.TableCell("", GetDoubleFormat(d), d);
                }
            };


            foreach (var kv in podThresholds)
                cellDouble(kv.Value);
            foreach (var kv in clThresholds)
                cellDouble(kv.Value);

            // The model parameters use a fixed three decimals whatever their size, unlike the
            // threshold cells above.
            reportBuilder.TableCell("", "{0:0.000}", DParams.b0);
            reportBuilder.TableCell("", "{0:0.000}", DParams.b1);

            if (dataOptions.ThetaDim > 2)
            {
                reportBuilder.TableCell("", "{0:0.000}", DParams.delta);
            }
            reportBuilder.TableCell("", "{0:0.000}", DParams.mu);
            reportBuilder.TableCell("", "{0:0.000}", DParams.sigma);
            reportBuilder.TableRow_();
            reportBuilder.Table_();
            if (data.DisplayOptions.ShowChartDescription)
            {
                if (data.DisplayOptions.BinaryModel)
                {
                    // The binary and â vs. a descriptions differ only in their wording on
                    // out-of-range sizes and in whether δ is named among the inputs to μ and σ.
                    reportBuilder.P("class=`chart_description`",
    "The above table lists important POD parameters and results. a50 and a90 are flaw sizes " +
    "with 50% and 90% probability of detection. a9095 is the flaw size with 90% detection probability and 95% confidence. " +
    "This parameter will be changed as the confidence is changed by the user. Ex. a9080 is the flaw size with 90% chance of detection " +
    "and 80% confidence. In cases that these sizes are not within the bound of the graph their value is not available. " +
    "β<sub>0</sub> and β<sub>1</sub> are the optimized POD model parameters which are calculated based on maximizing the likelihood of the model. " +
    " μ and σ are the optimized mean and standard deviation which are calculated based on β<sub>0</sub> and β<sub>1</sub>.");
                }
                else
                {
                    reportBuilder.P("class=`chart_description`",
        "The above table lists important POD parameters and results. a50 and a90 are flaw sizes " +
        "with 50% and 90% probability of detection. a9095 is the flaw size with 90% detection probability and 95% confidence. " +
        "This parameter will be changed as the confidence is changed by the user. Ex. a9080 is the flaw size with 90% chance of detection " +
        "and 80% confidence. In cases that these sizes are not within the size range of the graph (size range of the imported data) their values won't be available. " +
        "β<sub>0</sub> and β<sub>1</sub> are the optimized POD model parameters which are calculated based on maximizing the likelihood of the model. " +
        " μ and σ are the optimized mean and standard deviation which are calculated based on β<sub>0</sub>, β<sub>1</sub> and δ.");
                }
            }
            // Closes the cell holding the nested table. The spacer and the empty 1%-width cell
            // that follow give this row the same three-cell shape as the first row.
            reportBuilder.TableCell_();

            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();

            reportBuilder.TableCell("width='1%'");
            reportBuilder.TableCell_();

            reportBuilder.TableRow_();
            reportBuilder.Table_();

            // The optional sections are appended in a fixed order: regression, threshold,
            // statistical. Each one builds its own separate table after the main table has been
            // closed.
            if (data.DisplayOptions.ShowRegressionChart)
            {
                ReportGenerator.GenerateRegressionChart(reportBuilder, data);
            }

            if (data.DisplayOptions.ShowThresholdChart)
            {
                GenerateThresholdChart(reportBuilder, data);
            }

            if (data.DisplayOptions.ShowStatisticalChart)
            {
                GenerateStatisticalChart(reportBuilder, data);
            }

            // When Model.OutputData is set, the inspection data is appended last, after all chart
            // sections.
            if (Model.OutputData)
            {
                reportBuilder.OutputInspectionData();
            }
        }

        /// <summary>
        /// Draws four charts from the batch ROC points: the overlay of POD curves for each
        /// threshold, then a50, a90 and a90 at the Gama confidence, each plotted against threshold.
        /// A chart whose values are all NaN is replaced by a short message.
        /// </summary>
        public static void GenerateThresholdChart(ReportBuilder reportBuilder, AllProcessorData data)
        {
            var display = data.DisplayOptions;
            var dataOptions = data.DataOptions;
            var batchResults = data.BatchResults;
            var ModelName = data.DisplayOptions.ModelName;
            var dataType = dataOptions.Datatype;
            var variableParams = data.Result.DParams;
            // The prefix "â vs. a - " is added to the threshold chart headings only for the
            // non-binary model.
            var dataModelType = display.BinaryModel ? "" : "â vs. a - ";



            List<double> thresholds = new List<double>();
            List<double> a50s = new List<double>();
            List<double> a90s = new List<double>();
            List<double> amodels = new List<double>();
            List<List<double>> podCurves = new List<List<double>>();

            // The ROC points are split into parallel lists that share one index per threshold.
            // podCurves holds each threshold's POD curve for the overlay chart.
            foreach (ROCdata rocp in batchResults._ROCPoints)
            {
                // The parallel lists share one index for each ROC point, so entry i of every list
                // describes the same threshold.
                thresholds.Add(rocp.Threshold);
                a50s.Add(rocp.a50);
                a90s.Add(rocp.a90);
                amodels.Add(rocp.amodel);
                podCurves.Add(rocp.PODs);
            }

            reportBuilder.Table();
            reportBuilder.TableRow();
            reportBuilder.TableCell("width='1%'");
            AddPlotDescription(reportBuilder, data, "POD - Threshold Optimization Plot");

            // The overlay draws one curve from podCurves for each ROC point, while the legend
            // comes from batchResults.Thresholds.
            reportBuilder.InitPODThresholdsChart(data.Result._PODCL_intervals, podCurves, batchResults.Thresholds);

            reportBuilder.ChartToHTML(500, 430);
            if (data.DisplayOptions.ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "The above graph illustrates the effect of selected threshold values on the POD curve. Each Color in the graph represents a specific threshold value as listed in the graph's legend. In case the number of POD curves is less than the number of threshold values listed in the legend, or some colors are not present in the graph, it means that either the change of threshold value did not change the shape of the POD curve, or no POD curve was available for the selected threshold value. These cases can be confirmed by using the threshold values as input in the General Parameters that will be presented in the first graph.");
            }
            reportBuilder.TableCell_();
            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();
            // second column
            reportBuilder.TableCell("width='1%'");
            AddPlotDescription2(reportBuilder, data, "a50", dataModelType + "Threshold Optimization Plot", dataOptions.Datatype);

            // All() is also true for an empty list, so when there are no ROC points the message is
            // shown instead of a chart.
            if (a50s.All(d => double.IsNaN(d)))
            {
                reportBuilder.P("class=`chart_description`", $"No a50 ({ dataOptions.Datatype }) data is available whitin the threshold range!");
            }
            else
            {
                // Thresholds form the x-axis and the a50 values the y-axis. The axis label repeats
                // the data type, for example "a50 (X)".
                reportBuilder.InitathChart(batchResults.Thresholds, a50s.ToArray(), "a50 (" + dataOptions.Datatype + ")");
                reportBuilder.ChartToHTML(500, 430);
                if (display.ShowChartDescription)
                {
                    reportBuilder.P("class=`chart_description`",
                        "The above graph illustrates the effect of selected threshold values on a50, the flaw size with " +
                    "50% detection probability calculated based on POD graph intersection with the 50% horizontal probability line. " +
                    "The color of the data points on this graph match the colors of the POD curves presented in the previous " +
                    "graph. In cases that no data point is available for any threshold value it represents that the a50 flaw " +
                    "size was not available for that threshold value, This means that either the POD curve for that threshold value " +
                    "was not available or the POD curve do not intersect with the horizontal 50% line within the flaw size axis limits on the POD graph.");
                }
            }
            reportBuilder.TableCell_();

            // Closes the first row, which holds the overlay and a50 charts, and opens the second,
            // which holds the a90 and a90/Gama charts.
            reportBuilder.TableRow_();
            reportBuilder.TableRow();

            reportBuilder.TableCell("width='1%'");
            AddPlotDescription2(reportBuilder, data, "a90", dataModelType + "Threshold Optimization Plot", dataOptions.Datatype);
            if (a90s.All(d => double.IsNaN(d)))
            {
                reportBuilder.P("class=`chart_description`", $"No a90 ({ dataOptions.Datatype }) data is available whitin the threshold range!");
            }
            else
            {
                reportBuilder.InitathChart(batchResults.Thresholds, a90s.ToArray(), "a90 (" + dataOptions.Datatype + ")");
                reportBuilder.ChartToHTML(500, 430);
                if (display.ShowChartDescription)
                {
                    reportBuilder.P("class=`chart_description`",
                        "The above graph illustrates the effect of selected threshold values on a90, the flaw size with " +
                        "90% detection probability calculated based on POD graph intersection with the 90% horizontal probability " +
                        "line. The color of the data points on this graph match the colors of the POD curves presented in the previous " +
                        "graph. In cases that no data point is available for any threshold value it represents that the a50 flaw " +
                        "size was not available for that threshold value, This means that either the POD curve for that threshold value " +
                        "was not available or the POD curve do not intersect with the horizontal 50% line within the flaw size axis limits on the POD graph.");
                }
            }
            reportBuilder.TableCell_();
            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();

            reportBuilder.TableCell("width='1%'");
            // The label follows the chosen confidence. For example, Gama = 95 gives "a90/95" in
            // the heading, in the empty-data message and on the axis.
            string aLbl = "a90/" + dataOptions.Gama.ToString();
            AddPlotDescription2(reportBuilder, data, aLbl, dataModelType + "Threshold Optimization Plot", dataOptions.Datatype);
            if (amodels.All(d => double.IsNaN(d)))
            {
                reportBuilder.P("class=`chart_description`", $"No { aLbl }({ dataOptions.Datatype }) data is available whitin the threshold range!");
            }
            else
            {
                reportBuilder.InitathChart(batchResults.Thresholds, amodels.ToArray(), aLbl + " (" + dataOptions.Datatype + ")");
                reportBuilder.ChartToHTML(500, 430);
                if (display.ShowChartDescription)
                {
                    reportBuilder.P("class=`chart_description`",
                        "The above graph illustrates the effect of selected threshold values on a9095, the flaw size with " +
                        "90% detection probability and 95% confidence calculated based on 95% confidence graph intersection with the 90% horizontal probability " +
                        "line. The color of the data points on this graph match the colors of the POD curves presented in the previous " +
                        "graph. In cases that no data point is available for any threshold value it represents that the a50 flaw " +
                        "size was not available for that threshold value, This means that either the POD curve for that threshold value " +
                        "was not available or the POD curve do not intersect with the horizontal 50% line within the flaw size axis limits on the POD graph. " +
                        "Note that this graph can be changed if the user selects confidence values other than 95%. " +
                        "For example if 80% is being selected as a required confidence value by the user, this graph will then illustrate the effect of the threshold value " +
                        "on a9080 which is the flaw size with 90% detection probability and 80% confidence calculated based on 80% confidence graph intersection with the 90% horizontal probability line.");
                }
            }
            reportBuilder.TableCell_();

            reportBuilder.TableRow_();
            reportBuilder.Table_();
        }
        /// <summary>
        /// Plots how β0, β1, δ (only when ThetaDim &gt; 2) and the likelihood change over the
        /// optimizer iterations. The likelihood chart is rescaled by a power of ten, and its
        /// heading shows that power and an AIC value.
        /// </summary>
        public static void GenerateStatisticalChart(ReportBuilder reportBuilder, AllProcessorData data)
        {
            var display = data.DisplayOptions;
            var dataOptions = data.DataOptions;
            var batchResults = data.BatchResults;
            var ModelName = data.DisplayOptions.ModelName;
            var dataType = dataOptions.Datatype;
            var variableResults = data.Result;
            var variableParams = data.Result.DParams;

            reportBuilder.Table();
            reportBuilder.TableRow();

            reportBuilder.TableCell("width='1%'");

            AddPlotDescription(reportBuilder, data, "- β<sub>0</sub> Convergence Plot");

            // Theta[0] of each iteration is β0 and Theta[1] is β1, matching the b0 and b1 values
            // quoted in the descriptions.
            List<double> iterTheta0 = variableResults.Iterations.Select(iter => iter.Theta[0]).ToList();
            reportBuilder.InitConvergenceChart(iterTheta0, "β₀");

            reportBuilder.ChartToHTML(500, 430);
            if (display.ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph illustrates the changes of β<sub>0</sub> values vs. calculation iteration numbers. " +
                    "This plot indicates that the value of β<sub>0</sub> is converged to an optimum value of <B>" + string.Format("{0:0.000}", variableParams.b0) +
                    "</B> (as presented in POD summary table) which results in maximization of the likelihood. Convergene of the β<sub>0</sub> is a proof of Model Convergence.");
            }
            reportBuilder.TableCell_();
            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();

            reportBuilder.TableCell("width='1%'");

            AddPlotDescription(reportBuilder, data, "- β<sub>1</sub> Convergence Plot");

            List<double> iterTheta1 = variableResults.Iterations.Select(iter => iter.Theta[1]).ToList();
            reportBuilder.InitConvergenceChart(iterTheta1, "β₁");

            reportBuilder.ChartToHTML(500, 430);
            if (display.ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph illustrates the changes of β<sub>1</sub> values vs. calculation iteration numbers. " +
                    "This plot indicates that the value of β<sub>1</sub> is converged to an optimum value of <B>" + string.Format("{0:0.000}", variableParams.b1) +
                    "</B> (as presented in POD summary table) which results in maximization of the likelihood. Convergene of the β<sub>1</sub> is a proof of Model Convergence.");
            }
            reportBuilder.TableCell_();
            reportBuilder.TableRow_();

            reportBuilder.TableRow();
            reportBuilder.TableCell("width='1%'");

            // The δ chart reads Theta[2], so every iteration's Theta must have at least three
            // entries whenever ThetaDim > 2.
            if (data.DataOptions.ThetaDim > 2)
            {
                AddPlotDescription(reportBuilder, data, "- δ Convergence Plot");

                List<double> iterTheta2 = variableResults.Iterations.Select(iter => iter.Theta[2]).ToList();
                reportBuilder.InitConvergenceChart(iterTheta2, "δ");

                reportBuilder.ChartToHTML(500, 430);
                if (display.ShowChartDescription)
                {
                    reportBuilder.P("class=`chart_description`",
                        "This graph illustrates the changes of δ values vs. calculation iteration numbers. " +
                        "This plot indicates that the value of δ is converged to an optimum value of <B>" + string.Format("{0:0.000}", variableParams.delta) +
                        "</B> (as presented in POD summary table) which results in maximization of the likelihood. Convergene of the δ is a proof of Model Convergence.");
                }
                reportBuilder.TableCell_();
                reportBuilder.TableCell("width=`100%`", "&nbsp;");
                reportBuilder.TableCell_();
                // After the δ chart, a new cell is opened so that the likelihood chart sits beside
                // it. Without δ, the likelihood chart goes into the cell opened just before this
                // block.
                reportBuilder.TableCell("width='1%'");
            }
            // If any iteration's likelihood is NaN, AIC is reported as 0 rather than computed.
            double AIC = 1;
            var likelihoods = variableResults.Iterations.Select(iter => iter.Likelihood);
            if (likelihoods.Any(l => double.IsNaN(l)))
            {
                AIC = 0;
            }
            else
            {
                // AIC = 2k − 2·ln(max likelihood), with k = ThetaDim. For example, k = 2 and a
                // maximum of 0.5 give 4 + 1.386 = 5.386, shown as "5.39".
                AIC = data.DataOptions.ThetaDim * 2 - 2 * Math.Log(likelihoods.Max());
            }



            // Max throws on an empty sequence, so Iterations must not be empty here. This call
            // runs even when AIC was set to 0 above.
            double lastValue = likelihoods.Max();
            List<double> likelihoodMultiple = variableResults.Iterations.Select(iter => iter.Likelihood).ToList();
            var positionOfPoint = 0;
            // Scales values above 1 down until the maximum lies in [1, 10). For example, 3456
            // takes three divisions, so n = 3 and every likelihood is multiplied by 10^-3.
            if (lastValue > 1)
            {
                while (lastValue >= 10)
                {
                    lastValue = lastValue / 10;
                    positionOfPoint++;
                }

                for (int i = 0; i < likelihoodMultiple.Count; i++)
                {
                    likelihoodMultiple[i] = likelihoodMultiple[i] * Math.Pow(10, -positionOfPoint);
                }
            }
            else
            {
                // Scales values in (0, 1) up until the maximum reaches at least 1, then makes n
                // negative. For example, 0.0042 takes three multiplications, n = −3, and every
                // value is multiplied by 10^3. A maximum of exactly 1, zero, a negative value or
                // NaN leaves n = 0 and the values unchanged.
                while (lastValue < 1 && lastValue > 0)
                {
                    lastValue = lastValue * 10;
                    positionOfPoint++;
                }
                positionOfPoint = -positionOfPoint;

                for (int i = 0; i < likelihoodMultiple.Count; i++)
                {
                    likelihoodMultiple[i] = likelihoodMultiple[i] * Math.Pow(10, -positionOfPoint);
                }
            }


            // The heading tells the reader which power of ten to apply to the plotted values, for
            // example "n= -3", along with AIC to two decimals.
            AddPlotDescription(reportBuilder, data, "- Likelihood Plot ( × 10<sup>n</sup>), n= " + Convert.ToString(positionOfPoint) + " - AIC = " + string.Format("{0:0.00}", AIC));

            reportBuilder.InitLikelihootChart(likelihoodMultiple, "Likelihood");

            reportBuilder.ChartToHTML(500, 430);
            if (display.ShowChartDescription)
            {
                reportBuilder.P("class=`chart_description`",
                    "This graph illustrates the changes of likelihood values vs. calculation iteration numbers. " +
                    "This plot indicates that the value of likelihood is " +
                    "converged to an optimum, maximized value as a result of optimization of the POD parameter models. AIC " +
                    "value is other model parameter which is calculated based on the maximum likelihood value and indicates "
                    + "the model quality fits to the imported data. Lower AIC values indicate a better model fit. " +
                    " AIC values for different models and their fit quality are presented in the Recommend Model option.");
            }
            reportBuilder.TableCell_();

            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();

            reportBuilder.TableCell("width='1%'");
            reportBuilder.TableCell_();

            reportBuilder.TableRow_();
            reportBuilder.Table_();
        }
        /// <summary>
        /// Draws four regression charts of source amplitude against flaw size, with each axis
        /// either untransformed or logged, and puts R² in each heading.
        /// </summary>
        public static void GenerateRegressionChart(ReportBuilder reportBuilder, AllProcessorData data)
        {
            var display = data.DisplayOptions;
            var dataOptions = data.DataOptions;
            var batchResults = data.BatchResults;
            string ModelName = data.DisplayOptions.ModelName;
            var dataType = dataOptions.Datatype;
            var result = data.Result;
            var variableParams = data.Result.DParams;
            int numberOfPoints = data.SourceData.Count;
            double[] D = new double[numberOfPoints];
            double[] Y = new double[numberOfPoints];
            double[] D_ln = new double[numberOfPoints];
            double[] Y_ln = new double[numberOfPoints];
            double[] Yhat_ln = new double[numberOfPoints];


            int i = 0;
            // A single pass fills all the arrays at the same index i, so point i means the same
            // source item in every array.
            foreach (var item in data.SourceData)
            {
                D_ln[i] = item.Amplitude;
                D[i] = item.ActualSize;

                Y[i] = item.Amplitude;
                // A flaw size of 0 maps to 0 instead of the negative infinity that Math.Log(0)
                // would give. Y_ln is used as the logged x-axis, labelled "ln(a)".
                Y_ln[i] = item.ActualSize == 0 ? 0 : Math.Log(item.ActualSize);

                Yhat_ln[i] = Math.Log(item.Amplitude);

                // A zero amplitude likewise maps to 0 instead of the negative infinity from the
                // Math.Log call just above. Yhat_ln is the logged amplitude axis, labelled
                // "ln(â)".
                if (item.Amplitude == 0)
                    Yhat_ln[i] = 0;
                else
                    Yhat_ln[i] = Math.Log(item.Amplitude);

                i++;
            };

            reportBuilder.Table();
            // Writes one chart cell: R² of the given pair, a heading "a2 vs. a1 Regression Plot"
            // with an optional Nordtest suffix, and the chart itself. For example, a1 = "a", a2 =
            // "â" and R² = 0.874 give "â vs. a Regression Plot - R<sup>2</sup> = 0.87".
            void cell(double[] _x, double[] _y, string a1, string a2)
            {
                reportBuilder.TableCell("width=`1%`");
                var _r2 = ESstatsmath.R_Squered(_x, _y);
                var title = a2 + " vs. " + a1;
                var nordTestdesc = dataOptions.NordTest ? " - Nordtest (" + Convert.ToString(dataOptions.NumberOfBins) + " Bins)" : "";
                reportBuilder.H2(title + " Regression Plot" + nordTestdesc + " - R<sup>2</sup> = " + _r2.ToString("0.00"));
                reportBuilder.InitRegressionChart(_x, _y, dataOptions.Datatype + ", " + a1, "Response Amplitude, " + a2, 0, 1);
                reportBuilder.ChartToHTML(500, 430);
                reportBuilder.TableCell_();
            }
            // The 2×2 grid has untransformed size in the top row and logged size in the bottom
            // row, with untransformed amplitude in the left column and logged amplitude in the
            // right column. Spacer cells separate the two columns.
            reportBuilder.TableRow();
            cell(D, Y, "a", "â");
            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();
            cell(D, Yhat_ln, "a", "ln(â)");
            reportBuilder.TableRow_();
            reportBuilder.TableRow();
            cell(Y_ln, Y, "ln(a)", "â");
            reportBuilder.TableCell("width=`100%`", "&nbsp;");
            reportBuilder.TableCell_();
            cell(Y_ln, Yhat_ln, "ln(a)", "ln(â)");
            reportBuilder.TableRow_();

            reportBuilder.Table_();
        }
    }
}
