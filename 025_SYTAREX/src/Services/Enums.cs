namespace SYTAREX.Services
{
    /// <summary>
    /// Levels of MessageBroker.DiagLog: a message goes out when its level is at or below GlobalUnits.DiagLogLevel.
    /// </summary>
    public enum DiagLogLevel { None, Error, Warning, Information, Debugging }

    public enum ErrorLevels { None, Warning, Error }

    public enum DebugLevel { None, Error, Warning, Information, Debugging }

    public enum UnitsSystems { None, Inherited, Metric, SI, English, Imperial }
}
