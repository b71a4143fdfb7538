/*
 * Rescales image objects by a fixed margin through an IScaler, then rewrites their size entries
 * and data.
 */
using System;

internal sealed class SamplingDecorator : IConverter
{
    private readonly double margin;
    private readonly IScaler scaler;
    public SamplingDecorator(double margin, IScaler clipper)
    {
        // margin must lie in (0, 1]: 0.5 and 1 pass, while 0, negative values and 1.5 throw
        // ArgumentException.
        if (margin > 1 || margin <= 0)
        {
            throw new ArgumentException(MessageFormatter.abzr(StringTable.qdu(-1702907298), 
                    new object[] { margin }));
        }
        this.margin = margin;
        this.scaler = clipper;
    }

    private static IScaler CreateDefaultScaler()
    {
        return new Resampler();
    }

    public ElementWrapper3 ConvertToIndexed(ElementWrapper3 xobj, ErrorLog context)
    {
        var obj = xobj.lqq().tja(AttributeKey.aeth);
        // An aeth entry other than aeub is logged at Standard level and the input comes back
        // untouched; a missing aeth entry goes on to scaling.
        if (obj != null && !AttributeKey.aeub.Equals(obj))
        {
            context.wlt(AccessLevel.Standard, StringTable.qdu(-1702907364), new object[]{
                obj,
                GetType(),
                xobj.lqq().adqh()
            });
            return xobj;
        }
        var viewportValues = new Bitmap(xobj);
        var scaled = this.scaler.Scale(viewportValues, this.margin);
        var node = (AttributeNode)xobj.lqq().adql();
        // afoj and aewc get the scaled aeae and aeab values, and the data is replaced by aeaa.
        node.aagt(AttributeKey.afoj, new NumberValue(scaled.aeae()));
        node.aagt(AttributeKey.aewc, new NumberValue(scaled.aeab()));
        node.tiv(scaled.aeaa());
        return new ElementWrapper3(node);
    }
}
