/*
 * Turns colour-space names and component values into Color values and brushes. NormalizeName first
 * maps alias names onto canonical ones. CreateByName then picks a concrete parser for that name.
 * CreateBound creates the parser and feeds it the matching PDF object through a loader specific to
 * its type. The protected static helpers convert string, float, double or byte components into
 * opaque colours for the subclasses.
 */
using System;
using System.Drawing;
using System.Globalization;

/// <summary>
/// Subclasses report their component count and parse colours from strings or from bytes at an
/// offset, or build a brush from strings plus a property bag.
/// </summary>
internal abstract class ColorParser
{
    internal abstract int GetCount();
    internal abstract Color Parse(string[] values);
    internal abstract Color Parse(byte[] data, int offset);
    internal abstract Brush Parse(string[] values, PropertyBag properties);
    /// <summary>
    /// Solid black is the brush GetBrush returns unless a subclass overrides it.
    /// </summary>
    private Brush defaultBrush = Brushes.Black;
    protected ColorParser()
    {
    }
    internal virtual Brush GetBrush()
    {
        return defaultBrush;
    }
    /// <summary>
    /// Does nothing here; a subclass that needs these settings overrides it.
    /// </summary>
    internal virtual void Configure(bool first, bool second, string value)
    {
    }
    internal static bool IsSupported(string name)
    {
        // Aliases are resolved first, so an alias is supported whenever its canonical name is. A
        // null name returns false.
        name = NormalizeName(name);
        if (name == null) {
            return false;
        }
        return name == StringResolver.Decode(-75501138)
            || name == StringResolver.Decode(-75501238)
            || name == StringResolver.Decode(-75501999)
            || name == StringResolver.Decode(-75501989)
            || name == StringResolver.Decode(-75500659)
            || name == StringResolver.Decode(-75501209)
            || name == StringResolver.Decode(-75622437)
            || name == StringResolver.Decode(-75573631)
            || name == StringResolver.Decode(-75501072)
            || name == StringResolver.Decode(-75501439)
            || name == StringResolver.Decode(-75501087);
    }
    /// <summary>
    /// Maps four alias names onto their canonical forms. Any other name, including null, comes back
    /// unchanged.
    /// </summary>
    private static string NormalizeName(string name)
    {
        if (name == null) {
            return name;
        }
        if (name == StringResolver.Decode(-75684942)) {
            return StringResolver.Decode(-75501138);
        }
        if (name == StringResolver.Decode(-75501184)) {
            return StringResolver.Decode(-75501072);
        }
        if (name == StringResolver.Decode(-75501121)) {
            return StringResolver.Decode(-75501238);
        }
        if (name == StringResolver.Decode(-75685020)) {
            return StringResolver.Decode(-75501209);
        }
        return name;
    }
    internal static ColorParser CreateByName(string name)
    {
        // A null or unknown name matches no branch and ends in NotSupportedException. Two
        // different names both produce a ColorBrushProvider.
        name = NormalizeName(name);
        if (name == StringResolver.Decode(-75501138)) {
            return new PenBrushFactory();
        }
        if (name == StringResolver.Decode(-75501238)) {
            return new GradientFill();
        }
        if (name == StringResolver.Decode(-75501999)) {
            return new ColorMapper();
        }
        if (name == StringResolver.Decode(-75500659)) {
            return new ColorScheme2();
        }
        if (name == StringResolver.Decode(-75573631)) {
            return new PenColorSource();
        }
        if (name == StringResolver.Decode(-75501209)) {
            return new IndexedColorSpace();
        }
        if (name == StringResolver.Decode(-75622437)) {
            return new PathPaintSource();
        }
        if (name == StringResolver.Decode(-75622490)) {
            return new BrushPaint();
        }
        if (name == StringResolver.Decode(-75501072)) {
            return new ColorBrushProvider();
        }
        if (name == StringResolver.Decode(-75501087)) {
            return new ColorReference();
        }
        if (name == StringResolver.Decode(-75501439)) {
            return new ColorBrushProvider();
        }
        if (name == StringResolver.Decode(-75501989)) {
            return new LabColorSpace();
        }
        throw new NotSupportedException(StringResolver.Decode(-75567084));
    }
    /// <summary>
    /// The first type check that matches decides how the parser is loaded. Most loaders receive the
    /// value cast with as, so a value that is not an ObjectArray2 reaches them as null. BrushPaint
    /// and PathPaintSource receive the raw value instead. A parser matching none of the types is
    /// returned without configuration.
    /// </summary>
    internal static ColorParser CreateBound(string name, PdfObject2 value)
    {
        ColorParser parser = CreateByName(name);
        CalibratedColor calibrated = parser as CalibratedColor;
        if (calibrated != null) {
            calibrated.ApplyProperties(value as ObjectArray2);
            return calibrated;
        }
        ColorScheme2 scheme = parser as ColorScheme2;
        if (scheme != null) {
            scheme.aqwp(value as ObjectArray2);
            return scheme;
        }
        LabColorSpace lab = parser as LabColorSpace;
        if (lab != null) {
            lab.LoadParameters(value as ObjectArray2);
            return lab;
        }
        ColorReference reference = parser as ColorReference;
        if (reference != null) {
            reference.Source(new ValueSlot(value as ObjectArray2));
            return reference;
        }
        IndexedColorSpace indexed = parser as IndexedColorSpace;
        if (indexed != null) {
            indexed.LoadFromArray(value as ObjectArray2);
            return indexed;
        }
        ColorMapper mapper = parser as ColorMapper;
        if (mapper != null) {
            mapper.Initialize(value as ObjectArray2);
            return mapper;
        }
        PenColorSource penSource = parser as PenColorSource;
        if (penSource != null) {
            penSource.ypm(value as ObjectArray2);
            return penSource;
        }
        BrushPaint paint = parser as BrushPaint;
        if (paint != null) {
            paint.SetResources(value);
            return paint;
        }
        PathPaintSource pathSource = parser as PathPaintSource;
        if (pathSource != null) {
            pathSource.ApplyValue(value);
            return pathSource;
        }
        return parser;
    }
    /// <summary>
    /// Needs at least three strings. A string that fails TryParse (which uses the invariant culture)
    /// leaves its component at 0. Components are expected between 0 and 1 and are scaled by 255,
    /// then truncated: 0.5 gives 127.5, which becomes 127.
    /// </summary>
    protected static Color ParseRgb(string[] values)
    {
        float red;
        float.TryParse(values[0], NumberStyles.Float, CultureInfo.InvariantCulture, out red);
        float green;
        float.TryParse(values[1], NumberStyles.Float, CultureInfo.InvariantCulture, out green);
        float blue;
        float.TryParse(values[2], NumberStyles.Float, CultureInfo.InvariantCulture, out blue);
        Color color = Color.FromArgb(255, (int)((byte)(red * 255f)), (int)((byte)(green * 255f)), (int)((byte)(blue * 255f)));
        return color;
    }
    /// <summary>
    /// Same scaling as ParseRgb, applied to the first three floats: for example {1, 0, 0.5} gives
    /// (255, 0, 127).
    /// </summary>
    protected static Color FromFloatArray(float[] values)
    {
        int alpha = 255;
        byte red = (byte)(values[0] * 255f);
        byte green = (byte)(values[1] * 255f);
        byte blue = (byte)(values[2] * 255f);
        Color color = Color.FromArgb(alpha, (int)red, (int)green, (int)blue);
        return color;
    }
    protected static Color FromDoubleArray(double[] values)
    {
        int alpha = 255;
        byte red = (byte)(values[0] * 255d);
        byte green = (byte)(values[1] * 255d);
        byte blue = (byte)(values[2] * 255d);
        Color color = Color.FromArgb(alpha, (int)red, (int)green, (int)blue);
        return color;
    }
    /// <summary>
    /// Reads four strings and passes them to CmykToColor as cyan, magenta, yellow and black.
    /// Unparseable values count as 0.
    /// </summary>
    protected static Color ParseRgba(string[] values)
    {
        float cyan;
        float.TryParse(values[0], NumberStyles.Float, CultureInfo.InvariantCulture, out cyan);
        float magenta;
        float.TryParse(values[1], NumberStyles.Float, CultureInfo.InvariantCulture, out magenta);
        float yellow;
        float.TryParse(values[2], NumberStyles.Float, CultureInfo.InvariantCulture, out yellow);
        float black;
        float.TryParse(values[3], NumberStyles.Float, CultureInfo.InvariantCulture, out black);
        Color color = CmykToColor(cyan, magenta, yellow, black);
        return color;
    }
    /// <summary>
    /// One value is copied to all three channels: 0 gives black, 1 gives white and 0.25 gives (63,
    /// 63, 63).
    /// </summary>
    protected static Color ParseGray(string[] values)
    {
        float gray;
        float.TryParse(values[0], NumberStyles.Float, CultureInfo.InvariantCulture, out gray);
        Color color = Color.FromArgb(255, (int)((byte)(gray * 255f)), (int)((byte)(gray * 255f)), (int)((byte)(gray * 255f)));
        return color;
    }
    private static Color CmykToColor(float cyan, float magenta, float yellow, float black)
    {
        // Each channel is a quadratic in the four components. It is clamped to 0–255 and then
        // truncated when passed to FromArgb. With all components 0, every channel is 255, giving
        // white. Black alone at 1 gives red 255 - 21.86 - 189.48 = 43.66, which becomes 43. Green
        // and blue work the same way, giving (43, 46, 52).
        float red = (float)(cyan * (-4.387332384609988d * cyan + 54.48615194189176d * magenta + 18.82290502165302d * yellow + 212.25662451639585d * black + -285.2331026137004d) + magenta * (1.7149763477362134d * magenta - 5.6096736904047315d * yellow + -17.873870861415444d * black - 5.497006427196366d) + yellow * (-2.5217340131683033d * yellow - 21.248923337353073d * black + 17.5119270841813d) + black * (-21.86122147463605d * black - 189.48180835922747d) + 255d);
        if (red > 255f) {
            red = 255f;
        }
        else {
            if (red < 0f) {
                red = 0f;
            }
        }
        float green = (float)(cyan * (8.841041422036149d * cyan + 60.118027045597366d * magenta + 6.871425592049007d * yellow + 31.159100130055922d * black + -79.2970844816548d) + magenta * (-15.310361306967817d * magenta + 17.575251261109482d * yellow + 131.35250912493976d * black - 190.9453302588951d) + yellow * (4.444339102852739d * yellow + 9.8632861493405d * black - 24.86741582555878d) + black * (-20.737325471181034d * black - 187.80453709719578d) + 255d);
        if (green > 255f) {
            green = 255f;
        }
        else {
            if (green < 0f) {
                green = 0f;
            }
        }
        float blue = (float)(cyan * (0.8842522430003296d * cyan + 8.078677503112928d * magenta + 30.89978309703729d * yellow - 0.23883238689178934d * black + -14.183576799673286d) + magenta * (10.49593273432072d * magenta + 63.02378494754052d * yellow + 50.606957656360734d * black - 112.23884253719248d) + yellow * (0.03296041114873217d * yellow + 115.60384449646641d * black + -193.58209356861505d) + black * (-22.33816807309886d * black - 180.12613974708367d) + 255d);
        if (blue > 255f) {
            blue = 255f;
        }
        else {
            if (blue < 0f) {
                blue = 0f;
            }
        }
        Color color = Color.FromArgb(255, (int)red, (int)green, (int)blue);
        return color;
    }
    /// <summary>
    /// Reads three consecutive bytes as red, green and blue, so offset + 2 must lie inside the
    /// array.
    /// </summary>
    protected static Color FromBytes(byte[] data, int offset)
    {
        int alpha = 255;
        byte red = data[offset];
        byte green = data[offset + 1];
        byte blue = data[offset + 2];
        Color color = Color.FromArgb(alpha, (int)red, (int)green, (int)blue);
        return color;
    }
    /// <summary>
    /// Uses the single byte at offset for all three channels, multiplied by 255. A byte of 0 gives
    /// black and 1 gives white. Any larger byte exceeds 255, and Color.FromArgb throws
    /// ArgumentException.
    /// </summary>
    protected static Color FromBytesScaled(byte[] data, int offset)
    {
        int alpha = 255;
        int red = data[offset] * 255;
        int green = data[offset] * 255;
        int blue = data[offset] * 255;
        Color color = Color.FromArgb(alpha, red, green, blue);
        return color;
    }
    /// <summary>
    /// Ignores its arguments and always returns Color.Empty.
    /// </summary>
    protected static Color Unspecified(byte[] data, int offset)
    {
        return Color.Empty;
    }
    /// <summary>
    /// Formats with the invariant culture, the same culture the TryParse calls above read with, so
    /// the output parses back whatever the machine's culture.
    /// </summary>
    internal string[] ToStrings(double[] values)
    {
        string[] result = new string[values.Length];
        int i;
        for (i = 0; i < values.Length; i++) {
            result[i] = values[i].ToString(CultureInfo.InvariantCulture);
        }
        return result;
    }
}
