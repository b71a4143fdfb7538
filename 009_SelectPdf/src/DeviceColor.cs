/*
 * Stores one color as RGB bytes, CMYK and gray floats, an alpha byte and a flag that marks whether
 * it holds a value. Setters clamp their input and recompute the other model: RGB setters refill
 * CMYK through UpdateCmykFromRgb, and CMYK setters refill RGB through UpdateRgbFromCmyk.
 * ToFormattedString, ToCompactString, ToOperatorString and AppendTo turn the color into
 * page-content text for a chosen color space, for stroke or fill, and give nothing for an empty
 * color; ToComponents builds a numeric array instead. Most formatted text is kept in three static
 * dictionaries shared by every instance and guarded by locks, so the text for a repeated color is
 * built once.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Text;

/// <summary>
/// Represents an ARGB (alpha, red, green, blue) color.
/// </summary>
public struct DeviceColor
{
    /// <summary>
    /// Caches RGB text keyed by the packed 24-bit RGB value, with 16777216 added for stroke so
    /// stroke and fill entries never share a key, and a per-formatter offset of 33554432 or
    /// 67108864; shared by all instances and locked on itself before every read or write.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static Dictionary<int, object> rgbCache = new Dictionary<int, object>();

    /// <summary>
    /// Caches stroke text keyed by a float value; the lock taken on this dictionary also guards
    /// fillCache, so both must only be touched inside lock(strokeCache).
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static Dictionary<float, object> strokeCache = new Dictionary<float, object>();

    /// <summary>
    /// Fill counterpart of strokeCache, read and written only while strokeCache is locked.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static Dictionary<float, object> fillCache = new Dictionary<float, object>();

    /// <summary>
    /// Default struct with every field zero and hasValue false, so IsEmpty returns true for it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static DeviceColor empty;

    /// <summary>
    /// RGB bytes are the source for gray, the System.Drawing conversions and the RGB text, and are
    /// kept next to the CMYK floats rather than derived on demand.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte red;

    /// <summary>
    /// CMYK floats stay within 0..1 when they come through the clamping setters or
    /// UpdateCmykFromRgb; the four-float constructor stores its arguments unclamped.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float cyan;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte green;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float magenta;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte blue;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float yellow;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float black;

    /// <summary>
    /// Written by the float constructor, the copy constructor and SetGrayValue, but GetGrayValue
    /// computes from RGB instead; Equals and the copy constructor are the only readers of this field.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float gray;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte alpha;

    /// <summary>
    /// False marks an empty color; every setter sets it to true, while constructors derive it from
    /// alpha or set it directly.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool hasValue;

    /// <summary>
    /// Initializes a new instance of the <see cref="DeviceColor" /> structure.
    /// </summary>
    /// <param name="color">
    /// The <see cref="DeviceColor" /> to be copied into the new instance.
    /// </param>
    public DeviceColor(DeviceColor color)
    {
        // Each field is copied through its getter: GetRedValue gives cyan, FormatRgbNormalized
        // gives magenta and GetBlueValue gives yellow.
        red = color.GetRedByte();
        cyan = color.GetRedValue();
        green = color.GetGreenByte();
        magenta = color.FormatRgbNormalized();
        blue = color.GetBlueByte();
        yellow = color.GetBlueValue();
        black = color.GetBlackValue();
        // The gray field is copied directly, so the copy holds the source's stored gray field.
        gray = color.gray;
        alpha = color.alpha;
        // Emptiness follows alpha, so a source whose alpha is 0 yields an empty copy even if its
        // own flag was set.
        hasValue = alpha != 0;
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DeviceColor" /> structure.
    /// </summary>
    /// <param name="color">The RGBA <see cref="T:System.Drawing.Color" /> to convert.</param>
    public DeviceColor(Color color) : this(color.A, color.R, color.G, color.B)
    {
        // Color.Empty already has alpha 0, so the chained constructor has marked it empty; this
        // test just restates that.
        if (color.Equals((object)Color.Empty))
        {
            hasValue = false;
        }
        else if (SameArgb(color, Color.Empty))
        {
            hasValue = false;
        }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DeviceColor" /> structure.
    /// </summary>
    /// <param name="value">
    /// The gray value (between 0.0 - 1.0) to be contained in the new instance (for GRAYSCALE).
    /// </param>
    public DeviceColor(float value)
    {
        // Out-of-range input is clamped to 0..1 before use, so -0.2 behaves as 0 and 3 behaves as
        // 1.
        if (value < 0f)
        {
            value = 0;
        }
        if (value > 1f)
        {
            value = 1;
        }
        // The cast truncates: 0.5 * 255 = 127.5 becomes 127 in each channel.
        red = (byte)(value * 255);
        green = (byte)(value * 255);
        blue = (byte)(value * 255);
        cyan = value;
        magenta = value;
        yellow = value;
        black = value;
        gray = value;
        // A gray color is always opaque and non-empty.
        alpha = 255;
        hasValue = true;
    }

    internal DeviceColor(byte alphaByte, byte redByte, byte greenByte, byte blueByte)
    {
        // A struct constructor must assign every field before it may call an instance method, so
        // CMYK and gray are zeroed before UpdateCmykFromRgb runs and overwrites CMYK.
        black = 0;
        cyan = 0;
        magenta = 0;
        yellow = 0;
        gray = 0;
        red = redByte;
        green = greenByte;
        blue = blueByte;
        alpha = alphaByte;
        // Alpha 0 marks the color empty even when RGB holds other values.
        hasValue = alpha != 0;
        // For (255, 0, 0) this gives black 0, cyan 0, magenta 1 and yellow 1.
        UpdateCmykFromRgb(redByte, greenByte, blueByte);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DeviceColor" /> structure (for CMYK).
    /// </summary>
    /// <param name="cyanValue">
    /// The cyan value (between 0.0 - 1.0).
    /// </param>
    /// <param name="magentaValue">
    /// The magenta value (between 0.0 - 1.0).
    /// </param>
    /// <param name="yellowValue">
    /// The yellow value (between 0.0 - 1.0).
    /// </param>
    /// <param name="blackValue">
    /// The black value (between 0.0 - 1.0).
    /// </param>
    public DeviceColor(float cyanValue, float magentaValue, float yellowValue, float blackValue)
    {
        // RGB is zeroed to satisfy definite assignment; UpdateRgbFromCmyk then replaces all three
        // bytes, while gray stays 0.
        red = 0;
        cyan = cyanValue;
        green = 0;
        magenta = magentaValue;
        blue = 0;
        yellow = yellowValue;
        black = blackValue;
        gray = 0;
        alpha = 255;
        hasValue = true;
        // For cyan 0, magenta 1, yellow 1, black 0 the bytes come out as (255, 0, 0).
        UpdateRgbFromCmyk(cyanValue, magentaValue, yellowValue, blackValue);
    }

    static DeviceColor()
    {
        // Every field of the default struct is zero, so the shared empty value has hasValue false
        // and alpha 0.
        empty = default(DeviceColor);
    }

    /// <summary>
    /// Gets the empty color.
    /// </summary>
    /// <returns>A <see cref="DeviceColor" /> value.</returns>
    public static DeviceColor GetEmpty()
    {
        return empty;
    }

    /// <summary>
    /// Return true if this instance is empty.
    /// </summary>
    public bool IsEmpty()
    {
        return !hasValue;
    }

    /// <summary>
    /// The Blue color component value.
    /// </summary>
    public byte GetBlueByte()
    {
        return blue;
    }

    /// <summary>
    /// The Blue color component value.
    /// </summary>
    public void SetBlueByte(byte value)
    {
        // After any single channel changes, CMYK is recomputed from all three bytes so both models
        // describe the same color.
        blue = value;
        UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    /// <summary>
    /// Blue color component (from 0 - 1)
    /// </summary>
    public float GetBlueNormalized()
    {
        // Divides by 255 to map the byte into 0..1: 255 gives 1.0 and 128 gives about 0.502.
        return GetBlueByte() / 255f;
    }

    /// <summary>
    /// Get or set the cyan (CMYK) value
    /// </summary>
    public float GetRedValue()
    {
        return cyan;
    }

    /// <summary>
    /// Get or set the cyan (CMYK) value
    /// </summary>
    public void SetRedValue(float value)
    {
        // Input is clamped to 0..1 before it is stored.
        if (value < 0)
        {
            cyan = 0;
        }
        else if (value > 1)
        {
            cyan = 1;
        }
        else
        {
            cyan = value;
        }
        // RGB is rebuilt from all four CMYK fields, so changing cyan alone changes only the red
        // byte unless black changes too.
        UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    /// <summary>
    /// The Green color component value.
    /// </summary>
    public byte GetGreenByte()
    {
        return green;
    }

    /// <summary>
    /// The Green color component value.
    /// </summary>
    public void SetGreenByte(byte value)
    {
        green = value;
        UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    /// <summary>
    /// Green color component (from 0 - 1)
    /// </summary>
    public float GetGreenNormalized()
    {
        return GetGreenByte() / 255f;
    }

    /// <summary>
    /// Gets grayscale value
    /// </summary>
    public float GetGrayValue()
    {
        // Averages the three bytes over 765 (3 * 255): (255, 0, 0) gives 0.333 and white gives
        // 1.0. The integer sum tops out at 765, so it cannot overflow.
        return ((red + green + blue) / 765.0f);
    }

    /// <summary>
    /// Sets grayscale value
    /// </summary>
    public void SetGrayValue(float value)
    {
        // Input is clamped to 0..1 before it is stored.
        if (value < 0)
        {
            gray = 0;
        }
        else if (value > 1)
        {
            gray = 1;
        }
        else
        {
            gray = value;
        }
        // Each SetXByte call recomputes CMYK from a partly updated RGB; only the state after the
        // last call matters.
        SetRedByte((byte)(gray * 255));
        SetGreenByte((byte)(gray * 255));
        SetBlueByte((byte)(gray * 255));
        // With all three bytes equal to gray * 255, CMYK comes out neutral: gray 0.5 gives bytes
        // 127 and black about 0.502 with cyan, magenta and yellow 0.
        UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    /// <summary>
    /// Get or set the black (CMYK) value
    /// </summary>
    public float GetBlackValue()
    {
        return black;
    }

    /// <summary>
    /// Get or set the black (CMYK) value
    /// </summary>
    public void SetBlackValue(float value)
    {
        if (value < 0)
        {
            black = 0;
        }
        else if (value > 1)
        {
            black = 1;
        }
        else
        {
            black = value;
        }
        // RGB is rebuilt from all four CMYK fields; black 1 forces every byte to 0 whatever the
        // other three are.
        UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    /// <summary>
    /// Get or set the magenta (CMYK) value
    /// </summary>
    public float FormatRgbNormalized()
    {
        return magenta;
    }

    /// <summary>
    /// Get or set the magenta (CMYK) value
    /// </summary>
    public void SetGreenValue(float value)
    {
        if (value < 0)
        {
            magenta = 0;
        }
        else if (value > 1)
        {
            magenta = 1;
        }
        else
        {
            magenta = value;
        }
        // Only the green byte depends on magenta, so with black fixed this changes green alone.
        UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    /// <summary>
    /// The Red color component value.
    /// </summary>
    public byte GetRedByte()
    {
        return red;
    }

    /// <summary>
    /// The Red color component value.
    /// </summary>
    public void SetRedByte(byte value)
    {
        red = value;
        // CMYK is recomputed from the full RGB triple after the red byte changes.
        UpdateCmykFromRgb(red, green, blue);
        hasValue = true;
    }

    /// <summary>
    /// Red color component (from 0 - 1)
    /// </summary>
    public float GetRedNormalized()
    {
        // 255 maps to 1.0 and 0 to 0.0.
        return GetRedByte() / 255f;
    }

    /// <summary>
    /// Get or set the yellow (CMYK) value
    /// </summary>
    public float GetBlueValue()
    {
        return yellow;
    }

    /// <summary>
    /// Get or set the yellow (CMYK) value
    /// </summary>
    public void SetBlueValue(float value)
    {
        if (value < 0)
        {
            yellow = 0;
        }
        else if (value > 1)
        {
            yellow = 1;
        }
        else
        {
            yellow = value;
        }
        // Only the blue byte depends on yellow, so with black fixed this changes blue alone.
        UpdateRgbFromCmyk(cyan, magenta, yellow, black);
        hasValue = true;
    }

    internal byte GetAlphaByte()
    {
        return alpha;
    }

    internal void SetAlphaByte(byte value)
    {
        // The new value replaces alpha, and hasValue becomes true whatever that value is, so an
        // alpha of 0 set here does not make the color empty, unlike the constructors.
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
    /// Converts the <see cref="DeviceColor" /> structure to an ARGB value.
    /// </summary>
    /// <returns>
    /// The ARGB value contained in this <see cref="DeviceColor" />.
    /// </returns>
    public int ToArgb3()
    {
        // Color.FromArgb with three arguments always makes an opaque color, so alpha is dropped:
        // (10, 20, 30) yields 0xFF0A141E, which is a negative int.
        return FromRgb((int)GetRedByte(), (int)GetGreenByte(), (int)GetBlueByte()).ToArgb();
    }

    private static Color FromRgb(int redValue, int greenValue, int blueValue)
    {
        return Color.FromArgb(redValue, greenValue, blueValue);
    }

    /// <summary>
    /// Converts an existing <see cref="T:System.Drawing.Color" /> to a <see cref="DeviceColor" />.
    /// </summary>
    public static implicit operator DeviceColor(Color color)
    {
        // Goes through the Color constructor, so Color.Empty and all-zero colors convert to an
        // empty DeviceColor.
        return new DeviceColor(color);
    }

    /// <summary>
    /// Converts an existing <see cref="DeviceColor" /> to a <see cref="T:System.Drawing.Color" />.
    /// </summary>
    public static implicit operator Color(DeviceColor color)
    {
        // Alpha is kept in this direction, so the empty DeviceColor becomes a fully transparent
        // black Color.
        return Color.FromArgb((int)color.GetAlphaByte(), (int)color.GetRedByte(), (int)color.GetGreenByte(), (int)color.GetBlueByte());
    }

    /// <summary>
    /// Tests whether the specified <see cref="DeviceColor" /> structures
    /// are equivalent.
    /// </summary>
    public static bool operator ==(DeviceColor left, DeviceColor right)
    {
        // Delegates to Equals(DeviceColor), which compares stored fields rather than visible
        // color.
        return left.Equals(right);
    }

    /// <summary>
    /// Tests whether the specified <see cref="DeviceColor" /> structures
    /// are not equivalent.
    /// </summary>
    public static bool operator !=(DeviceColor left, DeviceColor right)
    {
        return !(left == right);
    }

    public override bool Equals(object obj)
    {
        // Any other type goes to the ValueType comparison, which returns false when the types
        // differ.
        return (obj is DeviceColor ? Equals((DeviceColor)obj) : base.Equals(obj));
    }

    public bool Equals(DeviceColor other)
    {
        bool different = false;
        if (IsEmpty())
        {
            if (!other.IsEmpty())
            {
                different = true;
            }
        }
        // Every stored field is compared exactly, so two colors with the same RGB bytes but CMYK
        // floats reached by different routes compare unequal.
        if (!IsEmpty() || !other.IsEmpty())
        {
            different |= black != other.black;
            different |= cyan != other.cyan;
            different |= magenta != other.magenta;
            different |= yellow != other.yellow;
            different |= gray != other.gray;
            different |= red != other.red;
            different |= green != other.green;
            different |= blue != other.blue;
            different |= alpha != other.alpha;
        }
        return !different;
    }

    /// <summary>
    /// Returns a hash code for this <see cref="DeviceColor" />
    /// structure.
    /// </summary>
    /// <returns>An integer value that specifies the hash code for this <see cref="DeviceColor" />.</returns>
    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    private string FormatRgb(bool stroke)
    {
        // Packs the channels into one int: (255, 0, 0) gives 16711680. Adding 16777216 (2^24) for
        // stroke lifts the key above every 24-bit RGB value.
        int key = (GetRedByte() << 16) + (GetGreenByte() << 8) + (int)GetBlueByte();
        if (stroke)
        {
            key += 16777216;
        }
        // Dictionary is not safe for concurrent writes, so every lookup and insert for this shared
        // cache happens inside the lock.
        lock (rgbCache)
        {
            object cached = null;
            if (rgbCache.ContainsKey(key))
            {
                cached = rgbCache[key];
            }
            if (cached != null)
            {
                return cached.ToString();
            }
            // Channels are written as 0..1 fractions; the invariant culture keeps a period as the
            // decimal separator whatever the thread culture.
            var redFraction = GetRedByte() / 255.0f;
            var greenFraction = GetGreenByte() / 255.0f;
            var blueFraction = GetBlueByte() / 255.0f;
            // The format text, the stroke or fill operator and the trailing text all come from
            // StringResolver.Decode.
            string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75621955), new object[5]
            {
                redFraction,
                greenFraction,
                blueFraction,
                stroke ? StringResolver.Decode(-75526119) : StringResolver.Decode(-75526122),
                StringResolver.Decode(-75751888)
            });
            // Stores the new text so the next request for the same color and mode returns it
            // without formatting.
            rgbCache[key] = text;
            return text;
        }
    }

    private string FormatRgbCompact(bool stroke)
    {
        // Any channel above 1 sends the call to FormatRgbBytes, so only colors whose bytes are all
        // 0 or 1 reach the code below.
        if (GetRedByte() > 1 || GetRedByte() < 0 || GetGreenByte() > 1 || GetGreenByte() < 0 || GetBlueByte() > 1 || GetBlueByte() < 0)
        {
            return FormatRgbBytes(stroke);
        }
        // Channels of 0 or 1 are kept as bytes and written below as fractions of 255.
        byte redByte = GetRedByte();
        byte greenByte = GetGreenByte();
        byte blueByte = GetBlueByte();
        int key = (redByte << 16) + (greenByte << 8) + blueByte + 33554432;
        if (stroke)
        {
            key += 16777216;
        }
        // The lookup and insert share rgbCache and its lock with the other RGB formatters.
        lock (rgbCache)
        {
            if (rgbCache.ContainsKey(key))
            {
                return rgbCache[key].ToString();
            }
            var redFraction = redByte / 255.0f;
            var greenFraction = greenByte / 255.0f;
            var blueFraction = blueByte / 255.0f;
            string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75621955), new object[5]
            {
                redFraction,
                greenFraction,
                blueFraction,
                stroke ? StringResolver.Decode(-75526108) : StringResolver.Decode(-75526083),
                StringResolver.Decode(-75751888)
            });
            rgbCache[key] = text;
            return text;
        }
    }

    private string FormatRgbBytes(bool stroke)
    {
        byte redByte = GetRedByte();
        byte greenByte = GetGreenByte();
        byte blueByte = GetBlueByte();
        int key = (redByte << 16) + (greenByte << 8) + blueByte + 33554432;
        if (stroke)
        {
            key += 16777216;
        }
        lock (rgbCache)
        {
            if (rgbCache.ContainsKey(key) && (object)rgbCache[key] != null)
            {
                return rgbCache[key].ToString();
            }
            // The byte values are formatted as 0..1 fractions: (255, 128, 0) is written as 1,
            // about 0.502 and 0.
            float redValue = redByte / 255f;
            float greenValue = greenByte / 255f;
            float blueValue = blueByte / 255f;
            string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75621955), new object[5]
            {
                redValue,
                greenValue,
                blueValue,
                stroke ? StringResolver.Decode(-75526108) : StringResolver.Decode(-75526083),
                StringResolver.Decode(-75751888)
            });
            rgbCache[key] = text;
            return text;
        }
    }

    private string FormatGrayCompact(bool stroke)
    {
        // The gray value doubles as the cache key, so colors with the same channel mean share
        // cached text.
        float grayValue = GetGrayValue();
        // One lock covers both strokeCache and fillCache, so the two branches never race on either
        // dictionary.
        lock (strokeCache)
        {
            object cached;
            if (stroke)
            {
                cached = (strokeCache.ContainsKey(grayValue) ? strokeCache[grayValue] : null);
                if (cached != null)
                {
                    return cached.ToString();
                }
                string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
                {
                    grayValue,
                    stroke ? StringResolver.Decode(-75526108) : StringResolver.Decode(-75526083),
                    StringResolver.Decode(-75751888)
                });
                strokeCache[grayValue] = text;
                return text;
            }
            // Fill text is cached apart from stroke text, so one gray value can hold both.
            cached = (fillCache.ContainsKey(grayValue) ? fillCache[grayValue] : null);
            if (cached != null)
            {
                return cached.ToString();
            }
            string fillText = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
            {
                grayValue,
                stroke ? StringResolver.Decode(-75526108) : StringResolver.Decode(-75526083),
                StringResolver.Decode(-75751888)
            });
            fillCache[grayValue] = fillText;
            return fillText;
        }
    }

    private string FormatRgbOperator(bool stroke)
    {
        // Any channel above 1 is formatted by FormatRgbBytes; only 0-or-1 channels are formatted
        // below.
        if (GetRedByte() > 1 || GetRedByte() < 0 || GetGreenByte() > 1 || GetGreenByte() < 0 || GetBlueByte() > 1 || GetBlueByte() < 0)
        {
            return FormatRgbBytes(stroke);
        }
        byte redByte = GetRedByte();
        byte greenByte = GetGreenByte();
        byte blueByte = GetBlueByte();
        int key = (redByte << 16) + (greenByte << 8) + blueByte + 67108864;
        if (stroke)
        {
            key += 16777216;
        }
        lock (rgbCache)
        {
            object cached = null;
            if (rgbCache.ContainsKey(key))
            {
                cached = rgbCache[key];
            }
            if (cached != null)
            {
                return cached.ToString();
            }
            float redFraction = redByte / 255f;
            float greenFraction = greenByte / 255f;
            float blueFraction = blueByte / 255f;
            string text;
            // The stroke and fill texts differ only in the operator text; both are stored under
            // the key built above, which already includes the stroke offset.
            if (stroke)
            {
                text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75621955), new object[5]
                {
                    redFraction,
                    greenFraction,
                    blueFraction,
                    StringResolver.Decode(-75525686),
                    StringResolver.Decode(-75751888)
                });
                rgbCache[key] = text;
            }
            else
            {
                text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75621955), new object[5]
                {
                    redFraction,
                    greenFraction,
                    blueFraction,
                    StringResolver.Decode(-75525696),
                    StringResolver.Decode(-75751888)
                });
                rgbCache[key] = text;
            }
            return text;
        }
    }

    private string FormatCmykOperator(bool stroke)
    {
        // CMYK text is rebuilt on every call from the stored floats and is never cached.
        object cyanArg = cyan;
        object magentaArg = magenta;
        object yellowArg = yellow;
        object blackArg = black;
        object operatorArg = stroke ? StringResolver.Decode(-75525686) : StringResolver.Decode(-75525696);
        object suffixArg = StringResolver.Decode(-75751888);
        string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622027), new object[6]
        {
            cyanArg,
            magentaArg,
            yellowArg,
            blackArg,
            operatorArg,
            suffixArg
        });
        return text;
    }

    private string FormatGrayOperator(bool stroke)
    {
        // Same cache scheme as FormatGrayCompact, with different operator text for stroke and
        // fill; cache keys are shifted by -2 so these entries stay apart from the other paths.
        float grayValue = GetGrayValue();
        float key = grayValue - 2f;
        lock (strokeCache)
        {
            object cached;
            if (stroke)
            {
                cached = (strokeCache.ContainsKey(key) ? strokeCache[key] : null);
                if (cached != null)
                {
                    return cached.ToString();
                }
                string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
                {
                    grayValue,
                    stroke ? StringResolver.Decode(-75525686) : StringResolver.Decode(-75525696),
                    StringResolver.Decode(-75751888)
                });
                strokeCache[key] = text;
                return text;
            }
            cached = (fillCache.ContainsKey(key) ? fillCache[key] : null);
            if (cached != null)
            {
                return cached.ToString();
            }
            string fillText = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
            {
                grayValue,
                stroke ? StringResolver.Decode(-75525686) : StringResolver.Decode(-75525696),
                StringResolver.Decode(-75751888)
            });
            fillCache[key] = fillText;
            return fillText;
        }
    }

    internal string FormatGreenPercent(bool stroke)
    {
        // The green byte is used as a float in 0..255, both as the formatted number and as the key
        // into the gray caches.
        float greenValue = GetGreenByte();
        lock (strokeCache)
        {
            object cached;
            if (stroke)
            {
                cached = (strokeCache.ContainsKey(greenValue) ? strokeCache[greenValue] : null);
                if (cached != null)
                {
                    return cached.ToString();
                }
                string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
                {
                    greenValue,
                    stroke ? StringResolver.Decode(-75526108) : StringResolver.Decode(-75526083),
                    StringResolver.Decode(-75751888)
                });
                strokeCache[greenValue] = text;
                return text;
            }
            cached = (fillCache.ContainsKey(greenValue) ? fillCache[greenValue] : null);
            if (cached != null)
            {
                return cached.ToString();
            }
            string fillText = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
            {
                greenValue,
                stroke ? StringResolver.Decode(-75526108) : StringResolver.Decode(-75526083),
                StringResolver.Decode(-75751888)
            });
            fillCache[greenValue] = fillText;
            return fillText;
        }
    }

    private string FormatGray(bool stroke)
    {
        // Same cache scheme as FormatGrayCompact, with a third pair of stroke and fill operator
        // texts; cache keys are shifted by -4 so these entries stay apart from the other paths.
        float grayValue = GetGrayValue();
        float key = grayValue - 4f;
        lock (strokeCache)
        {
            object cached;
            if (stroke)
            {
                cached = (strokeCache.ContainsKey(key) ? strokeCache[key] : null);
                if (cached != null)
                {
                    return cached.ToString();
                }
                string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
                {
                    grayValue,
                    stroke ? StringResolver.Decode(-75684942) : StringResolver.Decode(-75684934),
                    StringResolver.Decode(-75751888)
                });
                strokeCache[key] = text;
                return text;
            }
            cached = (fillCache.ContainsKey(key) ? fillCache[key] : null);
            if (cached != null)
            {
                return cached.ToString();
            }
            string fillText = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622044), new object[3]
            {
                grayValue,
                stroke ? StringResolver.Decode(-75684942) : StringResolver.Decode(-75684934),
                StringResolver.Decode(-75751888)
            });
            fillCache[key] = fillText;
            return fillText;
        }
    }

    private string FormatCmyk(bool stroke)
    {
        // Formats the four CMYK floats in cyan, magenta, yellow, black order with the six-argument
        // format text; nothing is cached.
        object cyanArg = cyan;
        object magentaArg = magenta;
        object yellowArg = yellow;
        object blackArg = black;
        object operatorArg = stroke ? StringResolver.Decode(-75685090) : StringResolver.Decode(-75685114);
        object suffixArg = StringResolver.Decode(-75751888);
        string text = string.Format(CultureInfo.InvariantCulture, StringResolver.Decode(-75622027), new object[6]
        {
            cyanArg,
            magentaArg,
            yellowArg,
            blackArg,
            operatorArg,
            suffixArg
        });
        return text;
    }

    private void AppendRgb(StringBuilder builder, bool stroke)
    {
        // Appends fractions directly to the caller's builder with no cache and no trailing
        // separator after the operator.
        float redFraction = GetRedByte() / 255.0f;
        float greenFraction = GetGreenByte() / 255.0f;
        float blueFraction = GetBlueByte() / 255.0f;
        builder.Append(NumericValue.FormatFloat(redFraction));
        builder.Append(' ');
        builder.Append(NumericValue.FormatFloat(greenFraction));
        builder.Append(' ');
        builder.Append(NumericValue.FormatFloat(blueFraction));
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

    private void AppendCmyk(StringBuilder builder, bool stroke)
    {
        builder.Append(NumericValue.FormatFloat(cyan));
        builder.Append(' ');
        builder.Append(NumericValue.FormatFloat(magenta));
        builder.Append(' ');
        builder.Append(NumericValue.FormatFloat(yellow));
        builder.Append(' ');
        builder.Append(NumericValue.FormatFloat(black));
        builder.Append(' ');
        if (stroke)
        {
            // In PDF page content, K sets the stroking color and k the non-stroking color in
            // DeviceCMYK.
            builder.Append('K');
        }
        else
        {
            builder.Append('k');
        }
    }

    private void AppendGray(StringBuilder builder, bool stroke)
    {
        builder.Append(NumericValue.FormatFloat(GetGrayValue()));
        builder.Append(' ');
        if (stroke)
        {
            // In PDF page content, G sets the stroking gray level and g the non-stroking one.
            builder.Append('G');
        }
        else
        {
            builder.Append('g');
        }
    }

    internal string ToFormattedString(ColorSpace3 colorSpace, bool stroke)
    {
        // An empty color yields an empty string, so callers emit no color operator for it.
        if (IsEmpty())
        {
            return string.Empty;
        }
        switch (colorSpace)
        {
            // Any color space other than the three handled throws ArgumentException with the space
            // appended to the message.
            default:
                throw new ArgumentException(StringResolver.Decode(-75622706) + colorSpace);
            case ColorSpace3.RGB:
                return FormatRgb(stroke);
            case ColorSpace3.GrayScale:
                return FormatGray(stroke);
            case ColorSpace3.CMYK:
                return FormatCmyk(stroke);
        }
    }

    internal string ToCompactString(ColorSpace3 colorSpace, bool stroke)
    {
        if (IsEmpty())
        {
            return string.Empty;
        }
        switch (colorSpace)
        {
            default:
                throw new ArgumentException(StringResolver.Decode(-75622706) + colorSpace);
            case ColorSpace3.RGB:
                return FormatRgbCompact(stroke);
            case ColorSpace3.GrayScale:
                return FormatGrayCompact(stroke);
            case ColorSpace3.CMYK:
                // CMYK uses the same uncached FormatCmyk as ToFormattedString.
                return FormatCmyk(stroke);
        }
    }

    internal string ToOperatorString(ColorSpace3 colorSpace, bool stroke)
    {
        // An empty color yields an empty string for every color space.
        if (IsEmpty())
        {
            return string.Empty;
        }
        switch (colorSpace)
        {
            default:
                throw new ArgumentException(StringResolver.Decode(-75622706) + colorSpace);
            case ColorSpace3.RGB:
                return FormatRgbOperator(stroke);
            case ColorSpace3.GrayScale:
                return FormatGrayOperator(stroke);
            case ColorSpace3.CMYK:
                return FormatCmykOperator(stroke);
        }
    }

    internal void AppendTo(StringBuilder builder, ColorSpace3 colorSpace, bool stroke)
    {
        // A null builder throws even when the color is empty, because this check runs first.
        if (builder == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75622673));
        }
        if (IsEmpty())
        {
            builder.Append(string.Empty);
            return;
        }
        // There is no default case, so an unhandled color space appends nothing here, while the
        // string methods throw.
        switch (colorSpace)
        {
            case ColorSpace3.RGB:
                AppendRgb(builder, stroke);
                break;
            case ColorSpace3.GrayScale:
                AppendGray(builder, stroke);
                break;
            case ColorSpace3.CMYK:
                AppendCmyk(builder, stroke);
                break;
        }
    }

    private void UpdateCmykFromRgb(byte redByte, byte greenByte, byte blueByte)
    {
        var redFraction = redByte / 255.0f;
        float greenFraction = greenByte / 255.0f;
        float blueFraction = blueByte / 255.0f;
        // Black is 1 minus the brightest channel: for (51, 102, 204) the fractions are 0.2, 0.4
        // and 0.8, so black is 0.2.
        float blackValue = NumericValue.MinOf3(1 - redFraction, 1 - greenFraction, 1 - blueFraction);
        // Black is 1 only for (0, 0, 0); that case sets cyan, magenta and yellow to 0 and avoids
        // dividing by zero. For (51, 102, 204) cyan is (1 - 0.2 - 0.2) / 0.8 = 0.75, magenta 0.5
        // and yellow 0.
        var cyanValue = blackValue == 1 ? 0 : (1 - redFraction - blackValue) / (1 - blackValue);
        float magentaValue = blackValue == 1 ? 0 : (1 - greenFraction - blackValue) / (1 - blackValue);
        var yellowValue = blackValue == 1 ? 0 : (1 - blueFraction - blackValue) / (1 - blackValue);
        black = blackValue;
        cyan = cyanValue;
        magenta = magentaValue;
        yellow = yellowValue;
    }

    private void UpdateRgbFromCmyk(float cyanValue, float magentaValue, float yellowValue, float blackValue)
    {
        // Inverse of UpdateCmykFromRgb on a 0..255 scale: cyan 0.75, magenta 0.5, yellow 0, black
        // 0.2 give black level 51 and red level 0.75 * 204 + 51 = 204, so red is 51, green 102 and
        // blue 204.
        float blackLevel = blackValue * 255;
        float redLevel = cyanValue * (255 - blackLevel) + blackLevel;
        float greenLevel = magentaValue * (255 - blackLevel) + blackLevel;
        float blueLevel = yellowValue * (255 - blackLevel) + blackLevel;
        // Math.Min caps each level at 255, so inputs within 0..1 give bytes from 0 to 255; the
        // cast truncates fractions.
        red = (byte)(255 - Math.Min(255, redLevel));
        green = (byte)(255 - Math.Min(255, greenLevel));
        blue = (byte)(255 - Math.Min(255, blueLevel));
    }

    private static bool SameArgb(Color first, Color second)
    {
        // Each test becomes 0 or 1 and the non-short-circuit & joins them, so the result is true
        // only when all four components match.
        return ((first.A == second.A ? 1 : 0) & (first.R == second.R ? 1 : 0) & (first.G == second.G ? 1 : 0) & (first.B == second.B ? 1 : 0)) != 0;
    }

    internal ObjectArray2 ToRgbComponents()
    {
        // Shorthand that always requests the three-value RGB form.
        return ToComponents(ColorSpace3.RGB);
    }

    internal ObjectArray2 ToComponents(ColorSpace3 colorSpace)
    {
        // A new array is built on each call, and emptiness is not checked, so an empty color still
        // yields numbers.
        ObjectArray2 components = new ObjectArray2();
        switch (colorSpace)
        {
            case ColorSpace3.RGB:
                // RGB gives three 0..1 values from the bytes: (255, 128, 0) gives 1.0, about 0.502
                // and 0.0.
                components.Add(new NumericValue(GetRedNormalized()));
                components.Add(new NumericValue(GetGreenNormalized()));
                components.Add(new NumericValue(GetBlueNormalized()));
                break;
            case ColorSpace3.GrayScale:
                components.Add(new NumericValue(GetGrayValue()));
                break;
            case ColorSpace3.CMYK:
                // CMYK gives cyan, magenta, yellow and black through their getters, in that order.
                components.Add(new NumericValue(GetRedValue()));
                components.Add(new NumericValue(FormatRgbNormalized()));
                components.Add(new NumericValue(GetBlueValue()));
                components.Add(new NumericValue(GetBlackValue()));
                break;
            default:
                // Any other color space throws NotSupportedException.
                throw new NotSupportedException(StringResolver.Decode(-75622662));
        }
        return components;
    }
}
