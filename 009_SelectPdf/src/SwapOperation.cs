/// <summary>
/// Takes two values from the parser's sink with rjl and gives them back with rjk in the order
/// taken.
/// </summary>
internal sealed class SwapOperation : HandlerRegistry
{
    public override void Apply(ObjectParser e)
    {
        object oldValue = e.GetSink().rjl();
        object newValue = e.GetSink().rjl();
        e.GetSink().rjk(oldValue);
        e.GetSink().rjk(newValue);
    }
}
