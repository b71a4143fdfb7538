/// <summary>
/// Wraps one int fixed at construction; GetValue is virtual, so subclasses can report something
/// else.
/// </summary>
internal class IntegerHolder {
    private int value = 0;

    public IntegerHolder( int value )
    {
        this.value = value;
    }

    public virtual int GetValue()
    {
        return value;
    }
}
