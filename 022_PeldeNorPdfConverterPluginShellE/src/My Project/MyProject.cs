namespace PeldeNor.PdfConverterPlugin.My
{
    /// <summary>
    /// The VB My objects the plug-in uses: My.Computer.
    /// </summary>
    internal static class MyProject
    {
        internal static Microsoft.VisualBasic.Devices.Computer Computer { get; } = new Microsoft.VisualBasic.Devices.Computer();
    }
}
