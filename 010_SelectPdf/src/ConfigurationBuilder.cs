/*
 * A fluent builder that returns itself from every setter. It stores text values, a layout holder,
 * an ordered list of style bags and a list of annotations. Styles and annotations only ever grow,
 * except through Normalize, which empties the styles, and Reset, which empties the annotations.
 */
using System.Collections.Generic;

internal sealed class ConfigurationBuilder : FluentBuilderBase
{
    /// <summary>
    /// Each getter and setter pair shares one field: Caption uses subtitle, Tooltip uses footer,
    /// Hint uses tooltip, Footer uses hint, Summary uses prefix and Note uses suffix.
    /// </summary>
    protected internal string caption;
    protected internal string subtitle;
    protected internal string footer;
    protected internal string tooltip;
    protected internal string hint;
    protected internal string prefix;
    protected internal string suffix;
    protected internal PropertyHolder layout;
    protected internal IList<PropertyBag> entries = new List<PropertyBag>();
    protected internal IList<Annotation2> annotations = new List<Annotation2>();

    public ConfigurationBuilder(string label)
    {
        caption = label;
    }

    public override string GetLabel()
    {
        return caption;
    }

    public override FluentBuilderBase SetLabel(string label)
    {
        caption = label;
        return this;
    }

    public override string GetCaption()
    {
        return subtitle;
    }

    public override FluentBuilderBase SetCaption(string value)
    {
        subtitle = value;
        return this;
    }

    public override string GetTooltip()
    {
        return footer;
    }

    public override FluentBuilderBase SetTooltip(string value)
    {
        footer = value;
        return this;
    }

    public override string GetHint()
    {
        return tooltip;
    }

    public override FluentBuilderBase SetHint(string value)
    {
        tooltip = value;
        return this;
    }

    public override string GetFooter()
    {
        return hint;
    }

    public override FluentBuilderBase SetFooter(string value)
    {
        hint = value;
        return this;
    }

    public override FluentBuilderBase SetLabelStyle(PropertyBag style)
    {
        return SetLabelStyleAt(-1, style);
    }

    /// <summary>
    /// Null styles are ignored. An index of 0 or more is passed to Extensions.InsertItem; a
    /// negative index appends, which is how SetLabelStyle's -1 adds to the end.
    /// </summary>
    public override FluentBuilderBase SetLabelStyleAt(int index, PropertyBag style)
    {
        if (style != null)
        {
            if (index >= 0)
            {
                Extensions.InsertItem<PropertyBag>(entries, index, style);
            }
            else
            {
                entries.Add(style);
            }
        }
        return this;
    }

    /// <summary>
    /// Clears only the style entries; the text fields, the layout and the annotations are left as
    /// they are.
    /// </summary>
    public override FluentBuilderBase Normalize()
    {
        entries.Clear();
        return this;
    }

    public override IList<PropertyBag> GetEntries()
    {
        return entries;
    }

    public override string GetSummary()
    {
        return prefix;
    }

    public override FluentBuilderBase SetSummary(string value)
    {
        prefix = value;
        return this;
    }

    public override string GetNote()
    {
        return suffix;
    }

    public override FluentBuilderBase SetNote(string value)
    {
        suffix = value;
        return this;
    }

    public override PropertyHolder GetLabelLayout()
    {
        return layout;
    }

    public override FluentBuilderBase SetLabelLayout(PropertyHolder value)
    {
        layout = value;
        return this;
    }

    public override FluentBuilderBase SetLabelFormat(Annotation2 format)
    {
        // Stores a new Annotation2 built from the argument, not the argument itself.
        annotations.Add(new Annotation2(format));
        return this;
    }

    /// <summary>
    /// Clears only the annotations; the styles stay.
    /// </summary>
    public override FluentBuilderBase Reset()
    {
        annotations.Clear();
        return this;
    }
}
