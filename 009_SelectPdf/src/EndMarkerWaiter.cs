/// <summary>
/// Keeps fetching parser results and stops only when arry() returns a VisitorAdapter.
/// </summary>
internal sealed class EndMarkerWaiter : CommandHandler
{
    public override void Execute(ObjectStreamParser parser)
    {
        while (true)
        {
            if (parser.GetResult().arry() is VisitorAdapter)
            {
                break;
            }
        }
    }
}
