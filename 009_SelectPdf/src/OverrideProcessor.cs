/// <summary>
/// Skips ahead in the owner's input by reading and discarding one byte for each count up to
/// GetIndex().
/// </summary>
internal sealed class OverrideProcessor
: CipherState
{
    #region public_methods

    public override void ProcessItems()
    {
        for (int i = 0; i < GetIndex(); i++)
        {
            GetOwner().ReadByte();
        }
    }
    #endregion public_methods
}
