using System;
using System.Drawing;

/// <summary>
/// Abstract base for highlighted elements bound to a NodeBase provider that is required at
/// construction and can be replaced later; both paths reject null, so the stored provider is never
/// null.
/// </summary>
internal abstract class ValueBoundControl : HighlightedElement
{
    private NodeBase valueProvider;

    public ValueBoundControl(RectangleF bounds, NodeBase provider) : base(bounds)
    {
        if (provider == null)
        {
            throw new ArgumentNullException("infoEntry");
        }

        this.valueProvider = provider;
    }

    public virtual NodeBase GetValueProvider() => this.valueProvider;

    public virtual void SetValueProvider(NodeBase value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("value");
        }

        this.valueProvider = value;
    }
}
