/// <summary>
/// Registers nothing: Apply ignores the parser it is given.
/// </summary>
internal sealed class EmptyVisitor : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
    }
}
