// Stand-in for GemBox.Presentation: headless LibreOffice prints the presentation to PDF.
using System.IO;
using GemBox.Document;

namespace GemBox.Presentation
{
    public static class ComponentInfo
    {
        public static void SetLicense(string serialKey) => Tools.LicenseKeys["GemBox.Presentation"] = serialKey;
    }

    public sealed class LoadOptions
    {
        private LoadOptions()
        {
        }

        public static LoadOptions Pptx => new LoadOptions();
        public static LoadOptions Ppt => new LoadOptions();
    }

    public sealed class PdfSaveOptions
    {
        public PdfConformanceLevel ConformanceLevel { get; set; }
        public int ImageDpi { get; set; }
    }

    public sealed class PresentationDocument
    {
        private readonly byte[] content;
        private readonly string extension;

        private PresentationDocument(string path)
        {
            content = File.ReadAllBytes(path);
            extension = Path.GetExtension(path);
        }

        public static PresentationDocument Load(string path)
        {
            return new PresentationDocument(path);
        }

        public static PresentationDocument Load(string path, LoadOptions options)
        {
            return new PresentationDocument(path);
        }

        public void Save(string path, PdfSaveOptions options)
        {
            var filter = GemBox.Document.PdfSaveOptions.Filter("impress_pdf_Export", options.ConformanceLevel, options.ImageDpi);
            File.WriteAllBytes(path, Tools.WithTempFile(content, extension, file => Tools.LibreOfficeConvert(file, "pdf", filter)));
        }
    }
}
