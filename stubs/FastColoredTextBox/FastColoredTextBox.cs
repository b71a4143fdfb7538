// Stand-in for the FastColoredTextBox control: a RichTextBox whose text is coloured by syntax
// (SQL) through RTF, and ColorHTML, which writes the same colouring as HTML.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace SYTAREX.UI.FastColoredTextBoxNS
{
    public enum Language { Custom, SQL }

    public class FastColoredTextBox : RichTextBox, System.ComponentModel.ISupportInitialize
    {
        static readonly Regex SqlTokens = new Regex(
            @"(?<comment>--[^\n]*|/\*.*?\*/)|(?<string>'(?:[^']|'')*'?)|(?<number>\b\d+(?:\.\d+)?\b)|(?<keyword>\b(?:SELECT|FROM|WHERE|AND|OR|NOT|IN|IS|NULL|LIKE|BETWEEN|EXISTS|INSERT|INTO|VALUES|UPDATE|SET|DELETE|CREATE|ALTER|DROP|TABLE|VIEW|INDEX|JOIN|INNER|LEFT|RIGHT|OUTER|FULL|CROSS|ON|AS|GROUP|BY|ORDER|HAVING|ASC|DESC|DISTINCT|TOP|UNION|ALL|CASE|WHEN|THEN|ELSE|END|DECLARE|BEGIN|COMMIT|ROLLBACK|TRANSACTION|EXEC|EXECUTE|PROCEDURE|RETURN|WITH|LIMIT|OFFSET)\b)",
            RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.Compiled);

        static readonly Dictionary<string, Color> TokenColors = new Dictionary<string, Color>
        {
            ["comment"] = Color.Green,
            ["string"] = Color.Brown,
            ["number"] = Color.Magenta,
            ["keyword"] = Color.Blue,
        };

        private Language _language = Language.Custom;
        private int _zoom = 100;
        private float _baseFontSize;

        public FastColoredTextBox()
        {
            Font = new Font(FontFamily.GenericMonospace, 9.75f);
            _baseFontSize = Font.Size;
            WordWrap = false;
        }

        public Language Language
        {
            get => _language;
            set { _language = value; Text = Text; }
        }

        public override string Text
        {
            get => base.Text;
            set
            {
                if (_language == Language.SQL)
                    base.Rtf = ToRtf(value ?? string.Empty);
                else
                    base.Text = value;
            }
        }

        public Size AutoScrollMinSize { get; set; }
        public Brush BackBrush { get; set; }
        public int CharHeight { get; set; } = 14;
        public int CharWidth { get; set; } = 8;
        public Color DisabledColor { get; set; }
        public bool IsReplaceMode { get; set; }
        public Padding Paddings { get; set; }
        public bool ShowLineNumbers { get; set; }

        /// <summary>
        /// The colour of the selection highlight.
        /// </summary>
        public new Color SelectionColor { get; set; }

        /// <summary>
        /// Text size in percent of the control's font.
        /// </summary>
        public int Zoom
        {
            get => _zoom;
            set
            {
                _zoom = value;
                Font = new Font(Font.FontFamily, _baseFontSize * value / 100f, Font.Style);
            }
        }

        public void BeginInit() { }

        public void EndInit() { }

        /// <summary>
        /// Moves the caret to the end of the text and scrolls to it.
        /// </summary>
        public void GoEnd()
        {
            SelectionStart = TextLength;
            SelectionLength = 0;
            ScrollToCaret();
        }

        static IEnumerable<(string Text, string Kind)> Tokens(string sql)
        {
            int pos = 0;
            foreach (Match match in SqlTokens.Matches(sql))
            {
                if (match.Index > pos)
                    yield return (sql.Substring(pos, match.Index - pos), null);
                string kind = null;
                foreach (var name in TokenColors.Keys)
                    if (match.Groups[name].Success)
                        kind = name;
                yield return (match.Value, kind);
                pos = match.Index + match.Length;
            }
            if (pos < sql.Length)
                yield return (sql.Substring(pos), null);
        }

        static string ToRtf(string text)
        {
            var kinds = new List<string>(TokenColors.Keys);
            var rtf = new StringBuilder(@"{\rtf1\ansi{\colortbl;");
            foreach (var kind in kinds)
                rtf.AppendFormat(@"\red{0}\green{1}\blue{2};", TokenColors[kind].R, TokenColors[kind].G, TokenColors[kind].B);
            rtf.Append("}");
            foreach (var (part, kind) in Tokens(text))
            {
                rtf.Append(@"\cf").Append(kind == null ? 0 : kinds.IndexOf(kind) + 1).Append(' ');
                foreach (char c in part)
                {
                    if (c == '\\' || c == '{' || c == '}') rtf.Append('\\').Append(c);
                    else if (c == '\n') rtf.Append(@"\par ");
                    else if (c == '\r') { }
                    else if (c > 127) rtf.Append(@"\u").Append((int)c).Append('?');
                    else rtf.Append(c);
                }
            }
            return rtf.Append('}').ToString();
        }

        /// <summary>
        /// The SQL as HTML inside &lt;pre&gt;, each keyword, string, number and comment in its colour.
        /// </summary>
        public static string ColorHTML(string sql)
        {
            var html = new StringBuilder("<pre>");
            foreach (var (part, kind) in Tokens(sql ?? string.Empty))
            {
                string encoded = WebUtility.HtmlEncode(part);
                if (kind == null)
                    html.Append(encoded);
                else
                    html.AppendFormat("<span style=\"color:{0}\">{1}</span>", ColorTranslator.ToHtml(TokenColors[kind]), encoded);
            }
            return html.Append("</pre>").ToString();
        }
    }
}
