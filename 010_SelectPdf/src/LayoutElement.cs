public partial class LayoutElement : NodeBase3<Value>
{
    public virtual int GetPrimaryMeasure()
    {
        return ((AttributeSet)(object)lqq()).aahc(AttributeKey.aeve).Value;
    }

    public virtual bool IsSupported(ObjectFactory factory)
    {
        return true;
    }

    /// <summary>
    /// Integer division: a list whose wlb() is 7 gives 3. A missing list is not checked for here.
    /// </summary>
    public virtual int GetHalfLength()
    {
        return ((AttributeSet)(object)lqq()).aags(AttributeKey.aerb).wlb() / 2;
    }

    /// <summary>
    /// Same halving as GetHalfLength but under a different key, and it gives 0 when that list is
    /// absent.
    /// </summary>
    public virtual int GetHalfLengthOrZero()
    {
        NodeList list = ((AttributeSet)(object)lqq()).aags(AttributeKey.affv);
        if (list != null)
        {
            return list.wlb() / 2;
        }
        return 0;
    }

    public override void Refresh()
    {
        base.Refresh();
    }

    protected internal override bool IsEnabled()
    {
        return true;
    }

    /// <summary>
    /// Picks the subclass from attributes.icx(): 0, 2, 3 and 4 map to element types, and any other
    /// value, 1 included, gives null. The callers must handle that null.
    /// </summary>
    public static LayoutElement Create(AttributeSet attributes)
    {
        switch (attributes.icx())
        {
            case 0:
                return new BasicElement((AttributeNode)(object)attributes);
            case 2:
                return new GroupElement(attributes);
            case 3:
                return new TableElement(attributes);
            case 4:
                return new MarkerElement((AttributeNode)(object)attributes);
            default:
                return null;
        }
    }
}
