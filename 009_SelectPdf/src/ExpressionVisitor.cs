/// <summary>
/// Duplicates the top stack value by pushing the same object reference twice.
/// </summary>
internal sealed class ExpressionVisitor : CommandHandler {
    public override void Execute(ObjectStreamParser parser) {
        object value = parser.GetResult().Pop();
        parser.GetResult().Push(value);
        parser.GetResult().Push(value);
    }
}
