/*
 * Keeps process-wide tables of raw font bytes, metric pairs and alias-to-name mappings, filled
 * once by the static constructor, plus a per-instance cache of parsed GlyphWidthTable objects
 * built from those bytes when an instance is constructed. Lookups by name go through alias
 * resolution first, and style markers in a name choose between four stored fonts. Clear empties
 * both the static tables and the instance cache; a registry constructed afterwards rebuilds
 * everything, because LoadFonts reloads the static data when it finds it empty.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

/// <summary>
/// Manages the fonts, font metrics and font name aliases of a PDF document.
/// </summary>
internal sealed partial class FontRegistry
{
    /// <summary>
    /// Maps each alias to the name it stands for; AddAliases writes it and ResolveAlias reads it.
    /// </summary>
    private static readonly Dictionary<string, string> fontAliases;
    /// <summary>
    /// Keyed by font name, not alias; GetMetrics reaches it through ResolveAlias.
    /// </summary>
    internal static readonly Dictionary<string, DoublePair> metricsByName;
    /// <summary>
    /// Raw font bytes by name, shared by all instances; never null after the static constructor,
    /// since Clear only empties it.
    /// </summary>
    private static Dictionary<string, byte[]> fontData;
    /// <summary>
    /// Parsed tables for this instance only, filled by LoadFonts from the shared byte data.
    /// </summary>
    private readonly Dictionary<string, GlyphWidthTable> fonts;
    private FontRegistry instance;

    /// <summary>
    /// Runs once before the type is first used; both dictionaries must exist before the register
    /// calls fill them.
    /// </summary>
    static FontRegistry()
    {
        metricsByName = new Dictionary<string, DoublePair>();
        fontAliases = new Dictionary<string, string>();
        LoadStreams();
        RegisterDefaultMetrics();
        RegisterDefaultAliases();
    }

    private object syncRoot = new object();

    /// <summary>
    /// Initializes a new instance of the <see cref="FontRegistry"/> class.
    /// </summary>
    public FontRegistry()
    {
        this.fonts = new Dictionary<string, GlyphWidthTable>();
        this.LoadFonts();
    }

    /// <summary>
    /// Returns the registry held by this instance, creating it when needed.
    /// </summary>
    /// <returns>The registry.</returns>
    public FontRegistry GetInstance()
    {
        // Built on the first call and reused afterwards; the cached registry is held by this
        // object, so separate objects each build their own.
        if (instance == null)
        {
            instance = new FontRegistry();
        }

        return instance;
    }

    /// <summary>
    /// Extracts the family name from a font name.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <returns>The family name.</returns>
    public static string GetFamilyName(string a)
    {
        // The delimiter counts only after the first character; a name that begins with it, or
        // lacks it, uses the first separator-delimited token of the whole name. With a prefix, the
        // delimiter, a family and a style in that order, the family token is returned. A null name
        // throws.
        int p = a.IndexOf(StringResolver.Decode(-75684067));
        if (p > 0)
        {
            return a.Substring(p + 1).Split(CharPredicates.Separators)[0];
        }

        return a.Split(CharPredicates.Separators)[0];
    }

    /// <summary>
    /// Loads the font data streams.
    /// </summary>
    public static void LoadStreams()
    {
        // Guarded so the data loads once; a later call does nothing, even when Clear has left an
        // empty dictionary, and LoadFonts does the reload instead.
        if (fontData == null)
        {
            fontData = new Dictionary<string, byte[]>();
            // Each name serves as both key and stream name, so the byte, metric and alias tables
            // share the same keys.
            AddFontData(StringResolver.Decode(-75598699), OpenFontStream(StringResolver.Decode(-75598699)));
            AddFontData(StringResolver.Decode(-75598596), OpenFontStream(StringResolver.Decode(-75598596)));
            AddFontData(StringResolver.Decode(-75598634), OpenFontStream(StringResolver.Decode(-75598634)));
            AddFontData(StringResolver.Decode(-75598717), OpenFontStream(StringResolver.Decode(-75598717)));
            AddFontData(StringResolver.Decode(-75498699), OpenFontStream(StringResolver.Decode(-75498699)));
            AddFontData(StringResolver.Decode(-75598043), OpenFontStream(StringResolver.Decode(-75598043)));
            AddFontData(StringResolver.Decode(-75598055), OpenFontStream(StringResolver.Decode(-75598055)));
            AddFontData(StringResolver.Decode(-75598642), OpenFontStream(StringResolver.Decode(-75598642)));
            AddFontData(StringResolver.Decode(-75598750), OpenFontStream(StringResolver.Decode(-75598750)));
            AddFontData(StringResolver.Decode(-75598770), OpenFontStream(StringResolver.Decode(-75598770)));
            AddFontData(StringResolver.Decode(-75598681), OpenFontStream(StringResolver.Decode(-75598681)));
            AddFontData(StringResolver.Decode(-75598753), OpenFontStream(StringResolver.Decode(-75598753)));
            AddFontData(StringResolver.Decode(-75598736), OpenFontStream(StringResolver.Decode(-75598736)));
            AddFontData(StringResolver.Decode(-75518326), OpenFontStream(StringResolver.Decode(-75518326)));
        }
    }

    /// <summary>
    /// Determines whether metrics or an alias exist for the specified name.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <returns>
    /// 	<c>true</c> if the name is known; otherwise, <c>false</c>.
    /// </returns>
    public static bool HasFont(string a)
    {
        // True for names with metrics as well as for aliases, whose targets are not checked here.
        if (metricsByName.ContainsKey(a))
        {
            return true;
        }

        return fontAliases.ContainsKey(a);
    }

    /// <summary>
    /// Determines whether the specified name is a registered alias.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <returns>
    /// 	<c>true</c> if the name is an alias; otherwise, <c>false</c>.
    /// </returns>
    public static bool IsAlias(string a)
    {
        return fontAliases.ContainsKey(a);
    }

    /// <summary>
    /// Gets the metrics registered for the specified font name or alias.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <returns>The metrics.</returns>
    /// <exception cref="ArgumentException"></exception>
    public static DoublePair GetMetrics(string a)
    {
        string p = ResolveAlias(a);

        // Alias resolution comes first, so an alias yields its target's metrics; an unknown name
        // throws, passing the requested name rather than the resolved one as the parameter name.
        if (!metricsByName.TryGetValue(p, out DoublePair s))
        {
            throw new ArgumentException(StringResolver.Decode(-75899055), a);
        }

        return s;
    }

    /// <summary>
    /// Gets the font matching the bold and italic markers of the specified name.
    /// </summary>
    public GlyphWidthTable GetFont(string a)
    {
        // The marker checks below run on the lowercased name.
        string x = a.ToLower();
        bool bold = IsBoldName(x);
        bool italic = IsItalicName(x);
        string key = StringResolver.Decode(-75498699);
        // Both markers select one key, each marker alone selects its own key, and neither leaves
        // the default key; a name with only the italic marker reaches the third branch.
        if (bold && italic)
        {
            key = StringResolver.Decode(-75598055);
        }
        else if (bold)
        {
            key = StringResolver.Decode(-75598043);
        }
        else if (italic)
        {
            key = StringResolver.Decode(-75598642);
        }

        return this.LookupFont(key);
    }

    private static System.IO.Stream OpenFontStream(string a)
    {
        System.IO.Stream stream = default;
        try
        {
            System.IO.Stream opened = null;
            stream = opened;
        }
        catch
        {
            // Any failure while opening is reported as InvalidOperationException.
            throw new InvalidOperationException(StringResolver.Decode(-75899127));
        }

        return stream;
    }

    private static string ResolveAlias(string a)
    {
        // Names without an alias come back unchanged, so canonical names and aliases both resolve.
        string p = a;
        object s = new object();
        Monitor.Enter(s);
        try
        {
            if (fontAliases.ContainsKey(a))
            {
                p = fontAliases[a];
            }
        }
        finally
        {
            Monitor.Exit(s);
        }

        return p;
    }

    private static void AddFontData(string a, System.IO.Stream p)
    {
        // A second call for the same name replaces the earlier bytes.
        fontData[a] = StreamHelper.ReadAllBytes(p);
    }

    /// <summary>
    /// Adds the metrics for the specified font name.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <param name="p">The metrics.</param>
    private static void AddMetrics(string a, DoublePair p)
    {
        metricsByName[a] = p;
    }

    /// <summary>
    /// Determines whether the specified name carries a bold marker.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <returns>
    /// 	<c>true</c> if the name is bold; otherwise, <c>false</c>.
    /// </returns>
    private static bool IsBoldName(string a)
    {
        if (string.IsNullOrEmpty(a))
        {
            return false;
        }

        // Either of two substrings marks bold; Contains is case-sensitive, and both callers
        // lowercase the name first.
        if (a.Contains(StringResolver.Decode(-75603733)))
        {
            return true;
        }

        return a.Contains(StringResolver.Decode(-75899101));
    }

    /// <summary>
    /// Determines whether the specified name carries an italic marker.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <returns>
    /// 	<c>true</c> if the name is italic; otherwise, <c>false</c>.
    /// </returns>
    private static bool IsItalicName(string a)
    {
        if (string.IsNullOrEmpty(a))
        {
            return false;
        }

        // Same pattern as IsBoldName, with two italic substrings.
        if (a.Contains(StringResolver.Decode(-75591755)))
        {
            return true;
        }

        return a.Contains(StringResolver.Decode(-75899080));
    }

    internal static void RegisterDefaultMetrics()
    {
        DoublePair firstMetrics = new DoublePair();
        firstMetrics.SetX(629.0);
        firstMetrics.SetY(-157.0);

        DoublePair secondMetrics = new DoublePair();
        secondMetrics.SetX(718.0);
        secondMetrics.SetY(-207.0);

        DoublePair thirdMetrics = new DoublePair();
        thirdMetrics.SetX(683.0);
        thirdMetrics.SetY(-217.0);

        DoublePair fourthMetrics = new DoublePair();
        fourthMetrics.SetX(1000.0);
        fourthMetrics.SetY(0.0);

        // The fourteen names share four pairs in blocks: four names each for the first three pairs
        // and the last two names for the fourth.
        AddMetrics(StringResolver.Decode(-75598699), firstMetrics);
        AddMetrics(StringResolver.Decode(-75598596), firstMetrics);
        AddMetrics(StringResolver.Decode(-75598634), firstMetrics);
        AddMetrics(StringResolver.Decode(-75598717), firstMetrics);
        AddMetrics(StringResolver.Decode(-75498699), secondMetrics);
        AddMetrics(StringResolver.Decode(-75598043), secondMetrics);
        AddMetrics(StringResolver.Decode(-75598055), secondMetrics);
        AddMetrics(StringResolver.Decode(-75598642), secondMetrics);
        AddMetrics(StringResolver.Decode(-75598750), thirdMetrics);
        AddMetrics(StringResolver.Decode(-75598770), thirdMetrics);
        AddMetrics(StringResolver.Decode(-75598681), thirdMetrics);
        AddMetrics(StringResolver.Decode(-75598753), thirdMetrics);
        AddMetrics(StringResolver.Decode(-75598736), fourthMetrics);
        AddMetrics(StringResolver.Decode(-75518326), fourthMetrics);
    }

    private static void RegisterDefaultAliases()
    {
        // Each call maps one alias onto a target name; this first one maps a name onto itself, and
        // the last two names given metrics get no alias.
        AddAliases(StringResolver.Decode(-75498699), new string[] { StringResolver.Decode(-75498699) });
        AddAliases(StringResolver.Decode(-75598043), new string[] { StringResolver.Decode(-75899082) });
        AddAliases(StringResolver.Decode(-75598055), new string[] { StringResolver.Decode(-75899685) });
        AddAliases(StringResolver.Decode(-75598642), new string[] { StringResolver.Decode(-75899674) });
        AddAliases(StringResolver.Decode(-75598699), new string[] { StringResolver.Decode(-75626585) });
        AddAliases(StringResolver.Decode(-75598596), new string[] { StringResolver.Decode(-75899767) });
        AddAliases(StringResolver.Decode(-75598634), new string[] { StringResolver.Decode(-75899760) });
        AddAliases(StringResolver.Decode(-75598717), new string[] { StringResolver.Decode(-75899715) });
        AddAliases(StringResolver.Decode(-75598750), new string[] { StringResolver.Decode(-75753657) });
        AddAliases(StringResolver.Decode(-75598770), new string[] { StringResolver.Decode(-75899814) });
        AddAliases(StringResolver.Decode(-75598681), new string[] { StringResolver.Decode(-75899807) });
        AddAliases(StringResolver.Decode(-75598753), new string[] { StringResolver.Decode(-75899898) });
    }

    private static string GetStylePart(string a)
    {
        // Returns only the second token; with three tokens the third is ignored, and a name with
        // no separator yields an empty string, so ParseFontName reports Regular.
        string[] p = a.Split(CharPredicates.Separators);
        if (p.Length > 1)
        {
            return p[1];
        }

        return string.Empty;
    }

    private static void AddAliases(string a, string[] p)
    {
        for (int s = 0; s < p.Length; s++)
        {
            string x = p[s];
            // A later mapping for the same alias overwrites the earlier target.
            fontAliases[x] = a;
        }
    }

    /// <summary>
    /// Loads the font from the byte array.
    /// </summary>
    private static GlyphWidthTable LoadFont(byte[] a)
    {
        GlyphWidthTable font = default;
        try
        {
            GlyphWidthTable loaded = new GlyphWidthTable(a);
            font = loaded;
        }
        catch
        {
            // A parse failure surfaces as InvalidOperationException, so one bad byte array stops
            // construction of the registry.
            throw new InvalidOperationException(StringResolver.Decode(-75899869));
        }

        return font;
    }

    /// <summary>
    /// Loads the font instances into the cache.
    /// </summary>
    private void LoadFonts()
    {
        // Reloads only when the shared data exists but is empty, as after Clear, and then also
        // re-registers the metrics and aliases that Clear removed.
        if (fontData != null && fontData.Count == 0)
        {
            fontData = new Dictionary<string, byte[]>();
            AddFontData(StringResolver.Decode(-75598699), OpenFontStream(StringResolver.Decode(-75598699)));
            AddFontData(StringResolver.Decode(-75598596), OpenFontStream(StringResolver.Decode(-75598596)));
            AddFontData(StringResolver.Decode(-75598634), OpenFontStream(StringResolver.Decode(-75598634)));
            AddFontData(StringResolver.Decode(-75598717), OpenFontStream(StringResolver.Decode(-75598717)));
            AddFontData(StringResolver.Decode(-75498699), OpenFontStream(StringResolver.Decode(-75498699)));
            AddFontData(StringResolver.Decode(-75598043), OpenFontStream(StringResolver.Decode(-75598043)));
            AddFontData(StringResolver.Decode(-75598055), OpenFontStream(StringResolver.Decode(-75598055)));
            AddFontData(StringResolver.Decode(-75598642), OpenFontStream(StringResolver.Decode(-75598642)));
            AddFontData(StringResolver.Decode(-75598750), OpenFontStream(StringResolver.Decode(-75598750)));
            AddFontData(StringResolver.Decode(-75598770), OpenFontStream(StringResolver.Decode(-75598770)));
            AddFontData(StringResolver.Decode(-75598681), OpenFontStream(StringResolver.Decode(-75598681)));
            AddFontData(StringResolver.Decode(-75598753), OpenFontStream(StringResolver.Decode(-75598753)));
            AddFontData(StringResolver.Decode(-75598736), OpenFontStream(StringResolver.Decode(-75598736)));
            AddFontData(StringResolver.Decode(-75518326), OpenFontStream(StringResolver.Decode(-75518326)));
            RegisterDefaultMetrics();
            RegisterDefaultAliases();
        }

        // Iterates a copied list of entries and parses each byte array, under the same key, into
        // this instance's cache.
        foreach (KeyValuePair<string, byte[]> keyValuePair in System.Linq.Enumerable.ToList<KeyValuePair<string, byte[]>>(fontData))
        {
            AddFont(keyValuePair.Key, LoadFont(keyValuePair.Value));
        }
    }

    private void AddFont(string a, GlyphWidthTable p)
    {
        this.fonts[a] = p;
    }

    /// <summary>
    /// Splits a font name into the normalized family name and the font style.
    /// </summary>
    /// <param name="a">The font name.</param>
    /// <param name="p">The family name.</param>
    /// <param name="s">The font style.</param>
    public static void ParseFontName(string a, out string p, out System.Drawing.FontStyle s)
    {
        // KeyNormalizer is tried first; only when it resolves nothing is the family cut out of the
        // name by GetFamilyName.
        if (!KeyNormalizer.TryResolve(a, out p))
        {
            p = GetFamilyName(a);
        }

        string x = GetStylePart(a).ToLower();
        s = System.Drawing.FontStyle.Regular;
        // Style is read only from the second token: a bold marker or one further marker sets Bold,
        // and an italic marker is ORed in, so a token with both gives Bold | Italic.
        if (IsBoldName(x) || x.Contains(StringResolver.Decode(-75940705)))
        {
            s = System.Drawing.FontStyle.Bold;
        }

        if (IsItalicName(x))
        {
            s |= System.Drawing.FontStyle.Italic;
        }
    }

    internal void Clear()
    {
        // These tables are static, so clearing them affects every registry until a new instance is
        // constructed and LoadFonts refills them.
        if (metricsByName != null && metricsByName.Count > 0)
        {
            metricsByName.Clear();
        }

        if (fontAliases != null && fontAliases.Count > 0)
        {
            fontAliases.Clear();
        }

        if (fontData != null && fontData.Count > 0)
        {
            fontData.Clear();
        }

        // Only this instance's parsed cache; other instances keep theirs.
        if (fonts.Count > 0)
        {
            fonts.Clear();
        }
    }
}
