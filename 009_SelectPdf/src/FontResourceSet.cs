/*
 * Supplies a font's files, metrics, encoding and tables, and caches one TargetSpec per label.
 * GetResource creates that entry on the first request and reuses it afterwards, so glyph indexes
 * and outlines for a label always come from the same resource. SetItalicShear works on a copy of
 * the label's outline, so the cached resource is never changed.
 */
using System.Collections.Generic;

internal sealed partial class FontResourceSet : Component, IResourceProvider
{
    private readonly ContentParser2 _parser;
    private readonly Dictionary<string, TargetSpec> _resources;
    private readonly ValueSlot2<MatrixArray> _baseFontFile;
    private readonly ValueSlot2<RecordValues> _fontMetrics;
    private readonly ValueSlot2<MatrixArray> _fallbackFontFile;
    private readonly ValueSlot2<DynamicDictionary> _encoding;
    private readonly ValueSlot2<FontTables> _fontTables;
    private object _lock;

    public MatrixArray GetBaseFontFile()
    {
        return _baseFontFile.GetValue();
    }

    public RecordValues GetFontMetrics()
    {
        return _fontMetrics.GetValue();
    }

    public MatrixArray GetFallbackFontFile()
    {
        return _fallbackFontFile.GetValue();
    }

    public DynamicDictionary GetEncoding()
    {
        return _encoding.GetValue();
    }

    public FontTables GetFontTables()
    {
        return _fontTables.GetValue();
    }

    public ushort GetGlyphIndex(TextElement4 element)
    {
        return GetResource(element.GetLabel()).GetPort();
    }

    /// <summary>
    /// Under the lock, copies the outline and applies a shear built from the base font's matrix; a
    /// shear of 0.2 passes 0.2 and -0.2 to ScaleAndTransform. The sheared copy then becomes the
    /// element's style.
    /// </summary>
    public void SetItalicShear(TextElement4 element, double shear)
    {
        lock (_lock)
        {
            BnoList list = GetResource(element.GetLabel()).GetTarget().Duplicate();
            AffineTransform transform = GetBaseFontFile().ToAffineMatrix();
            transform.ScaleAndTransform(shear, -shear, 0d, 0d);
            list.Duplicate(transform);
            element.SetStyle(list);
        }
    }

    public TargetSpec GetResource(string key)
    {
        TargetSpec resource;
        if (!_resources.TryGetValue(key, out resource))
        {
            resource = CreateResource(key);
            _resources[key] = resource;
        }
        return resource;
    }

    /// <summary>
    /// Returns the table bytes at index from the font tables.
    /// </summary>
    public byte[] GetBytes(int index)
    {
        return GetFontTables().GetTableData(index);
    }
}
