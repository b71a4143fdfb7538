/// <summary>
/// Abstract base that declares queries for label, visibility, enabled state, order and level. The
/// three Apply hooks do nothing by default, so subclasses override only the ones they need.
/// </summary>
internal abstract class LabelledElement
{
    public abstract string GetLabel();

    public abstract bool IsVisible();

    public abstract bool IsEnabled();

    public abstract short GetOrder();

    public abstract short GetLevel();

    public virtual void ApplyLabel(TextElement4 element)
    {
    }

    public virtual void ApplyLabelScaled(TextElement4 element, double scale)
    {
    }

    public virtual void ApplyVisibility(TextElement4 element)
    {
    }
}
