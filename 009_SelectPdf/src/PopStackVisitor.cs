/// <summary>
/// Handler that pops the parser's dictionary stack when applied, discarding its top entry.
/// </summary>
internal sealed class PopStackVisitor : HandlerRegistry {
    public override void Apply(ObjectParser parser) {
        parser.GetDictStack().Pop();
    }
}
