/// <summary>
/// Pops the last integer from the parser's result and appends a MatrixArray built from it in its
/// place.
/// </summary>
internal sealed class DocumentNodeProcessor : CommandHandler
{
    public override void Execute(ObjectStreamParser parser)
    {
        MatrixArray array = new MatrixArray(parser.GetResult().PopLastInt());
        parser.GetResult().Append(array);
    }
}
