/// <summary>
/// Takes the arrz offset, calls arrx with Direction.End, and feeds that result back into arrx.
/// </summary>
internal sealed class ElementEndAppender : CommandHandler {
    public override void Execute(ObjectStreamParser a)
    {
        int offset = a.GetResult().arrz();
        a.GetResult().arrx(a.GetResult().arrx(Direction.End, offset));
    }
}
