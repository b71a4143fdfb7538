/*
 * Reads a build number and a revision from binary data. Load must be called first; the private
 * setters mean Load is the only way to set them. ToString formats only the build number, through
 * KeyTable.
 */
using System.Drawing.Drawing2D;

internal sealed class VersionNumber
{
    private uint mBuildNumber;
    private ushort mRevision;

    public uint GetBuildNumber()
    {
        return mBuildNumber;
    }

    private void SetBuildNumber(uint value)
    {
        mBuildNumber = value;
    }

    public ushort GetRevision()
    {
        return mRevision;
    }

    private void SetRevision(ushort value)
    {
        mRevision = value;
    }

    public void Load(BinaryPacketReader a)
    {
        // The order matters: four bytes of build number, then two bytes of revision, read from the
        // reader's current position.
        SetBuildNumber(a.ReadUInt32());
        SetRevision(a.ReadUInt16());
    }

    public override string ToString()
    {
        return KeyTable.EncodeToString(GetBuildNumber());
    }
}
