using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Microsoft.Office.Interop.Word;
using System.Data;
using System.Drawing;
using System.Diagnostics;
using Microsoft.Office.Interop.Excel;
using System.Drawing.Imaging;
using System.IO;
using System.Text.RegularExpressions;
using System.ComponentModel.Design;
using SYTAREX.UI.Toolstrip;
using SYTAREX.UI.Properties;
using SYTAREX.Services;
using SYTAREX.Extensions;
using TO = SYTAREX.Services.Utility;
using Combi = System.Int32;
using SelectPdf;

namespace SYTAREX.UI.HTML
{
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\HTML\HTMLBrowser.toolbox.png")]
    public partial class HTMLBrowser : UserControl
    {
        /// <summary>
        /// Non-breaking space entity. HardSpace appends it, and TableCellText and SafeToString use
        /// it in place of empty or null values so a cell always holds content.
        /// </summary>
        public const string NBSP = "&nbsp;";

        #region Public Properties

        /// <summary>
        /// Spaces per indentation level. WriteLine multiplies mintIndent by this, so with 2 a tag
        /// three levels deep gets 6 leading spaces.
        /// </summary>
        public int IndentSpaces = 2; // Standard indenting width

        /// <summary>
        /// Format that AddTable applies to DateTime columns and to integer columns whose name
        /// contains "date": a four-digit year, month and day separated by dots.
        /// </summary>
        public string DateFormat { get; set; } = "yyyy.MM.dd";

        /// <summary>
        /// Buffer that every writer appends to. HTMLStart, Clear and Render with a non-empty
        /// argument replace it; Render, Save, ToString and GetHTML read it.
        /// </summary>
        private System.Text.StringBuilder strHTML = new System.Text.StringBuilder(string.Empty);

        /// <summary>
        /// SendMail passes these three fields, together with Title and the rendered file, to
        /// OutlookHelper.
        /// </summary>
        public string MailTo { get; set; } = string.Empty;
        public string MailToCc { get; set; } = string.Empty;
        public string MailBody { get; set; } = string.Empty;

        /// <summary>
        /// Full path of the last file Render wrote. DoPrint and SendMail use it, so both see an
        /// empty path until Render has run.
        /// </summary>
        private string _strFileName = string.Empty;

        /// <summary>
        /// Current nesting depth for WriteLine. Opening tags raise it after they are written,
        /// closing tags lower it before they are written, and it is clamped at zero.
        /// </summary>
        private int mintIndent;

        /// <summary>
        /// Used both as the &lt;title&gt; text and as the base name of the file Render writes, so
        /// characters not allowed in file names make Render's write fail.
        /// </summary>
        public string Title = "HTML";

        public string TABLE_BACKCOLOR = "#000080";
        public string TABLE_FORECOLOR = "#FFFFFF";
        public bool TABLE_NOWRAP = true;

        /// <summary>
        /// When true, the TableCell overloads that take attributes add a bgcolor of
        /// AlternateRowColor to the cells of every other row, as tracked by _blnAlternateRow.
        /// </summary>
        public bool DoAlternateRowColoring = false;

        public Color AlternateRowColor = Color.FromArgb(247, 243, 247);

        /// <summary>
        /// Folder Render writes into. When empty, TempPath falls back to the system temp folder.
        /// </summary>
        public string HTMLPath { get; set; } = string.Empty;

        #endregion Public Properties

        #region Constructors

        public HTMLBrowser()
            : base()
        {
            InitializeComponent();
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Appends a new item to the Send To dropdown, after the designer's Excel, Word, PDF and
        /// Compose Mail items. Returning it lets the caller keep a handle to hide, disable or
        /// remove it later.
        /// </summary>
        public ToolStripMenuItem AddSendTo(string text, Image image, EventHandler onClick)
        {
            ToolStripMenuItem item = new ToolStripMenuItem(text, image, onClick);
            cmdSendTo.DropDownItems.Add(item);
            return item;
        }

        /// <summary>
        /// Same as WriteLine: writes at the current indentation, ends with a newline and leaves the
        /// depth unchanged.
        /// </summary>
        public void AppendLine(string HTML)
        {
            WriteLine(HTML);
        }

        public void AppendLine(string Format, params object[] args)
        {
            WriteLine(Format, args);
        }

        /// <summary>
        /// Opens a visible Excel instance, puts the displayed page on the clipboard as HTML through
        /// CopyReportToClipboard, and pastes it into the first sheet of a new workbook.
        /// </summary>
        public void SendReportToExcel()
        {
            try
            {
                Type excelType = typeof(Microsoft.Office.Interop.Excel.Application);
                dynamic excelApp = Activator.CreateInstance(excelType);
                excelApp.Visible = true;

                Workbook WB = excelApp.Workbooks.Add(1);
                // The clipboard has to be filled before PasteSpecial runs, because the paste reads
                // whatever HTML the clipboard holds at that moment.
                CopyReportToClipboard();
                Worksheet DataSheet = WB.Sheets[1];
                DataSheet.PasteSpecial();
                // The entire columns of A1:ZZ100 are columns A through ZZ, so any pasted table
                // wider than ZZ keeps default widths past that point.
                DataSheet.Range["A1", "ZZ100"].EntireColumn.AutoFit();
            }
            catch (Exception ex)
            {
                // Any COM or clipboard failure is shown in a message box. An Excel window that was
                // already made visible stays open.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Same flow as SendReportToExcel, but for Word: a new document is created, the clipboard
        /// is filled, and the HTML is pasted over the document's whole content range.
        /// </summary>
        public void SendReportToWord()
        {
            try
            {
                Type wtype = typeof(Microsoft.Office.Interop.Word.Application);
                Microsoft.Office.Interop.Word.Application WordApp = (Microsoft.Office.Interop.Word.Application)Activator.CreateInstance(wtype);
                WordApp.Visible = true;

                Microsoft.Office.Interop.Word.Documents DOCS = WordApp.Documents;

                // Type.Missing passed by ref stands for each omitted optional COM argument, so
                // Documents.Add falls back to Word's defaults.
                Object oMissing = Type.Missing;
                Document WorkingDoc = DOCS.Add(ref oMissing, ref oMissing, ref oMissing, ref oMissing);

                CopyReportToClipboard();
                Microsoft.Office.Interop.Word.Range rng = WorkingDoc.Content;
                rng.PasteSpecial(Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        #endregion Public Methods

        /// <summary>
        /// Decides per navigation whether the browser loads the URL or the control raises one of
        /// its link events instead.
        /// </summary>
        private void browser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            string url = e.Url.ToString();
            if (url.ToLower().Contains("find://")) url = url.Substring(url.IndexOf("find://"));
            if (url.ToLower().Contains("cmd://")) url = url.Substring(url.IndexOf("cmd://"));

            if (url.ToLower().StartsWith("find://"))
            {
                e.Cancel = true;
                FindLinkClicked?.Invoke(url.Substring("find://".Length).Replace("/", ""));
            }
            else if (url.ToLower().StartsWith("cmd://"))
            {
                e.Cancel = true;
                CMDLinkClicked?.Invoke(url.Substring("cmd://".Length).Replace("/", ""));
            }
            else if (url.ToLower().StartsWith("http"))
            {
                // http and https links are cancelled and handed to HTTPLinkClicked as full URLs.
                // Any other URL, such as the local file Render navigates to, is allowed to load.
                e.Cancel = true;
                HTTPLinkClicked?.Invoke(url);
            }
        }

        private void cmdExcel_Click(object sender, EventArgs e)
        {
            SendReportToExcel();
        }

        public event LinkClickedDelegate CMDLinkClicked;

        public event LinkClickedDelegate FindLinkClicked;

        private void cmdOpenInBrowser_Click(object sender, EventArgs e)
        {
            // FileSpec dereferences browser.Url, so nothing is opened before a page has loaded.
            if (browser.Url == null) return;
            Utility.OpenURL(FileSpec);
        }

        /// <summary>
        /// Raised with the full http or https URL.
        /// </summary>
        public event LinkClickedDelegate HTTPLinkClicked;

        public delegate void LinkClickedDelegate(string Param);

        /// <summary>
        /// Saves the page currently loaded in the browser as a PDF file through SelectPdf's
        /// HtmlToPdf.
        /// </summary>
        private void cmdPDF_Click(object sender, EventArgs e)
        {
            string ASaveAs = string.Empty;

            using (SaveFileDialog oSFD = new SaveFileDialog())
            {
                oSFD.Filter = "PDF|*.pdf";
                oSFD.Title = "Save As PDF";
                oSFD.FileName = ASaveAs;
                oSFD.ShowDialog();

                // The result of ShowDialog is not checked. On cancel, FileName keeps the empty
                // preset, and this check ends the method.
                if (string.IsNullOrEmpty(oSFD.FileName))
                {
                    return;
                }

                ASaveAs = oSFD.FileName;
            }

            HtmlToPdf converter = new HtmlToPdf();
            converter.Options.MarginLeft = 20; converter.Options.MarginRight = 20; converter.Options.MarginTop = 10; converter.Options.MarginBottom = 10;
            converter.Options.JpegCompressionEnabled = false;

            // Converts browser.DocumentText, which is the loaded page and not strHTML, so content
            // built since the last Render is not included.
            PdfDocument doc = converter.ConvertHtmlString(this.browser.DocumentText);
            try
            {
                doc.Save(ASaveAs);
            }
            finally
            {
                // Close runs even when Save throws, releasing the document before the exception
                // propagates.
                doc.Close();
            }
        }

        private void cmdRefresh_Click(object sender, EventArgs e)
        {
            OnRefresh();
        }

        /// <summary>
        /// The leading '0' placeholder forces all eight positions, so 312 becomes "00000312". Eight
        /// characters is also the length of the header placeholders this value replaces.
        /// </summary>
        private static string To8CharsString(Combi x)
        {
            return x.ToString("0#######");
        }

        private void wordToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SendReportToWord();
        }

        /// <summary>
        /// The base version only reloads the current page, which re-reads the rendered file rather
        /// than rebuilding strHTML. Derived classes can override it.
        /// </summary>
        protected virtual void OnRefresh()
        {
            browser.Refresh();
        }

        #region Public Methods

        /// <summary>
        /// Empties the buffer but leaves mintIndent and Title as they were.
        /// </summary>
        public void Clear()
        {
            strHTML = new System.Text.StringBuilder(string.Empty);
        }

        /// <summary>
        /// Appends inline, with no newline or indentation. A Qnty of zero or less appends nothing.
        /// </summary>
        public void HardSpace(int Qnty = 1)
        {
            for (int i = 0; i < Qnty; i++)
            {
                strHTML.Append(NBSP);
            }
        }

        /// <summary>
        /// Build the major HTML tags for you; Add Any Stylesheets are appropriate
        /// </summary>
        public void HTMLStart(string Title, bool IncludeDefaultStyleSheet = true, string HEAD = "")
        {
            // Resetting the depth makes a reused control start its new document at column zero.
            mintIndent = 0;

            strHTML = new System.Text.StringBuilder(string.Empty);
            this.Title = Title;

            // The bare braces below are plain C# blocks that only mirror the tag nesting; they
            // emit nothing.
            HTML();
            {
                Head();
                {
                    WriteLine("<title>" + Title + "</title>");

                    if (IncludeDefaultStyleSheet)
                    {
                        // The default style sheet comes from the Stylesheet resource and is
                        // written inline in a <style> element.
                        WriteLine("<style type=\"text/css\">" + Resources.Stylesheet + "</style>");
                    }

                    if (!string.IsNullOrEmpty(HEAD))
                    {
                        // HEAD is written verbatim at the current depth, so it can carry any extra
                        // head markup.
                        WriteLine(HEAD);
                    }
                }
                Head_();
                // The document is left open inside BODY. Its closing tags come from Body_() and
                // HTML_(), which are written after the content.
                Body();
            }
        }

        /// <summary>
        /// Build the major HTML tags for you; Add Any Stylesheets are appropriate
        /// </summary>
        public void HTMLStart(string Title, string Styles)
        {
            // Unlike the three-argument overload, this does not reset mintIndent, so indentation
            // continues from the depth where the previous document ended.
            strHTML = new System.Text.StringBuilder(string.Empty);
            this.Title = Title;

            HTML();
            {
                // Head(Title, Styles) opens and closes HEAD itself and also adds the two script
                // tags.
                Head(Title, Styles);
                Body();
            }
        }

        public void HTMLStart()
        {
            // Only replaces the buffer; neither the depth nor Title changes.
            strHTML = new System.Text.StringBuilder(string.Empty);
        }

        public void HTMLEnd()
        {
        }

        /// <summary>
        /// Creates <HTML>
        /// </summary>
        public void HTML()
        {
            // The depth rises by one after writing, so child elements indent one level deeper.
            WriteLine("<HTML>", 1);
        }

        /// <summary>
        /// Creates </HTML>
        /// </summary>
        public void HTML_()
        {
            // The depth drops by one before writing, so the closing tag lines up with its opening
            // tag.
            WriteLine("</HTML>", -1);
        }

        /// <summary>
        /// Creates < Head >x.ToString();
        /// </summary>
        public void Head(string Title)
        {
            // Writes a complete head containing only a title, and the depth ends where it started.
            Head();
            WriteLine("<title>" + Title + "</title>");
            Head_();
        }

        private string ExecutableFolder()
        {
            // The folder is everything before the last backslash, so "C:\App\run.exe" gives
            // "C:\App". A path with no backslash makes LastIndexOf return -1, and Substring then
            // throws ArgumentOutOfRangeException.
            string path = sytarexRegistry.ExecutablePath;
            Combi idx = path.LastIndexOf('\\');
            return path.Substring(0, idx);
        }

        /// <summary>
        /// Creates < Head >x.ToString();
        /// </summary>
        public void Head(string Title, string Styles)
        {
            Head();
            WriteLine("<title>" + Title + "</title>");
            WriteLine("<style type=\"text/css\">" + Styles + "</style>");

            string path = ExecutableFolder();

            // Script sources are absolute disk paths built with backslashes, pointing at the js
            // subfolder beside the program.
            WriteLine("<script src=\"" + path + "\\js\\jquery-1.8.3.min.js\"></script>");
            WriteLine("<script src=\"" + path + "\\js\\jquery.elevatezoom.js\"></script>");
            Head_();
        }

        /// <summary>
        /// Writes the same style and script tags as Head(Title, Styles) without opening or closing
        /// HEAD. The tags land wherever the buffer currently is, so if this is called after Body()
        /// they end up in the body.
        /// </summary>
        public void AddStyleSheet(string Styles)
        {
            WriteLine("<style type=\"text/css\">" + Styles + "</style>");
            string path = ExecutableFolder();

            WriteLine("<script src=\"" + path + "\\js\\jquery-1.8.3.min.js\"></script>");
            WriteLine("<script src=\"" + path + "\\js\\jquery.elevatezoom.js\"></script>");
        }

        /// <summary>
        /// Creates hyperlink this sector
        /// </summary>

        #region Anchor

        public void A(string URL)
        {
            // Append writes inline with no indentation or newline, so an anchor can sit inside a
            // line of text. A_() closes it.
            Append("<a href=\"" + URL + "\">");
        }

        public void A(string URL, string Format, params object[] args)
        {
            // The link text is formatted but not passed through HTMLEncodeSpecialChars, unlike the
            // writers built on TextTag.
            Append("<a href=\"" + URL + "\">" + string.Format(Format, args) + "</a>");
        }

        public void A_()
        {
            Append("</a>");
        }

        #endregion Anchor

        /// <summary>
        /// Creates < Head >
        /// </summary>
        public void Head()
        {
            WriteLine("<HEAD>", 1);
        }

        /// <summary>
        /// Creates < / Head >x.ToString();
        /// </summary>
        public void Head_()
        {
            WriteLine("</HEAD>", -1);
        }

        /// <summary>
        /// Creates < Body >
        /// </summary>
        public void Body()
        {
            WriteLine("<BODY>", 1);
        }

        /// <summary>
        /// Creates < / Body >x.ToString();
        /// </summary>
        public void Body_()
        {
            WriteLine("</BODY>", -1);
        }

        /// <summary>
        /// Creates < DIV > with attributes 'Attributes'
        /// </summary>
        public void Div(string Attributes)
        {
            // Attributes pass through CleanAttributes, so backticks can stand in for double
            // quotes: "class=`box`" becomes class="box".
            WriteLine("<DIV " + CleanAttributes(Attributes) + ">", 1);
        }

        /// <summary>
        /// Creates < / DIV >x.ToString();
        /// </summary>
        public void Div_()
        {
            WriteLine("</DIV>", -1);
        }

        /// <summary>
        /// Creates < SPAN > with attributes 'Attributes'
        /// </summary>
        public void Span(string Attributes)
        {
            WriteLine("<SPAN " + CleanAttributes(Attributes) + ">", 1);
        }

        /// <summary>
        /// Creates < / SPAN >x.ToString();
        /// </summary>
        public void Span_()
        {
            WriteLine("</SPAN>", -1);
        }

        #region Paragraph
        /// <summary>
        /// Creates < P > Text < / P >x.ToString();
        /// </summary>
        public void P(string Text)
        {
            // TextTag encodes characters above 127 but keeps ASCII markup, so Text may contain
            // inline tags.
            WriteLine(TextTag("P", Text));
        }

        /// <summary>
        /// Creates < P > Text < / P >
        /// </summary>
        public void P(string Attributes, string Format, params object[] args)
        {
            // Format goes through CleanAttributes, so backticks in it become double quotes before
            // the arguments are inserted. TextTag then cleans Attributes as well.
            WriteLine(TextTag("P", Attributes, this.HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }

        /// <summary>
        /// Creates < P > Text < / P >x.ToString();
        /// </summary>
        public void P(string Format, params object[] args)
        {
            // Formats first; literal braces in Format have to be doubled, and the result is
            // encoded by TextTag.
            WriteLine(TextTag("P", string.Format(Format, args)));
        }

        /// <summary>
        /// Creates < P >
        /// </summary>
        public void P()
        {
            WriteLine("<P>", 1);
        }

        /// <summary>
        /// Creates < / P >x.ToString();
        /// </summary>
        public void P_()
        {
            WriteLine("</P>", -1);
        }
        #endregion Paragraph

        #region Headings

        /// <summary>
        /// Creates < H1 > Text < / H1 >x.ToString();
        /// </summary>
        public void H1(string Text)
        {
            WriteLine(TextTag("H1", Text));
        }

        /// <summary>
        /// Creates < H1 > Text < / H1 >x.ToString();
        /// </summary>
        public void H1(string Format, params object[] args)
        {
            WriteLine(TextTag("H1", string.Format(Format, args)));
        }

        /// <summary>
        /// Creates < H1 >x.ToString();
        /// </summary>
        public void H1()
        {
            WriteLine("<H1>", 1);
        }

        /// <summary>
        /// Creates < / H1 >x.ToString();
        /// </summary>
        public void H1_()
        {
            WriteLine("</H1>", -1);
        }

        /// <summary>
        /// Creates < H2 > Text < / H2 >x.ToString();
        /// </summary>
        public void H2(string Text)
        {
            WriteLine(TextTag("H2", Text));
        }

        /// <summary>
        /// Creates < H2 > Text < / H2 >x.ToString();
        /// </summary>
        public void H2(string Format, params object[] args)
        {
            WriteLine(TextTag("H2", string.Format(Format, args)));
        }

        /// <summary>
        /// Creates < H2 >x.ToString();
        /// </summary>
        public void H2()
        {
            WriteLine("<H2>", 1);
        }

        /// <summary>
        /// Creates < / H2 >x.ToString();
        /// </summary>
        public void H2_()
        {
            WriteLine("</H2>", -1);
        }

        /// <summary>
        /// Creates < H3 > Text < / H3 >x.ToString();
        /// </summary>
        public void H3(string Text)
        {
            WriteLine(TextTag("H3", Text));
        }

        /// <summary>
        /// Creates < H3 > Text < / H3 >x.ToString();
        /// </summary>
        public void H3WithAttributes(string Text, string attributes)
        {
            WriteLine(TextTag("H3 " + attributes, Text));
        }

        /// <summary>
        /// Creates < H3 > Text < / H3 >x.ToString();
        /// </summary>
        public void H3(string Format, params object[] args)
        {
            WriteLine(TextTag("H3", string.Format(Format, args)));
        }

        /// <summary>
        /// Creates < H3 >x.ToString();
        /// </summary>
        public void H3()
        {
            WriteLine("<H3>", 1);
        }

        /// <summary>
        /// Creates < / H3 >x.ToString();
        /// </summary>
        public void H3_()
        {
            WriteLine("</H3>", -1);
        }

        #endregion Headings

        #region Headings - New Standard
        public void HD1(string Text)
        {
            WriteLine(TextTag("span class='HD1'", Text));
        }

        public void HD1(string Format, params object[] args)
        {
            WriteLine(TextTag("span class='HD1'", string.Format(Format, args)));
        }

        public void HD1()
        {
            // HD1, HD2 and HD3 are span elements that differ only by class. Their tag-pair forms
            // change the depth the same way the block tags do.
            WriteLine("<span class='HD1'>", 1);
        }

        public void HD1_()
        {
            // Closes with a plain </span>, so it pairs with any of HD1(), HD2() or HD3().
            WriteLine("</span>", -1);
        }

        public void HD2(string Text)
        {
            WriteLine(TextTag("span class='HD2'", Text));
        }

        public void HD2(string Format, params object[] args)
        {
            WriteLine(TextTag("span class='HD2'", string.Format(Format, args)));
        }

        public void HD2()
        {
            WriteLine("<span class='HD2'>", 1);
        }

        public void HD2_()
        {
            WriteLine("</span>", -1);
        }

        public void HD3(string Text)
        {
            WriteLine(TextTag("span class='HD3'", Text));
        }

        public void HD3(string Format, params object[] args)
        {
            WriteLine(TextTag("span class='HD3'", string.Format(Format, args)));
        }

        public void HD3()
        {
            WriteLine("<span class='HD3'>", 1);
        }

        public void HD3_()
        {
            WriteLine("</span>", -1);
        }
        #endregion Headings - New Standard

        #region List Items

        /// <summary>
        /// Creates < LI > Text < / LI >x.ToString();
        /// </summary>
        public void ListItem(string Text)
        {
            // The text is encoded and the line is written at depth 0 like every ListItem form, so
            // items never change the depth; only the surrounding list tags do.
            WriteLine("<LI>" + HTMLEncodeSpecialChars(Text) + "</LI>");
        }

        /// <summary>
        /// Creates < LI > Text < / LI >x.ToString();
        /// </summary>
        public void ListItem(string Format, params object[] args)
        {
            WriteLine("<LI>" + HTMLEncodeSpecialChars(string.Format(Format, args)) + "</LI>");
        }

        /// <summary>
        /// Creates < LI >x.ToString();
        /// </summary>
        public void ListItem()
        {
            // ListItem() and ListItem_() leave the depth unchanged, so content between them stays
            // at the list's level.
            WriteLine("<LI>");
        }

        /// <summary>
        /// Creates < / LI >x.ToString();
        /// </summary>
        public void ListItem_()
        {
            WriteLine("</LI>");
        }

        /// <summary>
        /// Creates < OL > Ordered List
        /// </summary>
        public void ListOrdered()
        {
            WriteLine("<OL>", 1);
        }

        /// <summary>
        /// Creates < / OL > Ordered List
        /// </summary>
        public void ListOrdered_()
        {
            WriteLine("</OL>", -1);
        }

        /// <summary>
        /// Creates < UL >
        /// </summary>
        public void ListUnOrdered()
        {
            // Opens an unordered list one level deeper; ListUnOrdered_() returns to the previous
            // depth.
            WriteLine("<UL>", 1);
        }

        /// <summary>
        /// Creates < / UL >
        /// </summary>
        public void ListUnOrdered_()
        {
            WriteLine("</UL>", -1);
        }

        #endregion List Items

        #region General Writing Support Writes

        /// <summary>
        /// Raw append: no indentation, no newline and no change of depth.
        /// </summary>
        private void Append(string HTML)
        {
            strHTML.Append(HTML);
        }

        public void WriteLine(string Line)
        {
            WriteLine(Line, 0);
        }

        public void WriteLine(string Format, params object[] args)
        {
            // Formats first and then writes without changing the depth. Literal braces in Format
            // have to be doubled.
            WriteLine(string.Format(Format, args), 0);
        }

        //########################################################################
        //# Allow indentation of tags
        public void WriteLine(string Line, Combi Indent)
        {
            // Closing tags (negative Indent) lower the depth before writing, so "</HEAD>" sits in
            // the same column as "<HEAD>".
            if (Indent < 0)
            {
                mintIndent += Indent;
            }
            // The clamp stops a surplus closing call from producing a negative count, which new
            // string(' ', n) would reject.
            if (mintIndent < 0)
            {
                mintIndent = 0;
            }
            // Trace with IndentSpaces 2: HTML() writes at column 0, then the depth becomes 1.
            // Head() writes "  <HEAD>", then the depth becomes 2. The title line gets 4 spaces.
            // Head_() drops the depth to 1 and writes "  </HEAD>".
            strHTML.AppendLine(new string(' ', mintIndent * IndentSpaces) + Line);
            // Opening tags raise the depth only after writing, so the tag itself stays at its
            // parent's level.
            if (Indent > 0)
            {
                mintIndent += Indent;
            }
        }

        //########################################################################
        //# Allow indentation of tags
        public void WriteLineBreak(string Line)
        {
            // Appends " <br>" and writes at the current depth without changing it.
            WriteLine(Line + " <br>", 0);
        }

        //########################################################################
        //# Allow indentation of tags
        public void WriteLineBreak(string Line, Combi Indent)
        {
            // Unlike WriteLine, Indent is applied after writing whatever its sign, and the depth
            // is not clamped at zero here.
            strHTML.AppendLine(new string(' ', mintIndent * IndentSpaces) + Line + " <br>");
            mintIndent += Indent;
        }

        #endregion General Writing Support Writes


        //########################################################################
        //# Ensures that spaces are encoded properly.
        private string FixFileName(string FileName)
        {
            // Only spaces are escaped: "C:\My Pics\a.png" becomes "C:\My%20Pics\a.png", and every
            // other character stays as given.
            return FileName.Replace(" ", "%20");
        }

        //########################################################################
        //# Writes a html class with opening and closing tags around the passed
        //# in text.
        private string TextTag(string Tag, string Text)
        {
            // Tag is used verbatim in both the opening and the closing tag. Text is encoded, but
            // ASCII markup inside it passes through unchanged.
            return "<" + Tag + ">" + HTMLEncodeSpecialChars(Text) + "</" + Tag + ">";
        }

        //########################################################################
        //# Writes a html class with opening and closing tags around the passed
        //# in text.
        private string TextTag(string Tag, string Attributes, string Text)
        {
            // Attributes go between the tag name and '>' after backtick cleaning, so ("TD",
            // "nowrap", "x") gives <TD nowrap>x</TD>.
            return "<" + Tag + " " + CleanAttributes(Attributes) + ">" + HTMLEncodeSpecialChars(Text) + "</" + Tag + ">";
        }


        private string CleanAttributes(string Attributes)
        {
            // Turning backticks into double quotes lets callers write attribute values inside C#
            // strings without escaping. A null argument throws NullReferenceException.
            return Attributes.Replace('`', '\"');
        }

        //########################################################################

        #region Tables

        //###################################################################

        /// <summary>
        /// Creates < TABLE >
        /// </summary>
        public void Table()
        {
            WriteLine("<TABLE>", 1);
            // Resetting here means the first TableRow of each table flips the flag to true. Row 1
            // therefore gets AlternateRowColor, row 2 does not, row 3 does again.
            _blnAlternateRow = false;
        }

        public void TableClass(string Class)
        {
            WriteLine("<TABLE " + CleanAttributes("class='" + Class + "'") + ">", 1);
            _blnAlternateRow = false;
        }

        /// <summary>
        /// Creates < TABLE > with attributes 'attributes'
        /// </summary>
        public void Table(string Attributes)
        {
            WriteLine("<TABLE " + CleanAttributes(Attributes) + ">", 1);
            _blnAlternateRow = false;
        }

        /// <summary>
        /// Creates < / TABLE >x.ToString();
        /// </summary>
        public void Table_()
        {
            WriteLine("</TABLE>", -1);
        }

        /// <summary>
        /// Creates < TR >x.ToString();
        /// </summary>
        public void TableRow()
        {
            // Flipped once per row. The TableCell overloads that take attributes read it to decide
            // on the alternate color.
            _blnAlternateRow = !_blnAlternateRow;
            WriteLine("<TR>", 1);
        }

        /// <summary>
        /// Creates < TR > with attributes 'attributes'
        /// </summary>
        public void TableRow(string Attributes)
        {
            _blnAlternateRow = !_blnAlternateRow;
            WriteLine("<TR " + CleanAttributes(Attributes) + ">", 1);
        }

        public void TableRowClass(string Class)
        {
            _blnAlternateRow = !_blnAlternateRow;
            WriteLine("<TR " + CleanAttributes("class='" + Class + "'") + ">", 1);
        }

        /// <summary>
        /// Creates < / TR >x.ToString(); 
        /// </summary>
        public void TableRow_()
        {
            WriteLine("</TR>", -1);
        }

        /// <summary>
        /// Creates < TD > with Attributes  'attribues'
        /// </summary>
        public void TableCell(string Attributes)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
            {
                // ColorTranslator.ToHtml gives "#F7F3F7" for the default (247, 243, 247), so the
                // cell's attributes gain bgcolor="#F7F3F7".
                Attributes = Attributes + " bgcolor=\"" + System.Drawing.ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            }
            WriteLine("<TD " + CleanAttributes(Attributes) + ">", 1);
        }

        public void TableCell(string Attributes, string Text)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
            {
                Attributes = Attributes + " bgcolor=\"" + System.Drawing.ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            }
            // The text is encoded here and again inside TextTag. The encoded output is all ASCII,
            // so the second pass leaves it unchanged.
            WriteLine(TextTag("TD", Attributes, HTMLEncodeSpecialChars(Text)));
        }

        public void TableCell(string Attributes, string Format, params object[] args)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
            {
                Attributes = Attributes + " bgcolor=\"" + System.Drawing.ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            }
            // Backticks in Format become double quotes before formatting, so inline markup with
            // attributes can be written inside the cell.
            WriteLine(TextTag("TD", Attributes, HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }

        /// <summary>
        /// Creates < TD > Text < / TD >x.ToString();
        /// </summary>
        public void TableCellText(string Format, params object[] args)
        {
            // Passes an empty attribute string, so the tag reads "<TD >", and no alternate color
            // is applied.
            WriteLine(TextTag("TD", string.Empty, HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }

        /// <summary>
        /// Creates < TD > Text < / TD >x.ToString();
        /// </summary>
        public void TableCellText(string Text)
        {
            // Empty text is replaced by NBSP so the cell has content. A null Text throws when
            // Length is read.
            if (Text.Length == 0)
            {
                Text = NBSP;
            }

            WriteLine(TextTag("TD", Text));
        }

        /// <summary>
        /// Creates < TD >x.ToString();
        /// </summary>
        public void TableCell()
        {
            WriteLine("<TD>", 1);
        }

        /// <summary>
        /// Creates < / TD >x.ToString();
        /// </summary>
        public void TableCell_()
        {
            WriteLine("</TD>", -1);
        }

        #endregion Tables
        /// <summary>
        /// Creates < BR />
        /// </summary>
        public void BR(string attributes = "")
        {
            // With no attributes the tag is written as "<br  />".
            WriteLine("<br " + CleanAttributes(attributes) + " />", 0);
        }

        /// <summary>
        /// Creates < HR />
        /// </summary>
        public void HR()
        {
            WriteLine("<hr />", 0);
        }

        /// <summary>
        /// Creates < blockquote >x.ToString();
        /// </summary>
        public void Blockquote()
        {
            WriteLine("<blockquote>", 1);
        }

        /// <summary>
        /// Creates < / blockquote >x.ToString();
        /// </summary>
        public void Blockquote_()
        {
            WriteLine("</blockquote>", -1);
        }

        //########################################################################
        //# Ensures that any special characters are encoded into an html
        //# friendly syntax.
        public string HTMLEncodeSpecialChars(string text)
        {
            // Escapes everything outside ASCII as numeric character references and leaves ASCII
            // unchanged, including <, > and &. That is what lets callers pass markup through the
            // encoding writers.
            var sb = new StringBuilder();
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (char.IsHighSurrogate(c) && i + 1 < text.Length && char.IsLowSurrogate(text[i + 1]))
                {
                    sb.Append(string.Format("&#{0};", char.ConvertToUtf32(c, text[++i])));
                }
                else if (c > 127) // special chars
                {
                    // For example, 'é' (233) becomes "&#233;". An unpaired surrogate is written as
                    // its own numeric value.
                    sb.Append(string.Format("&#{0};", (int)c));
                }
                else
                {
                    sb.Append(c);
                }
            }

            return sb.ToString();
        }

        //########################################################################
        //# Replace text in the document
        public void Replace(string Find, string Replace)
        {
            // Replaces every occurrence in the whole buffer, including text from earlier calls.
            // The browser shows the change only after the next Render.
            strHTML.Replace(Find, Replace);
        }

        public override string ToString()
        {
            return strHTML.ToString();
        }

        public void Save(string FileName)
        {
            // Encoding.UTF8 writes a byte order mark, whereas the writer in Render uses
            // StreamWriter's default UTF-8 without one.
            StreamWriter tw = new StreamWriter(FileName, false, Encoding.UTF8);
            tw.Write(strHTML.ToString());
            tw.Flush();
            tw.Close();
        }

        public string GetHTML()
        { return this.strHTML.ToString(); }

        /// <summary>
        /// Creates < img src=file.. ><
        /// </summary>
        public void Image(string FileName)
        {
            // Passes empty width, height and attributes, so only src is written.
            Image(FileName, string.Empty, string.Empty, "");
        }

        /// <summary>
        /// Creates < img src="source" width="w" height="h">
        /// </summary>
        public void Image(string FileName, string Width = "", string Height = "", string Attributes = "")
        {
            // Spaces in src become %20. Width and height are added only when non-empty, and
            // Attributes is appended verbatim after a space.
            string line = "<img src=\"" + FixFileName(FileName) + "\"";

            if (!string.IsNullOrEmpty(Width))
            {
                line = line + " width=\"" + Width + "\"";
            }

            if (!string.IsNullOrEmpty(Height))
            {
                line = line + " height=\"" + Height + "\"";
            }

            if (!string.IsNullOrEmpty(Attributes))
            {
                line = line + " " + Attributes;
            }

            WriteLine(line + " >");
        }

        /// <summary>
        /// Creates < img src="source" width="w" height="h">
        /// </summary>
        public void Image2(string FileName, string FileName2, string Width = "", string Height = "", string Attributes = "")
        {
            string line = "<img src=\"" + FixFileName(FileName) + "\"";

            if (!string.IsNullOrEmpty(Width))
            {
                line += " width=\"" + Width + "\"";
            }

            if (!string.IsNullOrEmpty(Height))
            {
                line += " height=\"" + Height + "\"";
            }

            if (!string.IsNullOrEmpty(Attributes))
            {
                line += " " + Attributes;
            }

            // iii is static, so ids keep counting across every control in the process: the first
            // call writes XX1, the next XX2, and so on.
            iii++;
            line += string.Format("id=\"XX{0}\"", iii);
            // FileName2 goes in unchanged, without the %20 replacement applied to src.
            line += "data-zoom-image=\"" + FileName2 + "\"";

            WriteLine(line + " >");
        }


        //########################################################################
        //# Creates << img src="data:image/png;base64...
        //########################################################################
        public void ImageBase64(string Base64)
        {
            // Labels the data as image/png and embeds it in the page, so the rendered file needs
            // no separate image file.
            WriteLine("<img src=\"data:image/png;base64," + Base64 + "\" />");
        }

        /// <summary>
        /// Creates < img src="source" width="w" height="h">
        /// </summary>
        public void ImageBase64(string Base64, string Width = "", string Height = "")
        {
            // Same data URI, with width and height written only when non-empty.
            string line = "<img src=\"data:image/png;base64," + Base64 + "\" ";

            if (!string.IsNullOrEmpty(Width))
            {
                line = line + " width=\"" + Width + "\"";
            }

            if (!string.IsNullOrEmpty(Height))
            {
                line = line + " height=\"" + Height + "\"";
            }

            WriteLine(line + " >");
        }

        //########################################################################
        //# Creates << img src="data:image/png;base64...
        //########################################################################
        public void Image(Image Bitmap)
        {
            if (Bitmap == null)
            {
                return;
            }

            // The image is encoded as PNG into memory and embedded as base64, so it lives inside
            // the page itself. A null image writes nothing.
            MemoryStream oMS = new MemoryStream();

            //PNG format gives great compression.....
            Bitmap.Save(oMS, ImageFormat.Png);
            ImageBase64(Convert.ToBase64String(oMS.ToArray()));
        }

        //########################################################################
        //# Creates << img src="data:image/png;base64...
        //########################################################################
        public void Image(Image Bitmap, string Width = "", string Height = "")
        {
            if (Bitmap == null)
            {
                return;
            }

            MemoryStream oMS = new MemoryStream();

            //PNG format gives great compression.....
            Bitmap.Save(oMS, ImageFormat.Png);
            ImageBase64(Convert.ToBase64String(oMS.ToArray()), Width, Height);
        }

        public void BusyImage()
        {
            try
            {
                // Saves the Busy resource to a temp file and links to it by path. Any exception is
                // swallowed, in which case no image tag is written.
                string FileName = TO.FormatTempFileName("Busy.gif", "", "");
                Resources.Busy.Save(FileName);
                this.Image(FileName);
            }
            catch
            {

            }
        }
        #region CSS Management

        /// <summary>
        /// Creates < Style >
        /// </summary>
        public void Style()
        {
            WriteLine("<STYLE>", 1);
        }

        /// <summary>
        /// Creates < / Style >x.ToString();
        /// </summary>
        public void Style_()
        {
            WriteLine("</STYLE>", -1);
        }

        /// <summary>
        /// Creates < Style ClassName> Style < / Style >x.ToString();
        /// </summary>
        public void StyleClass(string ClassName, string Style)
        {
            // The doubled braces in the format are literal, so StyleClass("warn", "color:red")
            // writes ".warn {color:red}".
            WriteLine(".{0} " + "{{{1}}}", ClassName, Style);
        }

        /// <summary>
        /// Creates < Style ClassName> Style < / Style >x.ToString();
        /// </summary>
        public void StyleDef(string ClassName, string Style)
        {
            // Same without the leading dot, for element or other selectors: StyleDef("td",
            // "padding:2px") gives "td {padding:2px}".
            WriteLine("{0} " + "{{{1}}}", ClassName, Style);
        }
        #endregion CSS Management

        /// <summary>
        /// Shared by all instances; only Image2 increments it.
        /// </summary>
        private static Int32 iii = 0;

        #region Data Tables

        public void AddTable(System.Data.DataTable source, string LinkFields = "", string UniqueFields = "", bool ShowHeader = true, bool HideUUIDFields = true)
        {
            // Wraps the DataTable in a default DataView, which keeps its row order.
            AddTable(new DataView(source), LinkFields, UniqueFields, ShowHeader, HideUUIDFields);
        }

        public void AddTable(System.Data.DataView source, string LinkFields = "", string UniqueFields = "", bool ShowHeader = true, bool HideUUIDFields = true)
        {
            // Saved so that a failure anywhere below can cut the buffer and the depth back,
            // leaving no half-written table.
            int startLength = strHTML.Length;
            int startIndent = mintIndent;
            try
            {
                Dictionary<string, List<string>> UniqueColumns = new Dictionary<string, List<string>>();
                // Names are split on ',' without trimming, so "A, B" yields the key " B", which
                // matches no column. A repeated name makes Dictionary.Add throw, and the whole
                // table is rolled back.
                if (UniqueFields.Trim().Length > 0)
                {
                    foreach (string field in UniqueFields.Split(','))
                    {
                        UniqueColumns.Add(field, new List<string>());
                    }
                }

                string Bgcolor;
                string ForeColor;
                int COUNT = 0;
                string clr;
                bool isFirst = true;

                //########################
                List<string> Links = new List<string>(LinkFields.Split(','));
                // Goes through Table(string), which also resets the row alternation flag.
                this.Table("border=\"0\" cellSpacing=\"0\" cellPadding=\"5\" width=\"1%\"");
                if (ShowHeader)
                {
                    this.TableRow();
                    foreach (DataColumn col in source.Table.Columns)
                    {
                        // Columns whose names contain "UUID" or "__ForeColor", tested with the
                        // two-argument Contains extension, are hidden unless HideUUIDFields is
                        // false. The body cells use the same test, so header and body columns stay
                        // aligned.
                        if (!(col.ColumnName.Contains("UUID", true) || col.ColumnName.Contains("__ForeColor", true)) || !HideUUIDFields)
                        {
                            // The header markup is ASCII, so the encoding inside TableCell keeps
                            // the font and b tags intact.
                            this.TableCell("nowrap bgcolor=\"#000080\"", "<font color=\"#FFFFFF\"><b>" + col.ColumnName + "</b></font>");
                        }
                    }
                    this.TableRow_();
                }

                //#######################
                //Pre-Screen for duplicates
                //#######################
                List<DataRowView> SourceProcessed = new List<DataRowView>();

                // A row is kept only if every one of its unique-column values is new, but values
                // are recorded even from rows that get dropped. Trace with UniqueFields "A,B": row
                // (1,x) is kept; row (1,y) is dropped but y is recorded; row (2,y) is dropped
                // because y was already seen.
                foreach (DataRowView row in source)
                {
                    bool ok = true;

                    foreach (DataColumn col in source.Table.Columns)
                    {

                        if (UniqueColumns.ContainsKey(col.ColumnName))
                        {
                            string val = SafeToString(row[col.ColumnName]);
                            if (UniqueColumns[col.ColumnName].Contains(val))
                            {
                                ok = false;
                            }
                            else
                            {
                                UniqueColumns[col.ColumnName].Add(val);
                            }
                        }
                    }

                    if (ok) { SourceProcessed.Add(row); }
                }

                foreach (DataRowView row in SourceProcessed)
                {
                    isFirst = true;
                    // COUNT counts only kept rows, so the shading alternates white and #F7F3F7
                    // over the visible rows even when duplicates are dropped.
                    if (COUNT % 2 == 0)
                    {
                        Bgcolor = "bgcolor=\"#FFFFFF\"";
                    }
                    else
                    {
                        Bgcolor = "bgcolor=\"#F7F3F7\"";
                    }

                    // Optional per-row text color. A "__ForeColor" column supplies the hex digits
                    // without '#'; otherwise the row is black. The color goes on the TR as a
                    // style.
                    if (source.Table.Columns.Contains("__ForeColor"))
                    {
                        ForeColor = row.GetString("__ForeColor", "");
                    }
                    else
                    {
                        ForeColor = "000000";
                    }

                    this.TableRow("style=\"color: #" + ForeColor + "\"");

                    foreach (DataColumn col in source.Table.Columns)
                    {
                        if (!(col.ColumnName.Contains("UUID", true) || col.ColumnName.Contains("__ForeColor", true)) || !HideUUIDFields)
                        {
                            string val = SafeToString(row[col.ColumnName]);

                            // The alignment is this cell's own, so it leads the cell's attributes.
                            clr = IsNumeric(val) ? " align=\"right\" style=\"" : " style=\"";

                            // Every row after the first gets a 1px top border, and every visible
                            // cell after the first gets a 1px left border. For a numeric second
                            // cell in the second row the attributes read: bgcolor="#F7F3F7"
                            // align="right" style="border-top-style: solid; border-top-width: 1px;
                            // border-left-style: solid; border-left-width: 1px;" nowrap.
                            if (COUNT > 0)
                            {
                                clr += "border-top-style: solid; border-top-width: 1px; ";
                            }

                            if (!isFirst)
                            {
                                clr += "border-left-style: solid; border-left-width: 1px;";
                            }

                            clr += "\" nowrap";


                            if ((col.DataType == typeof(DateTime)))
                            {
                                // DateTime values are converted with SafeDataCaster.ToDateTime and
                                // printed with DateFormat.
                                this.TableCell(Bgcolor + clr, SafeDataCaster.ToDateTime(row[col.ColumnName]).ToString(this.DateFormat));
                            }
                            else
                            {

                                // Integer-typed columns whose lowercased name contains "date" are
                                // also shown as dates. isFirst is cleared before continue, because
                                // continue skips the clearing at the bottom of the loop.
                                if (col.ColumnName.ToLower().Contains("date"))
                                {
                                    if (col.DataType == typeof(Int32)
                                    || col.DataType == typeof(short)
                                    || col.DataType == typeof(int)
                                    || col.DataType == typeof(long))
                                    {
                                        this.TableCell(Bgcolor + clr, SafeDataCaster.ToDateTime(row[col.ColumnName]).ToString(this.DateFormat));
                                        if (isFirst) isFirst = false;
                                        continue;
                                    }
                                }
                                // Both the column type (IsNumeric extension) and the text have to
                                // look numeric. A null value arrives as NBSP, fails IsNumeric and
                                // takes the text branch. With the format below, 1234567.891 shows
                                // as "1,234,567.89" and 0.5 as "0.5", using current-culture
                                // separators.
                                if (col.IsNumeric() && IsNumeric(val))
                                {
                                    TableCell(Bgcolor + clr, string.Format("{0:###,###,###,##0.##}", double.Parse(val)));
                                }
                                else
                                {
                                    if (Links.Contains(col.ColumnName))
                                    {
                                        val = "<a href=\"find://" + val + "\">" + val + "</a>";
                                    }
                                    else if ((isFirst) && (Links.Contains("UUID")))
                                    {
                                        val = "<a href=\"find://" + SafeToString(row["UUID"]) + "\">" + val + "</a>";
                                    }

                                    this.TableCell(Bgcolor + clr, val);
                                }
                            }
                            if (isFirst) isFirst = false;
                        }
                    }
                    this.TableRow_();
                    // Counted after the row is closed, so the next row sees the updated parity and
                    // its top border.
                    COUNT++;
                }
                this.Table_();
            }
            catch (Exception ex)
            {
                // Truncating to the saved length drops everything this call wrote, while content
                // written before the call stays.
                strHTML.Length = startLength;
                mintIndent = startIndent;
                MessageBox.Show(ex.Message);
            }
        }

        public string LinkQuickFind(string QuickFind)
        {
            return "<a href=\"find://" + QuickFind + "\">" + QuickFind + "</a>";
        }
        public string LinkUUIDFind(string UUID, string Caption)
        {
            return "<a href=\"find://" + UUID + "\">" + Caption + "</a>";
        }

        public bool IsNumeric(string val)
        {
            // NumberStyles.Any with the current culture accepts signs, thousands separators,
            // currency symbols and exponents. For example, "1,200" counts as numeric in an English
            // culture and is right-aligned.
            return (double.TryParse(val, System.Globalization.NumberStyles.Any,
                System.Globalization.CultureInfo.CurrentCulture, out double x));
        }

        internal static string SafeToString(Object Value)
        {
            // DBNull and null both become NBSP, so empty cells still hold content.
            if (Value is System.DBNull || Value == null)
            {
                return HTMLBrowser.NBSP;
            }

            // A throwing ToString also yields NBSP instead of failing the whole table.
            try
            {
                return Value.ToString();
            }
            catch
            {
            }

            return HTMLBrowser.NBSP;
        }

        #endregion Data Tables

        public bool ShowToolbar
        {
            get { return toolbar.Visible; }
            set { toolbar.Visible = value; }
        }

        private string TempPath
        {
            get
            {
                // GetTempPath ends with a separator, but HTMLPath is concatenated as given. It
                // therefore needs a trailing separator: "C:\Reports\" with Title "Sales" gives
                // "C:\Reports\Sales.html".
                if (string.IsNullOrEmpty(this.HTMLPath))
                {
                    return System.IO.Path.GetTempPath();
                }
                else
                {
                    return this.HTMLPath;
                }
            }
        }

        public string FileSpec {
            // browser.Url is null before any page has loaded, and reading this property then
            // throws NullReferenceException.
            get
            { return browser.Url.ToString(); }
        }

        public bool ShowRefresh
        {
            get { return cmdRefresh.Visible; }
            set { cmdRefresh.Visible = value; }
        }

        private bool _blnAlternateRow;

        #endregion Public Methods

        #region General Navigation Functions
        public void Render(string HTML = "")
        {
            // A non-empty argument replaces the buffer; an empty one renders what the builder
            // methods wrote.
            if (!string.IsNullOrEmpty(HTML))
            {
                strHTML = new StringBuilder(HTML);
            }

            // The path depends only on TempPath and Title, so each Render with the same Title
            // overwrites the same file.
            _strFileName = this.TempPath + Title + ".html";
            try
            {
                using (StreamWriter sw = new StreamWriter(_strFileName))
                {
                    sw.Write(strHTML.ToString());
                    sw.Close();
                }
            }
            catch (Exception ex)
            {
                // On a write failure a message is shown and navigation is skipped, so the browser
                // keeps the previous page while _strFileName already holds the new path.
                MessageBox.Show(ex.Message);
                return;
            }

            try
            {
                if ((browser != null) && (!browser.IsDisposed))
                {
                    // The file path is let through by browser_Navigating, since it is not a find,
                    // cmd or http URL. Navigation exceptions are swallowed.
                    this.browser.Navigate(_strFileName);
                }
            }
            catch (Exception)
            {

            }
        }

        public void ShowPageSetupDialog()
        {
            // These wrappers open the WebBrowser's own dialogs, which act on the loaded page
            // rather than on strHTML.
            this.browser.ShowPageSetupDialog();
        }

        public void ShowPrintPreviewDialog()
        {
            this.browser.ShowPrintPreviewDialog();
        }

        public void ShowSaveAsDialog()
        {
            this.browser.ShowSaveAsDialog();
        }

        public void ShowPrintDialog()
        {
            this.browser.ShowPrintDialog();
        }

        public void AddToolStripItem(ToolStripItem item)
        {
            // Items are appended after the designer's items.
            this.toolbar.Items.Add(item);
        }

        public void DoPrint()
        {
            using (var PrintIt = new Process())
            {
                string SysDir = Environment.GetFolderPath(Environment.SpecialFolder.System);
                PrintIt.StartInfo.FileName = SysDir + @"\" + @"rundll32.exe";
                // Runs rundll32 on PrintHTML in the system mshtml.dll with the quoted path of the
                // last rendered file.
                PrintIt.StartInfo.Arguments = SysDir + @"\" + @"mshtml.dll,PrintHTML """ + _strFileName + @"""";
                // Disposing the Process object after Start releases only the handle; the started
                // process keeps running.
                PrintIt.Start();
            }
        }
        #endregion General Navigation Functions

        public void CopyReportToClipboard()
        {
            StringBuilder sb = new StringBuilder();

            // Reads the loaded page's HTML, so the clipboard matches what is shown, not strHTML.
            string m_HTML = browser.DocumentText;
            string htmlFragment;

            string LinkStrip = "<a.*>(.*)</a>";
            htmlFragment = Regex.Replace(m_HTML, LinkStrip, "$1");

            //############################
            string html = "Version:1.0\r\n                            StartHTML:<<<<<<<1\r\n                            EndHTML:<<<<<<<2\r\n                            StartFragment:<<<<<<<3\r\n                            EndFragment:<<<<<<<4";
            // The header's positions are filled in afterwards. Each "<<<<<<<n" placeholder is
            // eight characters, the same as its replacement, so the lengths measured below stay
            // valid.
            sb.Append(html);


            // StartHTML and StartFragment both get the header length, and EndHTML and EndFragment
            // the total length, so the whole stripped page is the fragment. A header length of
            // 250, for example, is written as "00000250".
            Combi CntPre = sb.Length;
            sb.Append(htmlFragment);
            Combi CntPost = sb.Length;

            sb.Replace("<<<<<<<1", To8CharsString(CntPre));
            sb.Replace("<<<<<<<2", To8CharsString(CntPost));
            sb.Replace("<<<<<<<3", To8CharsString(CntPre));
            sb.Replace("<<<<<<<4", To8CharsString(CntPost));

            Clipboard.Clear();
            // TextDataFormat.Html stores the text under the HTML clipboard format, which
            // SendReportToExcel and SendReportToWord then paste.
            Clipboard.SetText(sb.ToString(), TextDataFormat.Html);
        }

        private void cmdPrintSetup_Click(object sender, EventArgs e)
        {
            ShowPageSetupDialog();
        }

        private void cmdPrintPreview_Click(object sender, EventArgs e)
        {
            ShowPrintPreviewDialog();
        }

        private void cmdPrint_Click(object sender, EventArgs e)
        {
            ShowPrintDialog();
        }

        private void cmdFileSave_Click(object sender, EventArgs e)
        {
            ShowSaveAsDialog();
        }

        private void cmdCopy_Click(object sender, EventArgs e)
        {
            CopyReportToClipboard();
        }

        private void cmdFileSendMail_Click(object sender, EventArgs e)
        {
            SendMail();
        }

        public void SendMail()
        {
            try
            {
                // Sends Title and the last rendered file. Before any Render the file path is
                // empty, and any failure is shown in a message box.
                OutlookHelper.NewEMailWithAttachment(MailTo, MailToCc, Title, MailBody, _strFileName);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }
    }
}
