/*
 * Wraps a font program for PDF output and measures text with it. Each constructor sets the
 * embedding flags and then calls an Init overload or Clone. Each of those builds FontData and ends
 * in Register. Register either reuses the font object and program of a cached instance found under
 * a name-and-style key, or builds new font objects and links this instance to them. The per-thread
 * cache from PdfDocument2 holds these instances and decides, in Dispose, when a shared program is
 * released. Measuring turns per-mille widths into sizes through the container scale, trying glyph
 * shaping first when the paragraph format sets a fill direction or is enabled.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;

/// <summary>
/// IDisposable because FontData can be shared by several cached instances, and Dispose releases it
/// once no cached instance still counts it.
/// </summary>
internal sealed class PdfFont2 : MeasuredText, IDisposable
{
    /// <summary>
    /// Returned by IsEmbedded; together with isDFont and embed it chooses between PdfTrueTypeFont
    /// and a Type0 embedder in Init(Font).
    /// </summary>
    private bool useDFontIndex;
    /// <summary>
    /// Can be the same object as another instance's program when Register or Init(Font) reuses a
    /// cached entry; Dispose sets it to null.
    /// </summary>
    internal FontProgram2 FontData;
    /// <summary>
    /// When set, the embedder is built in TrueType mode instead of Type0.
    /// </summary>
    private bool isDFont;
    /// <summary>
    /// Set as a side effect of measuring: from the font reader's last lookup in plain measuring, or
    /// from shaping success in LayoutText.
    /// </summary>
    private bool symbolic;
    private FontStyle2 fontStyle;
    /// <summary>
    /// Added to cache keys and passed to SetNoSubsetTag in Register.
    /// </summary>
    private bool embedSubset;
    /// <summary>
    /// The embedder's font reader, assigned at the end of Register or copied from a source font; it
    /// stays unset when FontData is a PdfTrueTypeFont.
    /// </summary>
    private FontSubsetter2 glyphMap;
    /// <summary>
    /// With noCache set as well, Register neither reads nor adds to the shared font lookup.
    /// </summary>
    private bool fromStream;
    private bool noCache;
    /// <summary>
    /// Skips the cache lookup in Register and forces the subset flag into the key.
    /// </summary>
    private bool performTtfChecks;
    /// <summary>
    /// Passed to SetEmbeddable on the stream-loaded embedder.
    /// </summary>
    private bool embeddable;
    /// <summary>
    /// Value returned by IsUnicodeMode; when true, the program is a PdfFontEmbedder instead of a
    /// PdfTrueTypeFont.
    /// </summary>
    private bool embed = true;
    /// <summary>
    /// An empty value means no face URL; any other value picks the embedder constructor overload
    /// that takes it.
    /// </summary>
    private string fontFaceUrl = string.Empty;

    internal static readonly Encoding Win1252Encoding = Encoding.GetEncoding(1252);
    /// <summary>
    /// Shared by all instances so that TryMeasureShaped calls into the static TextShaper2 run one
    /// at a time.
    /// </summary>
    protected static object SyncRoot = new object();

    public PdfFont2(Font font, float size, bool embed) : base(size, (FontStyle2)font.Style)
    {
        if (font == null)
        {
            throw new ArgumentNullException("font");
        }

        this.embed = embed;
        // Under any conformance level other than None and Pdf_X1A2001, a caller's embed=false is
        // overridden to true.
        if (PdfDocument2.conformance != PdfConformance.None)
        {
            if (PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
            {
                this.embed = true;
            }
        }
        Init(font);
    }

    internal PdfFont2(Font font, float size, bool embed, bool isDFont, bool useDFontIndex) : base(size, (FontStyle2)font.Style)
    {
        if (font == null)
        {
            throw new ArgumentNullException("font");
        }

        this.embed = embed;
        this.isDFont = isDFont;
        this.useDFontIndex = useDFontIndex;
        // Subset mode follows useDFontIndex, so an embedded D font also carries the subset flag in
        // its cache key.
        this.embedSubset = useDFontIndex;

        Init(font);
    }

    internal PdfFont2(Font font, bool embed, bool isDFont, bool embedSubset, float fallbackSize, bool perfomTtfChecks) : base(fallbackSize, (FontStyle2)font.Style)
    {
        if (font == null)
        {
            throw new ArgumentNullException("font");
        }

        this.embed = embed;
        // Makes Register skip the cache lookup and append the subset flag to the key.
        this.performTtfChecks = perfomTtfChecks;
        this.isDFont = isDFont;
        this.embedSubset = embedSubset;

        Init(font);
    }

    internal PdfFont2(Font font, float size, bool embed, bool isDFont, bool embedSubset, bool useGdi) : base(size, (FontStyle2)font.Style)
    {
        // noCache stops Register from adding this instance to the shared lookup; reading from the
        // lookup still happens, because fromStream stays false.
        this.noCache = true;
        this.embed = embed;
        this.isDFont = isDFont;
        this.embedSubset = embedSubset;

        Init(font);
    }

    internal PdfFont2(string fontName, float size, FontStyle2 style, bool isDFont, bool embedSubset, bool noCheck) : base(size)
    {
        if (fontName == null)
        {
            throw new ArgumentNullException("fontName");
        }

        if (fontName.Length == 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75626447));
        }

        this.isDFont = isDFont;
        this.embedSubset = embedSubset;
        this.embed = true;
        // Name-based fonts built here are kept out of the shared lookup.
        this.noCache = true;

        Init(fontName, style);
    }

    public PdfFont2(Font font, FontStyle style, float size, bool embed, bool embedSubset) : base(size, (FontStyle2)style)
    {
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75626002));
        }

        // The font is recreated so the style argument replaces the style of the font that was
        // passed in.
        font = new Font(font.Name, font.Size, style);
        this.embed = embed;
        this.isDFont = true;
        // IsEmbedded reports the subset choice, which steers Init(Font) toward a Type0 embedder or
        // an embedded PdfTrueTypeFont.
        this.useDFontIndex = embedSubset;

        // Embedding is accepted only in subset mode; embed=true with embedSubset=false throws.
        if (embed)
        {
            if (!embedSubset)
            {
                throw new Exception(StringResolver.Decode(-75626011));
            }
        }
        Init(font);
    }

    public PdfFont2(string fontName, float size, FontStyle2 style) : base(size)
    {
        if (fontName == null)
        {
            throw new ArgumentNullException("fontName");
        }

        if (fontName.Length == 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75626447));
        }
        embed = true;
        Init(fontName, style);
    }

    internal PdfFont2(string fontName, float size, FontStyle2 style, bool isDFont) : base(size)
    {
        if (fontName == null)
        {
            throw new ArgumentNullException("fontName");
        }

        if (fontName.Length == 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75626447));
        }
        this.isDFont = isDFont;
        embed = true;
        Init(fontName, style);
    }

    internal PdfFont2(string fontName, float size, FontStyle2 style, bool isDFont, bool embedSubset) : base(size)
    {
        if (fontName == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75626074));
        }

        if (fontName.Length == 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75626447));
        }
        this.isDFont = isDFont;
        this.embedSubset = embedSubset;
        embed = true;
        Init(fontName, style);
    }

    internal PdfFont2(Stream font, float size, bool embedSubset) : base(size)
    {
        this.embed = true;
        // Stream fonts are always embedded, and they are flagged so that Register does not store
        // them in the lookup.
        this.fromStream = true;
        this.embedSubset = embedSubset;
        Init(font, FontStyle2.Regular);
    }

    internal PdfFont2(Stream font, float size, string fontFaceUrl, bool embedSubset) : base(size)
    {
        this.embed = true;
        this.fontFaceUrl = fontFaceUrl;
        this.fromStream = true;
        this.embedSubset = embedSubset;
        Init(font, FontStyle2.Regular);
    }

    internal PdfFont2(Stream font, float size, string fontFaceUrl, bool embedSubset, FontStyle2 style) : base(size)
    {
        this.embed = true;
        this.fontFaceUrl = fontFaceUrl;
        this.fromStream = true;
        this.embedSubset = embedSubset;
        Init(font, style);
    }

    internal PdfFont2(Stream font, float size, bool embed, string fontFaceUrl, FontStyle2 style) : base(size)
    {
        this.embed = embed;
        this.fontFaceUrl = fontFaceUrl;
        this.fromStream = true;
        // Not embedding selects TrueType mode; embeddable is the inverse of embed, so a
        // non-embedded stream font is marked embeddable.
        if (!embed)
        {
            this.isDFont = !embed;
        }
        this.embeddable = !embed;
        Init(font, style);
    }

    internal PdfFont2(Stream font, float size, bool embedSubset, FontStyle2 style) : base(size)
    {
        // fromStream stays false here, so this stream font can be reused from, and added to, the
        // shared lookup.
        this.embed = true;
        this.embedSubset = embedSubset;
        Init(font, style);
    }

    public PdfFont2(PdfFont2 sourceFont, float size) : base(size, sourceFont.GetFont())
    {
        if (sourceFont == null)
        {
            throw new ArgumentNullException("sourceFont");
        }
        // The mode is copied from the source before Clone, which can still raise it under a
        // conformance level.
        embed = sourceFont.IsUnicodeMode();
        Clone(sourceFont);
    }

    internal PdfFont2(PdfFont2 sourceFont, bool embedSubset, float size) : base(size, sourceFont.GetFont())
    {
        if (sourceFont == null)
        {
            throw new ArgumentNullException("sourceFont");
        }
        embed = sourceFont.IsUnicodeMode();
        this.embedSubset = embedSubset;
        Clone(sourceFont);
    }

    internal PdfFont2(PdfFont2 sourceFont, float size, bool fromStream) : base(size, sourceFont.GetFont())
    {
        this.fromStream = fromStream;
        if (sourceFont == null)
        {
            throw new ArgumentNullException("sourceFont");
        }
        embed = sourceFont.IsUnicodeMode();

        // Shares the source's font object, program and glyph map instead of building new ones;
        // only the properties are cloned, so the size can differ.
        ILink link = sourceFont;
        PdfObject2 target = null;
        if (link != null)
        {
            target = link.Target();
            FontProperties2 properties = sourceFont.GetContainer();
            properties = (FontProperties2)properties.Clone();
            // The cloned properties take this instance's base size, for example 14 while the
            // source stays at 10.
            properties.fontSize = GetBaseSize();
            SetContainer(properties);
            FontData = sourceFont.GetFontProgram();
            glyphMap = sourceFont.glyphMap;
        }
        ((ILink)this).Connect(target);
    }

    internal PdfFont2(PdfFont2 sourceFont, Font font, bool ignoreStyle, bool embedSubset) : base(font.Size, (FontStyle2)font.Style)
    {
        if (sourceFont == null)
        {
            throw new ArgumentNullException("sourceFont");
        }

        this.embedSubset = embedSubset;
        // The mode follows the source font, not the Font argument, which supplies only the size
        // and style.
        embed = sourceFont.IsUnicodeMode();

        ILink link = sourceFont;
        PdfObject2 target = null;
        if (link != null)
        {
            target = link.Target();
            FontProperties2 properties = sourceFont.GetContainer();
            properties = (FontProperties2)properties.Clone();
            properties.fontSize = GetBaseSize();
            SetContainer(properties);
            FontData = sourceFont.GetFontProgram();
            glyphMap = sourceFont.glyphMap;
        }
        ((ILink)this).Connect(target);
    }

    public bool IsUnicodeMode()
    {
        return embed;
    }

    internal bool IsEmbedded()
    {
        // Reports useDFontIndex, which is set only by the constructors that take it or take a
        // subset choice for an embedded D font.
        return useDFontIndex;
    }

    internal FontProgram2 GetFontProgram()
    {
        return FontData;
    }

    internal bool IsSymbolic()
    {
        return symbolic;
    }

    internal Font GetSystemFont()
    {
        // Register and TryMeasureShaped check the result for null, because name- and stream-loaded
        // programs may have no GDI font.
        return GetFontProgram().GetGdiFont();
    }

    internal string GetTrueTypeName()
    {
        // Null when the program is not a PdfFontEmbedder.
        string path = null;
        PdfFontEmbedder embedder = GetFontProgram() as PdfFontEmbedder;
        if (embedder != null)
        {
            path = embedder.GetFontPath();
        }
        return path;
    }

    internal FontSubsetter2 GetGlyphMap()
    {
        return glyphMap;
    }

    public void Dispose()
    {
        // Acts only under auto-compress. It removes this instance from the thread cache and
        // releases the program once the cache counts no other holder. Without auto-compress the
        // program stays referenced by the font lookup.
        if (FontData != null)
        {
            lock (MeasuredText.CacheLock)
            {
                if (PdfDocument2.GetAutoCompress())
                {
                    PdfDocument2.GetThreadCache().RemoveItem(this);
                    if (PdfDocument2.GetThreadCache().CountOf(this) == 0)
                    {
                        FontData.Release();
                    }
                    FontData = null;
                }
            }
        }
    }

    protected internal override float MeasureChar(char ch, Paragraph2 format)
    {
        // Widths are in thousandths of an em; a width of 600 at scale 10 gives 600 × 0.001 × 10 =
        // 6.
        float width = GetFontProgram().GetCharWidth(ch);
        float scale = GetContainer().GetScale(format);
        return width * (0.001f * scale);
    }

    protected internal override float MeasureString(string text, Paragraph2 format)
    {
        float width = 0f;
        // A set fill direction in unicode mode tries shaping first and falls back to plain
        // per-character widths.
        if (format != null && format.GetFill() != TextDirection.None && IsUnicodeMode())
        {
            if (!TryMeasureShaped(text, out width, format))
            {
                width = GetFontProgram().GetTextWidth(text);
            }
        }
        else if (format == null || !format.GetEnabled() || !IsUnicodeMode())
        {
            // Non-unicode mode, or a missing or disabled format, uses plain widths; symbolic
            // records whether the font reader's last lookup succeeded.
            width = GetFontProgram().GetTextWidth(text);
            PdfFontEmbedder embedder = GetFontProgram() as PdfFontEmbedder;
            if (embedder != null)
            {
                if (!embedder.GetFontReader().WasLastLookupFound())
                {
                    symbolic = false;
                }
                else
                {
                    symbolic = true;
                }
            }
        }
        else if (!TryMeasureShaped(text, out width, format))
        {
            width = GetFontProgram().GetTextWidth(text);
        }

        float scale = GetContainer().GetScale(format);
        width *= 0.001f * scale;
        // Spacing is applied after scaling, so MeasureSpacing receives a width that is already in
        // text-size units.
        width = MeasureSpacing(text, format, width);
        return width;
    }

    /// <summary>
    /// Shapes through the glyph tables for the given scripts first. The width stays zero when the
    /// font has no tables or no script shapes, and then the same branches as MeasureString supply
    /// it. If scripts is empty, run keeps the unshaped glyphs while the width comes from that
    /// fallback.
    /// </summary>
    internal float LayoutText(string text, Paragraph2 format, out GlyphRun run, ScriptKind[] scripts)
    {
        float width = 0f;
        run = null;
        if (GetGlyphMap() != null && GetGlyphMap().HasGlyphTables())
        {
            ScriptShaper shaper = new ScriptShaper();
            List<Glyph> glyphs = new List<Glyph>();
            string shapedText = text;
            if (format != null)
            {
                // Arabic contextual forms are substituted before glyph lookup, so each glyph is
                // found for the shaped character rather than the input one.
                if (format.GetEnabled() || format.GetFill() != TextDirection.None)
                {
                    ArabicShaper arabicShaper = new ArabicShaper();
                    shapedText = arabicShaper.Shape(text.ToCharArray(), 0);
                }
            }

            foreach (char ch in shapedText)
            {
                GlyphCell cell = GetGlyphMap().LookupCharGlyph(ch);
                Glyph glyph = new Glyph(cell.Flags, cell.GlyphId, cell.Cluster);
                if (ch != ' ' && cell.Flags == 32)
                {
                    glyph.isMarked = true;
                }
                glyphs.Add(glyph);
            }

            run = new GlyphRun(glyphs);
            if (scripts.Length != 0)
            {
                bool shaped = false;
                // One successful script is enough; a later failing script does not clear shaped.
                foreach (ScriptKind script in scripts)
                {
                    if (GetGlyphMap().ComplexScripts.Contains(script))
                    {
                        bool result = shaper.TryShape(GetFontProgram() as PdfFontEmbedder, run, script);
                        if (result)
                        {
                            shaped = result;
                        }
                    }
                }

                if (shaped)
                {
                    foreach (Glyph glyph in run.GetGlyphs())
                    {
                        // The summed glyph scores are in the same per-mille units that are scaled
                        // below.
                        width += glyph.GetScore();
                    }
                    symbolic = true;
                }
                else
                {
                    // Without a successful shaping pass no run is returned, and the caller gets
                    // only the width.
                    run = null;
                    symbolic = false;
                }
            }
        }

        // Also taken when shaping succeeded but the glyph scores sum to zero.
        if (width == 0f)
        {
            // Unlike MeasureString, a set fill direction here attempts shaping whatever the
            // unicode mode.
            if (format != null && format.GetFill() != TextDirection.None)
            {
                if (!TryMeasureShaped(text, out width, format))
                {
                    width = GetFontProgram().GetTextWidth(text);
                }
            }
            else if (format == null || !format.GetEnabled() || !IsUnicodeMode())
            {
                width = GetFontProgram().GetTextWidth(text);
                PdfFontEmbedder embedder = GetFontProgram() as PdfFontEmbedder;
                if (embedder != null)
                {
                    if (!embedder.GetFontReader().WasLastLookupFound())
                    {
                        symbolic = false;
                    }
                    else
                    {
                        symbolic = true;
                    }
                }
            }
            else if (!TryMeasureShaped(text, out width, format))
            {
                width = GetFontProgram().GetTextWidth(text);
            }
        }

        float scale = GetContainer().GetScale(format);
        width *= 0.001f * scale;
        width = MeasureSpacing(text, format, width);
        return width;
    }

    protected override bool IsCompatible(MeasuredText other)
    {
        return FontData.IsCompatible(other);
    }

    /// <summary>
    /// Records the characters in use so that the embedded program includes them; other program
    /// types are left unchanged.
    /// </summary>
    internal void SetText(string text)
    {
        if (FontData is PdfFontEmbedder)
        {
            PdfFontEmbedder embedder = FontData as PdfFontEmbedder;
            if (embedder != null)
            {
                embedder.AddCharsFromString(text);
            }
        }
        else
        {
            PdfTrueTypeFont trueTypeFont = FontData as PdfTrueTypeFont;
            if (trueTypeFont != null)
            {
                trueTypeFont.AddUsedChars(text);
            }
        }
    }

    /// <summary>
    /// Adds glyph codes directly, for glyphs produced by shaping; it has no effect unless the
    /// program is a PdfFontEmbedder.
    /// </summary>
    internal void SetGlyphs(ushort[] glyphs)
    {
        PdfFontEmbedder embedder = FontData as PdfFontEmbedder;
        if (embedder != null)
        {
            embedder.AddGlyphCodes(glyphs);
        }
    }

    private bool IsFontAccessDenied()
    {
        // Asks for the font data size on the screen DC with a null buffer and compares the
        // returned value with a fixed status code.
        Graphics screen = Graphics.FromHwnd(IntPtr.Zero);
        IntPtr dc = screen.GetHdc();
        uint result = GdiNativeMethods.GetFontData(dc, 0u, 0u, null, 0u);
        screen.ReleaseHdc(dc);
        screen.Dispose();
        if (result == 0xC0000022u)
        {
            return true;
        }
        return false;
    }

    private void Init(Font font)
    {
        // Without auto-compress, the program of a cached instance is reused when its key matches;
        // "Arial", "Bold" and unicode mode give "ArialBoldTrue", plus "True" again in subset mode.
        if (!PdfDocument2.GetAutoCompress())
        {
            string key = string.Empty;
            if (embedSubset)
            {
                key = font.Name + font.Style.ToString() + IsUnicodeMode().ToString() + embedSubset.ToString();
            }
            else
            {
                key = font.Name + font.Style.ToString() + IsUnicodeMode().ToString();
            }

            if (PdfDocument2.GetThreadCache().GetFontLookup().ContainsKey(key))
            {
                FontData = (PdfDocument2.GetThreadCache().GetFontLookup()[key] as PdfFont2).FontData;
            }
        }

        // The access check is made only when a new program has to be built.
        if (FontData == null)
        {
            bool accessDenied = IsFontAccessDenied();
            // Non-unicode embedded D fonts get an embedded PdfTrueTypeFont; unicode mode builds an
            // embedder, which is TrueType only for a non-embedded D font and Type0 otherwise.
            if (!IsUnicodeMode() && isDFont && IsEmbedded())
            {
                FontData = new PdfTrueTypeFont(font, GetBaseSize(), true, accessDenied);
            }
            else if (IsUnicodeMode() && isDFont && IsEmbedded())
            {
                FontData = new PdfFontEmbedder(font, GetBaseSize(), FontEmbedMode.Type0, accessDenied);
            }
            else if (IsUnicodeMode() && isDFont)
            {
                FontData = new PdfFontEmbedder(font, GetBaseSize(), FontEmbedMode.TrueType, accessDenied);
            }
            else if (IsUnicodeMode() && !isDFont)
            {
                FontData = new PdfFontEmbedder(font, GetBaseSize(), FontEmbedMode.Type0, accessDenied);
            }
            else if (accessDenied)
            {
                FontData = new PdfTrueTypeFont(font, GetBaseSize(), false, accessDenied);
            }
            else
            {
                FontData = new PdfTrueTypeFont(font, GetBaseSize());
            }
        }
        Register();
    }

    private void Init(string fontName, FontStyle2 style)
    {
        if (fontName == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75626140));
        }

        if (fontName.Length == 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75626447));
        }

        if (!isDFont)
        {
            // Type0 unless the font is a D font, in which case the TrueType mode is used.
            FontData = new PdfFontEmbedder(fontName, GetBaseSize(), FontEmbedMode.Type0);
        }
        else
        {
            FontData = new PdfFontEmbedder(fontName, GetBaseSize(), FontEmbedMode.TrueType);
        }
        // Register uses fontStyle in its key when the program has no GDI font, so the style has to
        // be stored before Register runs.
        fontStyle = style;
        ApplyStyle(style);
        Register();
    }

    private void Clone(PdfFont2 sourceFont)
    {
        if (sourceFont == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75626125));
        }

        // Same conformance rule as the public constructor: any level except None and Pdf_X1A2001
        // forces unicode mode.
        if (PdfDocument2.conformance != PdfConformance.None && PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
        {
            embed = true;
        }

        if (IsUnicodeMode())
        {
            // Unicode mode copies the source's embedder, or builds a Type0 embedder from the
            // source's GDI font when the source has none; otherwise a new PdfTrueTypeFont is built
            // from the source's GDI font at this size.
            PdfFontEmbedder sourceEmbedder = sourceFont.GetFontProgram() as PdfFontEmbedder;
            if (sourceEmbedder != null)
            {
                FontData = new PdfFontEmbedder(sourceEmbedder);
            }
            else
            {
                FontData = new PdfFontEmbedder(sourceFont.GetSystemFont(), GetBaseSize(), FontEmbedMode.Type0, IsFontAccessDenied());
            }
        }
        else
        {
            FontData = new PdfTrueTypeFont(sourceFont.GetSystemFont(), GetBaseSize());
        }
        Register();
    }

    private void Init(Stream stream, FontStyle2 style)
    {
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75626226));
        }

        // The stream must be seekable and readable, or a FontException is thrown before any
        // program is built.
        if (!stream.CanSeek || !stream.CanRead)
        {
            throw new FontException(StringResolver.Decode(-75626215));
        }

        if (!isDFont)
        {
            if (fontFaceUrl != string.Empty)
            {
                FontData = new PdfFontEmbedder(stream, GetBaseSize(), FontEmbedMode.Type0, fontFaceUrl);
            }
            else
            {
                FontData = new PdfFontEmbedder(stream, GetBaseSize(), FontEmbedMode.Type0);
            }
        }
        else if (fontFaceUrl != string.Empty)
        {
            FontData = new PdfFontEmbedder(stream, GetBaseSize(), FontEmbedMode.TrueType, fontFaceUrl);
        }
        else
        {
            FontData = new PdfFontEmbedder(stream, GetBaseSize(), FontEmbedMode.TrueType);
        }

        if (FontData != null)
        {
            (FontData as PdfFontEmbedder).SetEmbeddable(embeddable);
        }
        ApplyStyle(style);
        Register();
    }

    private void Register()
    {
        // This fixed key remains in use only for a non-unicode program that has no GDI font.
        string key = StringResolver.Decode(-75665965);
        ILink cached = null;
        // The subset flag joins the key when TTF checks are on or subsetting is requested, so
        // subset and full instances of one face stay apart.
        bool appendSubset = performTtfChecks || embedSubset;

        if (IsUnicodeMode())
        {
            Font systemFont = GetFontProgram().GetGdiFont();
            if (systemFont != null)
            {
                key = systemFont.Name + systemFont.Style.ToString() + IsUnicodeMode().ToString();
            }
            else
            {
                // Without a GDI font, the family name from the font info and the stored style
                // identify the face.
                key = ((PdfFontEmbedder)GetFontProgram()).Info.FamilyName + fontStyle.ToString() + IsUnicodeMode().ToString();
            }

            if (appendSubset)
            {
                key += embedSubset.ToString();
            }
        }
        else if (GetSystemFont() != null)
        {
            Font systemFont = GetFontProgram().GetGdiFont();
            key = systemFont.Name + systemFont.Style.ToString() + IsUnicodeMode().ToString();
            if (appendSubset)
            {
                key += embedSubset.ToString();
            }
        }

        FontMetricsCache cache;
        if (PdfDocument2.GetAutoCompress())
        {
            // Under auto-compress, the value returned by the thread cache's AddItem is used as the
            // cached instance.
            cached = PdfDocument2.GetThreadCache().AddItem(this);
        }
        else if (!fromStream || !noCache)
        {
            // Instances that run TTF checks never take a program from the lookup.
            if (!performTtfChecks)
            {
                cache = PdfDocument2.GetThreadCache();
                lock (cache)
                {
                    if (PdfDocument2.GetThreadCache().GetFontLookup().ContainsKey(key))
                    {
                        cached = PdfDocument2.GetThreadCache().GetFontLookup()[key];
                    }
                }
            }
        }

        PdfObject2 target = null;
        if (cached != null)
        {
            // Reuse shares the cached font object and program, while the properties are cloned so
            // this instance keeps its own size.
            target = cached.Target();
            FontProperties2 properties = ((MeasuredText)cached).GetContainer();
            properties = (FontProperties2)properties.Clone();
            properties.fontSize = GetBaseSize();
            SetContainer(properties);
            FontData = ((PdfFont2)cached).GetFontProgram();
        }
        else
        {
            if (PdfDocument2.GetAutoCompress() && isDFont)
            {
                PdfDocument2.GetThreadCache().RemoveItem(cached);
            }

            if (FontData is PdfFontEmbedder)
            {
                (FontData as PdfFontEmbedder).SetNoSubsetTag(embedSubset);
            }
            // The font objects must be built before the font object and descriptor are read.
            FontData.BuildFontObjects();
            target = FontData.GetFontObject();
            SetContainer(FontData.Descriptor());

            // Stored only without auto-compress and for fonts not loaded from a stream or marked
            // noCache; the first instance stored under a key stays.
            if (!PdfDocument2.GetAutoCompress() && !fromStream && !noCache)
            {
                cache = PdfDocument2.GetThreadCache();
                lock (cache)
                {
                    if (!PdfDocument2.GetThreadCache().GetFontLookup().ContainsKey(key))
                    {
                        PdfDocument2.GetThreadCache().GetFontLookup().Add(key, this);
                    }
                }
            }
        }

        // isEnabled on the properties mirrors the unicode mode.
        GetContainer().isEnabled = IsUnicodeMode();
        ((ILink)this).Connect(target);
        // glyphMap is assigned only for embedder programs; a PdfTrueTypeFont leaves it as it was.
        if (FontData is PdfFontEmbedder)
        {
            glyphMap = (FontData as PdfFontEmbedder).GetFontReader();
        }
    }

    private void ApplyStyle(FontStyle2 style)
    {
        fontStyle = style;
        ApplyFont(style);
    }

    private bool TryMeasureShaped(string text, out float width, Paragraph2 format)
    {
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75626187));
        }

        width = 0f;
        ushort[] glyphs = null;
        bool found = false;
        lock (SyncRoot)
        {
            if (format != null && format.GetFill() != TextDirection.None)
            {
                // Platform shaping through the GDI font is used when one exists and the format is
                // not dirty; otherwise glyphs are mapped through the font's own tables.
                if (GetSystemFont() != null && !format.Dirty)
                {
                    found = TextShaper2.TryGetGlyphs(text, this, format.GetFill() == TextDirection.RightToLeft, out glyphs);
                }
                else
                {
                    found = TextShaper2.TryMapGlyphs(text, this, format.GetFill() == TextDirection.RightToLeft, out glyphs, true);
                }
            }
            else
            {
                found = TextShaper2.TryGetGlyphs(text, this, false, out glyphs);
            }

            if (found && glyphs != null)
            {
                // The width sums the Cluster value of each found glyph cell, in per-mille units
                // that the callers scale.
                FontSubsetter2 reader = (GetFontProgram() as PdfFontEmbedder).GetFontReader();
                for (int index = 0; index < glyphs.Length; index++)
                {
                    int code = glyphs[index];
                    GlyphCell cell = reader.LookupCodeGlyph(code);
                    if (!cell.IsEmpty())
                    {
                        width = width + cell.Cluster;
                    }
                }
            }
        }
        // A found result with no glyphs still returns true, with a width of zero.
        return found;
    }
}
