/*
 * Wraps an annotation dictionary and exposes its entries through setters that return this object
 * for chaining. ClearManagedKeys strips every key in managedKeys. It then checks whether aagr()
 * reports 1. If so, it removes the dictionary from the aexv list of its afds owner and drops that
 * list once it is empty. SetEntry writes the same afds entry that this unlinking reads.
 */
using System.Collections.Generic;

/// <summary>
/// Style and appearance entries of an annotation.
/// </summary>
public sealed class AnnotationStyle : ElementScope
{
    /// <summary>
    /// These are the keys removed by ClearManagedKeys. afds is not among them, so the owner link
    /// survives the loop and can still be read afterwards.
    /// </summary>
    private HashSet<AttributeKey> managedKeys = new HashSet<AttributeKey>
    {
        AttributeKey.afkg,
        AttributeKey.afmm,
        AttributeKey.afge,
        AttributeKey.aeox,
        AttributeKey.afdd,
        AttributeKey.afbf,
        AttributeKey.aezm,
        AttributeKey.aesz,
        AttributeKey.aekt,
        AttributeKey.aeld,
        AttributeKey.aemn,
        AttributeKey.aemx,
        AttributeKey.afjx,
        AttributeKey.afbx,
        AttributeKey.aevq,
        AttributeKey.afak,
        AttributeKey.aejf,
        AttributeKey.aejh,
        AttributeKey.aemt
    };

    public AnnotationStyle(ElementContext context) : base(context)
    {
    }

    protected internal AnnotationStyle(AttributeSet dictionary) : base(dictionary)
    {
    }

    public override AttributeKey GetFieldType()
    {
        return AttributeKey.afol;
    }

    public AnnotationStyle SetEntry(Value value)
    {
        return (AnnotationStyle)fuj(AttributeKey.afds, value);
    }

    public AnnotationStyle SetNameEntry(AttributeKey name)
    {
        return (AnnotationStyle)fuj(AttributeKey.aevq, name);
    }

    public AttributeKey GetNameEntry()
    {
        return lqq().aagx(AttributeKey.aevq);
    }

    public void ClearManagedKeys()
    {
        AttributeSet dictionary = lqq();
        foreach (AttributeKey key in managedKeys)
        {
            dictionary.aagr(key);
        }
        AttributeSet owner = dictionary.aagu(AttributeKey.afds);
        // The unlinking happens only when aagr() reports 1 after the removals. A dictionary that
        // still gives another result stays in the owner's aexv list.
        if (owner != null && dictionary.aagr() == 1)
        {
            NodeList kids = owner.aags(AttributeKey.aexv);
            kids.wld(dictionary);
            if (kids.wlb() == 0)
            {
                owner.aagr(AttributeKey.aexv);
            }
        }
    }

    public AnnotationStyle SetBorderWidth(int style)
    {
        // Style 1 stores 6, style 3 stores 36, and any other value except 2 stores 4. Style 2
        // leaves any existing aesz untouched.
        switch (style)
        {
            case 1:
                lqq().aagt(AttributeKey.aesz, new NumberValue(6));
                break;
            case 2:
                break;
            case 3:
                lqq().aagt(AttributeKey.aesz, new NumberValue(36));
                break;
            default:
                lqq().aagt(AttributeKey.aesz, new NumberValue(4));
                break;
        }
        return this;
    }

    public AttributeSet GetFlagsDictionary()
    {
        return lqq().aagu(AttributeKey.aejf);
    }

    public AnnotationStyle SetFlagsFrom(NodeHolder holder)
    {
        return (AnnotationStyle)fuj(AttributeKey.aejf, holder.lqq());
    }

    public AttributeSet GetMkDictionary()
    {
        return lqq().aagu(AttributeKey.aejh);
    }

    public AnnotationStyle SetEntryWith(AttributeKey key, NodeHolder holder)
    {
        // Unlike the other setters, this one goes through NodeHolder.jmx rather than fuj and
        // returns this directly.
        NodeHolder.jmx((NodeBase3<AttributeSet>)this, key, holder);
        return this;
    }

    public AttributeSet GetActionDictionary()
    {
        return lqq().aagu(AttributeKey.afak);
    }

    public AnnotationStyle SetActionDictionary(AttributeSet dictionary)
    {
        return (AnnotationStyle)fuj(AttributeKey.afak, dictionary);
    }

    public AttributeSet GetAppearanceDictionary()
    {
        return lqq().aagu(AttributeKey.aemt);
    }

    public AnnotationStyle SetAppearanceDictionary(AttributeSet dictionary)
    {
        return (AnnotationStyle)fuj(AttributeKey.aemt, dictionary);
    }

    public AnnotationStyle AddAppearanceKey(AttributeKey key)
    {
        // Merges the key into the current aemt dictionary with ValueMerger.yqr and stores the
        // result back through SetAppearanceDictionary.
        return SetAppearanceDictionary(ValueMerger.yqr(GetAppearanceDictionary(), key));
    }

    public AnnotationStyle AddAppearanceValues(NodeList values)
    {
        return SetAppearanceDictionary(ValueMerger.yqr(GetAppearanceDictionary(), values));
    }
}
