/*
 * Turns a barcode's text into filled rectangles, either on a document canvas page or in a GDI+
 * bitmap, and places a caption above or below them. Each render path first checks the text against
 * a regular expression. PrepareText then adds any check characters, and optional start and stop
 * markers are wrapped around the result. Bars are sized either from a fixed Size or from the
 * glyphs' unit counts. Character-based encoders look each character up in the glyph table and walk
 * its element widths, while the Code128 types draw the unit rows from GetGlyphRows instead.
 * Rendering rewrites the text, border, line width, scale and font through shared state, and
 * restores only the text and border at the end.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Text.RegularExpressions;

/// <summary>
/// Base class for linear barcode encoders. Subclasses supply the glyph table, validation pattern,
/// check characters and, for the Code128 family, unit rows. This class measures, lays out and
/// paints them. After a call, the line width, scale, bounds and possibly the font keep the values
/// of the last layout.
/// </summary>
internal abstract class GlyphTextRenderer : DrawableElement
{
    /// <summary>
    /// Glyph table. Every lookup in this class scans the values and compares GlyphInfo.Code()
    /// instead of using the key, so a character with no matching entry adds no width and draws
    /// nothing.
    /// </summary>
    private Dictionary<char, GlyphInfo> glyphsByChar = new Dictionary<char, GlyphInfo>();
    private Dictionary<string, GlyphInfo> glyphsByName = new Dictionary<string, GlyphInfo>();
    /// <summary>
    /// Regular expression source used by IsValid, which compiles a new Regex from it on every call.
    /// </summary>
    private string validationPattern = string.Empty;
    /// <summary>
    /// Set once PrepareText has handled check characters, so later calls return the trimmed text or
    /// caption without appending them again. The render paths and ComputeWidth reset it to false.
    /// </summary>
    internal bool checkCharsApplied;
    /// <summary>
    /// Set by MeasureCharWidth or SumGlyphUnits when the first glyph they measure has an odd
    /// element count. The automatic width calculation then takes gaps off differently.
    /// </summary>
    internal bool oddGlyphDetected;
    /// <summary>
    /// Shared by MeasureCharWidth and SumGlyphUnits and never cleared in this class. Once any glyph
    /// has been measured it stays true, so only the very first measured glyph can set
    /// oddGlyphDetected.
    /// </summary>
    protected bool firstGlyphSeen;
    /// <summary>
    /// Number of odd-length glyphs summed by SumGlyphUnits while a fixed Size is set. RenderAt adds
    /// it to the unit total when fitting the line width, and decrements it each time it adds a
    /// glyph gap.
    /// </summary>
    private int oddGlyphCount;
    /// <summary>
    /// Last string RenderAt got from PrepareText. When it is non-empty, ComputeWidth reuses it
    /// instead of preparing the text again.
    /// </summary>
    private string preparedText = string.Empty;
    internal CaptionPlacement captionPlacement;
    private MeasuredText font;
    /// <summary>
    /// Start and stop characters wrapped around the prepared text only when markersEnabled is true
    /// and both are non-zero. Captions trim them from the text's ends before drawing.
    /// </summary>
    internal char leadingMarker;
    internal char trailingMarker;
    private Regex validationRegex;
    /// <summary>
    /// In compact mode, this also makes PrepareText append the check characters to the element's
    /// own text, so they appear in the caption.
    /// </summary>
    private bool splitCharacters;
    /// <summary>
    /// Compact mode makes PrepareText skip OnBeforeRender and add check characters. Outside it,
    /// PrepareText returns the trimmed text or caption with no check characters.
    /// </summary>
    private bool compactMode;
    /// <summary>
    /// Extra horizontal space added after each glyph with an odd element count. When RenderAt fits
    /// a fixed Size, it sets this equal to the fitted line width.
    /// </summary>
    internal float glyphGap;
    /// <summary>
    /// Vertical space between bars and caption. It is added to the box height and used to offset
    /// the caption rectangle, and SetCaptionGap keeps it non-negative.
    /// </summary>
    internal float captionGap;
    private HorizontalAlign horizontalAlign;
    private bool markersEnabled;
    /// <summary>
    /// True once SetFont has been called. While it is false, the render paths may replace the font
    /// with a smaller Helvetica so the caption fits the width.
    /// </summary>
    internal bool fontAssigned;
    /// <summary>
    /// Defaults: no markers, a one-unit glyph gap, a five-unit caption gap, and an 8-point
    /// Helvetica caption centred below the bars. Markers are enabled but have no effect until both
    /// marker characters are set.
    /// </summary>
    public GlyphTextRenderer()
    {
        leadingMarker = '\0';
        trailingMarker = '\0';
        glyphGap = 1f;
        captionGap = 5f;
        font = new StandardFontMetrics(Standard14Font.Helvetica, 8f);
        horizontalAlign = HorizontalAlign.Center;
        captionPlacement = CaptionPlacement.Bottom;
        markersEnabled = true;
        compactMode = false;
    }
    public MeasuredText GetFont()
    {
        return font;
    }
    /// <summary>
    /// Marks the font as chosen, which turns off automatic caption shrinking. The shrinking loops
    /// also go through SetFont, so a shrunk font sets this flag too and later renders keep that
    /// size.
    /// </summary>
    public void SetFont(MeasuredText value)
    {
        font = value;
        fontAssigned = true;
    }
    public CaptionPlacement GetCaptionPlacement()
    {
        return captionPlacement;
    }
    public void SetCaptionPlacement(CaptionPlacement value)
    {
        captionPlacement = value;
    }
    public bool IsSplitCharacters()
    {
        return splitCharacters;
    }
    public void SetSplitCharacters(bool value)
    {
        splitCharacters = value;
    }
    public bool IsCompactMode()
    {
        return compactMode;
    }
    public void SetCompactMode(bool value)
    {
        compactMode = value;
    }
    public float GetCaptionGap()
    {
        return captionGap;
    }
    public void SetCaptionGap(float value)
    {
        // A negative gap throws an EncodingException, and the field keeps its old value.
        if (value < 0f)
        {
            throw new EncodingException(StringResolver.Decode(-75498641));
        }
        captionGap = value;
    }
    public HorizontalAlign GetHorizontalAlign()
    {
        return horizontalAlign;
    }
    public void SetHorizontalAlign(HorizontalAlign value)
    {
        horizontalAlign = value;
    }
    public bool IsMarkersEnabled()
    {
        return markersEnabled;
    }
    public void SetMarkersEnabled(bool value)
    {
        markersEnabled = value;
    }
    internal Dictionary<char, GlyphInfo> GetGlyphsByChar()
    {
        return glyphsByChar;
    }
    internal void SetGlyphsByChar(Dictionary<char, GlyphInfo> value)
    {
        glyphsByChar = value;
    }
    internal Dictionary<string, GlyphInfo> GetGlyphsByName()
    {
        return glyphsByName;
    }
    internal void SetGlyphsByName(Dictionary<string, GlyphInfo> value)
    {
        glyphsByName = value;
    }
    internal char GetLeadingMarker()
    {
        return leadingMarker;
    }
    internal void SetLeadingMarker(char value)
    {
        leadingMarker = value;
    }
    internal char GetTrailingMarker()
    {
        return trailingMarker;
    }
    internal void SetTrailingMarker(char value)
    {
        trailingMarker = value;
    }
    internal string GetValidationPattern()
    {
        return validationPattern;
    }
    internal void SetValidationPattern(string value)
    {
        validationPattern = value;
    }
    internal float GetGlyphGap()
    {
        return glyphGap;
    }
    internal void SetGlyphGap(float value)
    {
        glyphGap = value;
    }
    /// <summary>
    /// Draws the barcode with its top-left corner at location. For glyph-table encoders it
    /// validates and prepares the text, wraps the markers, and sizes the box from Size or from the
    /// summed glyph widths. It then fills the background, paints each character's elements left to
    /// right, draws the caption, and restores the original text. Code128 types go to DrawLayoutAt
    /// instead.
    /// </summary>
    public virtual void RenderAt(DocumentCanvas canvas, PointF location)
    {
        if (this is Code128Encoder || this is Code128CEncoder)
        {
            DrawLayoutAt(canvas, location);
            return;
        }
        if (this is Code128Encoder2)
        {
            DrawLayoutAt(canvas, location);
            return;
        }
        string originalText = GetText();
        // One token is removed from the stored text before validation. The text is restored from
        // originalText at the end, because this step, PrepareText and the caption trimming all
        // rewrite it through SetText.
        SetText(GetText().Replace(StringResolver.Decode(-75512792), string.Empty));
        if (!IsValid(GetText().Replace(StringResolver.Decode(-75512792), string.Empty)))
        {
            SetText(originalText);
            throw new EncodingException(StringResolver.Decode(-75510441));
        }
        // Cached in preparedText so that ComputeWidth, called below when Size is set, measures
        // this same string instead of running PrepareText again.
        string encoded = PrepareText();
        preparedText = encoded;
        float x = 0f;
        float captionWidth = 0f;
        float y = 0f;
        float width = 0f;
        float height = 0f;
        // An empty prepared string is rejected even after validation passed, because there would
        // be no glyphs to draw.
        if (encoded == null || encoded.Length == 0)
        {
            throw new EncodingException(StringResolver.Decode(-75498727));
        }
        // Markers are added only to the local string used for measuring and drawing, never to the
        // stored text. For example, markers 'S' and 'E' around "123" give "S123E".
        if (markersEnabled && leadingMarker != '\0' && trailingMarker != '\0')
        {
            string body = encoded;
            encoded = leadingMarker.ToString() + body + trailingMarker.ToString();
        }
        // Measured on the text before markers are added. It reserves caption height when a fixed
        // Size drives the layout, and it sizes the caption rectangle.
        SizeF textSize = GetFont().MeasureText(GetText());
        if (Size != SizeF.Empty)
        {
            width = GetSize().Width;
            height = GetSize().Height;
        }
        else
        {
            // Automatic width is the sum of GetBorder().GetZ() and GetX(), plus each glyph's units
            // times the line width, plus one glyph gap per character, with gaps then taken off.
            // Example: border sum 10, two 11-unit glyphs, line width 1 and gap 1 give 10 + 12 + 12
            // = 34. With no odd glyph detected, 2 gaps come off, leaving 32.
            width = GetBorder().GetZ() + GetBorder().GetX();
            string chars = encoded;
            for (int j = 0; j < chars.Length; j++)
            {
                char ch = chars[j];
                width += MeasureCharWidth(ch) + glyphGap;
            }
            if (!oddGlyphDetected)
            {
                width -= glyphGap * encoded.Length;
            }
            else if (GetCaption().Length > 0)
            {
                width -= glyphGap * (GetCaption().Length - GetText().Length);
            }
            else
            {
                width -= glyphGap;
            }
            // Height without the caption. For Top and Bottom placements, the caption gap is added
            // when the bounds are built.
            height = GetBorder().GetY() + GetBorder().GetW() + GetScale();
        }
        DeviceColor background = GetBackgroundBrush();
        // The background colour is rebuilt from its ARGB bytes into a new ColorStyle for the fill.
        CloneableNode backgroundBrush = new ColorStyle((DeviceColor)Color.FromArgb(background.GetAlphaByte(), background.GetRedByte(), background.GetGreenByte(), background.GetBlueByte()));
        RectangleF bounds = default(RectangleF);
        // Top and Bottom give the same rectangle and differ only in where bars and caption go
        // later. None keeps the height without the caption gap.
        if (captionPlacement == CaptionPlacement.Top)
        {
            PointF topLeft = location;
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(topLeft, new SizeF(width, height));
        }
        if (captionPlacement == CaptionPlacement.Bottom)
        {
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(location, new SizeF(width, height));
        }
        if (captionPlacement == CaptionPlacement.None)
        {
            bounds = new RectangleF(location, new SizeF(width, height));
        }
        // The background is filled before any bars so they paint over it. SetBounds stores the
        // final box.
        canvas.GetCurrentRecord().FillRectangle(backgroundBrush, bounds);
        SetBounds(bounds);
        if (Size != SizeF.Empty)
        {
            // ComputeSize's return value is not used. The call still clears the caption and
            // checkCharsApplied through ComputeWidth and restores the text.
            ComputeSize();
            // Sums every glyph's element units. SumGlyphUnits also counts odd-length glyphs into
            // oddGlyphCount, which joins the divisor so each glyph gap can be one line width.
            oddGlyphCount = 0;
            float unitSum = 0f;
            string chars = encoded;
            for (int k = 0; k < chars.Length; k++)
            {
                char ch = chars[k];
                unitSum += SumGlyphUnits(ch);
            }
            if (GetLineWidth() <= 1f || GetLineWidth() >= width / unitSum || width / unitSum >= GetLineWidth())
            {
                // Example: width 200, unit total 95 and 5 odd glyphs give a line width of 200 /
                // 100 = 2. The glyph gap also becomes 2, so gaps scale with the bars.
                SetLineWidth(width / (unitSum + oddGlyphCount));
                SetGlyphGap(GetLineWidth());
            }
            // Bar height is what is left of the box after GetBorder().GetZ(), the caption's
            // measured height and the caption gap.
            SetScale(height - GetBorder().GetZ() - textSize.Height - GetCaptionGap());
            x = GetBorder().GetZ() + bounds.Left;
        }
        else
        {
            x = GetBorder().GetZ() + bounds.Left;
        }
        y = bounds.Top;
        // With a Top caption, bars are pushed to the bottom of the bounds, leaving room above.
        // Otherwise they start GetBorder().GetY() below the location.
        if (captionPlacement == CaptionPlacement.Top)
        {
            y = location.Y + (bounds.Height - GetScale());
        }
        else
        {
            y = location.Y + GetBorder().GetY();
        }
        // Each encoded character is drawn by walking its glyph's element widths left to right. x
        // grows by every painted or skipped width, so glyphs sit end to end.
        for (int index = 0; index < encoded.Length; index++)
        {
            char ch = encoded[index];
            foreach (KeyValuePair<char, GlyphInfo> entry in GetGlyphsByChar())
            {
                GlyphInfo glyph = entry.Value;
                if (glyph.Code() == ch)
                {
                    byte[] bars = glyph.Data();
                    RectangleF barRect = default(RectangleF);
                    for (int bar = 0; bar < bars.Length; bar++)
                    {
                        // Element values are unit counts times the line width. A zero is widened
                        // to one line width so it still takes space. Example: with line width 2,
                        // an element of 3 is 6 wide and an element of 0 is 2 wide.
                        float barWidth = bars[bar] * GetLineWidth();
                        if (bars[bar] == 0)
                        {
                            barWidth = GetLineWidth();
                        }
                        // With no caption, bars fill the whole bounds height. Otherwise they use
                        // the scale computed above.
                        if (captionPlacement == CaptionPlacement.None)
                        {
                            barRect = new RectangleF(x, y, barWidth, bounds.Height);
                        }
                        else
                        {
                            barRect = new RectangleF(x, y, barWidth, GetScale());
                        }
                        // For UpcAEncoder, characters at indexes 2 to 7 paint odd element
                        // positions and skip even ones. This is the reverse of every other
                        // character, so those glyphs begin with a space.
                        if (this is UpcAEncoder)
                        {
                            if (index > 1 && index <= 7)
                            {
                                if (bar % 2 != 0)
                                {
                                    x += DrawSpacer(canvas, barRect);
                                }
                                else
                                {
                                    x += barWidth;
                                }
                            }
                            else if (bar % 2 == 0)
                            {
                                x += DrawSpacer(canvas, barRect);
                            }
                            else
                            {
                                x += barWidth;
                                // For the character at index 1 with an even element count, the
                                // last skipped space is taken back, so the next glyph starts right
                                // after its final bar.
                                if (this is UpcAEncoder && bars.Length % 2 == 0 && index == 1 && bar == bars.Length - 1)
                                {
                                    x -= barWidth;
                                }
                            }
                        }
                        else if (bar % 2 == 0)
                        {
                            x += DrawSpacer(canvas, barRect);
                        }
                        else
                        {
                            x += barWidth;
                        }
                    }
                    // A glyph gap follows any glyph whose element count is odd, because its last
                    // element is a bar. For UpcAEncoder, a gap also follows the character at index
                    // 7.
                    if (bars.Length % 2 != 0 || (this is UpcAEncoder && bars.Length % 2 == 0 && index == 7))
                    {
                        if (Size != SizeF.Empty)
                        {
                            x += GetGlyphGap();
                            // Counts down the odd glyphs left to draw. Their total was already
                            // used when fitting the line width.
                            oddGlyphCount--;
                        }
                        else
                        {
                            x += GetGlyphGap();
                        }
                    }
                }
            }
        }
        if (captionPlacement != CaptionPlacement.None)
        {
            // Marker characters are trimmed from both ends of the text before it is used as a
            // caption. The caption colour comes from GetBorderBrush().
            SetText(GetText().Trim(new char[]
            {
                leadingMarker
            }));
            SetText(GetText().Trim(new char[]
            {
                trailingMarker
            }));
            Paragraph2 paragraph = new Paragraph2((TextAlignment)horizontalAlign);
            DeviceColor border = GetBorderBrush();
            CloneableNode textBrush = new ColorStyle((DeviceColor)Color.FromArgb(border.GetAlphaByte(), border.GetRedByte(), border.GetGreenByte(), border.GetBlueByte()));
            // Left alignment starts after GetBorder().GetZ() and spans the full bounds width.
            // Right alignment starts at the bounds edge and drops GetBorder().GetX(). Center
            // alignment starts after GetZ() and drops both.
            if (horizontalAlign == HorizontalAlign.Left)
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width;
            }
            else if (horizontalAlign == HorizontalAlign.Right)
            {
                x = bounds.Left;
                captionWidth = bounds.Width - GetBorder().GetX();
            }
            else
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width - (GetBorder().GetX() + GetBorder().GetZ());
            }
            // With a fixed Size and no caller-chosen font, the Helvetica size drops one point at a
            // time until the text fits the box width. Example: an 8-point caption measuring 120 in
            // a 100-wide box tries 7, then 6, and so on, keeping the first size that measures at
            // most 100.
            if (!fontAssigned && Size != SizeF.Empty)
            {
                SizeF fitted = GetFont().MeasureText(GetText());
                float fontSize = GetFont().GetBaseSize();
                while (fitted.Width > width)
                {
                    SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize -= 1f));
                    fitted = GetFont().MeasureText(GetText());
                    if (fitted.Width <= width)
                    {
                        SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize));
                        break;
                    }
                }
            }
            string labelText = string.Empty;
            bool hasSegments = false;
            // If the original text contains one token, it is split on another. Each segment
            // lacking either delimiter gets the first inserted at index 0 and the second at index
            // 3, counted after the first insertion. The joined segments replace the text as the
            // caption.
            if (originalText.Contains(StringResolver.Decode(-75512317)))
            {
                string[] segments = originalText.Split(new string[]
                {
                    StringResolver.Decode(-75512792)
                }, StringSplitOptions.RemoveEmptyEntries);
                for (int s = 0; s < segments.Length; s++)
                {
                    hasSegments = true;
                    if (!segments[s].Contains(StringResolver.Decode(-75670664)) || !segments[s].Contains(StringResolver.Decode(-75670783)))
                    {
                        labelText += segments[s].Insert(0, StringResolver.Decode(-75670664)).Insert(3, StringResolver.Decode(-75670783));
                    }
                    else
                    {
                        labelText += segments[s];
                    }
                }
            }
            if (captionPlacement == CaptionPlacement.Top)
            {
                // The Top caption sits GetBorder().GetY() below the location, in the space the
                // bars left by starting lower.
                RectangleF layoutRectangle = new RectangleF(new PointF(x, location.Y + GetBorder().GetY()), new SizeF(captionWidth, textSize.Height));
                if (!hasSegments)
                {
                    canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), textBrush, layoutRectangle, paragraph);
                }
                else
                {
                    canvas.GetCurrentRecord().DrawString(labelText, GetFont(), textBrush, layoutRectangle, paragraph);
                }
            }
            else
            {
                RectangleF captionRect = default(RectangleF);
                captionRect = new RectangleF(new PointF(x, location.Y + GetBorder().GetY() + captionGap + GetScale()), new SizeF(captionWidth, textSize.Height));
                // For UpcAEncoder, the caption is built from encoded characters at indexes 2–7 and
                // 9–14 instead of from the text. A 16-character encoded string therefore yields 12
                // caption characters.
                if (this is UpcAEncoder)
                {
                    char[] encodedChars = encoded.ToCharArray();
                    string digits = string.Empty;
                    for (int d = 0; d < encodedChars.Length; d++)
                    {
                        if ((d > 1 && d <= 7) || (d > 8 && d <= 14))
                        {
                            digits += encodedChars[d].ToString();
                        }
                    }
                    canvas.GetCurrentRecord().DrawString(digits, GetFont(), textBrush, captionRect, paragraph);
                }
                else if (!hasSegments)
                {
                    canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), textBrush, captionRect, paragraph);
                }
                else
                {
                    canvas.GetCurrentRecord().DrawString(labelText, GetFont(), textBrush, captionRect, paragraph);
                }
            }
        }
        // Restores the text so the stripping, check characters and trimming above do not carry
        // over to the next render.
        SetText(originalText);
    }
    public void RenderInBox(DocumentCanvas canvas, PointF location, SizeF size)
    {
        // Unpacks the point and size into RenderRegion.
        RenderRegion(canvas, location.X, location.Y, size.Width, size.Height);
    }
    public void RenderRect(DocumentCanvas canvas, RectangleF rect)
    {
        // Unpacks the rectangle into RenderRegion.
        RenderRegion(canvas, rect.X, rect.Y, rect.Width, rect.Height);
    }
    /// <summary>
    /// Draws the barcode scaled into a caller-given box and ignores Size. The line width is fitted
    /// to the box width and the bar height to the box height. Top and Bottom placements extend the
    /// filled area by the caption gap. Code128 types go to DrawLayoutRegion.
    /// </summary>
    public void RenderRegion(DocumentCanvas canvas, float left, float top, float width, float height)
    {
        if (this is Code128Encoder || this is Code128CEncoder)
        {
            DrawLayoutRegion(canvas, left, top, width, height);
            return;
        }
        if (this is Code128Encoder2)
        {
            DrawLayoutRegion(canvas, left, top, width, height);
            return;
        }
        string originalText = GetText();
        // The text is validated as it stands here, without the token stripping RenderAt does
        // first.
        if (!IsValid(GetText()))
        {
            throw new EncodingException(StringResolver.Decode(-75510441));
        }
        string encoded = PrepareText();
        float x = 0f;
        float captionWidth = 0f;
        float y = 0f;
        if (encoded == null || encoded.Length == 0)
        {
            throw new EncodingException(StringResolver.Decode(-75498727));
        }
        if (markersEnabled && leadingMarker != '\0' && trailingMarker != '\0')
        {
            string body = encoded;
            encoded = leadingMarker.ToString() + body + trailingMarker.ToString();
        }
        SizeF textSize = GetFont().MeasureText(GetText());
        float areaWidth = width;
        float areaHeight = height;
        DeviceColor background = GetBackgroundBrush();
        CloneableNode backgroundBrush = new ColorStyle((DeviceColor)Color.FromArgb(background.GetAlphaByte(), background.GetRedByte(), background.GetGreenByte(), background.GetBlueByte()));
        RectangleF bounds = default(RectangleF);
        // Both captioned placements grow the area by the caption gap, so the background reaches
        // captionGap beyond the requested height.
        if (captionPlacement == CaptionPlacement.Top)
        {
            areaHeight += GetCaptionGap();
            bounds = new RectangleF(left, top, areaWidth, areaHeight);
        }
        if (captionPlacement == CaptionPlacement.Bottom)
        {
            areaHeight += GetCaptionGap();
            bounds = new RectangleF(left, top, areaWidth, areaHeight);
        }
        if (captionPlacement == CaptionPlacement.None)
        {
            bounds = new RectangleF(left, top, areaWidth, areaHeight);
        }
        canvas.GetCurrentRecord().FillRectangle(backgroundBrush, bounds);
        SetBounds(bounds);
        // ComputeSize's return value is not used. It clears the caption and checkCharsApplied
        // through ComputeWidth.
        ComputeSize();
        float unitSum = 0f;
        string chars = encoded;
        for (int c = 0; c < chars.Length; c++)
        {
            char ch = chars[c];
            unitSum += SumGlyphUnits(ch);
        }
        // The line width is replaced only when it is at most 1 or too wide for the box. Example:
        // areaWidth 190 and unitSum 95 set it to 2. A current width of 1.5 fails both tests and is
        // kept.
        if (GetLineWidth() <= 1f || GetLineWidth() >= areaWidth / unitSum)
        {
            SetLineWidth(areaWidth / unitSum);
        }
        // Bar height is the grown area less GetBorder().GetZ(), the caption height and the caption
        // gap.
        SetScale(areaHeight - GetBorder().GetZ() - textSize.Height - GetCaptionGap());
        x = GetBorder().GetZ() + bounds.Left;
        y = bounds.Top;
        // With a Top caption, bars start exactly at top, and the caption rectangle is placed
        // captionGap plus the text height above top + GetBorder().GetY().
        if (captionPlacement == CaptionPlacement.Top)
        {
            y = top;
        }
        else
        {
            y = top + GetBorder().GetY();
        }
        for (int index = 0; index < encoded.Length; index++)
        {
            char ch = encoded[index];
            using (Dictionary<char, GlyphInfo>.Enumerator enumerator = GetGlyphsByChar().GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    GlyphInfo glyph = enumerator.Current.Value;
                    if (glyph.Code() == ch)
                    {
                        byte[] bars = glyph.Data();
                        for (int bar = 0; bar < bars.Length; bar++)
                        {
                            float barWidth = bars[bar] * GetLineWidth();
                            // Unlike RenderAt, zero-unit elements stay zero wide, bars always use
                            // the scale height, and odd glyphs are not counted.
                            RectangleF barRect = new RectangleF(x, y, barWidth, GetScale());
                            if (this is UpcAEncoder)
                            {
                                if (index > 1 && index <= 7)
                                {
                                    if (bar % 2 != 0)
                                    {
                                        x += DrawSpacer(canvas, barRect);
                                    }
                                    else
                                    {
                                        x += barWidth;
                                    }
                                }
                                else if (bar % 2 == 0)
                                {
                                    x += DrawSpacer(canvas, barRect);
                                }
                                else
                                {
                                    x += barWidth;
                                    if (this is UpcAEncoder && bars.Length % 2 == 0 && index == 1 && bar == bars.Length - 1)
                                    {
                                        x -= barWidth;
                                    }
                                }
                            }
                            else if (bar % 2 == 0)
                            {
                                x += DrawSpacer(canvas, barRect);
                            }
                            else
                            {
                                x += barWidth;
                            }
                        }
                        if (bars.Length % 2 != 0 || (this is UpcAEncoder && bars.Length % 2 == 0 && index == 7))
                        {
                            x += GetGlyphGap();
                        }
                    }
                }
            }
        }
        if (captionPlacement != CaptionPlacement.None)
        {
            SetText(GetText().Trim(new char[]
            {
                leadingMarker
            }));
            SetText(GetText().Trim(new char[]
            {
                trailingMarker
            }));
            Paragraph2 paragraph = new Paragraph2((TextAlignment)horizontalAlign);
            DeviceColor border = GetBorderBrush();
            CloneableNode textBrush = new ColorStyle((DeviceColor)Color.FromArgb(border.GetAlphaByte(), border.GetRedByte(), border.GetGreenByte(), border.GetBlueByte()));
            if (horizontalAlign == HorizontalAlign.Left)
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width;
            }
            else if (horizontalAlign == HorizontalAlign.Right)
            {
                x = bounds.Left;
                captionWidth = bounds.Width - GetBorder().GetX();
            }
            else
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width - (GetBorder().GetX() + GetBorder().GetZ());
            }
            // The shrink loop here runs whenever no font was chosen, even though Size is not used.
            // It compares against the box width.
            if (!fontAssigned)
            {
                SizeF fitted = GetFont().MeasureText(GetText());
                float fontSize = GetFont().GetBaseSize();
                while (fitted.Width > areaWidth)
                {
                    SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize -= 1f));
                    fitted = GetFont().MeasureText(GetText());
                    if (fitted.Width <= areaWidth)
                    {
                        SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize));
                        break;
                    }
                }
            }
            if (captionPlacement == CaptionPlacement.Top)
            {
                // The caption can start above top, and nothing clamps it here.
                RectangleF layoutRectangle = new RectangleF(new PointF(x, top + GetBorder().GetY() - captionGap - textSize.Height), new SizeF(captionWidth, textSize.Height));
                canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), textBrush, layoutRectangle, paragraph);
            }
            else
            {
                RectangleF captionRect = default(RectangleF);
                captionRect = new RectangleF(new PointF(x, top + GetBorder().GetY() + captionGap + GetScale()), new SizeF(captionWidth, textSize.Height));
                if (this is UpcAEncoder)
                {
                    char[] encodedChars = encoded.ToCharArray();
                    string digits = string.Empty;
                    for (int d = 0; d < encodedChars.Length; d++)
                    {
                        if ((d > 1 && d <= 7) || (d > 8 && d <= 14))
                        {
                            digits += encodedChars[d].ToString();
                        }
                    }
                    canvas.GetCurrentRecord().DrawString(digits, GetFont(), textBrush, captionRect, paragraph);
                }
                else
                {
                    canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), textBrush, captionRect, paragraph);
                }
            }
        }
        SetText(originalText);
    }
    public virtual void RenderDefault(DocumentCanvas canvas)
    {
        // Renders at the element's stored location, so Code128 types reach DrawLayoutAt through
        // RenderAt.
        RenderAt(canvas, GetLocation());
    }
    /// <summary>
    /// Draws Code128-family barcodes from the unit rows returned by GetGlyphRows instead of the
    /// glyph table. Code128Encoder skips validation. Code128Encoder2 continues past a failed match.
    /// Other types throw. The border and text are saved here and restored at the end.
    /// </summary>
    internal void DrawLayoutAt(DocumentCanvas canvas, PointF location)
    {
        string originalText = GetText();
        // Cleared so that any PrepareText call made during this render starts without the applied
        // flag.
        checkCharsApplied = false;
        Quad originalBorder = GetBorder();
        if (!(this is Code128Encoder))
        {
            // Three tokens are stripped only for the validity check. The stored text keeps them
            // for the segment caption built below.
            if (!IsValid(GetText().Replace(StringResolver.Decode(-75670664), string.Empty).Replace(StringResolver.Decode(-75670783), string.Empty).Replace(StringResolver.Decode(-75512792), string.Empty)))
            {
                if (!(this is Code128Encoder2))
                {
                    throw new EncodingException(StringResolver.Decode(-75510441));
                }
            }
        }
        // Line width has a floor of 1 unit.
        if (GetLineWidth() < 1f)
        {
            SetLineWidth(1f);
        }
        List<byte[]> rows = GetGlyphRows();
        string labelText = string.Empty;
        bool hasSegments = false;
        // The segmented caption is built as in RenderAt, but from the current text.
        if (GetText().Contains(StringResolver.Decode(-75512317)))
        {
            string[] segments = GetText().Split(new string[]
            {
                StringResolver.Decode(-75512792)
            }, StringSplitOptions.RemoveEmptyEntries);
            for (int s = 0; s < segments.Length; s++)
            {
                hasSegments = true;
                if (!segments[s].Contains(StringResolver.Decode(-75670664)) || !segments[s].Contains(StringResolver.Decode(-75670783)))
                {
                    labelText += segments[s].Insert(0, StringResolver.Decode(-75670664)).Insert(3, StringResolver.Decode(-75670783));
                }
                else
                {
                    labelText += segments[s];
                }
            }
        }
        float x = 0f;
        float captionWidth = 0f;
        float y = 0f;
        float width = 0f;
        float height = 0f;
        if (GetText() == null || GetText().Length == 0)
        {
            throw new EncodingException(StringResolver.Decode(-75498727));
        }
        // A GDI+ Font built from GetFont().GetText() and the base size. In automatic layout, its
        // line height replaces the measured text height.
        Font drawFont = new Font(GetFont().GetText().ToString(), GetFont().GetBaseSize());
        SizeF textSize = GetFont().MeasureText(GetText());
        if (Size != SizeF.Empty)
        {
            // Fixed Size: line width is the Size width divided by the units across all rows.
            // Example: width 220 and 110 units give 2.
            int unitCount = 0;
            foreach (byte[] row in rows)
            {
                foreach (byte unit in row)
                {
                    unitCount += unit;
                }
            }
            if (GetLineWidth() <= 1f || GetLineWidth() >= GetSize().Width / unitCount || GetSize().Width / unitCount >= GetLineWidth())
            {
                SetLineWidth(GetSize().Width / unitCount);
            }
            // Here bar height subtracts GetY() and GetW(), while RenderAt subtracts GetZ().
            SetScale(GetSize().Height - GetBorder().GetY() - GetBorder().GetW() - textSize.Height - GetCaptionGap());
            width = GetSize().Width;
            height = GetSize().Height;
        }
        else
        {
            textSize.Height = drawFont.Height;
            // Automatic layout: width is the border sum plus units times line width. Example:
            // border sum 20, 100 units and line width 1 give 120. Height adds GetY(), GetW(), the
            // scale, the caption height and the gap, and drops the caption parts for None.
            width = GetBorder().GetZ() + GetBorder().GetX();
            foreach (byte[] row in rows)
            {
                foreach (byte unit in row)
                {
                    width += unit * GetLineWidth();
                }
            }
            height = GetBorder().GetY() + GetBorder().GetW() + GetScale() + textSize.Height + GetCaptionGap();
            if (GetCaptionPlacement() == CaptionPlacement.None)
            {
                height -= textSize.Height + GetCaptionGap();
            }
        }
        DeviceColor background = GetBackgroundBrush();
        Color backgroundColor = Color.FromArgb((int)background.ToArgb3());
        CloneableNode backgroundBrush = new ColorStyle((DeviceColor)backgroundColor);
        // The first fill covers the size before the caption gap is added. The second fill below
        // covers the final bounds.
        canvas.GetCurrentRecord().FillRectangle(backgroundBrush, new RectangleF(location, new SizeF(width, height)));
        RectangleF bounds = default(RectangleF);
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            PointF topLeft = location;
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(topLeft, new SizeF(width, height));
        }
        else if (GetCaptionPlacement() == CaptionPlacement.Bottom)
        {
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(location, new SizeF(width, height));
        }
        else
        {
            bounds = new RectangleF(location, new SizeF(width, height));
        }
        canvas.GetCurrentRecord().FillRectangle(new ColorStyle(GetBackgroundBrush()), bounds);
        SetBounds(bounds);
        // Location and Size are overwritten with the drawn bounds only when they were already
        // non-empty.
        if (GetLocation() != PointF.Empty)
        {
            RectangleF currentBounds = GetBounds();
            SetLocation(currentBounds.Location);
        }
        if (GetSize() != SizeF.Empty)
        {
            RectangleF currentBounds = GetBounds();
            SetSize(currentBounds.Size);
        }
        x = GetBorder().GetZ() + bounds.Left;
        y = bounds.Top;
        // With a Top caption, bars move down by the bounds height minus the scale, plus
        // GetBorder().GetY().
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            y = location.Y + GetBorder().GetY() + (bounds.Height - GetScale());
        }
        else
        {
            y = location.Y + GetBorder().GetY();
        }
        // Each row alternates bar and space starting with a bar, because position restarts at 0
        // for every row. x carries on across rows, so rows are laid side by side.
        foreach (byte[] row in rows)
        {
            int position = 0;
            RectangleF barRect = default(RectangleF);
            foreach (byte unit in row)
            {
                float barWidth = unit * GetLineWidth();
                if (captionPlacement == CaptionPlacement.None)
                {
                    barRect = new RectangleF(x, y, barWidth, bounds.Height);
                }
                else
                {
                    barRect = new RectangleF(x, y, barWidth, GetScale());
                }
                if (position % 2 == 0)
                {
                    x += DrawSegment(canvas.GetCurrentRecord(), barRect);
                }
                else
                {
                    x += barWidth;
                }
                position++;
            }
        }
        if (GetCaptionPlacement() != CaptionPlacement.None)
        {
            SetText(GetText().Trim(new char[]
            {
                leadingMarker
            }));
            SetText(GetText().Trim(new char[]
            {
                trailingMarker
            }));
            // The caption is centred vertically in its rectangle, and HorizontalAlign maps
            // directly onto TextAlignment.
            Paragraph2 paragraph = new Paragraph2();
            paragraph.SetVerticalAlignment(VerticalAlignment.Middle);
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                paragraph.SetAlignment(TextAlignment.Left);
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                paragraph.SetAlignment(TextAlignment.Right);
            }
            else
            {
                paragraph.SetAlignment(TextAlignment.Center);
            }
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width;
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                x = bounds.Left;
                captionWidth = bounds.Width - GetBorder().GetX();
            }
            else
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width - (GetBorder().GetX() + GetBorder().GetZ());
            }
            if (!fontAssigned && Size != SizeF.Empty)
            {
                SizeF fitted = GetFont().MeasureText(GetText());
                float fontSize = GetFont().GetBaseSize();
                while (fitted.Width > width)
                {
                    SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize -= 1f));
                    fitted = GetFont().MeasureText(GetText());
                    if (fitted.Width <= width)
                    {
                        SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize));
                        break;
                    }
                }
            }
            if (captionPlacement == CaptionPlacement.Top)
            {
                RectangleF layoutRectangle = new RectangleF(new PointF(x, location.Y + GetBorder().GetY()), new SizeF(captionWidth, textSize.Height));
                // A Top caption rectangle is clamped to y ≥ 0.
                layoutRectangle.Y = ((layoutRectangle.Y < 0f) ? 0f : layoutRectangle.Y);
                if (!hasSegments)
                {
                    canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), new ColorStyle(GetBorderBrush()), layoutRectangle, paragraph);
                }
                else
                {
                    canvas.GetCurrentRecord().DrawString(labelText, GetFont(), new ColorStyle(GetBorderBrush()), layoutRectangle, paragraph);
                }
            }
            else
            {
                // The Bottom caption y is the location plus GetBorder().GetW(), the caption gap
                // and the scale, less 2 units.
                RectangleF captionRect = new RectangleF(new PointF(x, location.Y + GetBorder().GetW() + GetCaptionGap() + GetScale() - 2f), new SizeF(captionWidth, textSize.Height));
                if (!hasSegments)
                {
                    canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), new ColorStyle(GetBorderBrush()), captionRect, paragraph);
                }
                else
                {
                    canvas.GetCurrentRecord().DrawString(labelText, GetFont(), new ColorStyle(GetBorderBrush()), captionRect, paragraph);
                }
            }
        }
        // The border and text are restored so the render leaves them as it found them.
        SetBorder(originalBorder);
        SetText(originalText);
    }
    /// <summary>
    /// Draws Code128-family unit rows scaled into a caller-given box. The line width is fitted to
    /// the box width, and the bar height is the box height less GetY(), GetW(), the caption height
    /// and the gap. The background is filled over the requested box and again over the bounds grown
    /// by the caption gap.
    /// </summary>
    internal void DrawLayoutRegion(DocumentCanvas canvas, float left, float top, float width, float height)
    {
        string originalText = GetText();
        checkCharsApplied = false;
        Quad originalBorder = GetBorder();
        // Unlike DrawLayoutAt, Code128Encoder is validated here too, and only two tokens are
        // stripped.
        if (!IsValid(GetText().Replace(StringResolver.Decode(-75670664), string.Empty).Replace(StringResolver.Decode(-75670783), string.Empty)))
        {
            if (!(this is Code128Encoder2))
            {
                throw new EncodingException(StringResolver.Decode(-75510441));
            }
        }
        if (GetLineWidth() < 1f)
        {
            SetLineWidth(1f);
        }
        List<byte[]> rows = GetGlyphRows();
        float x = 0f;
        float captionWidth = 0f;
        float y = 0f;
        if (GetText() == null || GetText().Length == 0)
        {
            throw new EncodingException(StringResolver.Decode(-75498727));
        }
        SizeF textSize = GetFont().MeasureText(GetText());
        int unitCount = 0;
        foreach (byte[] row in rows)
        {
            foreach (byte unit in row)
            {
                unitCount += unit;
            }
        }
        // Same rule as RenderRegion. Example: width 300 and 150 units set the line width to 2
        // unless it is already between 1 and 2.
        if (GetLineWidth() <= 1f || GetLineWidth() >= width / unitCount)
        {
            SetLineWidth(width / unitCount);
        }
        SetScale(height - GetBorder().GetY() - GetBorder().GetW() - textSize.Height - GetCaptionGap());
        DeviceColor background = GetBackgroundBrush();
        Color backgroundColor = Color.FromArgb((int)background.ToArgb3());
        CloneableNode backgroundBrush = new ColorStyle((DeviceColor)backgroundColor);
        canvas.GetCurrentRecord().FillRectangleSegment(backgroundBrush, left, top, width, height);
        RectangleF bounds = default(RectangleF);
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            height += GetCaptionGap();
            bounds = new RectangleF(left, top, width, height);
        }
        else if (GetCaptionPlacement() == CaptionPlacement.Bottom)
        {
            height += GetCaptionGap();
            bounds = new RectangleF(left, top, width, height);
        }
        else
        {
            bounds = new RectangleF(left, top, width, height);
        }
        canvas.GetCurrentRecord().FillRectangle(new ColorStyle(GetBackgroundBrush()), bounds);
        SetBounds(bounds);
        x = GetBorder().GetZ() + bounds.Left;
        y = bounds.Top;
        // Both placements start the bars GetBorder().GetY() below top. A Top caption is drawn
        // above them instead.
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            y = top + GetBorder().GetY();
        }
        else
        {
            y = top + GetBorder().GetY();
        }
        foreach (byte[] row in rows)
        {
            int position = 0;
            foreach (byte unit in row)
            {
                float barWidth = unit * GetLineWidth();
                RectangleF barRect = new RectangleF(x, y, barWidth, GetScale());
                if (position % 2 == 0)
                {
                    x += DrawSegment(canvas.GetCurrentRecord(), barRect);
                }
                else
                {
                    x += barWidth;
                }
                position++;
            }
        }
        if (GetCaptionPlacement() != CaptionPlacement.None)
        {
            SetText(GetText().Trim(new char[]
            {
                leadingMarker
            }));
            SetText(GetText().Trim(new char[]
            {
                trailingMarker
            }));
            Paragraph2 paragraph = new Paragraph2();
            paragraph.SetVerticalAlignment(VerticalAlignment.Middle);
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                paragraph.SetAlignment(TextAlignment.Left);
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                paragraph.SetAlignment(TextAlignment.Right);
            }
            else
            {
                paragraph.SetAlignment(TextAlignment.Center);
            }
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width;
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                x = bounds.Left;
                captionWidth = bounds.Width - GetBorder().GetX();
            }
            else
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width - (GetBorder().GetX() + GetBorder().GetZ());
            }
            // The shrink loop runs whenever no font was chosen, measuring against the box width.
            if (!fontAssigned)
            {
                SizeF fitted = GetFont().MeasureText(GetText());
                float fontSize = GetFont().GetBaseSize();
                while (fitted.Width > width)
                {
                    SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize -= 1f));
                    fitted = GetFont().MeasureText(GetText());
                    if (fitted.Width <= width)
                    {
                        SetFont(new StandardFontMetrics(Standard14Font.Helvetica, fontSize));
                        break;
                    }
                }
            }
            if (captionPlacement == CaptionPlacement.Top)
            {
                // The caption sits captionGap plus the text height above the bars and is clamped
                // to y ≥ 0.
                RectangleF layoutRectangle = new RectangleF(new PointF(x, top + GetBorder().GetY() - captionGap - textSize.Height), new SizeF(captionWidth, textSize.Height));
                layoutRectangle.Y = ((layoutRectangle.Y < 0f) ? 0f : layoutRectangle.Y);
                canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), new ColorStyle(GetBorderBrush()), layoutRectangle, paragraph);
            }
            else
            {
                RectangleF captionRect = new RectangleF(new PointF(x, top + GetBorder().GetW() + GetCaptionGap() + GetScale() - 2f), new SizeF(captionWidth, textSize.Height));
                canvas.GetCurrentRecord().DrawString(GetText(), GetFont(), new ColorStyle(GetBorderBrush()), captionRect, paragraph);
            }
        }
        SetBorder(originalBorder);
        SetText(originalText);
    }
    /// <summary>
    /// Paints rect on the page in the foreground colour and returns its width, so callers advance x
    /// by exactly what was painted.
    /// </summary>
    internal float DrawSegment(PageCanvas page, RectangleF rect)
    {
        page.FillRectangle(new ColorStyle(GetForegroundBrush()), rect);
        return rect.Width;
    }
    /// <summary>
    /// Renders into a new 32-bit Bitmap with its origin at 0,0 and returns it. Code128Encoder and
    /// Code128Encoder2 go to RenderBitmap, while Code128CEncoder stays on this glyph-table path.
    /// Zero elements are not widened and there is no UpcAEncoder handling here.
    /// </summary>
    public virtual Image RenderToImage()
    {
        if (this is Code128Encoder)
        {
            return RenderBitmap();
        }
        if (this is Code128Encoder2)
        {
            return RenderBitmap();
        }
        PointF origin = PointF.Empty;
        string originalText = GetText();
        checkCharsApplied = false;
        Quad originalBorder = GetBorder();
        if (!IsValid(GetText()))
        {
            throw new EncodingException(StringResolver.Decode(-75510441));
        }
        // Line width has a floor of 1 unit before any measuring.
        if (GetLineWidth() < 1f)
        {
            SetLineWidth(1f);
        }
        string encoded = PrepareText();
        if (this is Code128CEncoder)
        {
            GetGlyphRows();
        }
        float x = 0f;
        float captionWidth = 0f;
        float y = 0f;
        float width = 0f;
        float height = 0f;
        if (encoded == null || encoded.Length == 0)
        {
            throw new EncodingException(StringResolver.Decode(-75498727));
        }
        if (IsMarkersEnabled() && GetLeadingMarker() != '\0' && GetTrailingMarker() != '\0')
        {
            string body = encoded;
            encoded = GetLeadingMarker().ToString() + body + GetTrailingMarker().ToString();
        }
        Font drawFont = new Font(GetFont().GetText().ToString(), GetFont().GetBaseSize());
        SizeF textSize = GetFont().MeasureText(GetText());
        if (Size != SizeF.Empty)
        {
            width = GetSize().Width;
            height = GetSize().Height;
        }
        else
        {
            // In automatic layout, the GDI+ font height replaces the measured caption height, and
            // the width sum matches RenderAt.
            textSize.Height = drawFont.Height;
            width = GetBorder().GetZ() + GetBorder().GetX();
            string chars = encoded;
            for (int j = 0; j < chars.Length; j++)
            {
                char ch = chars[j];
                width += MeasureCharWidth(ch) + glyphGap;
            }
            if (!oddGlyphDetected)
            {
                width -= glyphGap * encoded.Length;
            }
            else if (GetCaption().Length > 0)
            {
                width -= glyphGap * (GetCaption().Length - GetText().Length);
            }
            else
            {
                width -= glyphGap;
            }
            height = GetBorder().GetY() + GetBorder().GetW() + GetScale() + textSize.Height + GetCaptionGap();
            if (GetCaptionPlacement() == CaptionPlacement.None)
            {
                height -= textSize.Height + GetCaptionGap();
            }
        }
        DeviceColor background = GetBackgroundBrush();
        Color backgroundColor = Color.FromArgb((int)background.ToArgb3());
        // Bitmap dimensions are truncated to whole pixels, so 120.7 × 60.4 gives 120 × 60. The
        // caption gap is added to the bounds after the bitmap exists, and GDI+ clips anything
        // drawn past its edges.
        Bitmap bitmap = new Bitmap((int)width, (int)height, PixelFormat.Format32bppRgb);
        Graphics graphics = Graphics.FromImage(bitmap);
        // Filled white first, then the background colour is painted over the bounds.
        graphics.FillRectangle(Brushes.White, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
        RectangleF bounds = default(RectangleF);
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            PointF topLeft = origin;
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(topLeft, new SizeF(width, height));
        }
        else if (GetCaptionPlacement() == CaptionPlacement.Bottom)
        {
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(origin, new SizeF(width, height));
        }
        else
        {
            bounds = new RectangleF(origin, new SizeF(width, height));
        }
        Brush backgroundBrush = new SolidBrush(backgroundColor);
        graphics.FillRectangle(backgroundBrush, bounds);
        SetBounds(bounds);
        if (Size != SizeF.Empty)
        {
            ComputeSize();
            float unitSum = 0f;
            string chars = encoded;
            for (int k = 0; k < chars.Length; k++)
            {
                char ch = chars[k];
                unitSum += SumGlyphUnits(ch);
            }
            if (GetLineWidth() <= 1f || GetLineWidth() >= width / unitSum)
            {
                SetLineWidth(width / unitSum);
            }
            // bounds.Left is 0 here because the origin is empty, so bar height is the box height
            // less GetZ(), the caption height and the gap.
            SetScale(height - GetBorder().GetZ() - bounds.Left - textSize.Height - GetCaptionGap());
            x = GetBorder().GetZ() + bounds.Left;
        }
        else
        {
            x = GetBorder().GetZ() + bounds.Left;
        }
        y = bounds.Top;
        // Bars start GetBorder().GetY() from the top. A Top caption takes that place and the bars
        // move down by its height and the caption gap.
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            y = origin.Y + GetBorder().GetY() + textSize.Height + captionGap;
        }
        else
        {
            y = origin.Y + GetBorder().GetY();
        }
        string glyphChars = encoded;
        for (int index = 0; index < glyphChars.Length; index++)
        {
            char ch = glyphChars[index];
            foreach (KeyValuePair<char, GlyphInfo> entry in GetGlyphsByChar())
            {
                GlyphInfo glyph = entry.Value;
                if (glyph.Code() == ch)
                {
                    byte[] bars = glyph.Data();
                    for (int bar = 0; bar < bars.Length; bar++)
                    {
                        float barWidth = bars[bar] * GetLineWidth();
                        RectangleF barRect = new RectangleF(x, y, barWidth, GetScale());
                        if (bar % 2 == 0)
                        {
                            x += DrawGlyphRun(ref graphics, barRect);
                        }
                        else
                        {
                            x += barWidth;
                        }
                    }
                    // As in RenderAt, a glyph gap follows each glyph with an odd element count.
                    if (bars.Length % 2 != 0)
                    {
                        x += GetGlyphGap();
                    }
                }
            }
        }
        if (GetCaptionPlacement() != CaptionPlacement.None)
        {
            SetText(GetText().Trim(new char[]
            {
                leadingMarker
            }));
            SetText(GetText().Trim(new char[]
            {
                trailingMarker
            }));
            StringFormat stringFormat = new StringFormat();
            stringFormat.LineAlignment = StringAlignment.Center;
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                stringFormat.Alignment = StringAlignment.Near;
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                stringFormat.Alignment = StringAlignment.Far;
            }
            else
            {
                stringFormat.Alignment = StringAlignment.Center;
            }
            DeviceColor border = GetBorderBrush();
            SolidBrush textBrush = new SolidBrush(Color.FromArgb((int)border.ToArgb3()));
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width;
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                x = bounds.Left;
                captionWidth = bounds.Width - GetBorder().GetX();
            }
            else
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width - (GetBorder().GetX() + GetBorder().GetZ());
            }
            // The shrink loop uses GDI+ MeasureString and a font family obtained from
            // StringResolver. It only replaces drawFont once a size fits.
            if (!fontAssigned && Size != SizeF.Empty)
            {
                SizeF fitted = graphics.MeasureString(GetText(), drawFont);
                float fontSize = drawFont.Size;
                while (fitted.Width > width)
                {
                    Font smaller = new Font(StringResolver.Decode(-75498699), fontSize -= 1f);
                    fitted = graphics.MeasureString(GetText(), smaller);
                    if (fitted.Width <= width)
                    {
                        drawFont = smaller;
                        break;
                    }
                }
            }
            if (captionPlacement == CaptionPlacement.Top)
            {
                RectangleF layoutRectangle = new RectangleF(new PointF(x, origin.Y + GetBorder().GetY()), new SizeF(captionWidth, textSize.Height));
                layoutRectangle.Y = ((layoutRectangle.Y < 0f) ? 0f : layoutRectangle.Y);
                graphics.DrawString(GetText(), drawFont, textBrush, layoutRectangle, stringFormat);
            }
            else
            {
                RectangleF layoutRectangle = new RectangleF(new PointF(x, origin.Y + GetBorder().GetW() + GetCaptionGap() + GetScale() - 2f), new SizeF(captionWidth, textSize.Height));
                graphics.DrawString(GetText(), drawFont, textBrush, layoutRectangle, stringFormat);
            }
            textBrush.Dispose();
            stringFormat.Dispose();
        }
        graphics.Dispose();
        drawFont.Dispose();
        backgroundBrush.Dispose();
        SetBorder(originalBorder);
        SetText(originalText);
        return bitmap;
    }
    /// <summary>
    /// Stores size as the element's Size before rendering, and it stays set for later calls.
    /// </summary>
    public Image RenderToImageSized(SizeF size)
    {
        SetSize(size);
        return RenderToImage();
    }
    /// <summary>
    /// Bitmap counterpart of DrawLayoutAt: draws the unit rows of GetGlyphRows into a new Bitmap at
    /// origin 0,0. The same validation rules and line-width floor apply. The border and text are
    /// restored before returning.
    /// </summary>
    internal Image RenderBitmap()
    {
        PointF origin = PointF.Empty;
        string originalText = GetText();
        checkCharsApplied = false;
        Quad originalBorder = GetBorder();
        if (!IsValid(GetText().Replace(StringResolver.Decode(-75670664), string.Empty).Replace(StringResolver.Decode(-75670783), string.Empty).Replace(StringResolver.Decode(-75665965), string.Empty)))
        {
            if (!(this is Code128Encoder2))
            {
                throw new EncodingException(StringResolver.Decode(-75510441));
            }
        }
        if (GetLineWidth() < 1f)
        {
            SetLineWidth(1f);
        }
        List<byte[]> rows = GetGlyphRows();
        float x = 0f;
        float captionWidth = 0f;
        float y = 0f;
        float width = 0f;
        float height = 0f;
        if (GetText() == null || GetText().Length == 0)
        {
            throw new EncodingException(StringResolver.Decode(-75498727));
        }
        Font drawFont = new Font(GetFont().GetText().ToString(), GetFont().GetBaseSize());
        SizeF textSize = GetFont().MeasureText(GetText());
        if (Size != SizeF.Empty)
        {
            int unitCount = 0;
            foreach (byte[] row in rows)
            {
                foreach (byte unit in row)
                {
                    unitCount += unit;
                }
            }
            SizeF size = GetSize();
            // With a fixed Size, the border sum joins the unit count in the divisor. Example:
            // width 300, 140 units and a border sum of 10 give a line width of 2.
            SetLineWidth(size.Width / (unitCount + GetBorder().GetZ() + GetBorder().GetX()));
            SetScale(GetSize().Height - GetBorder().GetY() - GetBorder().GetW() - textSize.Height - GetCaptionGap());
            width = GetSize().Width;
            height = GetSize().Height;
        }
        else
        {
            textSize.Height = drawFont.Height;
            width = GetBorder().GetZ() + GetBorder().GetX();
            foreach (byte[] row in rows)
            {
                foreach (byte unit in row)
                {
                    width += unit * GetLineWidth();
                }
            }
            height = GetBorder().GetY() + GetBorder().GetW() + GetScale() + textSize.Height + GetCaptionGap();
            if (GetCaptionPlacement() == CaptionPlacement.None)
            {
                height -= textSize.Height + GetCaptionGap();
            }
        }
        DeviceColor background = GetBackgroundBrush();
        Color backgroundColor = Color.FromArgb((int)background.ToArgb3());
        Bitmap bitmap = new Bitmap((int)width, (int)height, PixelFormat.Format32bppRgb);
        Graphics graphics = Graphics.FromImage(bitmap);
        graphics.FillRectangle(Brushes.White, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
        RectangleF bounds = default(RectangleF);
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            PointF topLeft = origin;
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(topLeft, new SizeF(width, height));
        }
        else if (GetCaptionPlacement() == CaptionPlacement.Bottom)
        {
            if (Size == SizeF.Empty)
            {
                height += GetCaptionGap();
            }
            bounds = new RectangleF(origin, new SizeF(width, height));
        }
        else
        {
            bounds = new RectangleF(origin, new SizeF(width, height));
        }
        Brush backgroundBrush = new SolidBrush(backgroundColor);
        graphics.FillRectangle(backgroundBrush, bounds);
        SetBounds(bounds);
        x = GetBorder().GetZ() + bounds.Left;
        y = bounds.Top;
        if (GetCaptionPlacement() == CaptionPlacement.Top)
        {
            y = origin.Y + GetBorder().GetY() + textSize.Height + captionGap;
        }
        else
        {
            y = origin.Y + GetBorder().GetY();
        }
        // Same alternation as DrawLayoutAt: each row starts with a bar, and rows continue along x.
        foreach (byte[] row in rows)
        {
            int position = 0;
            foreach (byte unit in row)
            {
                float barWidth = unit * GetLineWidth();
                RectangleF barRect = new RectangleF(x, y, barWidth, GetScale());
                if (position % 2 == 0)
                {
                    x += DrawGlyphRun(ref graphics, barRect);
                }
                else
                {
                    x += barWidth;
                }
                position++;
            }
        }
        if (GetCaptionPlacement() != CaptionPlacement.None)
        {
            SetText(GetText().Trim(new char[]
            {
                leadingMarker
            }));
            SetText(GetText().Trim(new char[]
            {
                trailingMarker
            }));
            StringFormat stringFormat = new StringFormat();
            stringFormat.LineAlignment = StringAlignment.Center;
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                stringFormat.Alignment = StringAlignment.Near;
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                stringFormat.Alignment = StringAlignment.Far;
            }
            else
            {
                stringFormat.Alignment = StringAlignment.Center;
            }
            DeviceColor border = GetBorderBrush();
            SolidBrush textBrush = new SolidBrush(Color.FromArgb((int)border.ToArgb3()));
            if (GetHorizontalAlign() == HorizontalAlign.Left)
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width;
            }
            else if (GetHorizontalAlign() == HorizontalAlign.Right)
            {
                x = bounds.Left;
                captionWidth = bounds.Width - GetBorder().GetX();
            }
            else
            {
                x = bounds.Left + GetBorder().GetZ();
                captionWidth = bounds.Width - (GetBorder().GetX() + GetBorder().GetZ());
            }
            if (!fontAssigned && Size != SizeF.Empty)
            {
                SizeF fitted = graphics.MeasureString(GetText(), drawFont);
                float fontSize = drawFont.Size;
                while (fitted.Width > width)
                {
                    Font smaller = new Font(StringResolver.Decode(-75498699), fontSize -= 1f);
                    fitted = graphics.MeasureString(GetText(), smaller);
                    if (fitted.Width <= width)
                    {
                        drawFont = smaller;
                        break;
                    }
                }
            }
            if (captionPlacement == CaptionPlacement.Top)
            {
                RectangleF layoutRectangle = new RectangleF(new PointF(x, origin.Y + GetBorder().GetY()), new SizeF(captionWidth, textSize.Height));
                layoutRectangle.Y = ((layoutRectangle.Y < 0f) ? 0f : layoutRectangle.Y);
                graphics.DrawString(GetText(), drawFont, textBrush, layoutRectangle, stringFormat);
            }
            else
            {
                // The Bottom caption runs a second shrink loop even when a font was chosen.
                // captionWidth is set to each measured width, ending at the width of the first
                // size that fits.
                SizeF fitted = graphics.MeasureString(GetText(), drawFont);
                float fontSize = drawFont.Size;
                while (fitted.Width > width)
                {
                    Font smaller = new Font(StringResolver.Decode(-75498699), fontSize -= 1f);
                    fitted = graphics.MeasureString(GetText(), smaller);
                    if (fitted.Width <= width)
                    {
                        drawFont = smaller;
                    }
                    captionWidth = fitted.Width;
                }
                // The layout rectangle is the caption height plus the caption gap tall.
                RectangleF layoutRectangle = new RectangleF(new PointF(x, origin.Y + GetBorder().GetW() + GetCaptionGap() + GetScale() - 2f), new SizeF(captionWidth, textSize.Height + GetCaptionGap()));
                graphics.DrawString(GetText(), drawFont, textBrush, layoutRectangle, stringFormat);
            }
            textBrush.Dispose();
            stringFormat.Dispose();
        }
        graphics.Dispose();
        drawFont.Dispose();
        backgroundBrush.Dispose();
        SetBorder(originalBorder);
        SetText(originalText);
        return bitmap;
    }
    /// <summary>
    /// Returns the total element units of the first glyph whose Code() matches, or 0 when none
    /// does. Example: elements {3, 1, 1, 2} give 7. It also sets oddGlyphDetected, firstGlyphSeen
    /// and oddGlyphCount as side effects.
    /// </summary>
    internal float SumGlyphUnits(char code)
    {
        using (Dictionary<char, GlyphInfo>.Enumerator enumerator = GetGlyphsByChar().GetEnumerator())
        {
            while (enumerator.MoveNext())
            {
                KeyValuePair<char, GlyphInfo> current = enumerator.Current;
                GlyphInfo glyph = current.Value;
                if (glyph.Code() != code)
                {
                    continue;
                }
                byte[] bars = glyph.Data();
                float result = 0f;
                for (int i = 0; i < bars.Length; i++)
                {
                    if (!firstGlyphSeen && bars.Length % 2 != 0)
                    {
                        oddGlyphDetected = true;
                    }
                    result += bars[i];
                    firstGlyphSeen = true;
                }
                // Odd-length glyphs are counted only while a fixed Size is set, which is the only
                // case where RenderAt uses the count.
                if (Size != SizeF.Empty && bars.Length % 2 != 0)
                {
                    oddGlyphCount++;
                }
                return result;
            }
        }
        return 0f;
    }
    /// <summary>
    /// Match succeeds when any part of the text matches. Only an anchored pattern makes it check
    /// the whole string.
    /// </summary>
    protected internal override bool IsValid(string text)
    {
        validationRegex = new Regex(validationPattern, RegexOptions.Compiled);
        return validationRegex.Match(text).Success;
    }
    /// <summary>
    /// Height is computed before width. ComputeWidth can rewrite the caption and the applied flag.
    /// </summary>
    protected internal override SizeF ComputeSize()
    {
        float height = ComputeHeight();
        return new SizeF(ComputeWidth(), height);
    }
    /// <summary>
    /// Width of the bars only. For glyph-table encoders it adds each glyph's units times the line
    /// width, plus a glyph gap after odd-length glyphs, without the border. Code128 types return
    /// the unit rows times the line width. It reuses preparedText when set, and it clears the
    /// caption and checkCharsApplied as side effects.
    /// </summary>
    private float ComputeWidth()
    {
        string originalText = GetText();
        if (IsCompactMode() && checkCharsApplied)
        {
            checkCharsApplied = false;
        }
        string encoded = string.Empty;
        if (preparedText != string.Empty)
        {
            encoded = preparedText;
        }
        else
        {
            encoded = PrepareText();
        }
        // Reset after preparing, so the next render's PrepareText can apply check characters
        // again.
        checkCharsApplied = false;
        // Clearing the caption makes the next PrepareText work from the text instead of a caption
        // a subclass may have set.
        SetCaption(string.Empty);
        SetText(originalText);
        if (encoded == null || encoded.Length == 0)
        {
            throw new EncodingException(StringResolver.Decode(-75498727));
        }
        if (markersEnabled && leadingMarker != '\0' && trailingMarker != '\0')
        {
            string body = encoded;
            encoded = leadingMarker.ToString() + body + trailingMarker.ToString();
        }
        float width = 0f;
        if (this is Code128Encoder2 || this is Code128Encoder)
        {
            List<byte[]> rows = GetGlyphRows();
            if (rows != null)
            {
                foreach (byte[] row in rows)
                {
                    foreach (byte unit in row)
                    {
                        width += unit * GetLineWidth();
                    }
                }
            }
            return width;
        }
        float measuredWidth = GetBorder().GetZ() + GetBorder().GetX();
        string chars = encoded;
        for (int j = 0; j < chars.Length; j++)
        {
            char ch = chars[j];
            measuredWidth += MeasureCharWidth(ch) + glyphGap;
        }
        chars = encoded;
        for (int j = 0; j < chars.Length; j++)
        {
            char ch = chars[j];
            using (Dictionary<char, GlyphInfo>.Enumerator enumerator = GetGlyphsByChar().GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    KeyValuePair<char, GlyphInfo> current = enumerator.Current;
                    GlyphInfo glyph = current.Value;
                    if (glyph.Code() != ch)
                    {
                        continue;
                    }
                    byte[] bars = glyph.Data();
                    // Example: elements {2, 1, 2} at line width 1.5 give 7.5. A glyph gap follows
                    // because the count is odd.
                    for (int k = 0; k < bars.Length; k++)
                    {
                        float barWidth = bars[k] * GetLineWidth();
                        width += barWidth;
                    }
                    if (bars.Length % 2 != 0)
                    {
                        width += GetGlyphGap();
                    }
                }
            }
        }
        return width;
    }
    /// <summary>
    /// Hook run by PrepareText outside compact mode. The default does nothing.
    /// </summary>
    protected internal virtual void OnBeforeRender()
    {
    }
    /// <summary>
    /// The default null makes PrepareText return without any check characters.
    /// </summary>
    protected internal virtual char[] GetCheckCharacters()
    {
        return null;
    }
    /// <summary>
    /// Returns the first matching glyph's element units times the line width, or 0 when no glyph
    /// matches. Like SumGlyphUnits, it can set oddGlyphDetected on the first glyph it measures.
    /// </summary>
    internal float MeasureCharWidth(char code)
    {
        using (Dictionary<char, GlyphInfo>.Enumerator enumerator = GetGlyphsByChar().GetEnumerator())
        {
            while (enumerator.MoveNext())
            {
                KeyValuePair<char, GlyphInfo> current = enumerator.Current;
                GlyphInfo glyph = current.Value;
                if (glyph.Code() != code)
                {
                    continue;
                }
                byte[] bars = glyph.Data();
                float width = 0f;
                for (int i = 0; i < bars.Length; i++)
                {
                    if (!firstGlyphSeen && bars.Length % 2 != 0)
                    {
                        oddGlyphDetected = true;
                    }
                    width += bars[i] * GetLineWidth();
                    firstGlyphSeen = true;
                }
                return width;
            }
        }
        return 0f;
    }
    /// <summary>
    /// Normalises and validates the text, then returns the string to draw: the caption if set,
    /// otherwise the text, with '*' trimmed from its ends. In compact mode it adds check characters
    /// once and sets checkCharsApplied. With split characters on, it also appends them to the
    /// stored text.
    /// </summary>
    internal virtual string PrepareText()
    {
        // One token is removed and two others are replaced in the stored text before validation.
        // These rewrites stay until the caller restores the text.
        SetText(GetText().Replace(StringResolver.Decode(-75512792), string.Empty));
        SetText(GetText().Replace(StringResolver.Decode(-75499323), StringResolver.Decode(-75499306)));
        SetText(GetText().Replace(StringResolver.Decode(-75499282), StringResolver.Decode(-75499269)));
        if (!IsValid(GetText()))
        {
            throw new EncodingException(StringResolver.Decode(-75511120));
        }
        if (!IsCompactMode())
        {
            OnBeforeRender();
        }
        char[] checkChars = GetCheckCharacters();
        // A non-empty caption takes precedence over the text. For example, "*ABC*" becomes "ABC".
        string result = GetCaption().Equals(string.Empty) ? GetText().Trim(new char[]
        {
            '*'
        }) : GetCaption().Trim(new char[]
        {
            '*'
        });
        // Each early return gives the trimmed string without check characters and leaves
        // checkCharsApplied unchanged.
        if (checkCharsApplied)
        {
            return result;
        }
        if (!IsCompactMode())
        {
            return result;
        }
        if (checkChars == null || checkChars.Length == 0)
        {
            return result;
        }
        if (!(this is UpcAEncoder))
        {
            // Other encoders append every check character when the last one is non-zero. Example:
            // "12345" with check characters {'7'} becomes "123457".
            if (IsCompactMode() && checkChars[checkChars.Length - 1] != 0 && !checkCharsApplied)
            {
                char[] extra = checkChars;
                for (int i = 0; i < extra.Length; i++)
                {
                    char ch = extra[i];
                    result += ch.ToString();
                }
            }
        }
        else if (this is UpcAEncoder)
        {
            // For UpcAEncoder, the check character array replaces the result entirely.
            result = new string(checkChars);
        }
        // Split mode rebuilds the result from the untrimmed text, or from the caption, plus every
        // check character. This discards the appends above. Example: text "ABC" with check
        // characters {'X'} gives "ABCX".
        if (IsSplitCharacters() && checkChars[checkChars.Length - 1] != 0 && !checkCharsApplied)
        {
            char lastResultChar = result[result.Length - 1];
            char lastCheckChar = checkChars[checkChars.Length - 1];
            if (lastResultChar != lastCheckChar)
            {
                char[] extra = checkChars;
                for (int j = 0; j < extra.Length; j++)
                {
                    lastCheckChar = extra[j];
                    result += lastCheckChar.ToString();
                }
            }
            checkCharsApplied = true;
            if (GetCaption().Equals(string.Empty))
            {
                result = GetText();
                char[] extra = checkChars;
                for (int k = 0; k < extra.Length; k++)
                {
                    lastCheckChar = extra[k];
                    result += lastCheckChar.ToString();
                }
            }
            else
            {
                result = GetCaption();
                char[] extra = checkChars;
                for (int l = 0; l < extra.Length; l++)
                {
                    char ch = extra[l];
                    result += ch.ToString();
                }
            }
        }
        // Also writes the check characters into the stored text, where captions pick them up.
        // Render paths restore the original text afterwards.
        if (IsSplitCharacters())
        {
            char[] extra = checkChars;
            for (int m = 0; m < extra.Length; m++)
            {
                char ch = extra[m];
                SetText(GetText() + ch.ToString());
            }
        }
        checkCharsApplied = true;
        return result;
    }
    /// <summary>
    /// The default single empty row gives Code128 paths no bars and a unit count of zero.
    /// </summary>
    protected virtual List<byte[]> GetGlyphRows()
    {
        return new List<byte[]>
        {
            new byte[0]
        };
    }
    /// <summary>
    /// Fills rect on the current page in the foreground colour and returns its width, so callers
    /// advance x by it. Subclasses can override it.
    /// </summary>
    protected virtual float DrawSpacer(DocumentCanvas canvas, RectangleF rect)
    {
        CloneableNode brush = new ColorStyle((DeviceColor)Color.FromArgb(GetForegroundBrush().GetAlphaByte(), GetForegroundBrush().GetRedByte(), GetForegroundBrush().GetGreenByte(), GetForegroundBrush().GetBlueByte()));
        canvas.GetCurrentRecord().FillRectangle(brush, rect);
        return rect.Width;
    }
    /// <summary>
    /// Height is GetY() + GetW() + scale, plus the caption height and 10 when a caption is shown.
    /// Example: 5 + 5 + 40 with a 9-high caption gives 59, or 50 with no caption.
    /// </summary>
    private float ComputeHeight()
    {
        float height = GetBorder().GetY() + GetBorder().GetW() + GetScale();
        SizeF textSize = GetFont().MeasureText(GetText());
        if (captionPlacement == CaptionPlacement.Bottom || captionPlacement == CaptionPlacement.Top)
        {
            height += textSize.Height + 10f;
        }
        return height;
    }
    /// <summary>
    /// GDI+ counterpart of DrawSegment. It paints rect in the foreground colour and returns its
    /// width.
    /// </summary>
    internal float DrawGlyphRun(ref Graphics graphics, RectangleF rect)
    {
        using (SolidBrush solidBrush = new SolidBrush(Color.FromArgb((int)GetForegroundBrush().ToArgb3())))
        {
            graphics.FillRectangle(solidBrush, rect);
        }
        return rect.Width;
    }
}
