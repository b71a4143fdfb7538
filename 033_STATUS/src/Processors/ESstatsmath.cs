using System;
using MathNet.Numerics;
using MathNet.Numerics.Distributions;
using MathNet.Numerics.LinearRegression;
using MathNet.Numerics.Statistics;

namespace STATUS.Processors
{
    public static class ESstatsmath
    {
        /// <summary>count evenly spaced values from start to end, both included; a range narrower than
        /// minimumSpan is widened upwards to it.</summary>
        public static double[] Intervalarray(double start, double end, int count, double minimumSpan)
        {
            var span = Math.Max(end - start, minimumSpan);
            return Generate.LinearSpaced(count, start, start + span);
        }

        /// <summary>Least-squares line y = intercept + slope x (needs two points or more).</summary>
        public static double LregressionIntercept(double[] x, double[] y) => SimpleRegression.Fit(x, y).A;

        public static double LregressionSlope(double[] x, double[] y) => SimpleRegression.Fit(x, y).B;

        public static double StdDevSample(double[] values) => values.StandardDeviation();

        /// <summary>R² of the least-squares line of y on x, the squared correlation.</summary>
        public static double R_Squered(double[] x, double[] y) => GoodnessOfFit.RSquared(x, y);

        /// <summary>Cheng and Iles band: the half-width h in z-hat units of the band
        /// ẑ ± sqrt(κ Var(ẑ)), with Var(ẑ) from the covariance of μ and σ and κ the χ²(2) quantile at the
        /// two-sided level of the one-sided zScore.</summary>
        public static Func<double, double, double> ChengIles(DistributionParameters dparams)
        {
            var varmu = dparams.Vcov[0, 0];
            var varsigma = dparams.Vcov[1, 1];
            var covar = dparams.Vcov[0, 1];
            return (zScore, zhat) =>
            {
                var kappa = ChiSquared.InvCDF(2, 2 * Normal.CDF(0, 1, zScore) - 1);
                var varzhat = (varmu + 2 * zhat * covar + zhat * zhat * varsigma) / (dparams.sigma * dparams.sigma);
                return Math.Sqrt(kappa * varzhat);
            };
        }
    }
}
