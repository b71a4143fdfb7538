/*
 * Builds confidence-bound calculators for a fitted two-parameter model. GetMethod picks a factory
 * from the chosen method and the ahatvsa flag. Each factory reads the variance terms it needs from
 * DistributionParameters once and returns a closure over (x, z) that yields a ConfidencePoint. A
 * point with ConfidenceInA set carries a half-width h; otherwise it carries a bound value a.
 * ConfidenceMethodNames and ConfidenceMethodTypes expose the offered choices as copies of two
 * parallel arrays.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MathNet.Numerics;
using MathNet.Numerics.LinearAlgebra;
using MathNet.Numerics.LinearAlgebra.Double;
using MathNet.Numerics.Statistics;
using MathNet.Numerics.Distributions;
using MathNet.Numerics.Integration;
using MathNet.Numerics.LinearAlgebra.Solvers;
using MathNet.Numerics.LinearAlgebra.Double.Solvers;
using Integrate = MathNet.Numerics.Integration.GaussLegendreRule;
using STATUS;
namespace STATUS.Processors {
    public static class ConfidenceBounds
    {
        /// <summary>
        /// Each call returns a new list copied from the array, so a caller that changes it leaves
        /// the stored names as they were.
        /// </summary>
        public static List<string> ConfidenceMethodNames
            => _confidenceMethodNames.ToList();
        public static List<ConfidenceMethods> ConfidenceMethodTypes
            => _confidenceMethodTypes.ToList();
        /// <summary>
        /// Only Wald depends on ahatvsa: it gives WaldAhatvsA when true and WaldGLM when false. The
        /// other listed methods map to the same factory either way, and any enum value not listed
        /// throws NotImplementedException.
        /// </summary>
        public static Func<DistributionParameters, Func<double, double, ConfidencePoint>>
            GetMethod(
            ConfidenceMethods method,
            bool ahatvsa)
            => ahatvsa ?
            method switch
            {
                ConfidenceMethods.Wald => WaldAhatvsA,
                ConfidenceMethods.Wilson => Wilson,
                ConfidenceMethods.ChengIles => ChengIles,
                ConfidenceMethods.ClopperPearson => ExactClopperPearson,
                _ => throw new NotImplementedException()
            } : 
            method switch
            {                
                ConfidenceMethods.Wald => WaldGLM,
                ConfidenceMethods.Wilson => Wilson,
                ConfidenceMethods.ChengIles => ChengIles,
                ConfidenceMethods.ClopperPearson => ExactClopperPearson,
                _ => throw new NotImplementedException()
            };

        public static Func<double, double, ConfidencePoint> ChengIles(DistributionParameters dparams)
        {
            // f is built once per parameter set and reused by every call of the returned closure.
            var f = ESstatsmath.ChengIles(dparams);
            return (x, zhat) =>
            {
                // The half-width comes from f evaluated at the configured zScore and the given
                // zhat.
                var h = f(dparams.zScore, zhat);
                return new ConfidencePoint
                {
                    ConfidenceInA = true,
                    h = h
                };
            };
        }

        /// <summary>
        /// Variance of X + aY from the two variances and their covariance: Var X + 2a·Cov + a²·Var
        /// Y. For varx=1, vary=4, covar=0.5 and a=2, this gives 1 + 2 + 16 = 19.
        /// </summary>
        private static double CalcVar_x_plus_ay(double varx, double vary, double covar, double a)
            => varx + 2 * a * covar + a * a * vary;
         
        public static Func<double, double, ConfidencePoint> WaldAhatvsA(DistributionParameters dparams)
        {
            // Vcov is read as a 2×2 matrix. The mu variance is at [0,0], the sigma variance at
            // [1,1] and their covariance at [0,1], and only the upper off-diagonal element is
            // used.
            var varmu = dparams.Vcov[0, 0];
            var varsigma = dparams.Vcov[1, 1];
            var covar = dparams.Vcov[0, 1];
            return
                (x, z) =>
                new ConfidencePoint
                {
                    ConfidenceInA = false,
                    a = x + dparams.zScore * Math.Sqrt(CalcVar_x_plus_ay(varmu, varsigma, covar, z))
                } ;
        }

        public static Func<double, double, ConfidencePoint> WaldGLM(DistributionParameters dparams)
        {
            // HInv supplies the variances of b0 and b1 and their covariance, with the same index
            // layout as Vcov.
            var varb0 = dparams.HInv[0, 0];
            var varb1 = dparams.HInv[1, 1];
            var covarb0b1 = dparams.HInv[0, 1];
            return
                (x, zhat) =>
                {
                    // Variance of b0 + x·b1 at this x, from the same formula the ahatvsa Wald
                    // bound uses.
                    var varsigma = CalcVar_x_plus_ay(varb0, varb1, covarb0b1, x);
                    // Divides the variance by delta². For a variance of 0.08 and delta 2, the
                    // result is 0.02, giving h = zScore·0.1414.
                    varsigma /= (dparams.delta * dparams.delta);
                    return new ConfidencePoint
                    {
                        ConfidenceInA = true,
                        h = dparams.zScore * Math.Sqrt(varsigma)
                    };
                };
        }

        public static Func<double, double, ConfidencePoint> Wilson(DistributionParameters dparams)
        {
            var varb0 = dparams.HInv[0, 0];
            var varb1 = dparams.HInv[1, 1];
            var covarb0b1 = dparams.HInv[0, 1];
            var temp1 = dparams.zScore * dparams.zScore / (4 * dparams.N * dparams.N);
            var z2onN = dparams.zScore * dparams.zScore / (dparams.N);
            return
                (x, zhat) =>
                {
                    throw new NotImplementedException();
                };
        }

        /// <summary>
        /// Beta(a, b) probability density at alpha, written as
        /// Γ(a+b)/(Γ(a)Γ(b))·alpha^(a−1)·(1−alpha)^(b−1). Gamma grows quickly, so large a or b can
        /// exceed the double range.
        /// </summary>
        public static double BB(double a, double b, double alpha)
            => SpecialFunctions.Gamma(a + b) /
                (SpecialFunctions.Gamma(a) * SpecialFunctions.Gamma(b)) * Math.Pow(alpha, a - 1) * Math.Pow(1 - alpha, b - 1);

        public static Func<double, double, ConfidencePoint> ExactClopperPearson(DistributionParameters dparams)
        {
            var varb0 = dparams.HInv[0, 0];
            var varb1 = dparams.HInv[1, 1];
            var covarb0b1 = dparams.HInv[0, 1];
            var temp1 = dparams.zScore * dparams.zScore / (4 * dparams.N * dparams.N);
            var z2onN = dparams.zScore * dparams.zScore / (dparams.N);
            return
                (x, zhat) =>
                {
                    var sig_b0 = varb0;
                    var temp0 = Math.Pow(x, 2);
                    var sig_b1 = varb1;
                    var sig_b0b1 = covarb0b1;
                    var a = 1- 0.5 * dparams.alpha;
                    var b = 2 * zhat;
                    var c = 2 * (dparams.N - zhat + 1);
                    var temp = 1 + (dparams.N - zhat + 1) / (zhat * FisherSnedecor.InvCDF(b, c, a));
                    var temp2 = 1 / temp;

                    var temp3 = Generic.zhatmax - Generic.zhatmin;
                    var si = (zhat - Generic.zhatmin) / temp3 * dparams.N;
                    if ( si > dparams.N)
                    { si = dparams.N; }
                    var siRound = Generic.intervalIndex;

                    var betaprob = BB(21, 30, 1 - dparams.alpha / 2);
                    try
                    {
                        var betaprob2 = Beta.CDF(siRound + 1, 100 - siRound, 1 - dparams.alpha / 2);
                        var betaprob3 = Beta.CDF(siRound , 100 - siRound+1, 1 - dparams.alpha / 2);
                    }
                    catch
                    { }
                    throw new NotImplementedException();
                };
        }
        /// <summary>
        /// Entries pair by position with _confidenceMethodTypes, so both arrays must keep the same
        /// order and length.
        /// </summary>
        static string[] _confidenceMethodNames = new[]
        {
            "Cheng & Iles", "Wald"
        };

        /// <summary>
        /// Holds the two methods offered, in the same order as their display names.
        /// </summary>
        static ConfidenceMethods[] _confidenceMethodTypes = new[]
        {
            ConfidenceMethods.ChengIles, ConfidenceMethods.Wald
        };
    }
}
