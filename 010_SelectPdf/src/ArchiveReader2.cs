/*
 * Opens a packed archive from bytes or a file, checks its header and keeps the entry count. Each
 * GetEntry call reads its entry afresh from the stored bytes or path through FileReader.
 */
using System;

internal sealed class ArchiveReader2
{
    protected internal ByteStreamReader decoder;
    private int entryCount;
    private string filePath;
    private byte[] data;
    private bool verifyChecksums = true;
    public ArchiveReader2(byte[] data)
    {
        decoder = new ByteStreamReader(new ContentEncoder().Open(data));
        this.data = data;
        ReadHeader();
    }
    public ArchiveReader2(string path)
    {
        // A missing file fails here, with the path in the message, before any decoding starts.
        if (!FileUtil.FileExists(path))
        {
            throw new LoadException(StringTable.Get(-1702962235)).WithArguments(new object[] { path });
        }
        decoder = new ByteStreamReader(new ContentEncoder().Open(path));
        filePath = path;
        try
        {
            ReadHeader();
        }
        finally
        {
            decoder.rav();
        }
    }
    public RenderNodeBase GetEntry(int index)
    {
        // Indexes above Count() - 1 are refused. With 3 entries, 2 is the last index accepted.
        if (index > entryCount - 1)
        {
            throw new LoadException(StringTable.Get(-1702962202));
        }
        if (filePath != null)
        {
            return FileReader.ReadEntry(filePath, index, verifyChecksums);
        }
        return FileReader.ReadEntry(data, index, verifyChecksums);
    }
    public int Count()
    {
        return entryCount;
    }
    public bool VerifyChecksums()
    {
        return verifyChecksums;
    }
    public void SetVerifyChecksums(bool value)
    {
        verifyChecksums = value;
    }
    private void ReadHeader()
    {
        // The first four characters must match the expected tag, the next four are skipped, and a
        // 32-bit entry count follows.
        if (!decoder.ReadText(4, StringTable.Get(-1703006556)).Equals(StringTable.Get(-1702964429)))
        {
            throw new LoadException(StringTable.Get(-1702962282));
        }
        decoder.ReadText(4);
        entryCount = decoder.ReadInt32();
    }
}
