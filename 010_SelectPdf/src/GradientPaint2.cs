internal sealed partial class GradientPaint2 : ElementBuilder
{
    /// <summary>
    /// Each factory method below passes one of these four keys, along with its values array, to the
    /// same constructor.
    /// </summary>
    public static readonly AttributeKey LinearKind = AttributeKey.aewi;

    public static readonly AttributeKey RadialKind = AttributeKey.afmw;

    public static readonly AttributeKey SweepKind = AttributeKey.afju;

    public static readonly AttributeKey ConicKind = AttributeKey.afjd;

    public static GradientPaint2 CreateLinear(ElementContext context, float[] values)
    {
        return new GradientPaint2(context, LinearKind, values);
    }

    public static GradientPaint2 CreateRadial(ElementContext context, float[] values)
    {
        return new GradientPaint2(context, RadialKind, values);
    }

    public static GradientPaint2 CreateSweep(ElementContext context, float[] values)
    {
        return new GradientPaint2(context, SweepKind, values);
    }

    public static GradientPaint2 CreateConic(ElementContext context, float[] values)
    {
        return new GradientPaint2(context, ConicKind, values);
    }

    public override AttributeKey GetKind5()
    {
        // When the afkg attribute is absent, the ?? returns afmw, the key that RadialKind also
        // holds, so radial is the default kind.
        return lqq().aagx(AttributeKey.afkg) ?? AttributeKey.afmw;
    }

    public NodeList GetValue2()
    {
        return lqq().aags(AttributeKey.affr);
    }

    public GradientPaint2 WithValue(NodeList list)
    {
        // The new list is stored under affr, the same key GetValue2 reads. The result of fuj is
        // cast back to GradientPaint2 so that calls can be chained, and the cast throws
        // InvalidCastException if fuj returns any other type.
        return (GradientPaint2)fuj(AttributeKey.affr, (Value)list);
    }
}
