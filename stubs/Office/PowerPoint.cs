// Stand-in for PowerPoint automation (ProgId "PowerPoint.Application", namespace
// Microsoft.Office.Interop.PowerPoint): an opened presentation is exported or saved in the asked
// format through headless LibreOffice Impress.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using OfficeStandIn;

namespace Microsoft.Office.Interop.PowerPoint
{
    [ProgId("PowerPoint.Application")]
    public class Application
    {
        public Application() { Presentations = new Presentations(this); }

        public int Visible { get; set; }
        public string Version => "16.0";
        public Presentations Presentations { get; }

        public void Quit()
        {
            foreach (Presentation presentation in Presentations.List.ToList()) presentation.Close();
        }
    }

    public class Presentations : IEnumerable
    {
        internal readonly List<Presentation> List = new List<Presentation>();
        private readonly Application application;

        internal Presentations(Application application) { this.application = application; }

        public int Count => List.Count;

        public Presentation Open(string FileName, int ReadOnly = 0, int Untitled = 0, int WithWindow = -1)
        {
            if (!File.Exists(FileName)) throw new COMException("PowerPoint could not open the file " + FileName + ".");
            var presentation = new Presentation(this, FileName);
            List.Add(presentation);
            return presentation;
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class Presentation
    {
        private readonly Presentations presentations;
        private readonly string source;

        internal Presentation(Presentations presentations, string source)
        {
            this.presentations = presentations;
            this.source = source;
        }

        public string FullName => source;

        /// <summary>FixedFormatType 2 is PDF; XPS (1) has no writer here. UseISO19005_1 asks for PDF/A.</summary>
        public void ExportAsFixedFormat(string Path, int FixedFormatType, int Intent = 1, int FrameSlides = 0, int HandoutOrder = 1,
            int OutputType = 1, int PrintHiddenSlides = 0, object PrintRange = null, int RangeType = 1, string SlideShowName = "",
            bool IncludeDocProperties = false, bool KeepIRMSettings = true, bool DocStructureTags = true, bool BitmapMissingFonts = true,
            bool UseISO19005_1 = false, object ExternalExporter = null)
        {
            if (FixedFormatType != 2) throw new COMException("Fixed format type " + FixedFormatType + " is not available.");
            LibreOffice.Convert(source, Path, LibreOffice.PdfFormat("impress_pdf_Export", UseISO19005_1));
        }

        /// <summary>Writes the presentation in a PpSaveAsFileType: 1 ppt, 11 and 24 pptx, 32 PDF, 35 odp.</summary>
        public void SaveAs(string FileName, int FileFormat = 11, int EmbedTrueTypeFonts = -2)
        {
            switch (FileFormat)
            {
                case 1: LibreOffice.Convert(source, FileName, "ppt:MS PowerPoint 97"); break;
                case 11: case 24: LibreOffice.Convert(source, FileName, "pptx:Impress MS PowerPoint 2007 XML"); break;
                case 32: LibreOffice.Convert(source, FileName, "pdf:impress_pdf_Export"); break;
                case 35: LibreOffice.Convert(source, FileName, "odp:impress8"); break;
                default: throw new COMException("File format " + FileFormat + " is not available.");
            }
        }

        public void Close() => presentations.List.Remove(this);
    }
}
