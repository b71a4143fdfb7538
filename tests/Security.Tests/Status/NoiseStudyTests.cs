using System;
using System.IO;
using System.Linq;
using System.Reflection;
using MathNet.Numerics.Distributions;
using STATUS;
using STATUS.Processors;
using SYTAREX.UI.Graphite;
using Xunit;

namespace Security.Tests.Status
{
    public class NoiseStudyTests
    {
        [Fact]
        public void NoiseStudyFitsTheNoiseAndFollowsItsThresholdSlider()
        {
            var noise = new[] { 8.0, 9, 10, 10, 11, 12, 12, 13, 14, 16 };
            var file = Path.Combine(TestEnv.NewTempDir(), "noise.csv");
            File.WriteAllLines(file, new[] { "ActualSize,Amplitude,Noise" }.Concat(noise.Select(n => "1,1," + n)));
            Model.Load(file);
            var study = new UINoiseStudy();
            Controller.CurrentProcessor = study;
            Controller.RefreshCurrentProcessor(true, null);

            // Normal fit: mean 11.5, sample deviation; a90 = μ + z90·σ; the slider starts at 75% of the largest noise.
            double mean = noise.Average(), sd = Math.Sqrt(noise.Sum(n => (n - mean) * (n - mean)) / (noise.Length - 1));
            var html = Controller.Report.GetHTML();
            Assert.Contains(">" + (mean + Normal.InvCDF(0, 1, 0.9) * sd).ToString("0.00") + "<", html);
            Assert.Contains("For 75% Maximum Noise (12.00)", html);

            // The user sets the slider to 14: the report is rebuilt with the false calls above 14.
            var slider = (SpinSlider)typeof(UINoiseStudy).GetField("valNoiseThreshold", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(study);
            slider.Value = 14;
            typeof(UINoiseStudy).GetMethod("OptionsChanged", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(study, new object[] { slider, EventArgs.Empty });
            var pofc = 100 * (1 - Normal.CDF(mean, sd, 14));
            Assert.Contains("For 87.5% Maximum Noise (14.00) is " + pofc.ToString("0.00") + "%", Controller.Report.GetHTML());
        }
    }
}
