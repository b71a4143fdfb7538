/*
 * Turns font descriptions into Font2 objects: standard faces, GDI fonts, embedded TrueType fonts
 * loaded from a name or from FontSettings, CJK fonts, copies of existing proxies, and standard
 * fonts recognised in a PDF font dictionary. Each path marks the concrete FontBase with a
 * FontDescriptor2 kind and returns it wrapped in a TextMetricsProxy. CreateStandardFont alone
 * returns the unwrapped font, which its callers then wrap. CreateFontFromDictionary relies on
 * ResolveObject to follow wrapped or revision-keyed entries through the PdfWriter. It returns null
 * rather than throwing when the dictionary does not match a standard font.
 */
using System;
using System.Drawing;

/// <summary>
/// Describes a helper class that handles font internals.
/// </summary>
internal sealed class FontFactory
{
    /// <summary>
    /// Creates a <see cref="Font2"/> based on the specified standard font.
    /// </summary>
    /// <param name="a">Specifies the standard font.</param>
    public static Font2 CreateFont(StandardFontFace a)
    {
        Font2 result = new TextMetricsProxy(CreateStandardFont(a));
        return result;
    }

    /// <summary>
    /// Creates a system type font resource using one or both of the specified fonts.
    /// </summary>
    /// <param name="a">The resource font.</param>
    /// <param name="e">The embedded font, used as a fall back if the resource font is null.</param>
    /// <param name="embedding"><b>True</b> if the font is embedded.</param>
    public static Font2 CreateFont(Font a, FontSettings e, bool embedding)
    {
        // At least one source is required. When FontSettings is given it always wins, and both the
        // Font and the embedding flag are ignored.
        if (a == null && e == null)
        {
            throw new Exception(StringResolver.Decode(-75903086));
        }
        FontBase font = null;
        if (e != null)
        {
            font = new EmbeddedFont(e);
            font.SetDescriptor(FontDescriptor2.TrueTypeEmbedded);
        }
        else
        {
            // Without FontSettings, the flag chooses between a GDI-backed TrueType font and an
            // embedded font built from the same Font.
            if (embedding == false)
            {
                font = new GdiFont(a);
                font.SetDescriptor(FontDescriptor2.TrueType);
            }
            else
            {
                font = new EmbeddedFont(a);
                font.SetDescriptor(FontDescriptor2.TrueTypeEmbedded);
                font.IsBold(a.Underline);
                font.IsItalic(a.Strikeout);
                // Extra style flags are computed only for bold or italic fonts. For a regular font
                // these two setters are never called.
                if (a.Italic == true || a.Bold == true)
                {
                    bool italicStyle = a.Italic;
                    FontWeight weight = a.Bold == true ? FontWeight.Bold : FontWeight.Regular;
                    bool bold = false;
                    bool italic = false;
                    // ReadFontFlags fills both values through ref parameters that start as false.
                    EmbeddedFont.ReadFontFlags(a, italicStyle, weight, ref bold, ref italic);
                    font.IsStrikeout(bold);
                    font.IsVertical(italic);
                }
            }
        }
        return new TextMetricsProxy(font);
    }

    /// <summary>
    /// Creates a system type font resource using one or both of the specified fonts.
    /// </summary>
    /// <param name="a">The fontname to load from disk or embedded resource.</param>
    public static Font2 CreateFont(string a)
    {
        // Null and empty names are rejected with different messages. Any other string, whitespace
        // included, goes to the EmbeddedFont constructor without further checks here.
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75890856));
        }
        if (a == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75890823));
        }
        EmbeddedFont font = new EmbeddedFont(a);
        font.SetDescriptor(FontDescriptor2.TrueTypeEmbedded);
        Font2 result = new TextMetricsProxy(font);
        return result;
    }

    /// <summary>
    /// Creates a CJK font resource using the specified font.
    /// </summary>
    /// <param name="a">The CJK font.</param>
    public static Font2 CreateFont(CjkFontInfo a)
    {
        CidFont font = new CidFont(a);
        font.SetDescriptor(FontDescriptor2.Cjk);
        Font2 result = new TextMetricsProxy(font);
        return result;
    }

    /// <summary>
    /// Creates a similar font resource.
    /// </summary>
    /// <param name="a">The font resource.</param>
    internal static Font2 CloneFont(TextMetricsProxy a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        TextMetricsProxy fontResource = a;

        // Wraps the font returned by GetSource in a new proxy instead of building a new FontBase,
        // then copies settings over from the original proxy.
        TextMetricsProxy result = new TextMetricsProxy(fontResource.GetSource());
        result.Width(a.Width());
        result.AutoSize(a.AutoSize());
        result.WordWrap(a.WordWrap());
        result.Italic(a.Italic());
        result.Underline(a.__na987150fd1203bebd7f81994());
        return result;
    }

    /// <summary>
    /// Converts the specified font dictionary into a <see cref="Font2"/>.
    /// </summary>
    /// <param name="a">The font dictionary to convert.</param>
    /// <param name="e">The writer used to resolve references.</param>
    internal static Font2 CreateFontFromDictionary(NamedObjectTable a, PdfWriter e)
    {
        ObjectUri obj = null;
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        Font2 font = null;

        PdfObject obj1;

        // First check: this entry, after resolution, must be an ObjectUri whose path equals a
        // fixed decoded value. Any other type or path leaves the font null and skips to the end.
        obj1 = ResolveObject(e, a.GetItem(StringResolver.Decode(-75527449)));
        obj = obj1 as ObjectUri;
        if (obj != null && obj.GetPath() == StringResolver.Decode(-75596960))
        {
            // Second check, applying the same rule to another entry.
            obj1 = ResolveObject(e, a.GetItem(StringResolver.Decode(-75527467)));
            obj = obj1 as ObjectUri;
            if (obj != null && obj.GetPath() == StringResolver.Decode(-75528586))
            {
                obj1 = ResolveObject(e, a.GetItem(StringResolver.Decode(-75528016)));
                obj = obj1 as ObjectUri;
                // Stays true only while all four further entries are absent. These entries are
                // read directly, without ResolveObject, so any value present, even an unresolved
                // reference, rules out the standard-font path.
                bool usedDefault = true;
                obj1 = a.GetItem(StringResolver.Decode(-75518928));
                usedDefault &= obj1 == null;
                obj1 = a.GetItem(StringResolver.Decode(-75518528));
                usedDefault &= obj1 == null;
                obj1 = a.GetItem(StringResolver.Decode(-75518509));
                usedDefault &= obj1 == null;
                obj1 = a.GetItem(StringResolver.Decode(-75518369));
                usedDefault &= obj1 == null;
                if (obj != null && obj.GetPath() != null && usedDefault == true)
                {
                    try
                    {
                        string value = obj.GetPath();
                        // Only the first hyphen is removed before matching against enum names, so
                        // a path of Courier-Bold becomes CourierBold. A name with a second hyphen,
                        // or one with no matching member, makes Enum.Parse throw, and the catch
                        // turns that into a null result.
                        int seperatorPos = value.IndexOf('-');
                        if (seperatorPos >= 0)
                        {
                            value = value.Remove(seperatorPos, 1);
                        }
                        if (value == "HelveticaBoldOblique")
                        {
                            value = StandardFontFace.HelvetivaBoldOblique.ToString();
                        }
                        font = CreateStandardFont((StandardFontFace)Enum.Parse(typeof(StandardFontFace), value));
                        if (e != null)
                        {
                            // Passes the dictionary and the new font to the writer's CopyObjectId.
                            // This step is skipped when no writer is supplied.
                            e.CopyObjectId((PdfObject)a, (PdfObject)(font as FontBase));
                        }
                    }
                    catch (Exception)
                    {
                        font = null;
                    }
                }
            }
        }
        if (font != null)
        {
            // Only a standard font created above reaches this step. If another entry resolves to
            // an ObjectUri, it becomes the font name before the font is wrapped.
            obj = ResolveObject(e, a.GetItem(StringResolver.Decode(-75528125))) as ObjectUri;
            if (obj != null)
            {
                (font as FontBase).SetFontName(obj);
            }
            font = new TextMetricsProxy(font);
        }
        return font;
    }
    private static PdfObject ResolveObject(PdfWriter a, PdfObject c)
    {
        // Wrapped values are unwrapped, and revision keys are resolved through the writer, or
        // become null when there is none. Everything else, null included, is returned unchanged.
        PdfObject result = c;
        if (c is WrappedSource i)
        {
            result = i.Inner();
        }
        else if (c is RevisionKey)
        {
            if (a != null)
            {
                result = a.WriteObject(c);
            }
            else
            {
                result = null;
            }
        }
        return result;
    }
    internal static Font2 CreateStandardFont(StandardFontFace standardFont)
    {
        FontBase font = null;
        // Maps each of the fourteen enum members to its own font class. Any other value, such as
        // an integer cast to the enum, throws with the value's name appended to the message.
        switch (standardFont)
        {
            case StandardFontFace.Courier:
                font = new ScaledTextStyle();
                break;
            case StandardFontFace.CourierBold:
                font = new BoldLabelStyle();
                break;
            case StandardFontFace.CourierBoldOblique:
                font = new TextTheme();
                break;
            case StandardFontFace.CourierOblique:
                font = new ItalicStyle();
                break;
            case StandardFontFace.Helvetica:
                font = new TypographyScale();
                break;
            case StandardFontFace.HelveticaBold:
                font = new TextStyleDefaults();
                break;
            case StandardFontFace.HelveticaOblique:
                font = new TextFontMetrics();
                break;
            case StandardFontFace.HelvetivaBoldOblique:
                font = new HeadingStyle();
                break;
            case StandardFontFace.TimesItalic:
                font = new ScaledFontBase();
                break;
            case StandardFontFace.TimesRoman:
                font = new FontMetricsSettings();
                break;
            case StandardFontFace.TimesBold:
                font = new TextStyle2();
                break;
            case StandardFontFace.TimesBoldItalic:
                font = new TimesBoldItalicFont();
                break;
            case StandardFontFace.Symbol:
                font = new TitleStyle();
                break;
            case StandardFontFace.ZapfDingbats:
                font = new FontSizing();
                break;
            default:
                throw new Exception(StringResolver.Decode(-75890913) + standardFont.ToString());
        }
        // Every standard font gets the Standard descriptor here, so callers need not set it.
        font.SetDescriptor(FontDescriptor2.Standard);
        return font;
    }
}
