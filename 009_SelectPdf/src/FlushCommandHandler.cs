/// <summary>
/// Pops one entry from the parser's result, then flushes the parser's reader.
/// </summary>
internal sealed class FlushCommandHandler : CommandHandler {
    public override void Execute(ObjectStreamParser parser) {
        parser.GetResult().Pop();
        parser.GetReader().Flush();
    }
}
