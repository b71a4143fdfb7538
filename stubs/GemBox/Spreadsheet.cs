// Stand-in for GemBox.Spreadsheet: headless LibreOffice turns the workbook into XLSX, the Open XML
// SDK writes each sheet's print setup and header or footer, and LibreOffice prints it to PDF.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using GemBox.Document;
using S = DocumentFormat.OpenXml.Spreadsheet;

namespace GemBox.Spreadsheet
{
    public static class SpreadsheetInfo
    {
        public static void SetLicense(string serialKey) => Tools.LicenseKeys["GemBox.Spreadsheet"] = serialKey;
    }

    public sealed class LoadOptions
    {
        private LoadOptions()
        {
        }

        public static LoadOptions XlsDefault => new LoadOptions();
        public static LoadOptions XlsxDefault => new LoadOptions();
        public static LoadOptions XlsbDefault => new LoadOptions();
        public static LoadOptions OdsDefault => new LoadOptions();
        public static LoadOptions CsvDefault => new LoadOptions();
        public static LoadOptions XmlDefault => new LoadOptions();
        public static LoadOptions TxtDefault => new LoadOptions();
    }

    public enum SelectionType
    {
        EntireFile
    }

    public sealed class PdfSaveOptions
    {
        public SelectionType SelectionType { get; set; }
        public PdfConformanceLevel ConformanceLevel { get; set; }
        public int ImageDpi { get; set; }
    }

    public sealed class ExcelFile
    {
        private readonly MemoryStream stream = new MemoryStream();
        private readonly SpreadsheetDocument package;

        private ExcelFile(byte[] xlsx)
        {
            stream.Write(xlsx, 0, xlsx.Length);
            package = SpreadsheetDocument.Open(stream, true);
        }

        public static ExcelFile Load(string path)
        {
            return Load(path, null);
        }

        public static ExcelFile Load(string path, LoadOptions options)
        {
            if (string.Equals(Path.GetExtension(path), ".xlsx", StringComparison.OrdinalIgnoreCase)) return new ExcelFile(File.ReadAllBytes(path));
            return new ExcelFile(Tools.LibreOfficeConvert(path, "xlsx", "Calc MS Excel 2007 XML"));
        }

        /// <summary>The sheets in the workbook's order.</summary>
        public IEnumerable<ExcelWorksheet> Worksheets
        {
            get
            {
                var workbook = package.WorkbookPart;
                return workbook.Workbook.Sheets.Elements<S.Sheet>()
                    .Select(sheet => workbook.GetPartById(sheet.Id) as WorksheetPart)
                    .Where(part => part != null)
                    .Select(part => new ExcelWorksheet(part.Worksheet)).ToList();
            }
        }

        public void Save(string path, PdfSaveOptions options)
        {
            package.Save();
            var filter = GemBox.Document.PdfSaveOptions.Filter("calc_pdf_Export", options.ConformanceLevel, options.ImageDpi);
            File.WriteAllBytes(path, Tools.WithTempFile(stream.ToArray(), ".xlsx", file => Tools.LibreOfficeConvert(file, "pdf", filter)));
        }
    }

    public sealed class ExcelWorksheet
    {
        internal ExcelWorksheet(S.Worksheet worksheet)
        {
            PrintOptions = new ExcelPrintOptions(worksheet);
            HeadersFooters = new SheetHeaderFooter(worksheet);
        }

        public ExcelPrintOptions PrintOptions { get; }
        public SheetHeaderFooter HeadersFooters { get; }
    }

    /// <summary>Worksheet elements after the cells, in the order the schema gives them.</summary>
    internal static class SheetElements
    {
        private static readonly Type[] Order =
        {
            typeof(S.PrintOptions), typeof(S.PageMargins), typeof(S.PageSetup), typeof(S.HeaderFooter), typeof(S.RowBreaks), typeof(S.ColumnBreaks),
            typeof(S.CustomProperties), typeof(S.CellWatches), typeof(S.IgnoredErrors), typeof(S.Drawing), typeof(S.LegacyDrawing),
            typeof(S.LegacyDrawingHeaderFooter), typeof(S.DrawingHeaderFooter), typeof(S.Picture), typeof(S.OleObjects), typeof(S.Controls),
            typeof(S.WebPublishItems), typeof(S.TableParts), typeof(S.WorksheetExtensionList)
        };

        public static T Get<T>(S.Worksheet worksheet) where T : OpenXmlElement, new()
        {
            var element = worksheet.GetFirstChild<T>();
            if (element != null) return element;
            element = new T();
            var after = worksheet.ChildElements.FirstOrDefault(child => Array.IndexOf(Order, child.GetType()) > Array.IndexOf(Order, typeof(T)));
            if (after == null) worksheet.Append(element);
            else after.InsertBeforeSelf(element);
            return element;
        }
    }

    public sealed class ExcelPrintOptions
    {
        private readonly S.Worksheet worksheet;

        internal ExcelPrintOptions(S.Worksheet worksheet)
        {
            this.worksheet = worksheet;
        }

        private S.PrintOptions Print => SheetElements.Get<S.PrintOptions>(worksheet);
        private S.PageSetup Setup => SheetElements.Get<S.PageSetup>(worksheet);

        public bool HorizontalCentered { set => Print.HorizontalCentered = value; }
        public bool VerticalCentered { set => Print.VerticalCentered = value; }
        public bool PrintHeadings { set => Print.Headings = value; }
        public bool PrintGridlines { set => Print.GridLines = value; }
        public bool Portrait { set => Setup.Orientation = value ? S.OrientationValues.Portrait : S.OrientationValues.Landscape; }
        public int FitWorksheetWidthToPages { set => Setup.FitToWidth = (uint)value; }
        public int FitWorksheetHeightToPages { set => Setup.FitToHeight = (uint)value; }

        /// <summary>The paper sizes as Excel numbers them in the page setup.</summary>
        public PaperType PaperType
        {
            set
            {
                var codes = new Dictionary<PaperType, uint>
                {
                    [PaperType.Letter] = 1, [PaperType.Tabloid] = 3, [PaperType.Legal] = 5, [PaperType.Executive] = 7, [PaperType.A3] = 8,
                    [PaperType.A4] = 9, [PaperType.A5] = 11, [PaperType.B4] = 12, [PaperType.B5] = 13
                };
                if (codes.TryGetValue(value, out var code)) Setup.PaperSize = code;
            }
        }

        public bool FitToPage
        {
            set
            {
                if (worksheet.SheetProperties == null) worksheet.SheetProperties = new S.SheetProperties();
                if (worksheet.SheetProperties.PageSetupProperties == null) worksheet.SheetProperties.PageSetupProperties = new S.PageSetupProperties();
                worksheet.SheetProperties.PageSetupProperties.FitToPage = value;
            }
        }
    }

    public sealed class SheetHeaderFooter
    {
        internal SheetHeaderFooter(S.Worksheet worksheet)
        {
            DefaultPage = new HeaderFooterPage(worksheet);
        }

        public HeaderFooterPage DefaultPage { get; }
    }

    public sealed class HeaderFooterPage
    {
        internal HeaderFooterPage(S.Worksheet worksheet)
        {
            Header = new HeaderFooterPageContent(worksheet, true);
            Footer = new HeaderFooterPageContent(worksheet, false);
        }

        public HeaderFooterPageContent Header { get; }
        public HeaderFooterPageContent Footer { get; }
    }

    public sealed class HeaderFooterPageContent
    {
        internal HeaderFooterPageContent(S.Worksheet worksheet, bool header)
        {
            LeftSection = new HeaderFooterSection(worksheet, header, 'L');
        }

        public HeaderFooterSection LeftSection { get; }
    }

    /// <summary>One section of the odd-page header or footer text ("&amp;L…&amp;C…&amp;R…").</summary>
    public sealed class HeaderFooterSection
    {
        private readonly S.Worksheet worksheet;
        private readonly bool header;
        private readonly char section;

        internal HeaderFooterSection(S.Worksheet worksheet, bool header, char section)
        {
            this.worksheet = worksheet;
            this.header = header;
            this.section = section;
        }

        public string Content
        {
            set
            {
                var headerFooter = SheetElements.Get<S.HeaderFooter>(worksheet);
                OpenXmlLeafTextElement element = header ? (OpenXmlLeafTextElement)(headerFooter.OddHeader ?? (headerFooter.OddHeader = new S.OddHeader()))
                    : headerFooter.OddFooter ?? (headerFooter.OddFooter = new S.OddFooter());
                var sections = Regex.Matches(element.Text ?? "", "&([LCR])((?:[^&]|&&|&(?![LCR]))*)").Cast<Match>()
                    .ToDictionary(match => match.Groups[1].Value[0], match => match.Groups[2].Value);
                sections[section] = (value ?? "").Replace("&", "&&");
                element.Text = string.Concat(sections.OrderBy(pair => "LCR".IndexOf(pair.Key)).Select(pair => "&" + pair.Key + pair.Value));
            }
        }
    }
}
