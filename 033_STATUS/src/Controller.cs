using System;
using STATUS.Processors;

namespace STATUS
{
    /// <summary>Runs the chosen processor on the loaded data and hands its report to the main window:
    /// a hosted ProcessorUI (CurrentProcessor), or else the POD analysis of Generic with ProcessorData.</summary>
    public static class Controller
    {
        public static ProcessorUI CurrentProcessor;
        public static AllProcessorData ProcessorData;
        public static ReportBuilder Report;
        public static event Action<ReportBuilder> ReportReady;

        public static void RefreshCurrentProcessor(bool initialize, ProcessorDataList data)
        {
            data = data ?? Model.SourceData;
            if (data == null || (CurrentProcessor == null && ProcessorData == null))
                return;
            var report = new ReportBuilder();
            report.HTMLStart("STATUS - " + Model.FileName, Properties.Resources.Stylesheet);
            try
            {
                if (CurrentProcessor != null)
                {
                    if (initialize)
                        CurrentProcessor.InitProcessorParameters(data);
                    CurrentProcessor.Report = report;
                    CurrentProcessor.ExecuteCalculation();
                }
                else
                {
                    ProcessorData.SourceData = data;
                    ProcessorData.Calculations.UpdateProcessorData(ProcessorData);
                    Grid.Controls.Model.Gama = ProcessorData.DataOptions.Gama;
                    new Generic().ExecuteCalculation(ProcessorData);
                    ReportGenerator.GenerateReport(report, ProcessorData);
                }
            }
            catch (Exception ex)
            {
                report.H2("The calculation failed");
                report.P("class=`error`", "{0}", ex.Message);
            }
            report.HTMLEnd();
            Report = report;
            ReportReady?.Invoke(report);
        }
    }
}
