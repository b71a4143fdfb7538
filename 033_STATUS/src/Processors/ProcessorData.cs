using System;
using System.Collections.Generic;
using System.Windows.Forms;
using MathNet.Numerics.LinearAlgebra;

namespace STATUS.Processors
{
    /// <summary>Everything one run of a processor reads and writes.</summary>
    public class AllProcessorData
    {
        public ProcessorDisplayOptions DisplayOptions = new ProcessorDisplayOptions();
        public ProcessorDataOptions DataOptions = new ProcessorDataOptions();
        public ProcessorDataList SourceData;
        public ProcessorCalculations Calculations;
        public ProcessorResults Result;
        public ProcessorBatchResults BatchResults;
    }

    public class ProcessorDisplayOptions
    {
        public string ModelName = "";
        public bool BinaryModel;
        public bool ShowThresholdChart;
        public bool ShowRegressionChart;
        public bool ShowStatisticalChart;
        public bool ShowChartDescription = true;
    }

    public class ProcessorDataOptions
    {
        /// <summary>Confidence in percent.</summary>
        public double Gama = 95;
        /// <summary>Signal threshold and saturation in amplitude units, as the user gives them.</summary>
        public double Threshold;
        public double Saturation;
        public bool UseThresholdForHitMiss;
        public int ThetaDim = 2;
        public int MaxIterations = 100;
        public double IterationThreshold = 1e-8;
        public bool lna;
        public bool lnahat;
        public bool lnahat_enabled;
        public bool NordTest;
        public int NumberOfBins;
        public string Datatype = "Depth";

        /// <summary>Threshold and saturation in the units of the analysed response (ln(â) when lnahat).</summary>
        public double DataThreshold => lnahat ? Math.Log(Threshold) : Threshold;
        public double DataSaturation => lnahat ? Math.Log(Saturation) : Saturation;

        public ProcessorDataOptions Clone() => (ProcessorDataOptions)MemberwiseClone();
    }

    /// <summary>One inspected flaw: its size and response, and both as the model reads them (X, Y).</summary>
    public class ProcessorDataItem
    {
        public double ActualSize;
        public double Amplitude;
        public double X;
        public double Y;
    }

    public class ProcessorDataList : List<ProcessorDataItem>
    {
    }

    /// <summary>The data of one fit as the model saw it.</summary>
    public class ProcessorDataValues
    {
        public int N;
        public double[] Amplitudes;
        public double[] X;
        public double[] Y;
        public double[] YCensored;
        public double[] Depths;
    }

    /// <summary>One Newton step of the likelihood fit: the parameters, the score and the information
    /// (upper triangle) summed over the data at the parameters of the step before.</summary>
    public class ProcessorIteration
    {
        public int Dim;
        public Vector<double> Theta;
        public Vector<double> DeltaTheta;
        public Vector<double> Gradient;
        public Matrix<double> H_Upper;
        public double Likelihood = 1;
        public bool IsFinalIteration;

        public ProcessorIteration(int dim)
        {
            Dim = dim;
            Theta = Vector<double>.Build.Dense(dim);
            DeltaTheta = Vector<double>.Build.Dense(dim);
            Gradient = Vector<double>.Build.Dense(dim);
            H_Upper = Matrix<double>.Build.Dense(dim, dim);
        }
    }

    /// <summary>Model parameters: b0, b1, δ (the response spread of â vs a), POD mean μ and spread σ in
    /// size units, their covariance Vcov, and the information H with its inverse.</summary>
    public class DistributionParameters
    {
        public double b0, b1, delta, mu, sigma;
        public double alpha, zScore;
        public int N;
        public Matrix<double> H, HInv, Vcov;
    }

    public class ConfidencePoint
    {
        public bool ConfidenceInA;
        public double a;
        public double h;
        public double POD;
    }

    public enum ConfidenceMethods
    {
        Wald,
        Wilson,
        ChengIles,
        ClopperPearson
    }

    public class ConfidenceThreshold
    {
        public double ConfidenceLevel;
        public double Threshold;
    }

    public class ROCdata
    {
        public double Threshold, a50, a90, amodel;
        public List<double> PODs;

        public ROCdata(double threshold)
        {
            Threshold = threshold;
        }
    }

    public class ProcessorResults
    {
        public ProcessorDataValues ModelData;
        public List<ProcessorIteration> Iterations = new List<ProcessorIteration>();
        public DistributionParameters DParams;
        public double BIC, AIC;
        public double[] _PODCL_intervals;
        public List<double> _POD = new List<double>();
        public List<ConfidencePoint> _CL = new List<ConfidencePoint>();
        /// <summary>Size at a POD; size at a POD on the confidence bound (POD, confidence).</summary>
        public Func<double, double> PODCalc;
        public Func<double, double, double> CLCalc;

        /// <summary>The size where a curve sorted by size first reaches the POD, interpolated between its
        /// points; NaN when it starts above it or never reaches it.</summary>
        public double Calc_a(List<ConfidencePoint> curve, double pod)
        {
            for (int i = 1; i < curve.Count; i++)
            {
                if (curve[i - 1].POD < pod && curve[i].POD >= pod)
                {
                    var p0 = curve[i - 1];
                    var p1 = curve[i];
                    return p0.a + (pod - p0.POD) / (p1.POD - p0.POD) * (p1.a - p0.a);
                }
            }
            return double.NaN;
        }
    }

    public class ProcessorBatchResults
    {
        public ProcessorResults InitialResults, FinalResults;
        public Dictionary<double, double> PODThresholds = new Dictionary<double, double>();
        public Dictionary<double, double> CLThresholds = new Dictionary<double, double>();
        public double[] Thresholds;
        public List<ROCdata> _ROCPoints = new List<ROCdata>();
        public List<ProcessorResults> Results = new List<ProcessorResults>();
    }

    /// <summary>The options panel of a processor, hosted in the main window; its report goes to Report.</summary>
    public class ProcessorUI : UserControl
    {
        public ReportBuilder Report;

        public virtual void InitProcessorParameters(ProcessorDataList Data)
        {
        }

        public virtual void ExecuteCalculation()
        {
        }
    }

    public static class DisplayFormats
    {
        public const string DefaultFormat2 = "0.00";
        public const string DefaultFormat3 = "0.000";
    }
}
