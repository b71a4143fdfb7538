/*
 * Reads and writes text and layout entries on an annotation through a chainable builder. Every
 * accessor goes through Attributes(), which asks the held Annotation2 for its AttributeList on
 * each call, so the writer caches nothing. Text getters pass the stored TextValue through TextOf,
 * so a missing entry comes back as null. Setters return the writer itself, so calls can be chained
 * in any order.
 */
using System.Collections.Generic;

internal sealed class AttributeWriter : FluentBuilderBase
{
    /// <summary>
    /// Built once in the constructor from the source argument, and the writer never touches that
    /// argument again.
    /// </summary>
    private Annotation2 annotation;
    internal AttributeWriter(Annotation2 source)
    {
        annotation = new Annotation2(source);
    }
    public override string GetLabel()
    {
        return Attributes().ihn().afpk();
    }

    public override FluentBuilderBase SetLabel(string text)
    {
        Attributes().ikn(KeyFactory2.tps(text));
        return this;
    }

    public override string GetCaption()
    {
        return TextOf(Attributes().ikn());
    }

    public override FluentBuilderBase SetCaption(string text)
    {
        // Caption, tooltip, hint and footer all build their TextValue with the same
        // StringTable.qdu entry as second argument, while SetSummary passes the text alone.
        Attributes().ikn(new TextValue(text, StringTable.qdu(-1703360842)));
        return this;
    }

    public override string GetTooltip()
    {
        return TextOf(Attributes().ikp());
    }

    public override FluentBuilderBase SetTooltip(string text)
    {
        Attributes().ikp(new TextValue(text, StringTable.qdu(-1703360842)));
        return this;
    }

    public override string GetHint()
    {
        return TextOf(Attributes().iko());
    }

    public override FluentBuilderBase SetHint(string text)
    {
        Attributes().iko(new TextValue(text, StringTable.qdu(-1703360842)));
        return this;
    }

    public override string GetFooter()
    {
        return TextOf(Attributes().ikq());
    }

    public override FluentBuilderBase SetFooter(string text)
    {
        Attributes().ikq(new TextValue(text, StringTable.qdu(-1703360842)));
        return this;
    }

    public override FluentBuilderBase SetLabelStyle(PropertyBag style)
    {
        return SetLabelStyleAt(-1, style);
    }

    public override FluentBuilderBase Normalize()
    {
        // Normalize and Reset differ only in the AttributeKey they pass to aagr on the lqq()
        // object.
        Attributes().lqq().aagr(AttributeKey.aejf);
        return this;
    }

    /// <summary>
    /// A single AttributeSet gives one bag. A NodeList gives one bag per AttributeSet element and
    /// skips its other elements. A missing entry or any other value type gives an empty list. For
    /// example, a NodeList holding two AttributeSets and one text value gives two bags.
    /// </summary>
    public override System.Collections.Generic.IList<PropertyBag> GetItems()
    {
        System.Collections.Generic.List<PropertyBag> items = new System.Collections.Generic.List<PropertyBag>();
        Value value = Attributes().ikn(false);
        if (value != null)
        {
            if (value.adqu())
            {
                items.Add(new PropertyBag((AttributeSet)value));
            }
            else if (value.adqt())
            {
                foreach (Value item in (NodeList)value)
                {
                    if (item.adqu())
                    {
                        items.Add(new PropertyBag((AttributeSet)item));
                    }
                }
            }
        }
        return items;
    }

    public override FluentBuilderBase SetSummary(string text)
    {
        Attributes().iku(new TextValue(text));
        return this;
    }

    public override string GetSummary()
    {
        return TextOf(Attributes().iku());
    }

    public override FluentBuilderBase SetNote(string text)
    {
        Attributes().iko(KeyFactory2.tps(text));
        return this;
    }

    public override string GetNote()
    {
        return Attributes().ikv().afpk();
    }

    public override FluentBuilderBase SetLabelLayout(PropertyHolder layout)
    {
        // The layout goes to both the attribute list and the annotation's wuw() object, so keep
        // both calls together.
        Attributes().ikn(layout);
        annotation.wuw().aeff(layout);
        return this;
    }

    public override PropertyHolder GetLabelLayout()
    {
        return Attributes().ikt();
    }

    public override FluentBuilderBase SetLabelFormat(Annotation2 format)
    {
        Attributes().iko(format.wvj());
        return this;
    }

    public override FluentBuilderBase Reset()
    {
        Attributes().lqq().aagr(AttributeKey.afgw);
        return this;
    }

    private AttributeList Attributes()
    {
        return annotation.wvj();
    }

    private string TextOf(TextValue value)
    {
        // Null in, null out, so a missing entry is reported as null instead of throwing.
        if (value == null)
        {
            return null;
        }
        return value.lrw();
    }
}
