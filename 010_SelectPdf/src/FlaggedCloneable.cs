/// <summary>
/// Adds an on/off flag, true by default, to a CodedValue and copies it onto the object returned by
/// the base Clone, which must be a FlaggedCloneable for the cast to succeed.
/// </summary>
internal sealed class FlaggedCloneable : CodedValue
{
    protected internal bool enabled = true;
    public FlaggedCloneable(int code, ElementContext context) : base(code, context)
    {
    }

    public bool GetEnabled()
    {
        return this.enabled;
    }

    public void SetEnabled(bool value)
    {
        this.enabled = value;
    }

    public override CodedValue Clone()
    {
        FlaggedCloneable copy = (FlaggedCloneable)base.Clone();
        copy.SetEnabled(this.enabled);
        return copy;
    }
}
