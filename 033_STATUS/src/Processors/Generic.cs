/*
 * Fits a model of detection probability against size and produces the curves and sizes derived
 * from it. ExecuteCalculation calls CalcCCC once on the caller's options and reads a fixed set of
 * POD and confidence sizes from the returned delegates. When the threshold chart is on, it also
 * runs CalcCCC again for each threshold in a sweep. CalcCCC builds the model arrays from the
 * source data and takes starting estimates from a linear regression. It then iterates through the
 * delegates in ProcessorCalculations until the parameter step is small, and turns the fitted
 * parameters into a covariance, a POD curve, confidence points and lookup functions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MathNet.Numerics.Distributions;
using System.Windows.Forms.DataVisualization.Charting;
using MathNet.Numerics.Optimization;
using MathNet.Numerics.LinearAlgebra;
using MathNet.Numerics.LinearAlgebra.Double;
using MathNet.Numerics.LinearAlgebra.Solvers;
using System.Data;


namespace STATUS.Processors
{    
    public class Generic
    {
        /// <summary>
        /// Static, so every instance shares them, and each CalcCCC run overwrites them; after
        /// ExecuteCalculation they hold the values from its last CalcCCC call.
        /// </summary>
        public static double zhatmin;
        public static double zhatmax;
        /// <summary>
        /// Set to the position in the size grid just before that grid point's confidence point is
        /// built.
        /// </summary>
        public static int intervalIndex;

        public Generic()
        {
        }

        public void ExecuteCalculation(AllProcessorData all)
        {
            ProcessorBatchResults batchResults = new ProcessorBatchResults();

            all.BatchResults = batchResults;

            var r = batchResults.InitialResults = this.CalcCCC(all.DisplayOptions, all.DataOptions, all.SourceData, all.Calculations);

            // Sizes at which 50%, 80% and 90% of flaws are detected, from the initial fit.
            var thresholdPODItems = new double[] { 0.5, 0.8, 0.9 };
            foreach (var pod in thresholdPODItems)
            {
                batchResults.PODThresholds[pod] = r.PODCalc(pod);
            }

            var thresholdCLItems = new double[] { 0.8, 0.9 };
            foreach (var conf in thresholdCLItems)
            {
                // Confidence-bound sizes use the same Gama from the data options for every level.
                batchResults.CLThresholds[conf] = r.CLCalc(conf, all.DataOptions.Gama);
            }

            if (all.DisplayOptions.ShowThresholdChart)
            {
                var sat = all.DataOptions.Saturation;
                // The threshold sweep spans 10% to 80% of saturation, for example 10 to 80 when
                // Saturation is 100.
                batchResults.Thresholds = ESstatsmath.Intervalarray(.1 * sat, .8 * sat, 14, 0.1);
                var vals = batchResults.Thresholds;
                batchResults._ROCPoints = new List<ROCdata>();
                for (int i = 0; i != vals.Length; ++i)
                {
                    var val = vals[i];
                    // Each sweep step refits on a clone with only Threshold changed, so the
                    // caller's options are left untouched for the final run below.
                    var ncDataOptions = all.DataOptions.Clone();
                    ncDataOptions.Threshold = val;

                    var thresholdResults = this.CalcCCC(all.DisplayOptions, ncDataOptions, all.SourceData, all.Calculations);

                    var roc = new ROCdata(val);
                    roc.a50 = thresholdResults.PODCalc(0.5);
                    roc.a90 = thresholdResults.PODCalc(0.9);
                    roc.amodel = thresholdResults.CLCalc(0.9, all.DataOptions.Gama);
                    roc.PODs = thresholdResults._POD.ToList();

                    batchResults._ROCPoints.Add(roc);
                    batchResults.Results.Add(thresholdResults);
                }
                batchResults.FinalResults = this.CalcCCC(all.DisplayOptions, all.DataOptions, all.SourceData, all.Calculations);
            }
            else
            {
                batchResults.FinalResults = batchResults.InitialResults;
            }

            all.Result = batchResults.FinalResults;
        }

        /// <summary>
        /// Mirrors the upper triangle into the lower so the matrix is symmetric before it is
        /// inverted. It needs at least a 2x2 matrix, and only entries in the first three rows and
        /// columns are mirrored.
        /// </summary>
        void CopyUpperToLower<T>(Matrix<T> m)
                    where T : struct, IEquatable<T>, IFormattable
        {
            m[1, 0] = m[0, 1];
            if (m.RowCount > 2)
            {
                m[2, 0] = m[0, 2];
                m[2, 1] = m[1, 2];
            }
        }

        /// <summary>
        /// The returned PODCalc and CLCalc delegates capture this call's options and converters, so
        /// they stay valid after the method returns.
        /// </summary>
        public ProcessorResults CalcCCC(ProcessorDisplayOptions displayOptions, ProcessorDataOptions dataOptions, ProcessorDataList sourceData, ProcessorCalculations calcs)
        {
            ProcessorResults results = new ProcessorResults();
            ProcessorDataValues Model = results.ModelData = new ProcessorDataValues();

            var N = sourceData.Count;

            Model.N = N;

            Model.Amplitudes = new double[N];
            Model.X = new double[N];
            Model.Y = new double[N];
            Model.YCensored = new double[N];
            Model.Depths = new double[N];

            for (int i = 0; i < sourceData.Count; i++)
            {
                var sourceItem = sourceData[i];
                Model.Amplitudes[i] = sourceItem.Amplitude;
                Model.X[i] = sourceItem.X;
                Model.Depths[i] = sourceItem.ActualSize;
                // In hit/miss mode Y becomes 1 only when the amplitude is strictly above
                // DataThreshold, and YCensored keeps its default of 0.
                if (dataOptions.UseThresholdForHitMiss)
                    Model.Y[i] = sourceItem.Amplitude > dataOptions.DataThreshold ? 1 : 0;
                else
                {
                    Model.Y[i] = sourceItem.Y;
                    // Y is clamped into the censoring window. With threshold 10 and saturation
                    // 100, Y=5 gives 10, Y=50 gives 50 and Y=120 gives 100.
                    if (sourceItem.Y <= dataOptions.DataThreshold)
                    {
                        Model.YCensored[i] = dataOptions.DataThreshold;
                    }
                    else if (sourceItem.Y < dataOptions.DataSaturation)
                    {
                        Model.YCensored[i] = sourceItem.Y;
                    }
                    else
                    {
                        Model.YCensored[i] = dataOptions.DataSaturation;
                    }
                }
            }

            ProcessorIteration startIteration = new ProcessorIteration(dataOptions.ThetaDim);

            // Starting guesses are the intercept and slope of Y regressed on X, plus the sample
            // spread of Y as a third parameter when the model has three.
            startIteration.Theta[0] = ESstatsmath.LregressionIntercept(Model.X, Model.Y);
            startIteration.Theta[1] = ESstatsmath.LregressionSlope(Model.X, Model.Y);
            if (startIteration.Dim > 2)
            {
                startIteration.Theta[2] = ESstatsmath.StdDevSample(Model.Y);
            }
            results.Iterations.Add(startIteration);

            for (int i = 0; i < N; i++)
            {
                // Per-point likelihoods are multiplied together, so the start value is the product
                // over all N points.
                startIteration.Likelihood *= calcs.Likelihood(dataOptions, startIteration.Theta, Model.X[i], Model.Y[i], Model.YCensored[i]);
            }

            ProcessorIteration priorIteration;
            ProcessorIteration latestIteration = startIteration;
            bool last = false;
            ProcessorIteration baseIteration = startIteration;

            // The "|| last" lets one more pass run after convergence even when kk has reached
            // MaxIterations. If convergence never happens, the loop stops at MaxIterations without
            // a pass flagged IsFinalIteration.
            for (int kk = 0; kk < dataOptions.MaxIterations || last; kk++)
            {
                priorIteration = baseIteration;

                latestIteration = new ProcessorIteration(priorIteration.Dim);
                latestIteration.IsFinalIteration = last;

                // PrepareIteration is optional. UpdateIteration then sees every data point against
                // the same prior iteration.
                if (calcs.PrepareIteration != null)
                    calcs.PrepareIteration(dataOptions, priorIteration, latestIteration);

                for (int i = 0; i < N; i++)
                {
                    calcs.UpdateIteration(dataOptions, priorIteration, latestIteration, Model.X[i], Model.Y[i], Model.YCensored[i]);
                }

                calcs.IterationFinished(priorIteration, latestIteration);
                //store prior iterations

                latestIteration.Theta = priorIteration.Theta + latestIteration.DeltaTheta;
                // Theta moves by whatever DeltaTheta the callbacks left in latestIteration.
                results.Iterations.Add(latestIteration);

                if (last)
                    break;

                // Convergence means every component of the step is smaller than IterationThreshold
                // in absolute value.
                if (latestIteration.DeltaTheta.AbsoluteMaximum() < dataOptions.IterationThreshold)
                {
                    last = true;
                }

                baseIteration = latestIteration;
            }


            // BIC is -2 ln L + k ln N, and AIC is -2 ln L + 2k. A NaN likelihood gives the markers
            // -1 and 0 instead.
            results.BIC = double.IsNaN(latestIteration.Likelihood) ? -1 : (-2 * Math.Log(latestIteration.Likelihood) + dataOptions.ThetaDim * Math.Log((double)N));
            results.AIC = double.IsNaN(latestIteration.Likelihood) ? 0 : (-2 * Math.Log(latestIteration.Likelihood) + dataOptions.ThetaDim * 2);

            var DParams = results.DParams = calcs.CalcDistributionParams(dataOptions, latestIteration);

            // This reduces to Gama/100. For example, Gama 90 gives p = 0.9, alpha = 0.1 and a
            // zScore of about 1.2816.
            double p = 1.0f - ((1.0f - (Grid.Controls.Model.Gama) / 100.0));

            DParams.alpha = 1 - (Grid.Controls.Model.Gama / 100.0f);
            DParams.zScore = Normal.InvCDF(0, 1, p);
            DParams.N = N;
            // Cloned so the mirroring and inversion do not change the iteration's stored matrix.
            DParams.H = latestIteration.H_Upper.Clone();
            this.CopyUpperToLower(DParams.H);

            DParams.HInv = DParams.H.Inverse();

            Matrix<double> cDelxh;
            // The Jacobian has two rows, so Vcov is always 2x2, scaled by 1/b1². Any parameter
            // count other than 2 or 3 throws.
            switch (DParams.HInv.RowCount)
            {
                case 2:
                    cDelxh = Matrix<double>.Build.DenseOfArray(new double[,] { { 1, DParams.mu }, { 0, DParams.sigma } });
                    break;
                case 3:
                    cDelxh = Matrix<double>.Build.DenseOfArray(new double[,] { { 1, DParams.mu, 0 }, { 0, DParams.sigma, -1 } });
                    break;
                default:
                    throw new NotSupportedException();
            }
            DParams.Vcov =  (1.0 / (DParams.b1 * DParams.b1)) * cDelxh * DParams.HInv * cDelxh.Transpose();

            // The size grid runs from the smallest to the largest actual size in the data.
            var intervals = results._PODCL_intervals = ESstatsmath.Intervalarray(Model.Depths.Min(), Model.Depths.Max(), 1000, 0.1);


            // Each converter is built once from the fitted parameters and then reused for the
            // grid, the confidence points and the returned delegates.
            Func<double, double> Calc_aToZhat = calcs.Calc_aToZhat(DParams);
            var Calc_ZhatToa = calcs.Calc_ZhatToa(DParams);
            var Calc_ZhatToPod = calcs.Calc_ZhatToPod(DParams);
            var Calc_PodToZhat = calcs.Calc_PodToZhat(DParams);
            var calc_CL = calcs.BuildConfidence(DParams);

            // The upper bound is taken at the last point of the size grid.
            zhatmin = Calc_aToZhat(intervals[0]);
            zhatmax = Calc_aToZhat(intervals[intervals.Length - 1]);

            // When ConfidenceInA is set, the POD is shifted by h and the point keeps the size
            // passed in. Otherwise the bound point's own size is used with the nominal POD. Sizes
            // go back to linear units when lna is set, and only sizes strictly between 0 and the
            // largest grid size are kept.
            var addConfidencePoint = new Action<double, double>((a, zhat) =>
            {
                var xp = calc_CL(a, zhat);
                if (xp.ConfidenceInA == false)
                {
                    xp.POD = Calc_ZhatToPod(zhat);
                }
                else
                {
                    xp.POD = Calc_ZhatToPod(zhat - xp.h);
                    xp.a = a;
                }

                if(dataOptions.lna)
                {
                    xp.a = Math.Exp(xp.a);
                }

                if (xp.a > 0 && xp.a < results._PODCL_intervals.Max())
                {
                    results._CL.Add(xp);
                }
            });
            for (int i = 0; i < results._PODCL_intervals.Length; i++)
            {
                intervalIndex = i;
                var a = results._PODCL_intervals[i];
                // With lna, the model works in log size, so the grid size is logged before
                // conversion.
                if(dataOptions.lna) a = Math.Log(a);
                var zhat = Calc_aToZhat(a);
                var pod = Calc_ZhatToPod(zhat);
                results._POD.Add(pod);
                addConfidencePoint(a, zhat);
            }

            //Accurate Confidence Curve
            var zhatGrid = ESstatsmath.Intervalarray(-8, 8, 1000, 0.1);
            foreach(var zhat in zhatGrid)
            {
                var a = Calc_ZhatToa(zhat);
                addConfidencePoint(a, zhat);
            }

            // One extra point lands exactly at the zScore quantile.
            addConfidencePoint(Calc_ZhatToa(DParams.zScore), DParams.zScore);

            // The POD level is mapped to zhat and then to size, returned in linear units.
            // PODCalc(0.9) gives the size detected 90% of the time.
            results.PODCalc = (pod) =>
            {
                var zhat = Calc_PodToZhat(pod);
                var a = Calc_ZhatToa(zhat);

                if(dataOptions.lna)
                {
                    return Math.Exp(a);
                }
                else
                {
                    return a;
                }
            };

            // Bounds of the ConfidenceInA kind are read from the collected _CL points through
            // Calc_a. The others take the size straight from the bound at that POD.
            results.CLCalc = (pod, cl) =>
            {
                var zhat = Calc_PodToZhat(pod);
                var a = Calc_ZhatToa(zhat);
                var small_cl = calc_CL(a, zhat);
                if(small_cl.ConfidenceInA)
                {
                    return results.Calc_a(results._CL, pod);
                }
                else
                {
                    var a2 = small_cl.a;
                    if(dataOptions.lna)
                    {
                        return Math.Exp(a2);
                    }
                    else
                    {
                        return a2;
                    }
                }
            };
            // The lambdas read results._CL when they run, so they see this sorted list.
            results._CL = results._CL.OrderBy(cl => cl.a).ToList();

            return results;
        }
    }
    /// <summary>
    /// Delegates that plug model-specific math into CalcCCC. The converter entries are factories
    /// that take the fitted parameters and return one-argument functions.
    /// </summary>
    public class ProcessorCalculations
    {
        public Action<AllProcessorData> UpdateProcessorData;
        public Func<ProcessorDataOptions, Vector<double>, double, double, double, double> Likelihood;
        public Action<ProcessorDataOptions, ProcessorIteration, ProcessorIteration> PrepareIteration;
        public Action<ProcessorDataOptions, ProcessorIteration, ProcessorIteration, double, double, double> UpdateIteration;
        public Action<ProcessorIteration, ProcessorIteration> IterationFinished;
        public Func<IEnumerable<ProcessorIteration>, double> MaxLogLikelihood;
        public Func<ProcessorDataOptions, ProcessorIteration, DistributionParameters> CalcDistributionParams;
        public Func<DistributionParameters, Func<double, double>> Calc_PodToZhat;
        public Func<DistributionParameters, Func<double, double>> Calc_ZhatToa;
        public Func<DistributionParameters, Func<double, double>> Calc_aToZhat;
        public Func<DistributionParameters, Func<double, double>> Calc_ZhatToPod;
        public Func<DistributionParameters, Func<double, double, ConfidencePoint>> BuildConfidence;
    }
}
