// Holds a list of entries read from binary data.
internal sealed class EntryList
{
    private StateReleaser[] entries;

    public void Read(BinaryDataReader2 a)
    {
        // The count is a single byte, so there are at most 255 entries, and each entry reads its
        // own data in sequence.
        byte b = a.ReadByte2();
        entries = new StateReleaser[b];
        for (int i = 0; i < b; i++)
        {
            StateReleaser entry = new StateReleaser();
            entry.ReleaseState(a);
            entries[i] = entry;
        }
    }
}
