/// <summary>
/// Base class for fluent option builders; every setter returns the builder itself.
/// </summary>
public abstract class FluentBuilderBase
{
    #region Methods

    /// <summary>
    /// In this base, every getter returns null and every setter ignores its argument and returns
    /// this. A subclass therefore overrides only the options it supports, and call chains still
    /// work on the rest.
    /// </summary>
    public virtual string GetLabel()
    {
        return null;
    }

    public virtual FluentBuilderBase SetLabel(string value)
    {
        return this;
    }

    public virtual string GetCaption()
    {
        return null;
    }

    public virtual FluentBuilderBase SetCaption(string value)
    {
        return this;
    }

    public virtual string GetTooltip()
    {
        return null;
    }

    public virtual FluentBuilderBase SetTooltip(string value)
    {
        return this;
    }

    public virtual string GetHint()
    {
        return null;
    }

    public virtual FluentBuilderBase SetHint(string value)
    {
        return this;
    }

    public virtual string GetFooter()
    {
        return null;
    }

    public virtual FluentBuilderBase SetFooter(string value)
    {
        return this;
    }

    public virtual string GetSummary()
    {
        return null;
    }

    public virtual FluentBuilderBase SetSummary(string value)
    {
        return this;
    }

    public virtual string GetNote()
    {
        return null;
    }

    public virtual FluentBuilderBase SetNote(string value)
    {
        return this;
    }

    public virtual PropertyHolder GetLabelLayout()
    {
        return null;
    }

    /// <summary>
    /// Like the string setters, the layout, format and style setters do nothing here until a
    /// subclass overrides them.
    /// </summary>
    public virtual FluentBuilderBase SetLabelLayout(PropertyHolder layout)
    {
        return this;
    }

    public virtual FluentBuilderBase SetLabelFormat(Annotation2 format)
    {
        return this;
    }

    /// <summary>
    /// Returns this without clearing anything; a subclass that keeps state overrides it.
    /// </summary>
    public virtual FluentBuilderBase Reset()
    {
        return this;
    }

    public virtual FluentBuilderBase SetLabelStyle(PropertyBag style)
    {
        return this;
    }

    /// <summary>
    /// The index is not checked in the base implementation.
    /// </summary>
    public virtual FluentBuilderBase SetLabelStyleAt(int index, PropertyBag style)
    {
        return this;
    }

    /// <summary>
    /// Also a no-op in the base that returns this.
    /// </summary>
    public virtual FluentBuilderBase Normalize()
    {
        return this;
    }

    #endregion
}
