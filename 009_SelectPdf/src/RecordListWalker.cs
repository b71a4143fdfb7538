/// <summary>
/// Reads and discards GetIndex() bytes from the owner, evaluating GetIndex() again on each pass.
/// </summary>
internal sealed class RecordListWalker : CipherState
{
    public override void ProcessItems()
    {
        for (int i = 0; i < GetIndex(); i++)
        {
            GetOwner().ReadByte();
        }
    }
}
