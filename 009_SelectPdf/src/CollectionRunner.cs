/// <summary>
/// Process calls __na8e2ea5a25f0d38f6bcc5f51 on GetSource() GetIndex() times, re-reading GetIndex()
/// on every pass.
/// </summary>
internal sealed class CollectionRunner : CipherChannel {

    public override void Process() {
        for (int i = 0; i < this.GetIndex(); i++) {
            this.GetSource().__na8e2ea5a25f0d38f6bcc5f51();
        }
    }

}
