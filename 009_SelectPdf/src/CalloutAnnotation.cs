/*
 * Reads, writes and renders a callout annotation whose settings live in a PDF property dictionary
 * reached through GetProperties(). Most getters re-parse that dictionary on every call and try
 * several sources in turn: a numeric array, a style string, a text entry, and finally the parsed
 * normal appearance stream. Setters write entries back and also keep values in fields. Draw drives
 * rendering: CreateAppearance builds a new appearance page only when the annotation is dirty, and
 * the line and arrow are drawn only after ComputeBounds has refreshed pagePoints. The appearance
 * bytes, the ContentParser and the parsed operations are held in fields and shared by the reading
 * methods.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;

/// <summary>
/// Keeps two point arrays that differ by a Y flip against the page height: points as returned by
/// GetPoints, and pagePoints as used for drawing. Getters mostly re-read the dictionary, so the
/// fields act as caches or fallbacks rather than as the source of truth.
/// </summary>
internal sealed class CalloutAnnotation : Annotation3
{
    /// <summary>
    /// Callout points with Y flipped against the page height by ReadPoints and SetPoints. The array
    /// starts empty rather than null, so the Length checks in the drawing code never meet null.
    /// </summary>
    private PointF[] points = new PointF[0];
    /// <summary>
    /// Points flipped back by ComputePagePoints. They are only as current as the last ComputeBounds
    /// call, and DrawCalloutLine and DrawArrowHead read them without refreshing them.
    /// </summary>
    private PointF[] pagePoints = new PointF[0];
    /// <summary>
    /// Only the setter writes this field; GetLineStartStyle ignores it and re-reads the dictionary.
    /// </summary>
    private LineEndingStyle lineStartStyle;
    /// <summary>
    /// Cache filled by SetFont, ReadFont or ReadAppearanceStyle. It stays null when none of their
    /// sources yields a font.
    /// </summary>
    private MeasuredText font;
    private DeviceColor textColor;
    /// <summary>
    /// Only the setter writes this field, and the getter never reads the value back from the
    /// dictionary, so the field holds the enum default until it is set.
    /// </summary>
    private LineEndingSide lineEndStyle;
    private DeviceColor fillColor;
    private DocumentWriter2 writer;
    private string contents;
    /// <summary>
    /// Set by SetTextColor. Once true, ReadTextColor no longer lets rich-text colour runs replace
    /// the colour.
    /// </summary>
    private bool textColorSet;
    private bool useAppearance;
    /// <summary>
    /// Chooses in ReadContents between the stored contents entry and text decoded from the
    /// appearance stream.
    /// </summary>
    private bool isEditing;
    /// <summary>
    /// Collects decoded appearance bytes, each batch followed by a separator. Both reading methods
    /// clear it before appending the current stream.
    /// </summary>
    private MemoryStream appearanceStream;
    private ChildList2 contentChildren;
    /// <summary>
    /// Rebuilt from the collected bytes on every read, so Parse always sees the current
    /// appearance stream.
    /// </summary>
    private ContentParser contentParser;

    /// <summary>
    /// A null text throws before the dictionary is touched; the properties are then loaded before
    /// the writer field is stored.
    /// </summary>
    internal CalloutAnnotation(PropertyBag3 properties, DocumentWriter2 writer, RectangleF bounds, string text)
      : base(properties, writer)
    {
        if (text == null)
            throw new ArgumentNullException(StringResolver.Decode(-75578404));
        LoadProperties(properties);
        this.writer = writer;
    }

    /// <summary>
    /// Created on first request and then cached. The edit handler is built with true and the view
    /// handler with false, over the same owner and properties.
    /// </summary>
    public SelectionSet GetEditHandler() => this.editHandler ?? (this.editHandler = new SelectionSet(this.GetOwner(), this.GetProperties(), true));

    public SelectionSet GetViewHandler() => this.viewHandler ?? (this.viewHandler = new SelectionSet(this.GetOwner(), this.GetProperties(), false));

    /// <summary>
    /// Re-reads the dictionary on every call; ReadLineStartStyle supplies the default.
    /// </summary>
    public LineEndingStyle GetLineStartStyle() => this.ReadLineStartStyle();

    /// <summary>
    /// Writes the enum name as a name entry. The field is updated too, but GetLineStartStyle reads
    /// the entry, not the field.
    /// </summary>
    public void SetLineStartStyle(LineEndingStyle value)
    {
        this.lineStartStyle = value;
        this.GetProperties().SetEntry(StringResolver.Decode(-75577386), (PdfObject2)new PdfName(this.lineStartStyle.ToString()));
    }

    /// <summary>
    /// The cached text is used only while it is non-empty; an empty cache falls through to
    /// ReadContents on every call.
    /// </summary>
    public string GetContents() => !string.IsNullOrEmpty(this.contents) ? this.contents : this.ReadContents();

    public void SetContents(string value)
    {
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75623356));
        // Equal text returns early, so an unchanged value causes no dictionary write.
        if (!(this.contents != value))
            return;
        this.contents = value;
        this.GetProperties().SetText(StringResolver.Decode(-75671123), this.contents);
    }

    internal bool GetIsEditing() => this.isEditing;

    internal void SetIsEditing(bool value) => this.isEditing = value;

    public LineEndingSide GetLineEndStyle() => this.lineEndStyle;

    public void SetLineEndStyle(LineEndingSide value)
    {
        this.lineEndStyle = value;
        this.GetProperties().SetEntry(StringResolver.Decode(-75575562), (PdfObject2)new PdfName(this.lineEndStyle.ToString()));
    }

    /// <summary>
    /// Returns the cache once it is set; before that, each call runs ReadFont, which may fill it.
    /// </summary>
    public MeasuredText GetFont() => this.font != null ? this.font : this.ReadFont();

    public void SetFont(MeasuredText value)
    {
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75596960));
        this.font = value;
        // The style string uses whatever the textColor field holds at this moment. ToHtml turns a
        // FromArgb colour into hex, so bytes 255, 0, 0 give #FF0000.
        Color color = Color.FromArgb((int)this.textColor.GetRedByte(), (int)this.textColor.GetGreenByte(), (int)this.textColor.GetBlueByte());
        this.GetProperties().SetEntry(StringResolver.Decode(-75574993), (PdfObject2)new TextValue(string.Format(StringResolver.Decode(-75575004), (object)this.font.GetText(), (object)this.font.GetBaseSize(), (object)ColorTranslator.ToHtml(color))));
    }

    public DeviceColor GetTextColor()
    {
        // Reading has a side effect: the colour is re-read first, and when a font is found the
        // style entry is then rewritten with it and with GetFont's name and size. The stored
        // string therefore matches the value returned here.
        this.textColor = this.ReadTextColor();
        Color color = Color.FromArgb((int)this.textColor.GetRedByte(), (int)this.textColor.GetGreenByte(), (int)this.textColor.GetBlueByte());
        MeasuredText textFont = this.GetFont();
        if (textFont != null)
            this.GetProperties().SetEntry(StringResolver.Decode(-75574993), (PdfObject2)new TextValue(string.Format(StringResolver.Decode(-75575004), (object)textFont.GetText(), (object)textFont.GetBaseSize(), (object)ColorTranslator.ToHtml(color))));
        return this.textColor;
    }

    public void SetTextColor(DeviceColor value)
    {
        this.textColor = value;
        // Marks the colour as explicit, so later reads keep it instead of taking colour runs from
        // the rich text.
        this.textColorSet = true;
        Color color = Color.FromArgb((int)this.textColor.GetRedByte(), (int)this.textColor.GetGreenByte(), (int)this.textColor.GetBlueByte());
        MeasuredText textFont = this.GetFont();
        if (textFont != null)
            this.GetProperties().SetEntry(StringResolver.Decode(-75574993), (PdfObject2)new TextValue(string.Format(StringResolver.Decode(-75575004), (object)textFont.GetText(), (object)textFont.GetBaseSize(), (object)ColorTranslator.ToHtml(color))));
    }

    public PointF[] GetPoints() => this.ReadPoints();

    public void SetPoints(PointF[] value)
    {
        // The array is kept even with fewer than two points, but only two or more points are
        // written to the dictionary.
        this.points = value;
        if (this.points.Length < 2)
            return;
        ObjectArray2 array = new ObjectArray2();
        for (int index = 0; index < this.points.Length; ++index)
        {
            array.Add((PdfObject2)new NumericValue(this.points[index].X));
            // Points are stored as flat X, Y pairs with Y flipped against the page height. On a
            // 792-high page, Y 100 is stored as 692, and ReadPoints flips it back to 100.
            array.Add((PdfObject2)new NumericValue((float)this.GetOwner().getPageBounds().Height - this.points[index].Y));
        }
        this.GetProperties().SetEntry(StringResolver.Decode(-75577359), (PdfObject2)array);
    }

    public DeviceColor GetFillColor() => this.ReadFillColor();

    public void SetFillColor(DeviceColor value)
    {
        // An equal colour skips the write.
        if (this.fillColor == value)
            return;
        this.fillColor = value;
        // Components are written as fractions of 255, so bytes 255, 128, 0 become 1, about 0.502
        // and 0. They go into a text value that the text branch of ReadFillColor parses back.
        string colorText = string.Format(StringResolver.Decode(-75577361), (object)((float)this.fillColor.GetRedByte() / (float)byte.MaxValue), (object)((float)this.fillColor.GetGreenByte() / (float)byte.MaxValue), (object)((float)this.fillColor.GetBlueByte() / (float)byte.MaxValue));
        this.GetProperties().SetEntry(StringResolver.Decode(-75519733), (PdfObject2)new TextValue(colorText));
    }

    /// <summary>
    /// Sources are tried in order: a numeric array under the fill key, a text value under that same
    /// key, then a colour array in a dictionary under a second key. If none matches, the result is
    /// default(DeviceColor).
    /// </summary>
    private DeviceColor ReadFillColor()
    {
        DeviceColor color = default(DeviceColor);
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75519733)))
        {
            if (this.GetProperties().GetValue(StringResolver.Decode(-75519733)) is ObjectArray2)
            {
                ObjectArray2 array = this.GetProperties().GetValue(StringResolver.Decode(-75519733)) as ObjectArray2;
                // Array components go straight to the float constructor, on the same 0 to 1 scale
                // that SetFillColor writes.
                float red = (array[0] as NumericValue).FloatValue();
                float green = (array[1] as NumericValue).FloatValue();
                float blue = (array[2] as NumericValue).FloatValue();
                color = new DeviceColor(red, green, blue);
            }
            else if (this.GetProperties().GetValue(StringResolver.Decode(-75519733)) is TextValue)
            {
                // The whitespace-split tokens are scanned for two operator tokens, and the first
                // one found ends the scan.
                string[] strArray = (this.GetProperties().GetValue(StringResolver.Decode(-75519733)) as TextValue).GetString().Trim().Split(' ');
                for (int index = 0; index < strArray.Length; ++index)
                {
                    if (strArray[index] == StringResolver.Decode(-75526122))
                    {
                        // For the RGB operator, the three tokens before it are the components,
                        // with a leading '[' and a trailing ']' trimmed, so tokens [1 0.5 0] give
                        // red 1, green 0.5 and blue 0. Invariant culture keeps '.' as the decimal
                        // point on any locale.
                        float red = float.Parse(strArray[index - 3].TrimStart('['), (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                        float green = float.Parse(strArray[index - 2], (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                        float blue = float.Parse(strArray[index - 1].TrimEnd(']'), (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                        color = new DeviceColor(red, green, blue);
                        break;
                    }
                    if (strArray[index] == StringResolver.Decode(-75684934))
                    {
                        // For the gray operator, only the single preceding token is read.
                        float gray = float.Parse(strArray[index - 1], (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                        color = new DeviceColor(gray);
                        break;
                    }
                }
            }
        }
        else if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75577383)))
        {
            PropertyBag3 characteristics = this.GetProperties().GetValue(StringResolver.Decode(-75577383)) as PropertyBag3;
            if (characteristics != null)
            {
                ObjectArray2 array = characteristics.GetValue(StringResolver.Decode(-75519985)) as ObjectArray2;
                // An empty array leaves the default colour; a non-empty array must hold at least
                // three numbers.
                if (array != null && array.GetChildren().Count > 0)
                {
                    NumericValue red = array.GetChildren()[0] as NumericValue;
                    NumericValue green = array.GetChildren()[1] as NumericValue;
                    NumericValue blue = array.GetChildren()[2] as NumericValue;
                    color = new DeviceColor(red.FloatValue(), green.FloatValue(), blue.FloatValue());
                }
            }
        }
        return color;
    }

    private PointF[] ReadPoints()
    {
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75577359)))
        {
            ObjectArray2 a = this.GetProperties().GetValue(StringResolver.Decode(-75577359)) as ObjectArray2;
            if (a != null)
            {
                // Values are read as X, Y pairs, so six numbers give three points. Each Y is
                // flipped against the page height, so a stored 700 on a 792-high page becomes 92.
                this.points = new PointF[a.GetCount() / 2];
                int index1 = 0;
                for (int index2 = 0; index2 < a.GetCount(); index2 += 2)
                {
                    float x = (a[index2] as NumericValue).FloatValue();
                    float y = (float)this.GetOwner().getPageBounds().Height - (a[index2 + 1] as NumericValue).FloatValue();
                    this.points[index1] = new PointF(x, y);
                    ++index1;
                }
            }
        }
        // When the entry is absent or is not an array, the points last held in the field are
        // returned unchanged.
        return this.points;
    }

    private DeviceColor ReadTextColor()
    {
        // Sources are tried in order: a numeric array, the colour part of the style string, then
        // colour operations in the appearance stream. Only a non-empty array returns at once; a
        // colour from any other path can still be replaced by rich-text runs below.
        string empty = string.Empty;
        ObjectArray2 a = (ObjectArray2)null;
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75578389)))
        {
            a = this.GetProperties().GetValue(StringResolver.Decode(-75578389)) as ObjectArray2;
            if (a != null && a.GetChildren().Count > 0)
            {
                // Fractions are scaled to bytes with Math.Round, which rounds halves to even: 0.5
                // gives 127.5 and then 128.
                byte red = (byte)Math.Round((double)((a[0] as NumericValue).FloatValue() * (float)byte.MaxValue));
                byte green = (byte)Math.Round((double)((a[1] as NumericValue).FloatValue() * (float)byte.MaxValue));
                byte blue = (byte)Math.Round((double)((a[2] as NumericValue).FloatValue() * (float)byte.MaxValue));
                DeviceColor color = new DeviceColor(red, green, blue);
                this.textColor = color;
                return this.textColor;
            }
        }
        else if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574993)))
        {
            // The style string is split on ';', and each part that holds the colour marker
            // supplies the text after its ':', so a later match wins. ColorTranslator.FromHtml
            // converts that text.
            string[] strArray = (this.GetProperties().GetValue(StringResolver.Decode(-75574993)) as TextValue).GetString().ToString().Split(';');
            for (int index = 0; index < strArray.Length; ++index)
            {
                if (strArray[index].Contains(StringResolver.Decode(-75626721)))
                    empty = strArray[index].Split(':')[1];
            }
            this.textColor = (DeviceColor)ColorTranslator.FromHtml(empty);
        }
        else if (this.GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
        {
            // Reached only when neither colour key exists. Passing false makes ReadAppearanceStyle
            // read colour operations rather than the font.
            this.useAppearance = false;
            this.ReadAppearanceStyle(this.useAppearance);
        }
        // Skipped after SetTextColor has been called. The rich-text entry is parsed into runs, and
        // the last ColorStyle run sets the colour.
        if (!this.textColorSet && this.GetProperties().ContainsKey2(StringResolver.Decode(-75578373)))
        {
            List<object> runs = this.ParseRuns();
            if (runs != null && runs.Count > 0)
            {
                for (int index = 0; index < runs.Count; ++index)
                {
                    if (runs[index] is ColorStyle)
                    {
                        DeviceColor color = (runs[index] as ColorStyle).GetColor();
                        this.textColor = new DeviceColor(color);
                    }
                }
                // If no run set a colour and nothing earlier did either, black is used.
                if (this.textColor.IsEmpty())
                    this.textColor = new DeviceColor(Color.Black);
            }
        }
        return this.textColor;
    }

    private string ReadContents()
    {
        string text = (string)null;
        bool hasContents = this.GetProperties().ContainsKey2(StringResolver.Decode(-75671123));
        // The contents entry is used when not editing, or when editing with no appearance entry.
        // While editing with an appearance entry, the text is decoded from the appearance stream
        // instead. In every other case an empty string is returned.
        if ((!this.GetIsEditing() & hasContents) || ((this.GetIsEditing() & hasContents) && !this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937))))
        {
            TextValue value = this.GetProperties().GetValue(StringResolver.Decode(-75671123)) as TextValue;
            if (value != null)
                text = value.GetString().ToString();
            // Only non-empty text is cached, matching the check in GetContents.
            if (!string.IsNullOrEmpty(text))
                this.contents = text;
            return text;
        }
        if (this.GetIsEditing() && this.GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
        {
            this.useAppearance = true;
            text = this.ReadAppearanceText(this.useAppearance);
            if (!string.IsNullOrEmpty(text))
                this.contents = text;
            return text;
        }
        text = string.Empty;
        return text;
    }

    private LineEndingStyle ReadLineStartStyle()
    {
        // Square is the result for a missing entry and for any name not matched below.
        LineEndingStyle style = LineEndingStyle.Square;
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75577386)))
        {
            string name = (this.GetProperties().GetValue(StringResolver.Decode(-75577386)) as PdfName).GetName().ToString();
            if (name != null)
            {
                if (name == StringResolver.Decode(-75575337))
                    style = LineEndingStyle.Square;
                else if (name == StringResolver.Decode(-75575328))
                    style = LineEndingStyle.Circle;
                else if (name == StringResolver.Decode(-75576205))
                    style = LineEndingStyle.Butt;
                else if (name == StringResolver.Decode(-75522985))
                    style = LineEndingStyle.None;
                else if (name == StringResolver.Decode(-75576247))
                    style = LineEndingStyle.ClosedArrow;
                else if (name == StringResolver.Decode(-75576145))
                    style = LineEndingStyle.Diamond;
                else if (name == StringResolver.Decode(-75576135))
                    style = LineEndingStyle.OpenArrow;
                else if (name == StringResolver.Decode(-75576212))
                    style = LineEndingStyle.RClosedArrow;
                else if (name == StringResolver.Decode(-75576225))
                    style = LineEndingStyle.ROpenArrow;
                else if (name == StringResolver.Decode(-75637022))
                    style = LineEndingStyle.Slash;
            }
        }
        return style;
    }

    private MeasuredText ReadFont()
    {
        // Runs when either the style entry or the text entry that ReadFillColor also parses is
        // present. Otherwise the font comes from the appearance stream.
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574993)) || this.GetProperties().ContainsKey2(StringResolver.Decode(-75519733)))
        {
            string empty = string.Empty;
            // The size stays 1 when no size is found.
            float fontSize = 1f;
            if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574993)))
            {
                // Each ';'-separated part is a name:value pair. The marker checks run in order,
                // and the first marker a part contains decides how that part is read.
                foreach (string str1 in (this.GetProperties().GetValue(StringResolver.Decode(-75574993)) as TextValue).GetString().ToString().Split(';'))
                {
                    string[] strArray = str1.Split(':');
                    if (str1.Contains(StringResolver.Decode(-75578384)))
                        empty = strArray[1];
                    else if (str1.Contains(StringResolver.Decode(-75578490)))
                    {
                        // A size is taken only when the value ends with the unit suffix, which is
                        // removed before invariant-culture parsing.
                        if (strArray[1].EndsWith(StringResolver.Decode(-75575426)))
                            fontSize = float.Parse(strArray[1].Replace(StringResolver.Decode(-75575426), string.Empty), (IFormatProvider)CultureInfo.InvariantCulture);
                    }
                    else if (str1.Contains(StringResolver.Decode(-75578474)))
                    {
                    }
                    else if (str1.Contains(StringResolver.Decode(-75599821)))
                    {
                        // Shorthand form: any family found earlier is discarded, words without the
                        // suffix are joined into the family name, and the word with the suffix
                        // sets the size. If the family then contains the list marker, only the
                        // text before the first comma is kept.
                        empty = string.Empty;
                        foreach (string str2 in strArray[1].Split(' '))
                        {
                            if (str2 != string.Empty && !str2.EndsWith(StringResolver.Decode(-75575426)))
                                empty = empty + str2 + StringResolver.Decode(-75665965);
                            if (str2.EndsWith(StringResolver.Decode(-75575426)))
                                fontSize = float.Parse(str2.Replace(StringResolver.Decode(-75575426), string.Empty), (IFormatProvider)CultureInfo.InvariantCulture);
                        }
                        empty = empty.TrimEnd(' ');
                        if (empty.Contains(StringResolver.Decode(-75670775)))
                            empty = empty.Split(',')[0];
                    }
                }
            }
            else if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75519733)))
            {
                TextValue value = this.GetProperties().GetValue(StringResolver.Decode(-75519733)) as TextValue;
                string str3 = string.Empty;
                if (value != null)
                    str3 = value.GetString();
                // The text entry is used only when it contains the font operator token; otherwise
                // the appearance stream is tried.
                if (str3 != string.Empty && str3.Contains(StringResolver.Decode(-75525749)))
                {
                    string[] strArray = str3.ToString().Split(' ');
                    for (int index = 0; index < strArray.Length; ++index)
                    {
                        string str4 = strArray[index];
                        if (str4.Contains(StringResolver.Decode(-75525749)))
                        {
                            // The family is the token two places before the operator, with its
                            // leading '/' removed, and the size is the token just before it.
                            empty = strArray[index - 2].TrimStart('/');
                            // TryParse writes 0 to fontSize when the token is not a number,
                            // replacing the default of 1.
                            float.TryParse(strArray[index - 1], NumberStyles.Float, (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat, out fontSize);
                        }
                        if (str4.Contains(StringResolver.Decode(-75526122)))
                        {
                            float x = float.Parse(strArray[index - 3].TrimStart('['), (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                            float y = float.Parse(strArray[index - 2], (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                            float z = float.Parse(strArray[index - 1].TrimEnd(']'), (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                            DeviceColor color = new DeviceColor(x, y, z);
                            // As a side effect, reading the font also sets textColor from an RGB
                            // operation in the same text.
                            this.textColor = color;
                        }
                    }
                }
                else if (this.GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
                {
                    this.useAppearance = true;
                    this.ReadAppearanceStyle(this.useAppearance);
                    // Returns at once with whatever ReadAppearanceStyle stored, skipping the name
                    // mapping below.
                    return this.font;
                }
            }
            empty = empty.Trim();
            // Known names map to standard or CJK fonts; any other name falls through to a
            // System.Drawing Font wrapped in PdfFont2.
            if (empty == StringResolver.Decode(-75498699))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, fontSize);
            else if (empty == StringResolver.Decode(-75598699))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.Courier, fontSize);
            else if (empty == StringResolver.Decode(-75598736))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.Symbol, fontSize);
            else if (empty == StringResolver.Decode(-75626602))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.TimesRoman, fontSize);
            else if (empty == StringResolver.Decode(-75518326))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.ZapfDingbats, fontSize);
            else if (empty == StringResolver.Decode(-75578457))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.MonotypeSungLight, fontSize);
            else if (empty == StringResolver.Decode(-75578545))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.SinoTypeSongLight, fontSize);
            else if (empty == StringResolver.Decode(-75578537))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.MonotypeHeiMedium, fontSize);
            else if (empty == StringResolver.Decode(-75578497))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HanyangSystemsGothicMedium, fontSize);
            else if (empty == StringResolver.Decode(-75578596))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HanyangSystemsShinMyeongJoMedium, fontSize);
            else if (empty == StringResolver.Decode(-75578569))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HeiseiKakuGothicW5, fontSize);
            else if (empty == StringResolver.Decode(-75579172))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HeiseiMinchoW3, fontSize);
            else
            {
                // GDI+ substitutes a default family for names it does not know, and the Font
                // constructor rejects a size of 0 or less.
                Font fntNewFont = new Font(empty, fontSize);
                this.font = (MeasuredText)new PdfFont2(fntNewFont, fontSize);
            }
        }
        else if (this.GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
        {
            // Neither entry is present, so the font is read from the appearance stream.
            this.useAppearance = true;
            this.ReadAppearanceStyle(this.useAppearance);
        }
        return this.font;
    }

    private string ReadAppearanceText(bool usep)
    {
        // Decodes the visible text of the normal appearance stream. The usep flag must be true and
        // the appearance entry must be present; otherwise an empty string is returned.
        string val = (string)null;
        string empty = string.Empty;
        PdfObject2 ra = this.GetProperties().GetValue(StringResolver.Decode(-75574937));
        if (ra != null & usep)
        {
            // Appearance entries may be indirect, so each level is unwrapped before use.
            PropertyBag3 appearance = DocumentWriter2.UnwrapIndirect(ra) as PropertyBag3;
            if (appearance != null)
            {
                ra = appearance.GetValue(StringResolver.Decode(-75685673));
                PropertyBag3 normal = (PropertyBag3)null;
                if (ra != null)
                    normal = DocumentWriter2.UnwrapIndirect(ra) as PropertyBag3;
                string str1 = (string)null;
                if (normal != null)
                {
                    // Only a stream holds content to parse; a plain dictionary yields no text.
                    PdfStream2 mv = normal as PdfStream2;
                    if (mv != null)
                    {
                        byte[] bytes = TextValue.GetBytes(StringResolver.Decode(-75751888));
                        // Filters are applied before the bytes are copied, and the separator is
                        // appended after them, as ReadAppearanceStyle also does.
                        mv.ApplyFilterChain();
                        if (this.appearanceStream == null)
                            this.appearanceStream = new MemoryStream();
                        this.appearanceStream.SetLength(0);
                        mv.GetStream().WriteTo((Stream)this.appearanceStream);
                        this.appearanceStream.Write(bytes, 0, bytes.Length);
                        // The parser is created from the current buffer on every call.
                        this.contentParser = new ContentParser(this.appearanceStream.ToArray());
                        this.contentChildren = this.contentParser.Parse();
                        if (this.contentChildren != null)
                        {
                            for (int index = 0; index < this.contentChildren.GetChildren().Count; ++index)
                            {
                                string str2 = this.contentChildren.GetChildren()[index].GetName();
                                // A font-selection operation records its resource name with the
                                // marker removed, for use by the text operations that follow it.
                                if (str2.Contains(StringResolver.Decode(-75525749)))
                                {
                                    NamedValue operation = this.contentChildren.GetChildren()[index];
                                    str1 = operation.GetValues()[0].Replace(StringResolver.Decode(-75671065), string.Empty);
                                }
                                // For either text-showing operation, the first operand is decoded
                                // only when it contains one of two markers and the font resource
                                // is found, either directly or through a reference.
                                if (str2.Contains(StringResolver.Decode(-75525342)) || str2.Contains(StringResolver.Decode(-75525317)))
                                {
                                    val = this.contentChildren.GetChildren()[index].GetValues()[0];
                                    if (val.Contains(StringResolver.Decode(-75670664)) || val.Contains(StringResolver.Decode(-75670783)))
                                    {
                                        if (normal.ContainsKey2(StringResolver.Decode(-75517609)))
                                        {
                                            PropertyBag3 resources = normal.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
                                            if (resources == null)
                                            {
                                                ValueReference reference = normal.GetValue(StringResolver.Decode(-75517609)) as ValueReference;
                                                if (reference != (ValueReference)null)
                                                    resources = reference.GetValue() as PropertyBag3;
                                            }
                                            if (resources != null)
                                            {
                                                PropertyBag3 fonts = resources.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
                                                if (fonts != null)
                                                {
                                                    PropertyBag3 fontDictionary = fonts.GetValue(str1) as PropertyBag3;
                                                    if (fontDictionary == null)
                                                    {
                                                        ValueReference fontReference = fonts.GetValue(str1) as ValueReference;
                                                        if (fontReference != (ValueReference)null)
                                                            fontDictionary = fontReference.GetValue() as PropertyBag3;
                                                    }
                                                    if (fontDictionary != null && fonts.ContainsKey2(str1))
                                                    {
                                                        // The font dictionary decodes the operand with
                                                        // Unicode encoding on, and each decoded piece is
                                                        // appended in stream order.
                                                        EmbeddedFont2 embeddedFont = new EmbeddedFont2((PdfObject2)fontDictionary);
                                                        embeddedFont.SetUseUnicodeEncoding(true);
                                                        string str3 = embeddedFont.DecodeText(val, true);
                                                        empty += str3;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                // A third kind of operation appends the separator, so text from
                                // different blocks is kept apart by it.
                                if (str2.Contains(StringResolver.Decode(-75526050)))
                                    empty += StringResolver.Decode(-75751888);
                            }
                        }
                    }
                }
            }
        }
        // When any separator occurs in the result, its final two characters are cut.
        if (empty.Contains(StringResolver.Decode(-75751888)))
            empty = empty.Substring(0, empty.Length - 2);
        return empty;
    }

    private void ReadAppearanceStyle(bool isLabel)
    {
        // With isLabel true, the font is set from the last font-selection operation; with false,
        // textColor is set from the last RGB operation. Each absent level (appearance, normal
        // entry, resources, stream) returns without changing anything.
        PropertyBag3 appearance = DocumentWriter2.UnwrapIndirect(this.GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
        if (appearance == null)
            return;
        PropertyBag3 normal = DocumentWriter2.UnwrapIndirect(appearance.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
        if (normal == null)
            return;
        PropertyBag3 resources = normal.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
        if (resources == null)
        {
            ValueReference reference = normal.GetValue(StringResolver.Decode(-75517609)) as ValueReference;
            if (reference != (ValueReference)null)
                resources = reference.GetValue() as PropertyBag3;
        }
        if (resources == null)
            return;
        PdfStream2 mv = normal as PdfStream2;
        if (mv == null)
            return;
        byte[] bytes = TextValue.GetBytes(StringResolver.Decode(-75751888));
        mv.ApplyFilterChain();
        if (this.appearanceStream == null)
            this.appearanceStream = new MemoryStream();
        this.appearanceStream.SetLength(0);
        mv.GetStream().WriteTo((Stream)this.appearanceStream);
        this.appearanceStream.Write(bytes, 0, bytes.Length);
        this.contentParser = new ContentParser(this.appearanceStream.ToArray());
        this.contentChildren = this.contentParser.Parse();
        if (this.contentChildren == null)
            return;
        if (isLabel)
        {
            string str1 = string.Empty;
            float fontSize = 1f;
            foreach (NamedValue operation in (IEnumerable)this.contentChildren)
            {
                string[] strArray = operation.GetValues();
                string name = operation.GetName();
                // Each font-selection operation overwrites the name and size, so the last one
                // wins. The name comes from a name entry of the font dictionary found in the
                // resources.
                if (name == StringResolver.Decode(-75525749))
                {
                    string str2 = strArray[0];
                    PropertyBag3 fonts = resources.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
                    if (str2.Contains(StringResolver.Decode(-75671065)))
                    {
                        str2 = str2.Trim('/');
                        PropertyBag3 fontDictionary = DocumentWriter2.UnwrapIndirect(fonts.GetValue(str2)) as PropertyBag3;
                        str1 = (fontDictionary.GetValue(StringResolver.Decode(-75528016)) as PdfName).GetName();
                    }
                    // The size is the second operand, parsed with invariant culture.
                    fontSize = float.Parse(strArray[1], (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                }
            }
            // Uses the same mapping as ReadFont, with one extra name that also maps to TimesRoman.
            if (str1 == StringResolver.Decode(-75498699))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, fontSize);
            else if (str1 == StringResolver.Decode(-75598699))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.Courier, fontSize);
            else if (str1 == StringResolver.Decode(-75598736))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.Symbol, fontSize);
            else if (str1 == StringResolver.Decode(-75626602))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.TimesRoman, fontSize);
            else if (str1 == StringResolver.Decode(-75598750))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.TimesRoman, fontSize);
            else if (str1 == StringResolver.Decode(-75518326))
                this.font = (MeasuredText)new StandardFontMetrics(Standard14Font.ZapfDingbats, fontSize);
            else if (str1 == StringResolver.Decode(-75578457))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.MonotypeSungLight, fontSize);
            else if (str1 == StringResolver.Decode(-75578545))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.SinoTypeSongLight, fontSize);
            else if (str1 == StringResolver.Decode(-75578537))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.MonotypeHeiMedium, fontSize);
            else if (str1 == StringResolver.Decode(-75578497))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HanyangSystemsGothicMedium, fontSize);
            else if (str1 == StringResolver.Decode(-75578596))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HanyangSystemsShinMyeongJoMedium, fontSize);
            else if (str1 == StringResolver.Decode(-75578569))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HeiseiKakuGothicW5, fontSize);
            else if (str1 == StringResolver.Decode(-75579172))
                this.font = (MeasuredText)new FontDescriptor3(FontFamilyKind.HeiseiMinchoW3, fontSize);
            else
            {
                Font fntNewFont = new Font(str1, fontSize);
                this.font = (MeasuredText)new PdfFont2(fntNewFont, fontSize);
            }
        }
        if (!isLabel)
        {
            foreach (NamedValue operation in (IEnumerable)this.contentChildren)
            {
                string[] strArray = operation.GetValues();
                // The three operands of each RGB operation become the colour, and a later
                // operation replaces an earlier one.
                if (operation.GetName() == StringResolver.Decode(-75526122))
                {
                    float red = float.Parse(strArray[0], (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                    float green = float.Parse(strArray[1], (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                    float blue = float.Parse(strArray[2], (IFormatProvider)CultureInfo.InvariantCulture.NumberFormat);
                    DeviceColor color = new DeviceColor(red, green, blue);
                    this.textColor = color;
                }
            }
        }
    }

    protected override void Draw()
    {
        // The annotation is kept within the page first. An appearance is built when the annotation
        // is locked, when the owner's settings ask for generated appearances, or when it is dirty.
        // In the first two cases it is painted straight onto the owner; otherwise it is stored as
        // the child appearance.
        this.ClampToPage();
        if (this.IsLocked() || this.GetOwner().GetSettings().GenerateAppearances() || this.IsDirty())
        {
            // CreateAppearance returns null when the annotation is not dirty, which leaves
            // DrawAppearance to fall back on the stored stream.
            PdfPage3 page = this.CreateAppearance();
            if (this.IsLocked() || this.GetOwner().GetSettings().GenerateAppearances())
                this.DrawAppearance((DocumentCanvas)this.GetOwner(), page);
            else if (page != null)
            {
                this.Children().SetAppearance(page);
                // The new page becomes the annotation's appearance, and the dictionary entry is
                // replaced by a reference to it.
                this.GetProperties().SetEntry(StringResolver.Decode(-75574937), (PdfObject2)new ValueReference((ISource)this.Children()));
            }
        }
        if (this.IsVisible())
            this.DrawContent();
    }

    private void DrawAppearance(DocumentCanvas owner, PdfPage3 c)
    {
        // Chooses what to draw from two facts: whether the dictionary has an appearance entry and
        // whether a page was passed. A given page is always drawn. With no page, the stored normal
        // stream is used when present; otherwise a new appearance is requested and drawn if one is
        // built.
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c == null)
        {
            PropertyBag3 appearance = DocumentWriter2.UnwrapIndirect(this.GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
            if (appearance == null)
                return;
            PropertyBag3 normal = DocumentWriter2.UnwrapIndirect(appearance.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
            if (normal != null)
            {
                PdfStream2 mv = normal as PdfStream2;
                if (mv == null)
                    return;
                // The stored stream is wrapped as a page, and the result of CheckAppearance on the
                // normal entry is passed to DrawSelf.
                c = new PdfPage3(mv);
                bool flag = this.CheckAppearance(normal);
                this.DrawSelf(c, flag);
                return;
            }
            // When there is no normal entry, the need for an appearance is flagged before
            // CreateAppearance runs.
            this.SetNeedsAppearance(true);
            c = this.CreateAppearance();
            if (c != null)
            {
                bool flag = this.CheckAppearance((PropertyBag3)c.Properties);
                this.DrawSelf(c, flag);
            }
            return;
        }
        if (!this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c == null)
        {
            this.SetNeedsAppearance(true);
            c = this.CreateAppearance();
            if (c != null)
            {
                bool flag = this.CheckAppearance((PropertyBag3)c.Properties);
                this.DrawSelf(c, flag);
                return;
            }
        }
        else
        {
            if (!this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c != null)
            {
                bool flag = this.CheckAppearance((PropertyBag3)c.Properties);
                this.DrawSelf(c, flag);
                return;
            }
            if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c != null)
            {
                bool flag = this.CheckAppearance((PropertyBag3)c.Properties);
                this.DrawSelf(c, flag);
            }
        }
    }

    private PdfPage3 CreateAppearance()
    {
        // Builds a new appearance only when dirty and returns null otherwise. The order matters:
        // ComputeBounds refreshes pagePoints before the line and arrow use them, GetTextColor
        // reads the rich-text runs before that entry is removed, and the bounds are written back
        // last.
        if (this.IsDirty())
        {
            // Half the border width, which ApplyBorderStyle adds to the top inset when stored
            // differences exist.
            float num1 = this.Border().GetWidth() / 2f;
            RectangleF bounds1 = this.ComputeBounds();
            PdfPage3 page = new PdfPage3(bounds1);
            this.SetAppearanceProperties((PropertyBag3)page.Properties);
            RenderState2 state = new RenderState2();
            string s = this.Text();
            page.autoStart = false;
            PageCanvas content = page.GetOrCreateWriter();
            // The stroke pen takes the fill colour and the border width; it becomes the layout pen
            // only for a positive width.
            Pen2 pen = new Pen2(this.GetFillColor(), this.Border().GetWidth());
            if ((double)this.Border().GetWidth() > 0.0)
                state.SetLayout(pen);
            RectangleF bounds2 = this.ApplyBorderStyle(pen, bounds1, num1, state);
            // When this key is present, the previous style gets the base FillColor().
            if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75684922)))
                state.SetPrevious((CloneableNode)new ColorStyle(this.FillColor()));
            state.SetCurrent((CloneableNode)new ColorStyle(this.GetTextColor()));
            // The depth is the border width truncated to int, so 1.5 becomes 1.
            state.SetDepth((int)this.Border().GetWidth());
            // The rich-text entry is removed after the text colour has been read from it, so later
            // colour reads no longer see its runs.
            if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75578373)))
                this.GetProperties().Remove(StringResolver.Decode(-75578373));
            if (this.GetPoints().Length >= 2)
            {
                this.DrawCalloutLine(content, pen);
                // The arrow head is drawn only for OpenArrow; every other start style gets the
                // plain line.
                if (this.GetLineStartStyle() == LineEndingStyle.OpenArrow)
                    this.DrawArrowHead(state, content, pen);
                if (!this.GetProperties().ContainsKey2(StringResolver.Decode(-75575528)))
                {
                    // Without stored differences, the text box comes from the annotation
                    // rectangle, flipped into the drawing space, and the differences are then
                    // computed and stored. With a 792-high page and a rectangle at Y 100 with
                    // height 50, the box gets Y -(792 - 150) = -642 and height -50.
                    bounds2 = new RectangleF(this.GetRectangle().X, (float)-((double)this.GetOwner().getPageBounds().Height - ((double)this.GetRectangle().Y + (double)this.GetRectangle().Height)), this.GetRectangle().Width, -this.GetRectangle().Height);
                    this.UpdateRectDifferences(bounds2);
                }
                else
                    bounds2 = new RectangleF(bounds2.X, -bounds2.Y, bounds2.Width, -bounds2.Height);
                state.SetBounds(bounds2);
            }
            else
            {
                // With no line, the inset box from ApplyBorderStyle is flipped and its differences
                // are stored.
                bounds2 = new RectangleF(bounds2.X, -bounds2.Y, bounds2.Width, -bounds2.Height);
                state.SetBounds(bounds2);
                this.UpdateRectDifferences(bounds2);
            }
            // Below full opacity, the state is saved and the opacity is passed to WriteFontSize;
            // the matching pop comes after the text.
            if ((double)this.Opacity() < 1.0)
            {
                content.PushState();
                content.WriteFontSize(this.Opacity());
            }
            // A rotated callout saves the state around the frame and the text and restores it
            // afterwards.
            if (this.Rotation() != Rotation2.RotateAngle0)
                content.PushState();
            this.DrawCalloutFrame(content, state, bounds2);
            this.DrawCalloutText(content, state, bounds2, s);
            if (this.Rotation() != Rotation2.RotateAngle0)
                content.PopState();
            if ((double)this.Opacity() < 1.0)
                content.PopState();
            // The outer bounds are written under this key after drawing.
            this.GetProperties().SetEntry(StringResolver.Decode(-75575781), (PdfObject2)ObjectArray2.FromRectangle(this.ComputeBounds()));
            return page;
        }
        return (PdfPage3)null;
    }

    private void DrawArrowHead(RenderState2 a, PageCanvas c, Pen2 e)
    {
        // Draws an open arrow head at the first page point, using the line's second point as the
        // tail. Nothing is drawn without a layout pen, which is the case for a zero border width.
        if (a.GetLayout() != null)
            a.GetLayout().EndCap(LineJoinKind.Miter);
        if (a.GetLayout() == null)
            return;
        PointF[] pointFArray1 = this.ComputeArrowPoints(this.pagePoints[1], this.pagePoints[0]);
        // Y is negated to match the flipped drawing space, and the path runs wing, tip, wing
        // without closing.
        PointF[] points = new PointF[3]
        {
            new PointF(pointFArray1[0].X, -pointFArray1[0].Y),
            new PointF(this.pagePoints[0].X, -this.pagePoints[0].Y),
            new PointF(pointFArray1[1].X, -pointFArray1[1].Y)
        };
        byte[] numArray = new byte[3] { (byte)0, (byte)1, (byte)1 };
        BezierPath path = new BezierPath(points, numArray);
        c.StrokePath(e, path);
    }

    private void DrawBorderEffect(RectangleF a, PageCanvas c, RenderState2 e)
    {
        // The rectangle is outlined through BuildOutline only when an effect dictionary is
        // present. Its numeric entry selects 4 when it equals exactly 1, and 9 otherwise.
        PropertyBag3 effect = this.GetProperties()[new PdfName(StringResolver.Decode(-75519971))] as PropertyBag3;
        if (effect == null)
            return;
        NumericValue intensity = effect.ContainsKey2(StringResolver.Decode(-75685020)) ? effect.GetEntries()[new PdfName(StringResolver.Decode(-75685020))] as NumericValue : (NumericValue)null;
        double num = (double)(intensity != null && intensity.FloatValue() == 1.0 ? 4 : 9);
        using (GraphicsPath path = new GraphicsPath())
        {
            path.AddRectangle(a);
            this.BuildOutline(c, e.GetPrevious(), e.GetLayout(), (float)num, 0.833f, path.PathPoints, true);
        }
    }

    private RectangleF ApplyBorderStyle(Pen2 a, RectangleF c, float e, RenderState2 i)
    {
        // Applies a dash pattern from the border style dictionary, then returns the box inset for
        // the border and records it as the state bounds.
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            PropertyBag3 borderStyle = DocumentWriter2.UnwrapIndirect(this.GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
            if (borderStyle != null && borderStyle.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                ObjectArray2 dashArray = borderStyle.GetEntries()[new PdfName(StringResolver.Decode(-75684883))] as ObjectArray2;
                if (dashArray != null)
                {
                    float[] dashPattern = new float[dashArray.GetCount()];
                    for (int index = 0; index < dashArray.GetCount(); ++index)
                        dashPattern[index] = (dashArray.GetChildren()[index] as NumericValue).FloatValue();
                    // Every array value becomes part of the pattern, so an empty array gives an
                    // empty pattern.
                    a.DashStyle(DashKind.Dash);
                    a.DashPattern(dashPattern);
                }
            }
            if ((double)this.Border().GetWidth() > 0.0)
                i.SetLayout(a);
        }
        // Stored differences are used unless the annotation is imported. X moves by left and Y by
        // half the border plus top; the width shrinks by left plus right and the height by top
        // plus bottom.
        if (!this.isImported && this.GetProperties().GetValue(StringResolver.Decode(-75575528)) != null)
        {
            ObjectArray2 differences = this.GetProperties().GetValue(StringResolver.Decode(-75575528)) as ObjectArray2;
            if (differences != null)
            {
                NumericValue left = (NumericValue)differences.GetChildren()[0];
                NumericValue top = (NumericValue)differences.GetChildren()[1];
                NumericValue right = (NumericValue)differences.GetChildren()[2];
                NumericValue bottom = (NumericValue)differences.GetChildren()[3];
                c.X += left.FloatValue();
                c.Y += e + top.FloatValue();
                c.Width -= left.FloatValue() + right.FloatValue();
                c.Height -= top.FloatValue() + bottom.FloatValue();
                i.SetBounds(new RectangleF(c.X, c.Y, c.Width, c.Height));
            }
        }
        else
        {
            // Otherwise half the border width comes off each side, so a border of 2 turns box (10,
            // 10, 100, 50) into (11, 11, 98, 48).
            c.X += this.Border().GetWidth() / 2f;
            c.Y += this.Border().GetWidth() / 2f;
            c.Width -= this.Border().GetWidth();
            c.Height -= this.Border().GetWidth();
            i.SetBounds(new RectangleF(c.X, c.Y, c.Width, c.Height));
        }
        return c;
    }

    private PointF[] ComputeArrowPoints(PointF a, PointF c)
    {
        // Returns two wing points near c for a line coming from a. With unit direction (ux, uy),
        // the wings are c + 4(-uy - ux, ux - uy) and c + 4(uy - ux, -uy - ux). For a at (0, 0) and
        // c at (10, 0), the wings are (6, 4) and (6, -4). When a and c coincide, the length is 0
        // and the coordinates come out as NaN.
        float num1 = c.X - a.X;
        float num2 = c.Y - a.Y;
        float num3 = (float)Math.Sqrt((double)num1 * (double)num1 + (double)num2 * (double)num2);
        float num4 = num1 / num3;
        float num5 = num2 / num3;
        float num6 = 4f * (float)(-(double)num5 - (double)num4);
        float num7 = 4f * (float)((double)num4 - (double)num5);
        PointF pointF1 = new PointF(c.X + num6, c.Y + num7);
        PointF pointF2 = new PointF(c.X - num7, c.Y + num6);
        return new PointF[2] { pointF1, pointF2 };
    }

    private RectangleF ComputeBounds()
    {
        // The result is the union of the first three page points and the annotation rectangle
        // widened by 2 on every side; with no points it is the converted rectangle alone. This
        // method also refreshes pagePoints, which the line and arrow drawing read.
        RectangleF rectangleF = RectangleF.Empty;
        if (this.GetPoints() != null && this.GetPoints().Length != 0)
        {
            BezierPath path = new BezierPath();
            PointF[] pointFArray = (PointF[])null;
            if (this.GetPoints().Length == 2)
                pointFArray = new PointF[this.GetPoints().Length];
            else
                pointFArray = new PointF[3];
            if (this.GetPoints().Length >= 2)
            {
                this.ComputePagePoints();
                for (int index = 0; index < this.GetPoints().Length; ++index)
                {
                    if (index >= 3)
                        break;
                    pointFArray[index] = new PointF(this.pagePoints[index].X, this.pagePoints[index].Y);
                }
            }
            if (pointFArray.Length != 0)
                path.AddLines(pointFArray);
            // The rectangle's top becomes page height minus (Y + Height), widened by 2 on every
            // side. With a 792-high page, rectangle (100, 100, 200, 50) becomes (98, 640, 204,
            // 54).
            path.AddRectangle(new RectangleF(this.GetRectangle().X - 2f, (float)this.GetOwner().getPageBounds().Height - (this.GetRectangle().Y + this.GetRectangle().Height) - 2f, this.GetRectangle().Width + 4f, this.GetRectangle().Height + 4f));
            rectangleF = path.Bounds();
        }
        else
            rectangleF = new RectangleF(this.GetRectangle().X, (float)this.GetOwner().getPageBounds().Height - (this.GetRectangle().Y + this.GetRectangle().Height), this.GetRectangle().Width, this.GetRectangle().Height);
        return rectangleF;
    }

    private void DrawCalloutFrame(PageCanvas a, RenderState2 c, RectangleF e)
    {
        // With a border effect entry, all four values are made non-negative before the effect is
        // drawn. Without one, the state bounds are rotated and BorderPainter is called with an
        // empty string and false, where DrawCalloutText passes the text and true.
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
        {
            float[] numArray = new float[4]
            {
                e.X,
                e.Y,
                e.Width,
                e.Height
            };
            for (int index = 0; index < 4; ++index)
            {
                if ((double)numArray[index] < 0.0)
                    numArray[index] = -numArray[index];
            }
            e = new RectangleF(numArray[0], numArray[1], numArray[2], numArray[3]);
            this.DrawBorderEffect(e, a, c);
            // Rotations of 90, 180 and 270 set a leading of -90, -180 and -270; no rotation leaves
            // it unchanged.
            if (this.Rotation() == Rotation2.RotateAngle90)
                a.SetLeading(-90f);
            else if (this.Rotation() == Rotation2.RotateAngle180)
                a.SetLeading(-180f);
            else if (this.Rotation() == Rotation2.RotateAngle270)
                a.SetLeading(-270f);
        }
        else
        {
            if (this.Rotation() == Rotation2.RotateAngle90)
            {
                a.SetLeading(-90f);
                c.SetBounds(new RectangleF(-e.Y, e.Width + e.X, -e.Height, -e.Width));
            }
            else if (this.Rotation() == Rotation2.RotateAngle180)
            {
                a.SetLeading(-180f);
                c.SetBounds(new RectangleF(-(e.Width + e.X), -(e.Height + e.Y), e.Width, e.Height));
            }
            else if (this.Rotation() == Rotation2.RotateAngle270)
            {
                a.SetLeading(-270f);
                c.SetBounds(new RectangleF(e.Y + e.Height, -e.X, -e.Height, -e.Width));
            }
            BorderPainter.DrawStringInRect(a, c, string.Empty, this.GetFont(), e, false);
        }
    }

    private void DrawCalloutText(PageCanvas a, RenderState2 c, RectangleF e, string i)
    {
        // The box is remapped for the rotation before the text is drawn. With no rotation, Y moves
        // by the height, so (10, -642, 200, -50) becomes (10, -692, 200, -50).
        if (this.Rotation() == Rotation2.RotateAngle90)
            e = new RectangleF(-e.Y, e.X, -e.Height, e.Width);
        else if (this.Rotation() == Rotation2.RotateAngle180)
            e = new RectangleF(-(e.Width + e.X), -e.Y, e.Width, -e.Height);
        else if (this.Rotation() == Rotation2.RotateAngle270)
            e = new RectangleF(e.Y + e.Height, -(e.Width + e.X), -e.Height, e.Width);
        else
            e = new RectangleF(e.X, e.Y + e.Height, e.Width, e.Height);
        BorderPainter.DrawStringInRect(a, c, i, this.GetFont(), e, true);
    }

    private void UpdateRectDifferences(RectangleF a)
    {
        // Stores, as absolute values, how far box a (with its Y and height negated back) lies from
        // ComputeBounds; ApplyBorderStyle reads these back as left, top, right and bottom insets.
        // Box (100, -642, 200, -50) against bounds (100, 642, 200, 50) stores four zeros.
        RectangleF rectangleF = this.ComputeBounds();
        float[] numArray = new float[4]
        {
            a.X - rectangleF.X,
            -a.Y - rectangleF.Y,
            rectangleF.X + rectangleF.Width - (a.X + a.Width),
            -a.Y - rectangleF.Y + -a.Height - rectangleF.Height
        };
        for (int index = 0; index < 4; ++index)
        {
            if ((double)numArray[index] < 0.0)
                numArray[index] = -numArray[index];
        }
        // The indexer overwrites any earlier differences.
        this.GetProperties()[StringResolver.Decode(-75575528)] = (PdfObject2)new ObjectArray2(numArray);
    }

    private void DrawCalloutLine(PageCanvas a, Pen2 c)
    {
        // Strokes the first three page points at most, with Y negated. pagePoints must already be
        // current, which ComputeBounds ensures within CreateAppearance.
        BezierPath path = new BezierPath();
        PointF[] pointFArray = (PointF[])null;
        if (this.GetPoints().Length == 2)
            pointFArray = new PointF[this.GetPoints().Length];
        else
            pointFArray = new PointF[3];
        for (int index = 0; index < this.GetPoints().Length; ++index)
        {
            if (index >= 3)
                break;
            pointFArray[index] = new PointF(this.pagePoints[index].X, -this.pagePoints[index].Y);
        }
        if (pointFArray.Length != 0)
            path.AddLines(pointFArray);
        a.StrokePath(c, path);
    }

    private void ComputePagePoints()
    {
        // Flips each Y back against the page height, so pagePoints hold the values stored in the
        // dictionary: a stored 700 on a 792-high page reads as 92 and comes back as 700. With no
        // points, the old array stays.
        if (this.GetPoints().Length == 0)
            return;
        this.pagePoints = new PointF[this.GetPoints().Length];
        for (int index = 0; index < this.GetPoints().Length; ++index)
        {
            float x = this.GetPoints()[index].X;
            float y = (float)this.GetOwner().getPageBounds().Height - this.GetPoints()[index].Y;
            this.pagePoints[index] = new PointF(x, y);
        }
    }
}
