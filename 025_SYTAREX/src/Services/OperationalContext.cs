namespace SYTAREX.Services
{
    /// <summary>
    /// What the application was doing last, added to error reports.
    /// </summary>
    public static class OperationalContext
    {
        public static string OpInfo { get; set; }
    }
}
