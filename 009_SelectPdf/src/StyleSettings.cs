/*
 * Holds display strings (caption, hint, title, subtitle and label), an amount, a parent link, a
 * fill mode and a visibility flag, each behind a plain getter and setter with no checks. Both
 * constructors make sure AnnotationObject's shared cache exists.
 */
using System.Drawing.Imaging;

internal sealed class StyleSettings : ValueHolder3
{
    /// <summary>
    /// Chains to the parameterless constructor first, so the cache check runs and the None default
    /// is then replaced by the given mode.
    /// </summary>
    public StyleSettings(AnnotationKind position) : this()
    {
        this.fillMode = position;
    }

    public StyleSettings()
    {
        this.fillMode = AnnotationKind.None;

        // A StructureTreeBuilder is created only when GetSharedCache returns null, so later
        // instances reuse the one already set.
        if (AnnotationObject.GetSharedCache() == null)
        {
            AnnotationObject.sharedCache = new StructureTreeBuilder();
        }
    }

    public string GetCaption()
    {
        return this.caption;
    }

    public void SetCaption(string value)
    {
        this.caption = value;
    }

    public string GetHint()
    {
        return this.hint;
    }

    public void SetHint(string value)
    {
        this.hint = value;
    }

    public string GetTitle()
    {
        return this.title;
    }

    public void SetTitle(string value)
    {
        this.title = value;
    }
    string title;

    string subtitle;

    string label;

    string caption;

    string hint;

    internal string GetLabel()
    {
        return this.label;
    }

    internal void SetLabel(string value)
    {
        this.label = value;
    }
    int amount;

    /// <summary>
    /// Overrides the base property with a plain backing field that starts at zero.
    /// </summary>
    public override int Amount
    {
        get
        {
            return this.amount;
        }
        set
        {
            this.amount = value;
        }
    }

    public StyleSettings GetParent()
    {
        return this.parent;
    }

    public void SetParent(StyleSettings value)
    {
        this.parent = value;
    }
    /// <summary>
    /// The parent is stored as given; nothing here follows or checks the chain.
    /// </summary>
    StyleSettings parent;

    AnnotationKind fillMode;

    public AnnotationKind GetFillMode()
    {
        return this.fillMode;
    }

    public void SetFillMode(AnnotationKind value)
    {
        this.fillMode = value;
    }

    public string GetSubtitle()
    {
        return this.subtitle;
    }

    public void SetSubtitle(string value)
    {
        this.subtitle = value;
    }
    /// <summary>
    /// Starts false, so a new instance reports not visible until SetVisible(true) is called.
    /// </summary>
    bool visible;

    internal bool IsVisible()
    {
        return this.visible;
    }

    internal void SetVisible(bool value)
    {
        this.visible = value;
    }
}
