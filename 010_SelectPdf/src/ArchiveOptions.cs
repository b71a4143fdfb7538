public sealed partial class ArchiveOptions : InternalFormField
{
    /// <summary>
    /// Each flag is the xzg value for one position, 21 and 23 to 26, and is read with xzk and set
    /// with fnm.
    /// </summary>
    public static readonly int
       Enabled = xzg(21), 
       Visible = xzg(23), 
       Writable = xzg(24), 
       Required = xzg(25), 
       Compressed = xzg(26);
    
    public override AttributeKey GetCategory()
    {
        return AttributeKey.afml;
    }
    
    public ArchiveOptions WithAutoSize(bool value)
    {
        // Every With method stores through fnm and casts its result back to ArchiveOptions so
        // calls can be chained.
        return (ArchiveOptions) fnm(InternalFormField.xyo, value);
    }
    
    public ArchiveOptions WithWrap(bool value)
    {
        return (ArchiveOptions) fnm(InternalFormField.xyp, value);
    }
    
    public bool IsEnabled()
    {
        return xzk(Enabled);
    }
    
    public ArchiveOptions WithEnabled(bool value)
    {
        return (ArchiveOptions) fnm(Enabled, value);
    }
    
    public bool IsHidden()
    {
        // Visible and Writable hold the opposite of hidden and read-only, so both the getter and
        // the setter invert. For example, WithHidden(true) clears Visible.
        return !xzk(Visible);
    }
    
    public ArchiveOptions WithHidden(bool value)
    {
        return (ArchiveOptions) fnm(Visible, !value);
    }
    
    public bool IsReadOnly()
    {
        return !xzk(Writable);
    }
    
    public ArchiveOptions WithReadOnly(bool value)
    {
        return (ArchiveOptions) fnm(Writable, !value);
    }
    
    public bool IsRequired()
    {
        return xzk(Required);
    }
    
    public ArchiveOptions WithRequired(bool value)
    {
        return (ArchiveOptions) fnm(Required, value);
    }
    
    public bool IsCompressed()
    {
        return xzk(Compressed);
    }
    
    public ArchiveOptions WithCompressed(bool value)
    {
        return (ArchiveOptions) fnm(Compressed, value);
    }
    
    public int GetPriority()
    {
        // Looks for the priority on this field first, then builds a wrapper on the parent from
        // xzk() and asks it, climbing level by level. It returns 0 when no level has one.
        NumberValue priority = lqq().aagw(AttributeKey.aezx);
        if (priority != null)
        {
            return priority.idc();
        }
        AttributeSet parent = xzk();
        if (parent != null) { return new ArchiveOptions(parent).GetPriority(); }
        return 0;
    }
    
    public ArchiveOptions WithPriority(int value)
    {
        fnm(AttributeKey.aezx, new NumberValue(value));
        // The priority is stored first, and yag then runs only when the Required flag is set.
        if (xzk(Required))
        {
            yag();
        }
        return this;
    }
}
