/*
 * Describes a form field held in an attribute dictionary, with a caption, visibility, lock and
 * export flags, and child fields. Factory methods build a field, and CreateOnPage also hands it to
 * tkm on the list from hwb().ibb(true). The Add and Set methods for appearance each build a small
 * entry dictionary and store it in the afne dictionary, which GetOrCreateAppearance creates on
 * first use. Every method that changes a dictionary ends with adqm() on that dictionary.
 */
using System;
using System.Collections.Generic;

/// <summary>
/// A form field with its caption, state flags and child fields.
/// </summary>
public sealed class FormField : NodeBase3<AttributeSet>, IItemSource
{
    protected internal string caption;
    protected internal bool isLocked;
    protected internal FormField parent;
    protected internal IList<FormField> children;
    /// <summary>
    /// The visibility, lock and export flags live only in these fields. Their setters never write
    /// them into the dictionary.
    /// </summary>
    protected internal bool isVisible = true;
    protected internal bool isExportable = true;

    public FormField(AttributeSet dictionary) : base(dictionary)
    {
        ujp();
        NodeBase3<AttributeSet>.ujt(dictionary);
    }

    /// <summary>
    /// Starts from an empty dictionary and sets afmm to afby. Only Create reaches this constructor,
    /// and it fills in the caption afterwards.
    /// </summary>
    private FormField(Context context) : base(new AttributeSet())
    {
        ujl(context);
        lqq().aagt(AttributeKey.afmm, AttributeKey.afby);
    }

    public static FormField CreateOnPage(string caption, Context context)
    {
        // Going through Create means a null caption throws before anything is registered.
        FormField field = Create(caption, context);
        context.hwb().ibb(true).tkm(field);
        return field;
    }

    public static void AttachChildren(Context context, IList<FormField> fields)
    {
        context.hwb().ibb(true).tkm(fields);
    }

    public void AddChild(FormField child)
    {
        // A field can have only one parent. Adding a child that is already attached, including the
        // same child twice, throws before any state changes.
        if (child.parent != null)
        {
            throw new ArgumentException(StringTable.qdu(-1702931217));
        }
        child.parent = this;
        if (children == null)
        {
            children = new List<FormField>();
        }
        children.Add(child);
    }

    public FormField GetParent()
    {
        return parent;
    }

    public void SetValue(string value)
    {
        lqq().aagt(AttributeKey.afav, new TextValue(value, StringTable.qdu(-1703360842)));
        lqq().adqm();
    }

    public bool GetVisible()
    {
        return isVisible;
    }

    public void SetVisible(bool visible)
    {
        // ujm runs only on a real change, so passing the current value just stores it again.
        if (isVisible != visible)
        {
            GetAnnotationList().ujm();
        }
        isVisible = visible;
    }

    public bool GetLocked()
    {
        return isLocked;
    }

    public void SetLocked(bool locked)
    {
        if (GetLocked() != locked)
        {
            GetAnnotationList().ujm();
        }
        isLocked = locked;
    }

    public bool GetExportable()
    {
        return isExportable;
    }

    public void SetExportable(bool exportable)
    {
        if (isExportable != exportable)
        {
            GetAnnotationList().ujm();
        }
        isExportable = exportable;
    }

    public void SetOptions(IList<AttributeKey> options)
    {
        // Null and empty both remove aexh. One option is stored as a bare key and two or more as a
        // NodeList, so readers must accept both shapes.
        if (options == null || options.Count == 0)
        {
            lqq().aagr(AttributeKey.aexh);
        }
        else if (options.Count == 1)
        {
            lqq().aagt(AttributeKey.aexh, options[0]);
        }
        else
        {
            NodeList list = new NodeList();
            foreach (AttributeKey option in options)
            {
                list.piq(option);
            }
            lqq().aagt(AttributeKey.aexh, list);
        }
        lqq().adqm();
    }

    public void AddNamedValue(string text, string name)
    {
        // Each call builds a fresh entry and stores it under aepf. adqm is called on the
        // appearance dictionary, not on the field's own.
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        entry.aagt(AttributeKey.aepe, new TextValue(text, StringTable.qdu(-1703360842)));
        entry.aagt(AttributeKey.afkg, new AttributeKey(name));
        appearance.aagt(AttributeKey.aepf, entry);
        appearance.adqm();
    }

    public void AddNamedFlag(string text, bool flag)
    {
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        entry.aagt(AttributeKey.aexz, new TextValue(text, StringTable.qdu(-1703360842)));
        // When flag is false, afeu is left out entirely rather than stored as afcf, unlike
        // SetToggleState.
        if (flag)
        {
            entry.aagt(AttributeKey.afeu, AttributeKey.afcg);
        }
        appearance.aagt(AttributeKey.aeya, entry);
        appearance.adqm();
    }

    public void SetToggleState(bool state)
    {
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        entry.aagt(AttributeKey.aest, state ? AttributeKey.afcg : AttributeKey.afcf);
        appearance.aagt(AttributeKey.aess, entry);
        appearance.adqm();
    }

    public void SetDimensions(float width, float height)
    {
        // Returns early only when neither side would be written. Width is kept only above zero,
        // height from zero up. For example, (10, -1) stores only afah, (0, 0) stores only aezw
        // with 0, and (-1, -1) stores nothing.
        if (width <= 0f && height < 0f)
        {
            return;
        }
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        if (width > 0f)
        {
            entry.aagt(AttributeKey.afah, new NumberValue((double)width));
        }
        if (height >= 0f)
        {
            entry.aagt(AttributeKey.aezw, new NumberValue((double)height));
        }
        appearance.aagt(AttributeKey.afpg, entry);
        appearance.adqm();
    }

    public void AddChoice(string name, bool selected)
    {
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        entry.aagt(AttributeKey.afkg, new AttributeKey(name));
        entry.aagt(AttributeKey.afff, selected ? AttributeKey.afcg : AttributeKey.afcf);
        appearance.aagt(AttributeKey.afez, entry);
        appearance.adqm();
    }

    public void SetRadioState(bool state)
    {
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        entry.aagt(AttributeKey.afny, state ? AttributeKey.afcg : AttributeKey.afcf);
        appearance.aagt(AttributeKey.afnu, entry);
        appearance.adqm();
    }

    public void SetFieldType(string type, string[] values)
    {
        // Both checks run before the appearance dictionary is fetched or created, so invalid input
        // leaves the field untouched.
        if (type == null || !StringTable.qdu(-1702931316).Equals(type) && !StringTable.qdu(-1702931302).Equals(type) && !StringTable.qdu(-1702931312).Equals(type))
        {
            throw new ArgumentException(StringTable.qdu(-1702931282));
        }
        if (values == null || values.Length == 0)
        {
            throw new ArgumentException(StringTable.qdu(-1702931382));
        }
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        entry.aagt(AttributeKey.afmm, new AttributeKey(type));
        // A single value is stored as a bare TextValue and several as a NodeList of them, matching
        // the shape SetOptions uses.
        if (values.Length == 1)
        {
            entry.aagt(AttributeKey.afav, new TextValue(values[0], StringTable.qdu(-1703360842)));
        }
        else
        {
            NodeList list = new NodeList();
            foreach (string value in values)
            {
                list.piq(new TextValue(value, StringTable.qdu(-1703360842)));
            }
            entry.aagt(AttributeKey.afav, list);
        }
        appearance.aagt(AttributeKey.afnl, entry);
        appearance.adqm();
    }

    public void SetDescription(string description)
    {
        AttributeSet appearance = GetOrCreateAppearance();
        AttributeSet entry = new AttributeSet();
        entry.aagt(AttributeKey.afkg, new AttributeKey(description));
        appearance.aagt(AttributeKey.afdh, entry);
        appearance.adqm();
    }

    public OrderedEntry GetDocument()
    {
        return lqq().adqh();
    }

    public string GetCaption()
    {
        return caption;
    }

    public IList<FormField> GetChildren()
    {
        // Returns null, not an empty list, when no child was ever added. Otherwise it returns a
        // copy, so changing the result leaves the field's own list alone.
        if (children == null)
        {
            return null;
        }
        return new List<FormField>(children);
    }

    protected internal override bool CanHaveChildren()
    {
        return true;
    }

    protected internal Context GetContext()
    {
        return lqq().adqh().GetOwner();
    }

    protected internal static FormField Create(string caption, Context context)
    {
        // An empty caption is accepted; only null is refused.
        if (caption == null)
        {
            throw new ArgumentException(StringTable.qdu(-1702931371));
        }
        FormField field = new FormField(context);
        field.caption = caption;
        return field;
    }

    protected internal AttributeSet GetOrCreateAppearance()
    {
        // The afne dictionary is attached on first use, so later calls return the same instance
        // and all appearance setters write into it.
        AttributeSet appearance = lqq().aagu(AttributeKey.afne);
        if (appearance == null)
        {
            appearance = new AttributeSet();
            lqq().aagt(AttributeKey.afne, appearance);
        }
        return appearance;
    }

    private AnnotationList GetAnnotationList()
    {
        // Uses the same list as CreateOnPage and AttachChildren.
        return GetContext().hwb().ibb(true);
    }
}
