// Stand-in for SelectPdf's GlobalProperties: the component licence key the callers set is stored;
// nothing is checked against it.
namespace SelectPdf
{
    public class GlobalProperties
    {
        public static string LicenseKey { get; set; }
    }
}
