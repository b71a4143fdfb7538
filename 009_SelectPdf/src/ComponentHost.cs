/*
 * Holds seven replaceable settings objects, each exposed through a plain get and set pair with no
 * validation, except for the transport. The parameterless constructor fills two fields from shared
 * defaults, while the other constructor demands three non-null values. All remaining fields start
 * null and are returned as such.
 */
using System;

internal sealed class ComponentHost {
    private MeasuredText _transport;
    private Paragraph2 _formatter;
    private Pen2 _resolver;
    private CloneableNode _codec;
    private Pen2 _fallbackResolver;
    private CloneableNode _fallbackCodec;
    private BrushSet _cache;

    /// <summary>
    /// The codec comes from ColorBrushCache.GetBlack and the fallback resolver from
    /// ColorBrushCache2.BlackBrush; the transport stays null until GetTransport fills it.
    /// </summary>
    public ComponentHost() {
        _codec = ColorBrushCache.GetBlack();
        _fallbackResolver = ColorBrushCache2.BlackBrush();
    }

    /// <summary>
    /// Throws if any argument is null; the formatter, resolver, fallback codec and cache start
    /// null.
    /// </summary>
    public ComponentHost(MeasuredText transport, CloneableNode codec, Pen2 fallbackResolver) {
        if (transport == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75948367));
        }
        if (codec == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75948468));
        }
        if (fallbackResolver == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75948453));
        }
        _transport = transport;
        _codec = codec;
        _fallbackResolver = fallbackResolver;
    }

    /// <summary>
    /// Lazily creates the default on first call and keeps it, so later calls return the same
    /// instance until SetTransport replaces it.
    /// </summary>
    public MeasuredText GetTransport() {
        if (_transport == null) {
            _transport = PdfDocument2.GetDefaultFont();
        }
        return _transport;
    }

    /// <summary>
    /// Unlike the other setters, this rejects null, so once set the transport can only be replaced.
    /// </summary>
    public void SetTransport(MeasuredText value) {
        if (value == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75596960));
        }
        _transport = value;
    }

    public Paragraph2 GetFormatter() {
        return _formatter;
    }

    public void SetFormatter(Paragraph2 value) {
        _formatter = value;
    }

    public Pen2 GetResolver() {
        return _resolver;
    }

    public void SetResolver(Pen2 value) {
        _resolver = value;
    }

    public CloneableNode GetCodec() {
        return _codec;
    }

    public void SetCodec(CloneableNode value) {
        _codec = value;
    }

    public Pen2 GetFallbackResolver() {
        return _fallbackResolver;
    }

    public void SetFallbackResolver(Pen2 value) {
        _fallbackResolver = value;
    }

    public CloneableNode GetFallbackCodec() {
        return _fallbackCodec;
    }

    public void SetFallbackCodec(CloneableNode value) {
        _fallbackCodec = value;
    }

    internal BrushSet GetCache() {
        return _cache;
    }

    internal void SetCache(BrushSet value) {
        _cache = value;
    }
}
