/*
 * Holds one color as RGB bytes, CMYK fractions, a separate intensity and alpha, and keeps them
 * consistent. Every RGB setter reruns UpdateCmykFromRgb and every CMYK setter reruns
 * UpdateRgbFromCmyk, so the other model is derived from the last one written. Gray and intensity
 * inputs are spread into three equal RGB channels. A hasValue flag separates an unset color from
 * black, and the output methods return or append nothing for an unset color. ToColorString builds
 * PDF color-operator text through three private builders, caching RGB and gray results in static
 * hashtables shared by all instances, while AppendTo writes the same numbers straight into a
 * caller's StringBuilder.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Text;

/// <summary>
/// Value type: assignment and parameter passing copy it, so setters called on a copy leave the
/// original unchanged.
/// </summary>
internal struct ColorValue
{
    /// <summary>
    /// Red channel, 0–255; together with green and blue it feeds GetBrightness, the gray output and
    /// the RGB output.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private byte red;

    /// <summary>
    /// Cyan fraction; the setters clamp it to 0–1, but the CMYK constructor stores its argument
    /// unclamped.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float cyan;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private byte green;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float magenta;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private byte blue;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float yellow;

    /// <summary>
    /// Black (key) fraction; UpdateCmykFromRgb sets it to the smallest of the three inverted RGB
    /// fractions.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float black;

    /// <summary>
    /// Only SetIntensity and the gray and copy constructors give this a value; the RGB and CMYK
    /// setters leave it unchanged, yet Matches still compares it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float intensity;

    /// <summary>
    /// Opacity byte; no color-operator output writes it, it is only carried into
    /// System.Drawing.Color and compared in Matches.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private byte alpha;

    /// <summary>
    /// Shared by all instances and never cleared in this type; keyed by packed RGB with a stroke
    /// offset, see BuildRgbString.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private static Hashtable rgbStringCache = new Hashtable();

    /// <summary>
    /// Gray strings keyed by the boxed brightness float; stroke and fill keep separate tables
    /// because the same brightness key serves both.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private static Hashtable strokeGrayStringCache = new Hashtable();

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private static Hashtable fillGrayStringCache = new Hashtable();

    /// <summary>
    /// All-zero default whose hasValue is false, so IsEmpty returns true for it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private static ColorValue empty = default(ColorValue);

    /// <summary>
    /// False for default values, for ARGB construction with alpha 0 and for input equivalent to
    /// Color.Empty; every setter turns it on.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool hasValue;

    /// <summary>
    /// Copies through the getters, but intensity is recomputed from RGB with GetBrightness and
    /// hasValue is rederived from alpha, so a copy of a source with alpha 0 is empty even if
    /// setters had marked that source as set.
    /// </summary>
    public ColorValue(ColorValue other)
    {
        red = other.GetRedByte();
        cyan = other.GetCyan();
        green = other.GetGreenByte();
        magenta = other.GetMagenta();
        blue = other.GetBlueByte();
        yellow = other.GetYellow();
        black = other.GetBlack();
        intensity = other.GetBrightness();
        alpha = other.alpha;
        hasValue = alpha != 0;
    }

    /// <summary>
    /// Chains to the ARGB constructor so CMYK is derived first, then clears hasValue for
    /// Color.Empty itself (caught by ==) and for any Color whose four ARGB bytes match it (caught
    /// by SameArgb).
    /// </summary>
    public ColorValue(System.Drawing.Color color)
        : this(color.A, color.R, color.G, color.B)
    {
        if (color == System.Drawing.Color.Empty)
        {
            hasValue = false;
        }
        else if (SameArgb(color, System.Drawing.Color.Empty))
        {
            hasValue = false;
        }
    }

    /// <summary>
    /// Out-of-range input is clamped to 0–1. Example: 0.5 gives (byte)127.5 = 127 for each channel,
    /// and all four CMYK fields plus intensity are set to 0.5 directly, not derived through
    /// UpdateCmykFromRgb.
    /// </summary>
    public ColorValue(float gray)
    {
        if (gray < 0f)
        {
            gray = 0f;
        }

        if (gray > 1f)
        {
            gray = 1f;
        }

        red = (byte)(gray * 255f);
        green = (byte)(gray * 255f);
        blue = (byte)(gray * 255f);
        cyan = gray;
        magenta = gray;
        yellow = gray;
        black = gray;
        intensity = gray;
        alpha = 255;
        hasValue = true;
    }

    /// <summary>
    /// The RGB fields start at 0 so every struct field is assigned before the instance method call;
    /// UpdateRgbFromCmyk then overwrites them. Inputs are not clamped, and intensity stays 0.
    /// </summary>
    public ColorValue(float cyanValue, float magentaValue, float yellowValue, float blackValue)
    {
        red = 0;
        cyan = cyanValue;
        green = 0;
        magenta = magentaValue;
        blue = 0;
        yellow = yellowValue;
        black = blackValue;
        intensity = 0f;
        alpha = 255;
        hasValue = true;
        this.UpdateRgbFromCmyk(cyanValue, magentaValue, yellowValue, blackValue);
    }

    /// <summary>
    /// Zeroes the CMYK fields for definite assignment before deriving them from RGB; an alpha of 0
    /// makes the value empty.
    /// </summary>
    internal ColorValue(byte alphaValue, byte redValue, byte greenValue, byte blueValue)
    {
        black = 0f;
        cyan = 0f;
        magenta = 0f;
        yellow = 0f;
        intensity = 0f;
        red = redValue;
        green = greenValue;
        blue = blueValue;
        alpha = alphaValue;
        hasValue = alpha != 0;
        this.UpdateCmykFromRgb(redValue, greenValue, blueValue);
    }

    public static ColorValue GetEmpty()
    {
        return empty;
    }

    public bool IsEmpty()
    {
        return !hasValue;
    }

    public byte GetBlueByte()
    {
        return blue;
    }

    /// <summary>
    /// Each RGB setter recomputes all four CMYK fields from the current three channels and does not
    /// touch intensity.
    /// </summary>
    public void SetBlueByte(byte value)
    {
        blue = value;
        this.UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    public float GetCyan()
    {
        return cyan;
    }

    /// <summary>
    /// Clamps to 0–1, then rederives all three RGB bytes from the full CMYK set, so RGB follows the
    /// latest CMYK write.
    /// </summary>
    public void SetCyan(float value)
    {
        if (value < 0f)
        {
            cyan = 0f;
        }
        else if (value > 1f)
        {
            cyan = 1f;
        }
        else
        {
            cyan = value;
        }

        this.UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    public byte GetGreenByte()
    {
        return green;
    }

    public void SetGreenByte(byte value)
    {
        green = value;
        this.UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    /// <summary>
    /// Mean of the three channels scaled to 0–1, computed on each call rather than read from
    /// intensity. Example: channels 255, 128, 0 give 383/765 ≈ 0.5007.
    /// </summary>
    public float GetBrightness()
    {
        float brightness = (red + green + blue) / 765f;
        return brightness;
    }

    /// <summary>
    /// Each SetXByte call reruns UpdateCmykFromRgb on partly updated channels; only the final
    /// recomputation, after all three are set, gives the resulting CMYK. Example: 0.6 gives
    /// (byte)153 per channel, black 0.4 and cyan, magenta and yellow of about 0.
    /// </summary>
    public void SetIntensity(float value)
    {
        if (value < 0f)
        {
            intensity = 0f;
        }
        else if (value > 1f)
        {
            intensity = 1f;
        }
        else
        {
            intensity = value;
        }

        SetRedByte((byte)(intensity * 255f));
        SetGreenByte((byte)(intensity * 255f));
        this.SetBlueByte((byte)(intensity * 255f));
        this.UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    public float GetBlack()
    {
        return black;
    }

    public void SetBlack(float value)
    {
        if (value < 0f)
        {
            black = 0f;
        }
        else if (value > 1f)
        {
            black = 1f;
        }
        else
        {
            black = value;
        }

        this.UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    public float GetMagenta()
    {
        return magenta;
    }

    public void SetMagenta(float value)
    {
        if (value < 0f)
        {
            magenta = 0f;
        }
        else if (value > 1f)
        {
            magenta = 1f;
        }
        else
        {
            magenta = value;
        }

        this.UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    public byte GetRedByte()
    {
        return red;
    }

    public void SetRedByte(byte value)
    {
        red = value;
        this.UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    public float GetYellow()
    {
        return yellow;
    }

    public void SetYellow(float value)
    {
        if (value < 0f)
        {
            yellow = 0f;
        }
        else if (value > 1f)
        {
            yellow = 1f;
        }
        else
        {
            yellow = value;
        }

        this.UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    internal byte GetAlpha()
    {
        return alpha;
    }

    /// <summary>
    /// Marks the value as set even when the new alpha is 0, whereas the constructors treat alpha 0
    /// as empty.
    /// </summary>
    internal void SetAlpha(byte value)
    {
        if (value < 0)
        {
            alpha = 0;
        }
        else if (alpha != value)
        {
            alpha = value;
        }

        hasValue = true;
    }

    /// <summary>
    /// Color.FromArgb with three arguments sets alpha to 255, so the stored alpha is left out of
    /// this int.
    /// </summary>
    public int ToArgb2()
    {
        return System.Drawing.Color.FromArgb(GetRedByte(), GetGreenByte(), GetBlueByte()).ToArgb();
    }

    /// <summary>
    /// Goes through the Color constructor, so an argb of 0 yields an empty value.
    /// </summary>
    public static ColorValue FromArgb(int argb)
    {
        ColorValue result = new ColorValue(System.Drawing.Color.FromArgb(argb));
        return result;
    }

    public static implicit operator ColorValue(System.Drawing.Color color)
    {
        ColorValue result = new ColorValue(color);
        return result;
    }

    /// <summary>
    /// Keeps alpha; an empty value converts to a Color built from its stored bytes, not to
    /// Color.Empty.
    /// </summary>
    public static implicit operator System.Drawing.Color(ColorValue value)
    {
        return System.Drawing.Color.FromArgb(value.GetAlpha(), value.GetRedByte(), value.GetGreenByte(), value.GetBlueByte());
    }

    public static bool operator ==(ColorValue left, ColorValue right)
    {
        bool result = left.Matches(right);
        return result;
    }

    public static bool operator !=(ColorValue left, ColorValue right)
    {
        bool result = !(left == right);
        return result;
    }

    /// <summary>
    /// A non-ColorValue argument falls back to the ValueType comparison.
    /// </summary>
    public override bool Equals(object obj)
    {
        if (!(obj is ColorValue))
        {
            return base.Equals(obj);
        }

        bool result = Matches((ColorValue)obj);
        return result;
    }

    /// <summary>
    /// Exact field-by-field equality on all nine stored components, float CMYK and intensity
    /// included, so two colors with the same RGB can differ when they were reached through
    /// different setters.
    /// </summary>
    public bool Matches(ColorValue other)
    {
        bool differs = false;
        if (IsEmpty())
        {
            if (other.IsEmpty())
            {
                return true;
            }
        }

        if (!IsEmpty() || !other.IsEmpty())
        {
            differs |= !(black == other.black);
            differs |= !(cyan == other.cyan);
            differs |= !(magenta == other.magenta);
            differs |= !(yellow == other.yellow);
            differs |= !(intensity == other.intensity);
            differs |= !(red == other.red);
            differs |= !(green == other.green);
            differs |= !(blue == other.blue);
            differs |= !(alpha == other.alpha);
        }

        return !differs;
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    /// <summary>
    /// Packs RGB into 24 bits and adds 2^24 for stroke so that fill and stroke get distinct cache
    /// keys. Example: 255, 128, 0 gives 16744448 for fill and 33521664 for stroke. On a cache miss
    /// it formats the 0–1 fractions with the invariant culture and stores the result.
    /// </summary>
    private string BuildRgbString(bool stroke)
    {
        int key;
        string result;
        byte redValue = GetRedByte();
        byte greenValue = GetGreenByte();
        byte blueValue = GetBlueByte();
        key = (redValue << 16) + (greenValue << 8) + blueValue;
        if (stroke)
        {
            key += 16777216;
        }

        object cached = rgbStringCache[key];
        if (cached == null)
        {
            float redPart = redValue / 255f;
            float greenPart = greenValue / 255f;
            float bluePart = blueValue / 255f;
            result = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75901737), redPart, greenPart, bluePart, stroke ? StringResolver.Decode(-75526119) : StringResolver.Decode(-75526122), StringResolver.Decode(-75751888));
            rgbStringCache[key] = result;
        }
        else
        {
            result = cached.ToString();
        }

        return result;
    }

    /// <summary>
    /// The brightness float is the cache key, so nearby but unequal floats get separate entries.
    /// </summary>
    private string BuildGrayString(bool stroke)
    {
        float brightness = GetBrightness();
        string result;
        object cached = stroke ? strokeGrayStringCache[brightness] : fillGrayStringCache[brightness];
        if (cached == null)
        {
            result = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), brightness, stroke ? StringResolver.Decode(-75684942) : StringResolver.Decode(-75684934), StringResolver.Decode(-75751888));
            if (stroke)
            {
                strokeGrayStringCache[brightness] = result;
            }
            else
            {
                fillGrayStringCache[brightness] = result;
            }
        }
        else
        {
            result = cached.ToString();
        }

        return result;
    }

    /// <summary>
    /// Not cached: the four CMYK fractions are formatted with the invariant culture on every call,
    /// and stroke only changes the operator argument.
    /// </summary>
    private string BuildCmykString(bool stroke)
    {
        CultureInfo culture = CultureInfo.InvariantCulture;
        string format = StringResolver.Decode(-75901700);
        object[] args = new object[6];
        args[0] = cyan;
        args[1] = magenta;
        args[2] = yellow;
        args[3] = black;
        string operatorName = StringResolver.Decode(-75685114);
        if (stroke)
        {
            operatorName = StringResolver.Decode(-75685090);
        }

        args[4] = operatorName;
        args[5] = StringResolver.Decode(-75751888);
        return string.Format(culture, format, args);
    }

    /// <summary>
    /// Writes the same 0–1 fractions as BuildRgbString, but straight into the builder and without
    /// caching, ending in the stroke or fill operator.
    /// </summary>
    private void AppendRgb(StringBuilder builder, bool stroke)
    {
        float redPart = GetRedByte() / 255f;
        float greenPart = GetGreenByte() / 255f;
        float bluePart = GetBlueByte() / 255f;
        builder.Append(DrawingHelpers.FloatToInvariantString(redPart));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(greenPart));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(bluePart));
        builder.Append(' ');
        if (stroke)
        {
            builder.Append(StringResolver.Decode(-75526119));
        }
        else
        {
            builder.Append(StringResolver.Decode(-75526122));
        }
    }

    /// <summary>
    /// In PDF, K sets a CMYK color for stroking and k for filling; the components written are the
    /// stored fractions.
    /// </summary>
    private void AppendCmyk(StringBuilder builder, bool stroke)
    {
        builder.Append(DrawingHelpers.FloatToInvariantString(cyan));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(magenta));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(yellow));
        builder.Append(' ');
        builder.Append(DrawingHelpers.FloatToInvariantString(black));
        builder.Append(' ');
        if (stroke)
        {
            builder.Append('K');
        }
        else
        {
            builder.Append('k');
        }
    }

    /// <summary>
    /// G and g are the PDF gray operators for stroke and fill; the value written is GetBrightness,
    /// not the intensity field.
    /// </summary>
    private void AppendGray(StringBuilder builder, bool stroke)
    {
        builder.Append(DrawingHelpers.FloatToInvariantString(GetBrightness()));
        builder.Append(' ');
        if (stroke)
        {
            builder.Append('G');
        }
        else
        {
            builder.Append('g');
        }
    }

    /// <summary>
    /// An empty value and an unlisted mode both yield an empty string, so the caller gets no
    /// operator at all.
    /// </summary>
    internal string ToColorString(ColorMode2 mode, bool stroke)
    {
        if (IsEmpty())
        {
            return string.Empty;
        }

        switch (mode)
        {
            default:
                return string.Empty;
            case ColorMode2.RGB:
                {
                    string result = BuildRgbString(stroke);
                    return result;
                }
            case ColorMode2.GrayScale:
                return BuildGrayString(stroke);
            case ColorMode2.CMYK:
                return BuildCmykString(stroke);
        }
    }

    /// <summary>
    /// Channels go in as the same 0–1 fractions used in the operator strings.
    /// </summary>
    internal PdfArray ToComponents()
    {
        PdfArray components = new PdfArray();

        components.AddItem(new DoubleOperand(GetRedByte() / 255.0));
        components.AddItem(new DoubleOperand(GetGreenByte() / 255.0));
        components.AddItem(new DoubleOperand(GetBlueByte() / 255.0));
        return components;
    }

    /// <summary>
    /// A null builder throws before the empty check; an empty value or an unlisted mode leaves the
    /// builder unchanged.
    /// </summary>
    internal void AppendTo(System.Text.StringBuilder builder, ColorMode2 mode, bool stroke)
    {
        if (builder == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        if (IsEmpty())
        {
            builder.Append(string.Empty);
            return;
        }

        switch (mode)
        {
            default:
                break;
            case ColorMode2.RGB:
                this.AppendRgb(builder, stroke);
                break;
            case ColorMode2.GrayScale:
                AppendGray(builder, stroke);
                break;
            case ColorMode2.CMYK:
                AppendCmyk(builder, stroke);
                break;
        }
    }

    /// <summary>
    /// Black is the smallest inverted channel, and each ink is its inverted channel minus black,
    /// scaled by 1 - black. Pure black (all channels 0) makes key 1, and the conditionals then set
    /// the inks to 0 instead of dividing by zero. Example: 255, 128, 0 gives key 0, cyan 0, magenta
    /// ≈ 0.498 and yellow 1.
    /// </summary>
    private void UpdateCmykFromRgb(byte redValue, byte greenValue, byte blueValue)
    {
        float redPart = redValue / 255f;
        float greenPart = greenValue / 255f;
        float bluePart = blueValue / 255f;
        float key = DrawingHelpers.MinOfThree(1f - redPart, 1f - greenPart, 1f - bluePart);
        float cyanPart = key == 1f ? 0f : (1f - redPart - key) / (1f - key);
        float magentaPart = key == 1f ? 0f : (1f - greenPart - key) / (1f - key);
        float yellowPart = key == 1f ? 0f : (1f - bluePart - key) / (1f - key);
        black = key;
        cyan = cyanPart;
        magenta = magentaPart;
        yellow = yellowPart;
    }

    /// <summary>
    /// Inverse conversion on a 0–255 scale; Math.Min caps each level at 255 so that 255 minus it is
    /// not negative for inputs in 0–1, and the byte cast truncates. Example: cyan 0, magenta 0.5,
    /// yellow 1, black 0 gives 255, 127, 0.
    /// </summary>
    private void UpdateRgbFromCmyk(float cyanValue, float magentaValue, float yellowValue, float blackValue)
    {
        float blackLevel = blackValue * 255f;
        float redLevel = cyanValue * (255f - blackLevel) + blackLevel;
        float greenLevel = magentaValue * (255f - blackLevel) + blackLevel;
        float blueLevel = yellowValue * (255f - blackLevel) + blackLevel;
        red = (byte)(255f - System.Math.Min(255f, redLevel));
        green = (byte)(255f - System.Math.Min(255f, greenLevel));
        blue = (byte)(255f - System.Math.Min(255f, blueLevel));
    }

    /// <summary>
    /// Compares only the four ARGB bytes, ignoring the name and known-color state that Color's ==
    /// also takes into account.
    /// </summary>
    private static bool SameArgb(System.Drawing.Color first, System.Drawing.Color second)
    {
        return (1 & (first.A == second.A ? 1 : 0) & (first.R == second.R ? 1 : 0) & (first.G == second.G ? 1 : 0) & (first.B == second.B ? 1 : 0)) != 0;
    }
}
