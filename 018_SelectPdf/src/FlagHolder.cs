/// <summary>
/// Holds a single boolean flag, false until set through the setter.
/// </summary>
internal sealed class FlagHolder
{
    private bool flag;
    public bool Flag()
    {
        return this.flag;
    }

    public void Flag(bool value)
    {
        this.flag = value;
    }
}
