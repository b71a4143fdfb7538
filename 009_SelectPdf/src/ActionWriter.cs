/// <summary>
/// Calls arry on the parser's result and tuf on its reader, then hands a new BatchProcessor over
/// that reader to tub and runs it.
/// </summary>
internal sealed class ActionWriter : CommandHandler
{
    public override void Execute(ObjectStreamParser parser)
    {
        parser.GetResult().arry();
        parser.GetReader().tuf();
        BatchProcessor processor = new BatchProcessor(parser.GetReader());
        parser.GetReader().tub(processor);
        processor.Process();
    }
}
