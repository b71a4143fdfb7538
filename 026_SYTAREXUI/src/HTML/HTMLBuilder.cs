/*
 * Builds an HTML document as text in one StringBuilder buffer: each method appends a tag or line,
 * and ToString, GetHTML or Save read the result. Opening tags are written through WriteLine with
 * an indent of +1 and closing tags with -1, so one shared depth counter indents nested content;
 * callers must pair each opener with its closer, in order, for the depth to return to zero. A
 * typical document starts with HTMLStart, adds content and ends with HTMLEnd. The table helpers
 * share a row toggle that each Table overload resets and each TableRow flips, which drives
 * optional alternate cell colouring. AddTable renders a whole DataTable or DataView through these
 * same helpers.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using SYTAREX.Services;
using SYTAREX.UI.FastColoredTextBoxNS;
using SYTAREX.UI.Properties;
using SYTAREX.Extensions;

namespace SYTAREX.UI.HTML
{
    public class HTMLBuilder
    {

        /// <summary>
        /// Pattern AddTable uses for DateTime columns and for integer columns whose name contains
        /// "date".
        /// </summary>
        public string DateFormat { get; set; } = "yyyy.MM.dd";
        public string FindURIFormat { get; set; } = @"<a href=""find://{0}"">{1}</a>";

        /// <summary>
        /// Spaces written per indent level; with the default of 2, a line at depth 3 is prefixed by
        /// 6 spaces.
        /// </summary>
        public int IndentSpaces = 2;
        /// <summary>
        /// The whole document under construction; Clear and the HTMLStart overloads replace it
        /// rather than emptying it.
        /// </summary>
        private StringBuilder strHTML = new StringBuilder(string.Empty);
        public string Title = "HTML";

        /// <summary>
        /// Also serves as the placeholder for empty or null cell values in AddTable.
        /// </summary>
        public const string NBSP = "&nbsp;";
        public string TABLE_BACKCOLOR = "#000080";
        public string TABLE_FORECOLOR = "#FFFFFF";
        public bool TABLE_NOWRAP = true;

        public void AppendLine(string HTML)
        {
            WriteLine(HTML);
        }
        public void AppendLine(string Format, params object[] args)
        {
            WriteLine(Format, args);
        }

        /// <summary>
        /// Wraps syntax-coloured SQL in a div whose class is code; CleanAttributes turns the
        /// backticks into double quotes.
        /// </summary>
        public void SQL(string SQL)
        {
            Div("class=`code`");
            // The pre wrapper from ColorHTML is stripped, so line breaks in the SQL would collapse
            // like other whitespace; turning each Environment.NewLine into a BR keeps the lines
            // apart.
            WriteLine(FastColoredTextBox.ColorHTML(SQL).Replace("<pre>", string.Empty).Replace("</pre>", string.Empty).Replace(Environment.NewLine, @"<BR>"));
            Div_();
        }

        public void Clear()
        {
            // Only the buffer is replaced; the indent depth keeps whatever value it had.
            strHTML = new StringBuilder(string.Empty);
        }

        /// <summary>
        /// Writes HTML, HEAD with title, the optional default stylesheet and extra HEAD markup,
        /// then closes HEAD and opens BODY. Traced from depth 0: HTML raises it to 1, HEAD to 2,
        /// HEAD_ drops it to 1 and BODY raises it to 2, so body content gets 4 spaces with the
        /// default IndentSpaces and HTMLEnd brings depth back to 0.
        /// </summary>
        public void HTMLStart(string Title, bool IncludeDefaultStyleSheet = true, string HEAD = "")
        {
            // Resetting depth here means a new document starts flush left even if an earlier one
            // left tags open.
            mintIndent = 0;
            strHTML = new StringBuilder(string.Empty);
            this.Title = Title;

            HTML();
            Head();
            WriteLine("<title>" + Title + "</title>");
            if (IncludeDefaultStyleSheet)
            {
                // Resources.Stylesheet is inlined inside a style element rather than linked, so
                // the document carries its styles itself.
                WriteLine("<style type=\"text/css\">" + Resources.Stylesheet + "</style>");
            }
            
            if (!String.IsNullOrEmpty(HEAD))
                WriteLine(HEAD);

            Head_();
            Body();
        }
        
        /// <summary>
        /// Same skeleton with caller-supplied CSS; the default extra line is a meta tag. Unlike the
        /// other overload it does not reset the indent depth.
        /// </summary>
        public void HTMLStart(string Title, string Styles, string lines = "<meta http-equiv=\"X-UA-Compatible\" content=\"IE = edge\" />")
        {
            strHTML = new StringBuilder(string.Empty);
            this.Title = Title;

            HTML();
            Head(Title, Styles, lines);
            Body();
        }

        /// <summary>
        /// Returns qnty copies of &amp;nbsp; as one string; zero or a negative count gives an empty
        /// string. Example: 3 gives &amp;nbsp;&amp;nbsp;&amp;nbsp;.
        /// </summary>
        public static string NBSP_(int qnty)
        {
            string v = string.Empty;
            for (var i = 0; i < qnty; i++)
                v += NBSP;
            return v;
        }

        /// <summary>
        /// Resets only the buffer; nothing is written, so no HTML, HEAD or BODY tag is opened.
        /// </summary>
        public void HTMLStart()
        {
            strHTML = new StringBuilder(string.Empty);
        }

        /// <summary>
        /// Closes BODY then HTML, undoing the two levels HTMLStart leaves open; each closer lowers
        /// depth before it is written, so both line up with their openers.
        /// </summary>
        public void HTMLEnd()
        {
            Body_();
            HTML_();
        }

        public void HTML()
        {
            WriteLine("<HTML>", 1);
        }
        public void HTML_()
        {
            WriteLine("</HTML>", -1);
        }

        public void Head(string Title)
        {
            Head();
            WriteLine("<title>" + Title + "</title>");
            Head_();
        }
        /// <summary>
        /// Styles is placed inside a style element as given; lines, when not empty, adds raw markup
        /// after it inside HEAD.
        /// </summary>
        public void Head(string Title, string Styles, string lines = "")
        {
            Head();
            WriteLine("<title>" + Title + "</title>");
            WriteLine("<style type=\"text/css\">" + Styles + "</style>");
            if (!String.IsNullOrEmpty(lines))
                WriteLine(lines);

            Head_();
        }

        /// <summary>
        /// Append adds at the end of the buffer with no indentation or line break, so the anchor
        /// continues whatever was written last and must be closed with A_.
        /// </summary>
        public void A(string URL)
        {
            Append(@"<a href=""" + URL + "\">");
        }
        /// <summary>
        /// Writes a complete anchor inline; the link text comes from string.Format, so literal
        /// braces in Format must be doubled.
        /// </summary>
        public void A(string URL, string Format, params object[] args)
        {
            Append(@"<a href=""" + URL + "\">" + string.Format(Format, args) + "</a>");

        }
        public void A_()
        {
            Append("</a>");
        }

        public void Head()
        {
            WriteLine("<HEAD>", 1);
        }
        public void Head_()
        {
            WriteLine("</HEAD>", -1);
        }

        public void Body()
        {
            WriteLine("<BODY>", 1);
        }
        public void Body_()
        {
            WriteLine("</BODY>", -1);
        }

        /// <summary>
        /// Attributes are written after CleanAttributes turns backticks into double quotes; with
        /// the default empty string the tag becomes &lt;DIV &gt;.
        /// </summary>
        public void Div(string Attributes = "")
        {
            WriteLine("<DIV " + CleanAttributes(Attributes) + ">", 1);
        }
        public void Div_()
        {
            WriteLine("</DIV>", -1);
        }
        public void Canvas(string Attributes = "")
        {
            WriteLine("<CANVAS " + CleanAttributes(Attributes) + ">", 1);
        }
        public void Canvas_()
        {
            WriteLine("</CANVAS>", -1);
        }
        public void Script()
        {
            WriteLine("<SCRIPT>", 1);
        }
        public void Script_()
        {
            WriteLine("</SCRIPT>", -1);
        }

        public void Span(string Attributes)
        {
            WriteLine("<SPAN " + CleanAttributes(Attributes) + ">", 1);
        }
        public void Span_()
        {
            WriteLine("</SPAN>", -1);
        }

        /// <summary>
        /// Text passes through HTMLEncodeSpecialChars, which only escapes characters above 127, so
        /// markup such as &lt; or &amp; in Text reaches the output unchanged.
        /// </summary>
        public void P(string Text)
        {
            WriteLine(TextTag("P", Text));
        }
        /// <summary>
        /// Backticks in Format are also turned into double quotes before formatting, so the
        /// paragraph text cannot contain a literal backtick.
        /// </summary>
        public void P(string Attributes, string Format, params object[] args)
        {
            WriteLine(TextTag("P", Attributes, HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }
        public void P(string Format, params object[] args)
        {
            WriteLine(TextTag("P", string.Format(Format, args)));
        }
        /// <summary>
        /// The no-argument openers raise depth so the lines that follow are indented until the
        /// matching closer lowers it.
        /// </summary>
        public void P()
        {
            WriteLine("<P>", 1);
        }
        public void P_()
        {
            WriteLine("</P>", -1);
        }

        public void H1(string Text)
        {
            WriteLine(TextTag("H1", Text));
        }
        public void H1(string Format, params object[] args)
        {
            WriteLine(TextTag("H1", string.Format(Format, args)));
        }
        public void H1()
        {
            WriteLine("<H1>", 1);
        }
        public void H1_()
        {
            WriteLine("</H1>", -1);
        }

        public void H2(string Text)
        {
            WriteLine(TextTag("H2", Text));
        }
        public void H2(string Format, params object[] args)
        {
            WriteLine(TextTag("H2", string.Format(Format, args)));
        }
        public void H2()
        {
            WriteLine("<H2>", 1);
        }
        public void H2_()
        {
            WriteLine("</H2>", -1);
        }

        public void H3(string Text)
        {
            WriteLine(TextTag("H3", Text));
        }
        public void H3(string Format, params object[] args)
        {
            WriteLine(TextTag("H3", string.Format(Format, args)));
        }
        public void H4(string Format, params object[] args)
        {
            WriteLine(TextTag("H4", string.Format(Format, args)));
        }
        public void H5(string Format, params object[] args)
        {
            WriteLine(TextTag("H5", string.Format(Format, args)));
        }
        public void H6(string Format, params object[] args)
        {
            WriteLine(TextTag("H6", string.Format(Format, args)));
        }
        public void H3()
        {
            WriteLine("<H3>", 1);
        }
        public void H3_()
        {
            WriteLine("</H3>", -1);
        }

        public void HD1(string Text)
        {
            WriteLine(TextTag("span class='HD1'", Text));
        }
        
        public void HD1(string Format, params object[] args)
        {
            WriteLine(TextTag("span class='HD1'", string.Format(Format, args)));
        }
        /// <summary>
        /// Block form of the HD1 span: opens it and raises depth; HD1_ closes it.
        /// </summary>
        public void HD1()
        {
            WriteLine("<span class='HD1'>", 1);
        }
        public void HD1_()
        {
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

        /// <summary>
        /// The item is written on one line with no depth change, so it sits at the current level
        /// inside an OL or UL.
        /// </summary>
        public void ListItem(string Text)
        {
            WriteLine("<LI>" + HTMLEncodeSpecialChars(Text) + "</LI>");
        }
        public void ListItem(string Format, params object[] args)
        {
            WriteLine("<LI>" + HTMLEncodeSpecialChars(string.Format(Format, args)) + "</LI>");
        }
        /// <summary>
        /// ListItem and ListItem_ do not change depth, unlike the other openers, so content between
        /// them is indented like the LI tags themselves.
        /// </summary>
        public void ListItem()
        {
            WriteLine("<LI>");
        }
        public void ListItem_()
        {
            WriteLine("</LI>");
        }
        public void ListOrdered()
        {
            WriteLine("<OL>", 1);
        }
        public void ListOrdered_()
        {
            WriteLine("</OL>", -1);
        }
        public void ListUnOrdered()
        {
            WriteLine("<UL>", 1);
        }
        public void ListUnOrdered_()
        {
            WriteLine("</UL>", -1);
        }

        /// <summary>
        /// Raw append used by the inline helpers; it bypasses indentation and newline handling.
        /// </summary>
        private void Append(string HTML)
        {
            strHTML.Append(HTML);
        }

        public void WriteLine(string Line = "")
        {
            WriteLine(Line, 0);
        }
        /// <summary>
        /// Formats first, so braces in Format must be doubled; a call with a single string binds to
        /// the non-params overload instead and writes braces unchanged.
        /// </summary>
        public void WriteLine(string Format, params object[] args)
        {
            WriteLine(string.Format(Format, args), 0);
        }

        /// <summary>
        /// Core writer behind every tag method. A negative Indent is applied before writing so a
        /// closing tag lines up with its opener, a positive one after, so only what follows is
        /// deeper; depth is clamped at zero. Example with IndentSpaces 2 at depth 2: &lt;TR&gt;
        /// gets 4 spaces and depth becomes 3; the matching &lt;/TR&gt; first drops depth to 2 and
        /// is also written with 4 spaces.
        /// </summary>
        public void WriteLine(string Line, int Indent)
        {
            if (Indent < 0)
                mintIndent += Indent;
            if (mintIndent < 0)
                mintIndent = 0;

            strHTML.AppendLine(new string(' ', mintIndent * IndentSpaces) + Line);

            if (Indent > 0)
                mintIndent += Indent;

        }
        public void WriteLineBreak(string Line)
        {
            WriteLine(Line + " <br>", 0);
        }
        /// <summary>
        /// Unlike WriteLine(Line, Indent), this applies Indent after writing whatever its sign and
        /// does not clamp depth at zero.
        /// </summary>
        public void WriteLineBreak(string Line, int Indent)
        {
            strHTML.AppendLine(new string(' ', mintIndent * IndentSpaces) + Line + " <br>");
            mintIndent += Indent;
        }

        /// <summary>
        /// Only spaces are escaped, as %20, so a file path containing spaces can be used as an img
        /// src.
        /// </summary>
        private string FixFileName(string FileName)
        {
            return FileName.Replace(@" ", @"%20");
        }

        /// <summary>
        /// Text is escaped with HTMLEncodeSpecialChars; Tag is inserted as given in both the
        /// opening and the closing tag.
        /// </summary>
        private string TextTag(string Tag, string Text)
        {
            return "<" + Tag + ">" + HTMLEncodeSpecialChars(Text) + "</" + Tag + ">";
        }
        private string TextTag(string Tag, string Attributes, string Text)
        {
            return "<" + Tag + " " + CleanAttributes(Attributes) + ">" + HTMLEncodeSpecialChars(Text) + "</" + Tag + ">";
        }
        /// <summary>
        /// Lets callers write attribute values in backticks, e.g. class=`code` becomes
        /// class="code", avoiding escaped quotes in C# strings.
        /// </summary>
        private string CleanAttributes(string Attributes)
        {
            return Attributes.Replace('`', '"');
        }

        /// <summary>
        /// Every Table overload resets the row toggle, so the first TableRow of each table flips it
        /// to true and gets the alternate colour when DoAlternateRowColoring is set; rows 1, 3, 5
        /// and so on are coloured.
        /// </summary>
        public void Table()
        {
            WriteLine("<TABLE>", 1);
            _blnAlternateRow = false;
        }
        public void TableClass(string Class)
        { 
            WriteLine("<TABLE " + CleanAttributes("class='" + Class + "'") + ">", 1);
            _blnAlternateRow = false;
        }
        
        public void Table(string Attributes)
        {
            WriteLine("<TABLE " + CleanAttributes(Attributes) + ">", 1);
            _blnAlternateRow = false;
        }
        public void Table_()
        {
            WriteLine("</TABLE>", -1);
        }

        public void THead()
        {
            WriteLine("<THEAD>", 1);
        }
        public void THead_()
        {
            WriteLine("</THEAD>", -1);
        }

        public void TableRow()
        {
            _blnAlternateRow = !_blnAlternateRow;
            WriteLine("<TR>", 1);
        }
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
        public void TableRow_()
        {
            WriteLine("</TR>", -1);
        }

        /// <summary>
        /// When colouring is on and the row toggle is set, a bgcolor attribute from
        /// AlternateRowColor is appended to the caller's attributes before they are cleaned.
        /// </summary>
        public void TableCell(string Attributes)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
                Attributes += " bgcolor=\"" + ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            WriteLine("<TD " + CleanAttributes(Attributes) + ">", 1);
        }
        public void TableCell(string Attributes, string Text)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
                Attributes += " bgcolor=\"" + ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            // Text is encoded here and again inside TextTag; the second pass changes nothing
            // because the first leaves only ASCII characters.
            WriteLine(TextTag("TD", Attributes, HTMLEncodeSpecialChars(Text)));
        }
        public void TableCell(string Attributes, string Format, params object[] args)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
                Attributes += " bgcolor=\"" + ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            WriteLine(TextTag("TD", Attributes, HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }
        /// <summary>
        /// No alternate colouring is applied, and the empty attribute string yields a tag written
        /// as &lt;TD &gt;.
        /// </summary>
        public void TableCellText(string Format, params object[] args)
        {
            WriteLine(TextTag("TD", string.Empty, HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }
        public void TableCellText(string Text)
        {
            // An empty cell gets &nbsp; so it still renders; that entity is plain ASCII and passes
            // through encoding unchanged. A null Text throws here.
            if (Text.Length == 0)
                Text = NBSP;
            WriteLine(TextTag("TD", Text));
        }

        public void TableCell()
        {
            WriteLine("<TD>", 1);
        }
        public void TableCell_()
        {
            WriteLine("</TD>", -1);
        }

        public void TableHeader(string Attributes)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
                Attributes += " bgcolor=\"" + ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            WriteLine("<TH " + CleanAttributes(Attributes) + ">", 1);
        }
        public void TableHeader(string Attributes, string Text)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
                Attributes += " bgcolor=\"" + ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            WriteLine(TextTag("TH", Attributes, HTMLEncodeSpecialChars(Text)));
        }
        public void TableHeader(string Attributes, string Format, params object[] args)
        {
            if (DoAlternateRowColoring && _blnAlternateRow)
                Attributes += " bgcolor=\"" + ColorTranslator.ToHtml(AlternateRowColor) + "\"";
            WriteLine(TextTag("TH", Attributes, HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }
        public void TableHeaderText(string Format, params object[] args)
        {
            WriteLine(TextTag("TH", string.Empty, HTMLEncodeSpecialChars(string.Format(CleanAttributes(Format), args))));
        }
        public void TableHeaderText(string Text)
        {
            if (Text.Length == 0)
                Text = NBSP;
            WriteLine(TextTag("TH", Text));
        }

        public void TableHeader()
        {
            WriteLine("<TH>", 1);
        }
        public void TableHeader_()
        {
            WriteLine("</TH>", -1);
        }
        /// <summary>
        /// Appends raw entities with no newline or indent, so they attach to the end of the buffer,
        /// which after a WriteLine is the start of the next line.
        /// </summary>
        public void HardSpace(int Qnty = 1)
        {
            for (int i = 0; i < Qnty; i++)
                strHTML.Append(NBSP);
        }

        public void BR(string attributes = "")
        {
            WriteLine("<br " + CleanAttributes(attributes) + " />", 0);
        }

        public void HR()
        {
            WriteLine("<hr />", 0);
        }

        public void Blockquote()
        {
            WriteLine("<blockquote>", 1);
        }
        public void Blockquote_()
        {
            WriteLine(@"</blockquote>", -1);
        }

        // Convert special characters to HTML safe equivelents
        public string HTMLEncodeSpecialChars(string text)
        {
            //sbBuilder for the return value
           StringBuilder sbBuilder = new StringBuilder();
           
           //convert the input string to a character array.
           string strTemp = text;
           // Null text fails at ToCharArray with a NullReferenceException; an empty string returns
           // an empty string.
           char[] chrArray = strTemp.ToCharArray();
           
           //loop through the characters
           for (int i = 0; i < chrArray.Length; i++)
           {
               char chrToCompare = chrArray[i];
                
               //get the Unicode code for the character
               int iCode = (int)chrToCompare;
               
               //Unicode characters greater than 127 MUST be converted to standard HTML entities.
               if (char.IsHighSurrogate(chrToCompare) && i + 1 < chrArray.Length && char.IsLowSurrogate(chrArray[i + 1]))
               {
                   // A valid surrogate pair is emitted as one decimal entity of the full code
                   // point: U+10000 arrives as D800 DC00 and becomes &#65536;, and i is then
                   // advanced past the low half.
                   sbBuilder.Append("&#" + char.ConvertToUtf32(chrToCompare, chrArray[i + 1]).ToString() + ";");
                   i++;
               }
               else if (iCode > 127)
               {
                   // Any other char above 127, including an unpaired surrogate, becomes a decimal
                   // entity of its UTF-16 value; é (233) becomes &#233;.
                   sbBuilder.Append("&#" + iCode.ToString() + ";");
               }
               else//not a converted character so stick it back in.
               {
                   // ASCII passes through untouched, including <, > and &, so callers may embed
                   // markup but must escape such characters themselves.
                   sbBuilder.Append(chrToCompare);
               }
           }
           return sbBuilder.ToString();
        }

        /// <summary>
        /// Runs over the whole buffer written so far, not just the last line.
        /// </summary>
        public void Replace(string Find, string Replace)
        {
            strHTML.Replace(Find, Replace);
        }

        public override string ToString()
        {
            return strHTML.ToString();
        }

        /// <summary>
        /// Overwrites the file and writes UTF-8; StreamWriter with Encoding.UTF8 emits a byte order
        /// mark.
        /// </summary>
        public void Save(string FileName)
        {
            var sw = new StreamWriter(FileName, false, Encoding.UTF8);
            sw.Write(strHTML.ToString());
            sw.Flush();
            sw.Close();
        }

        public string GetHTML()
        {
            return strHTML.ToString();
        }

        /// <summary>
        /// A one-argument call binds to this overload, which forwards empty values to the
        /// four-parameter one.
        /// </summary>
        public void Image(string FileName)
        {
            Image(FileName, string.Empty, string.Empty, @"");
        }

        public void Image(string FileName, string Width = "", string Height = "", string Attributes = "")
        {
            // This local string hides the buffer field of the same name; the assembled tag reaches
            // the buffer only through the WriteLine call below.
            var strHTML = "<img src=\"" + FixFileName(FileName) + "\"";
            if (!string.IsNullOrEmpty(Width))
                strHTML += " width=\"" + Width + "\"";
            if (!string.IsNullOrEmpty(Height))
                strHTML += " height=\"" + Height + "\"";
            if (!string.IsNullOrEmpty(Attributes))
                strHTML += " " + Attributes;
            // Width, Height and Attributes are added only when not empty; Attributes does not pass
            // through CleanAttributes, so backticks stay as they are.
            WriteLine(strHTML + " >");
        }

        /// <summary>
        /// The data URI always declares PNG, matching Image(Image), which encodes as PNG.
        /// </summary>
        public void ImageBase64(string Base64)
        {
            WriteLine("<img src=\"data:image/png;base64," + Base64 + "\" />");
        }
        /// <summary>
        /// A null image writes nothing; otherwise the bitmap is PNG-encoded in memory and embedded
        /// as base64, so the page needs no external file.
        /// </summary>
        public void Image(Image Bitmap)
        {
            if (Bitmap == null)
                return;

            var ms = new MemoryStream();
            Bitmap.Save(ms, ImageFormat.Png);

            ImageBase64(Convert.ToBase64String(ms.ToArray()));
        }
        /// <summary>
        /// The Busy resource is saved to a temp file and referenced by path; if saving fails, the
        /// exception is swallowed and no img line is written.
        /// </summary>
        public void BusyImage()
        {
            try 
            {
                var FilePath = Utility.FormatTempFileName("Busy.gif", "", "");
                Resources.Busy.Save(FilePath);
                Image(FilePath);
            }
            catch { ;}
        }


        public void Style()
        {
            WriteLine("<STYLE>", 1);
        }
        public void Style_()
        {
            WriteLine("</STYLE>", -1);
        }

        public void StyleClass(string ClassName, string Style)
        {
            // Doubled braces become literal braces after string.Format: StyleClass("warn",
            // "color:red") writes .warn {color:red}.
            WriteLine(".{0} {{{1}}}", ClassName, Style);
        }
        public void StyleDef(string ClassName, string Style)
        {
            // Same as StyleClass without the leading dot, for element or other selectors.
            WriteLine("{0} {{{1}}}", ClassName, Style);
        }

        

        public void AddTable(DataTable source, string LinkFields = "", string UniqueFields = "", bool ShowHeader = true, bool HideUUIDFields = true, string excludeFields = "")
        {
            // Wraps the table in a new DataView so both overloads share one rendering path.
            AddTable(new DataView(source), LinkFields, UniqueFields, ShowHeader, HideUUIDFields, excludeFields);
        }
        /// <summary>
        /// LinkFields, UniqueFields and excludeFields are comma-separated column names compared
        /// exactly after Split, so spaces after commas become part of a name.
        /// </summary>
        public void AddTable(DataView source, string LinkFields = "", string UniqueFields = "", bool ShowHeader = true, bool HideUUIDFields = true, string excludeFields = "")
        {
            try 
            {
                // Maps each unique-field column name to the values already shown; a name listed
                // twice in UniqueFields makes Add throw, which the outer catch swallows before
                // anything is written.
                var h = new Dictionary<string, List<string>>();
                if (UniqueFields.Trim().Length > 0)
                {
                    foreach (var f in UniqueFields.Split(','))
                        h.Add(f, new List<string>());
                }

                // Splitting an empty string yields one empty entry, which matches no named column,
                // so the default excludes nothing.
                var excludes = excludeFields.Split(',').ToList();
                string bgcolor;
                string f1;
                int r = 0;
                bool FirstColumn = true;
                var links = new List<string>(LinkFields.Split(','));
                // Table resets the row toggle and the header row below flips it, so the alternate
                // colour state counts the header as a row.
                Table(@"border=""0"" cellSpacing=""0"" cellPadding=""5"" width=""1%""");
                if (ShowHeader)
                {
                    TableRow();
                    foreach (DataColumn c in source.Table.Columns)
                    {
                        if (!excludes.Contains(c.ColumnName))
                        { 
                            // Columns whose names match UUID or __ForeColor through the Contains
                            // extension are hidden unless HideUUIDFields is false; the same test
                            // is repeated for data cells so headers and values stay aligned.
                            if ((!c.ColumnName.Contains("UUID", true) && !c.ColumnName.Contains("__ForeColor", true)) || HideUUIDFields==false)
                                TableCell(@"nowrap bgcolor=""#000080""", @"<font color=""#FFFFFF""><b>" + WebUtility.HtmlEncode(c.ColumnName) + "</b></font>");
                        }
                    }
                    TableRow_();
                }

                var rows = new List<DataRowView>();
                // First pass filters rows: a row is kept only if none of its unique-field values
                // was seen before. Example with UniqueFields "Name" and names A, B, A: the third
                // row is dropped. A rejected row still records its values in the other unique
                // columns.
                foreach (DataRowView d1 in source)
                {
                    bool unique = true;
                    foreach (DataColumn c in source.Table.Columns)
                    {
                        if (h.ContainsKey(c.ColumnName))
                        {
                            // DBNull and null become &nbsp;, so all empty values count as one
                            // repeated value.
                            var s1 = SafeToString(d1[c.ColumnName]);
                            if (h[c.ColumnName].Contains(s1))
                                unique = false;
                            else
                                h[c.ColumnName].Add(s1);
                        }
                    }
                    if (unique)
                        rows.Add(d1);
                }

                // r counts rendered rows only, so the striping and the top border follow the
                // filtered list, not the source positions.
                foreach (DataRowView d1 in rows)
                {
                    FirstColumn = true;
                    
                    // Even r gives white, odd r the light grey that is also AlternateRowColor's
                    // default.
                    if (r % 2 == 0)
                        bgcolor = @"bgcolor=""#FFFFFF""";
                    else
                        bgcolor = @"bgcolor=""#F7F3F7""";
                     
                    string color;
                    // A __ForeColor column supplies a per-row text colour written after a #;
                    // otherwise the text is black.
                    if (source.Table.Columns.Contains("__ForeColor"))
                        color = d1.GetString("__ForeColor", "");
                    else
                        color = "000000";
                    // Backticks become &#96; before TableRow's CleanAttributes could turn them
                    // into double quotes and end the style attribute early.
                    TableRow(@"style=""color: #" + WebUtility.HtmlEncode(color).Replace("`", "&#96;") + "\"");
                    foreach (DataColumn c in source.Table.Columns)
                    {
                        if (excludes.Contains(c.ColumnName))
                            continue;
                        if ((!c.ColumnName.Contains("UUID", true) && !c.ColumnName.Contains("__ForeColor", true)) || HideUUIDFields == false)
                        { 
                            var s1 = SafeToString(d1[c.ColumnName]);
                            var t1 = CellText(s1);
                            
                            // Builds a style plus nowrap: every cell gets a light grey border
                            // colour, rows after the first a top border and columns after the
                            // first a left border. For r = 0 in the first column, f1 is style="
                            // border-color: LightGray; " followed by nowrap.
                            f1 = @" style="" border-color: LightGray; ";
                            if (r > 0)
                                f1 += "border-top-style: solid; border-top-width: 1px; ";
                            if (!FirstColumn)
                                f1 += "border-left-style: solid; border-left-width: 1px;";
                            f1 += @"""";

                            f1 += " nowrap";
                            // DateTime columns are formatted with DateFormat; integer columns
                            // whose lower-cased name contains date also go through
                            // SafeDataCaster.ToDateTime.
                            if (c.DataType == typeof(DateTime))
                                TableCell(bgcolor + f1, SafeDataCaster.ToDateTime(d1[c.ColumnName]).ToString(DateFormat));
                            else if (c.ColumnName.ToLower().Contains("date") && (c.DataType == typeof(int) || c.DataType == typeof(short) || c.DataType == typeof(int) || c.DataType == typeof(long)))
                                TableCell(bgcolor + f1, SafeDataCaster.ToDateTime(d1[c.ColumnName]).ToString(DateFormat));
                            else
                            {
                                if (links.Contains(c.ColumnName))
                                    TableCell(bgcolor + f1, string.Format(FindURIFormat, t1, t1));
                                else if (FirstColumn && links.Contains("UUID"))
                                    TableCell(bgcolor + f1, string.Format(FindURIFormat, CellText(SafeToString(d1["UUID"])), t1));
                                else if (IsNumeric(s1))
                                {
                                    // Right-aligns and re-formats with group separators and at
                                    // most two decimals: 1234567.891 becomes 1,234,567.89 under a
                                    // culture with comma grouping and dot decimals, while 5 stays
                                    // 5.
                                    TableCell(bgcolor + " align=\"right\"" + f1, string.Format("{0:###,###,###,##0.##}", double.Parse(s1, NumberStyles.Any, CultureInfo.CurrentCulture)));
                                }
                                else
                                    TableCell(bgcolor + f1, t1);
                            }
                            
                            // Cleared only after a shown column, so excluded or hidden leading
                            // columns never take the first-column role.
                            if (FirstColumn)
                                FirstColumn = false;
                        }
                    }
                    TableRow_();
                    // Incremented after each rendered row, driving the striping and the top border
                    // of the next one.
                    r++;
                }
                Table_();
            }
            catch(Exception )
            {
                // Any exception stops rendering silently; lines already written stay in the buffer
                // and the caller gets no signal.
                ;
            }
        }

        /// <summary>
        /// Leaves the &amp;nbsp; placeholder as it is so empty cells render as a space; any other
        /// value is HTML-encoded with WebUtility.
        /// </summary>
        private static string CellText(string Value)
        {
            if (Value == NBSP)
                return Value;
            return WebUtility.HtmlEncode(Value);
        }

        /// <summary>
        /// Parses with NumberStyles.Any and the current culture, so currency symbols, thousands
        /// separators and exponents are accepted; the parsed value is discarded.
        /// </summary>
        public bool IsNumeric(string val)
        {
            double num;
            return double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out num);
        }

        /// <summary>
        /// Turns a cell value into text, using &amp;nbsp; for DBNull, for null and when ToString
        /// throws.
        /// </summary>
        internal static string SafeToString(object Value)
        {
            if (Value is DBNull || Value==null)
                return NBSP;
            else
                try
                {
                    return Value.ToString();
                }
                catch
                {
                }
            return NBSP;
        }



        /// <summary>
        /// Current nesting depth used by WriteLine; changed by the WriteLine and WriteLineBreak
        /// indent arguments and reset to zero by HTMLStart(Title, bool, string).
        /// </summary>
        private int mintIndent;
        /// <summary>
        /// Off by default; when set, the attribute-taking TableCell and TableHeader overloads
        /// colour cells in every other row.
        /// </summary>
        public bool DoAlternateRowColoring;
        private bool _blnAlternateRow = false;
        /// <summary>
        /// ColorTranslator.ToHtml writes this as #F7F3F7, the same shade AddTable uses for odd
        /// rows.
        /// </summary>
        public Color AlternateRowColor = Color.FromArgb(247, 243, 247);

       
    }
}
