/// <summary>
/// Content-stream command handler. IsBlockMarker matches either of two fixed strings. Execute skips
/// one byte and takes a start value from the result's arrz. It registers a CollectionRunner with
/// the reader and runs it. It then passes blockStart minus the runner's index to arrx, appends the
/// pending array and clears the reader buffer.
/// </summary>
internal sealed class BlockOperator : CommandHandler
{
    public static bool IsBlockMarker(string mode)
    {
        if (mode == StringResolver.Decode(-75575528)) return true;

        return (mode == StringResolver.Decode(-75588781));
    }

    public override void Execute(ObjectStreamParser parser)
    {
        parser.GetReader().ReadByte();
        int blockStart = parser.GetResult().arrz();
        CollectionRunner runner = new CollectionRunner(parser.GetReader());
        parser.GetReader().WriteValue(runner);
        runner.Process();

        parser.GetResult().arrx(blockStart - runner.GetIndex());
        parser.AppendItems(parser.GetPendingArray());
        parser.GetReader().ClearBuffer();
    }
}
