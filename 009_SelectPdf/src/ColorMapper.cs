/// <summary>
/// Maps input component values through a tint transform into a colour of another colour space,
/// which a separate source parser then reads. The string overload parses the values to doubles, the
/// byte overload takes one byte, and both run them through the RangeMapper. They turn the results
/// back into strings and hand them to the source parser, which yields the final Color. Source() and
/// Tint() are used without null checks, so Initialize, or both setters, must run before any Parse
/// call.
/// </summary>
internal sealed class ColorMapper : ColorParser
{
    private ColorParser source;
    private RangeMapper tint;
    internal override int GetCount()
    {
        return 1;
    }
    internal ColorParser Source()
    {
        var a = this;
        return a.source;
    }
    internal void Source(ColorParser a)
    {
        source = a;
    }
    internal RangeMapper Tint()
    {
        var a = this;
        return a.tint;
    }
    internal void Tint(RangeMapper a)
    {
        tint = a;
    }
    internal override System.Drawing.Color Parse(string[] values)
    {
        return Source().Parse(Source().ToStrings(Tint().Apply(ToDoubles(values))));
    }
    internal override System.Drawing.Brush Parse(string[] values, PropertyBag bag)
    {
        var a = this;
        // The brush is the one of a Pen built from the mapped colour, so it is a solid fill of
        // that colour.
        using (var p = new System.Drawing.Pen(a.Parse(values)))
        {
            return p.Brush;
        }
    }
    private double[] ToDoubles(string[] values)
    {
        var b = new float[values.Length];
        var d = new double[values.Length];
        var a = 0;
        while (a < values.Length)
        {
            // A string that fails to parse leaves its slot at 0, because TryParse writes the
            // default on failure; values also pass through float, so they keep only float
            // precision.
            float.TryParse(values[a], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out b[a]);
            d[a] = b[a];
            a = a + 1;
        }
        return d;
    }
    internal override System.Drawing.Color Parse(byte[] bytes, int c)
    {
        // Only the single byte at index c is fed to the tint, as a one-element input, for example
        // bytes[c] = 200 gives { 200.0 }.
        return Source().Parse(Source().ToStrings(Tint().Apply(new double[] { bytes[c] })));
    }
    internal void Initialize(ObjectArray2 array)
    {
        source = CreateParser(array);
        tint = RangeMapper.Create(array);
    }
    private ColorParser CreateParser(ObjectArray2 array)
    {
        // Element 2 picks the source space: a name, then a reference to an array whose first
        // element names the kind, and otherwise a ColorBrushProvider as fallback.
        var b = array[2] as PdfName;
        if (b != null)
        {
            return ColorParser.CreateByName(b.GetName());
        }
        var d = array[2] as ValueReference;
        if (d != null)
        {
            var e = d.GetValue() as ObjectArray2;
            if (e != null)
            {
                return ColorParser.CreateBound((e[0] as PdfName).GetName(), e);
            }
        }
        var f = new ColorBrushProvider();
        return f;
    }
}
