/// <summary>
/// Advances the source GetIndex times, rereading both values every pass.
/// </summary>
internal sealed class BatchProcessor : CipherChannel {
    public override void Process() {
        for (int i = 0; i < GetIndex(); i++) {
            GetSource().Advance();
        }
    }
}
