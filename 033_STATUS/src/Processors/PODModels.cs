using System;
using MathNet.Numerics;
using MathNet.Numerics.Distributions;
using MathNet.Numerics.LinearAlgebra;

namespace STATUS.Processors
{
    /// <summary>
    /// The likelihood models behind Generic.CalcCCC. Hit/miss: POD = F(b0 + b1·x) with F the logistic or
    /// normal distribution (θ = b0, b1). Signal response: y = b0 + b1·x + ε, ε ~ N(0, δ²), responses at or
    /// below the threshold and at or above saturation censored (θ = b0, b1, δ); a flaw is found when its
    /// response passes the threshold. x is a or ln(a), y is â or ln(â). Both are fitted by Newton steps on
    /// the information matrix, so z-hat = (x − μ)/σ maps size to POD.
    /// </summary>
    public static class PODModels
    {
        public static ProcessorCalculations HitMiss(bool logit, ConfidenceMethods method)
        {
            Func<double, double> F = z => logit ? 1 / (1 + Math.Exp(-z)) : Normal.CDF(0, 1, z);
            var calcs = Common(method, false, F, p => logit ? Math.Log(p / (1 - p)) : Normal.InvCDF(0, 1, p));
            calcs.Likelihood = (options, theta, x, y, yCensored) =>
            {
                var p = F(theta[0] + theta[1] * x);
                return y > 0 ? p : 1 - p;
            };
            // Logit: Newton on the observed information; probit: Fisher scoring on the expected one.
            calcs.UpdateIteration = (options, previous, next, x, y, yCensored) =>
            {
                var eta = previous.Theta[0] + previous.Theta[1] * x;
                var p = F(eta);
                var weight = logit ? 1 : Normal.PDF(0, 1, eta) / (p * (1 - p));
                var v = Vector<double>.Build.DenseOfArray(new[] { 1, x });
                next.Gradient += (y - p) * weight * v;
                var info = logit ? p * (1 - p) : weight * Normal.PDF(0, 1, eta);
                AddUpper(next.H_Upper, info, v, v);
                next.Likelihood *= calcs.Likelihood(options, previous.Theta, x, y, yCensored);
            };
            calcs.CalcDistributionParams = (options, iteration) =>
            {
                var b0 = iteration.Theta[0];
                var b1 = iteration.Theta[1];
                return new DistributionParameters { b0 = b0, b1 = b1, delta = 1, mu = -b0 / b1, sigma = 1 / b1 };
            };
            return calcs;
        }

        public static ProcessorCalculations AhatVsA(ConfidenceMethods method)
        {
            var calcs = Common(method, true, z => Normal.CDF(0, 1, z), p => Normal.InvCDF(0, 1, p));
            // -1: censored at the threshold, +1: at saturation, 0: measured.
            Func<ProcessorDataOptions, double, int> censoring = (options, yCensored) =>
                yCensored <= options.DataThreshold ? -1 : yCensored >= options.DataSaturation ? 1 : 0;
            calcs.Likelihood = (options, theta, x, y, yCensored) =>
            {
                var r = (yCensored - theta[0] - theta[1] * x) / theta[2];
                switch (censoring(options, yCensored))
                {
                    case -1: return Normal.CDF(0, 1, r);
                    case 1: return 1 - Normal.CDF(0, 1, r);
                    default: return Normal.PDF(0, 1, r) / theta[2];
                }
            };
            // v = ∂r/∂θ and M·(1/δ²) = ∂²r/∂θ² for the standardised residual r. Measured points use the
            // expected information while iterating and the observed one in the final iteration, censored
            // points the observed one (its curvature term only in the final iteration).
            calcs.UpdateIteration = (options, previous, next, x, y, yCensored) =>
            {
                var tau = previous.Theta[2];
                var r = (yCensored - previous.Theta[0] - previous.Theta[1] * x) / tau;
                var v = Vector<double>.Build.DenseOfArray(new[] { -1 / tau, -x / tau, -r / tau });
                var M = Matrix<double>.Build.DenseOfArray(new double[,] { { 0, 0, 1 }, { 0, 0, x }, { 1, x, 2 * r } }) / (tau * tau);
                var side = censoring(options, yCensored);
                if (side == 0)
                {
                    next.Gradient += Vector<double>.Build.DenseOfArray(new[] { r, r * x, r * r - 1 }) / tau;
                    if (next.IsFinalIteration)
                    {
                        AddUpper(next.H_Upper, 1, v, v);
                        AddUpper(next.H_Upper, r, M);
                        next.H_Upper[2, 2] -= 1 / (tau * tau);
                    }
                    else
                    {
                        var u = Vector<double>.Build.DenseOfArray(new[] { 1, x, 0 });
                        AddUpper(next.H_Upper, 1 / (tau * tau), u, u);
                        next.H_Upper[2, 2] += 2 / (tau * tau);
                    }
                }
                else
                {
                    // ln L = ln Φ(q) with q = -side·r; λ = φ(q)/Φ(q).
                    var q = -side * r;
                    var lambda = Normal.PDF(0, 1, q) / Normal.CDF(0, 1, q);
                    next.Gradient += -side * lambda * v;
                    AddUpper(next.H_Upper, lambda * (q + lambda), v, v);
                    if (next.IsFinalIteration)
                        AddUpper(next.H_Upper, side * lambda, M);
                }
                next.Likelihood *= calcs.Likelihood(options, previous.Theta, x, y, yCensored);
            };
            calcs.CalcDistributionParams = (options, iteration) =>
            {
                var b0 = iteration.Theta[0];
                var b1 = iteration.Theta[1];
                var delta = iteration.Theta[2];
                return new DistributionParameters
                {
                    b0 = b0, b1 = b1, delta = delta,
                    mu = (options.DataThreshold - b0) / b1,
                    sigma = delta / b1
                };
            };
            return calcs;
        }

        static ProcessorCalculations Common(ConfidenceMethods method, bool ahatvsa, Func<double, double> zhatToPod, Func<double, double> podToZhat)
        {
            return new ProcessorCalculations
            {
                UpdateProcessorData = all =>
                {
                    foreach (var item in all.SourceData)
                    {
                        item.X = all.DataOptions.lna ? Math.Log(item.ActualSize) : item.ActualSize;
                        item.Y = all.DataOptions.lnahat ? Math.Log(item.Amplitude) : item.Amplitude;
                    }
                },
                // The Newton step solves the full information matrix mirrored from its upper triangle.
                IterationFinished = (previous, next) =>
                {
                    var h = next.H_Upper + next.H_Upper.StrictlyUpperTriangle().Transpose();
                    next.DeltaTheta = h.Solve(next.Gradient);
                },
                Calc_aToZhat = p => a => (a - p.mu) / p.sigma,
                Calc_ZhatToa = p => zhat => p.mu + p.sigma * zhat,
                Calc_ZhatToPod = p => zhatToPod,
                Calc_PodToZhat = p => podToZhat,
                BuildConfidence = ConfidenceBounds.GetMethod(method, ahatvsa)
            };
        }

        /// <summary>Adds weight·u·vᵀ, or weight·m, to the upper triangle of h.</summary>
        static void AddUpper(Matrix<double> h, double weight, Vector<double> u, Vector<double> v)
            => AddUpper(h, weight, u.OuterProduct(v));

        static void AddUpper(Matrix<double> h, double weight, Matrix<double> m)
        {
            for (int i = 0; i < h.RowCount; i++)
                for (int j = i; j < h.ColumnCount; j++)
                    h[i, j] += weight * m[i, j];
        }
    }
}
