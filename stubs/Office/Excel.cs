// Stand-in for Excel automation (ProgId "Excel.Application", namespace
// Microsoft.Office.Interop.Excel): an opened workbook is exported or saved in the asked format
// through headless LibreOffice Calc; a new workbook holds what PasteSpecial takes from the
// clipboard, and a visible Excel shows it as an .xlsx in the stand-in's Documents folder.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using OfficeStandIn;

namespace Microsoft.Office.Interop.Excel
{
    [ProgId("Excel.Application")]
    public class Application
    {
        public Application() { Workbooks = new Workbooks(this); }

        public bool Visible { get; set; }
        public string Version => "16.0";
        public bool DisplayAlerts { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public Workbooks Workbooks { get; }

        public void Quit()
        {
            foreach (Workbook workbook in Workbooks.List.ToList()) workbook.Close();
        }
    }

    public class Workbooks : IEnumerable
    {
        internal readonly List<Workbook> List = new List<Workbook>();
        internal readonly Application Application;
        private int created;

        internal Workbooks(Application application) { Application = application; }

        public int Count => List.Count;
        public Workbook this[object Index] => List[Convert.ToInt32(Index) - 1];

        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null,
            object WriteResPassword = null, object IgnoreReadOnlyRecommended = null, object Origin = null, object Delimiter = null,
            object Editable = null, object Notify = null, object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null)
        {
            if (!File.Exists(Filename)) throw new COMException("'" + Filename + "' could not be found.");
            var workbook = new Workbook(Application, Filename, Path.GetFileName(Filename.Replace('\\', '/')));
            List.Add(workbook);
            return workbook;
        }

        public Workbook Add(object Template = null)
        {
            var workbook = new Workbook(Application, null, "Book" + ++created);
            List.Add(workbook);
            return workbook;
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class Workbook
    {
        private readonly Application application;
        private string source;
        private string inputFilter;

        internal Workbook(Application application, string source, string name)
        {
            this.application = application;
            this.source = source;
            Name = name;
        }

        public string Name { get; }
        public bool Saved { get; set; } = true;
        public Sheets Sheets => new Sheets(this);
        public Sheets Worksheets => Sheets;

        /// <summary>Type 0 is PDF; XPS (1) has no writer here.</summary>
        public void ExportAsFixedFormat(int Type, object Filename = null, object Quality = null, object IncludeDocProperties = null,
            object IgnorePrintAreas = null, object From = null, object To = null, object OpenAfterPublish = null)
        {
            if (Type != 0) throw new COMException("Export type " + Type + " is not available.");
            Export((string)Filename, "pdf:calc_pdf_Export");
        }

        /// <summary>Writes the workbook in an XlFileFormat: 6 CSV, 44 HTML, 51 xlsx, 56 xls, 60 ods.</summary>
        public void SaveAs(object Filename, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null, object AccessMode = null, object ConflictResolution = null,
            object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null)
        {
            int format = FileFormat == null ? 51 : Convert.ToInt32(FileFormat);
            switch (format)
            {
                case 6: Export((string)Filename, "csv:Text - txt - csv (StarCalc)"); break;
                case 44: Export((string)Filename, "html:HTML (StarCalc)"); break;
                case 51: Export((string)Filename, "xlsx:Calc MS Excel 2007 XML"); break;
                case 56: Export((string)Filename, "xls:MS Excel 97"); break;
                case 60: Export((string)Filename, "ods:calc8"); break;
                default: throw new COMException("File format " + format + " is not available.");
            }
            Saved = true;
        }

        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            application.Workbooks.List.Remove(this);
            if (inputFilter != null) try { Directory.Delete(Path.GetDirectoryName(source), true); } catch (IOException) { }
        }

        private void Export(string path, string format)
        {
            if (source == null) throw new COMException("The workbook is empty.");
            LibreOffice.Convert(source, path, format, inputFilter);
        }

        /// <summary>The pasted HTML becomes the workbook's content.</summary>
        internal void Paste(string html)
        {
            source = Path.Combine(LibreOffice.NewFolder(), Name + ".html");
            File.WriteAllText(source, html);
            inputFilter = "HTML (StarCalc)";
            Saved = false;
            if (application.Visible) Export(Path.Combine(Settings.DocumentsFolder, Name + ".xlsx"), "xlsx:Calc MS Excel 2007 XML");
        }
    }

    public class Sheets : IEnumerable
    {
        private readonly Workbook workbook;
        internal Sheets(Workbook workbook) { this.workbook = workbook; }

        // The workbook's content is pasted and exported as a whole, as one sheet.
        public int Count => 1;
        public Worksheet this[object Index] => new Worksheet(workbook);
        public IEnumerator GetEnumerator() { yield return new Worksheet(workbook); }
    }

    public class Worksheet
    {
        private readonly Workbook workbook;
        internal Worksheet(Workbook workbook) { this.workbook = workbook; }

        public string Name => "Sheet1";
        public Range Range => new Range();

        public void PasteSpecial(object Format = null, object Link = null, object DisplayAsIcon = null, object IconFileName = null,
            object IconIndex = null, object IconLabel = null, object NoHTMLFormatting = null)
        {
            workbook.Paste(Settings.ClipboardHtml());
        }
    }

    /// <summary>A block of cells. Calc's HTML import already fits each column to its content, so
    /// AutoFit has nothing left to change.</summary>
    public class Range
    {
        public Range this[object Cell1, object Cell2 = null] => this;
        public Range EntireColumn => this;
        public object AutoFit() => true;
    }
}
