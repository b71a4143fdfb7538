using System;
using System.Collections.Generic;

internal sealed class StyleBuilder : NodeRef
{
    public static StyleBuilder Create(AttributeList source, float left, float top, float zoom)
    {
        return Build(source, AttributeKey.afpb, left, float.NaN, float.NaN, top, zoom);
    }

    public static StyleBuilder CreateFromSource(AttributeList source)
    {
        return Build(source, AttributeKey.aetp, float.NaN, float.NaN, float.NaN, float.NaN, float.NaN);
    }

    public static StyleBuilder CreateWithWidth(AttributeList source, float top)
    {
        return Build(source, AttributeKey.aett, float.NaN, float.NaN, float.NaN, top, float.NaN);
    }

    public static StyleBuilder CreateWithHeight(AttributeList source, float left)
    {
        return Build(source, AttributeKey.aetv, left, float.NaN, float.NaN, float.NaN, float.NaN);
    }

    public static StyleBuilder CreateWithBounds(AttributeList source, float left, float bottom, float right, float top)
    {
        return Build(source, AttributeKey.aetu, left, bottom, right, top, float.NaN);
    }

    public static StyleBuilder CreateDefault(AttributeList source)
    {
        return Build(source, AttributeKey.aetq, float.NaN, float.NaN, float.NaN, float.NaN, float.NaN);
    }

    public static StyleBuilder CreateWithMargin(AttributeList source, float top)
    {
        return Build(source, AttributeKey.aetr, float.NaN, float.NaN, float.NaN, top, float.NaN);
    }

    public static StyleBuilder CreateWithPadding(AttributeList source, float left)
    {
        return Build(source, AttributeKey.aets, left, float.NaN, float.NaN, float.NaN, float.NaN);
    }

    private static StyleBuilder Build(AttributeList source, AttributeKey kind, float left, float bottom, float right, float top, float zoom)
    {
        return new StyleBuilder().AppendSource(source).AppendKey(kind).AppendNumber(left).AppendNumber(bottom).AppendNumber(right).AppendNumber(top).AppendNumber(zoom);
    }

    public override Value LookupValue(IDictionary<String, Value> values)
    {
        Value first = ((NodeList) this.lqq()).piq(0);

        if (first.adqu())
        {
            AttributeList current = new AttributeList((AttributeSet) first);

            while (true)
            {
                IList<INode2> children = current.Children();
                INode2 child = children.Count > 0 ? children[0] : null;

                if (child is ContextNode)
                {
                    return ((ContextNode) child).GetDocument();
                }
                else if (child is AttributeList)
                {
                    current = (AttributeList) child;
                }
                else
                {
                    break;
                }
            }
        }

        return null;
    }

    protected internal override bool IsTerminal()
    {
        return false;
    }

    private StyleBuilder AppendNumber(float value)
    {
        if (!Single.IsNaN(value))
        {
            ((NodeList) this.lqq()).piq(new NumberValue((double) value));
        }

        return this;
    }

    private StyleBuilder AppendSource(AttributeList source)
    {
        if (source.lqq().adqh() == null)
        {
            throw new CryptoException4(StringTable.qdu(-1702930221));
        }

        ((NodeList) this.lqq()).piq(source.lqq());

        return this;
    }

    private StyleBuilder AppendKey(AttributeKey kind)
    {
        ((NodeList) this.lqq()).piq(kind);

        return this;
    }
}
