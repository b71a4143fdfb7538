/*
 * Holds a revision number, a payload and a descriptor without changing them, and rejects
 * descriptors for which adbd() is false.
 */
using System;

internal sealed class RevisionRecord
{
    private readonly long revision;
    private readonly RecordPayload payload;
    private readonly AlgorithmCore descriptor;

    public RevisionRecord(long revision, RecordPayload payload, AlgorithmCore descriptor)
    {
        // Only the descriptor is checked; the payload and the revision number are stored as given.
        if (!descriptor.adbd())
            throw new ArgumentException(StringTable.qdu(-1703237373), StringTable.qdu(-1703237330));

        this.revision = revision;
        this.payload = payload;
        this.descriptor = descriptor;
    }

    public long GetRevision()
    {
        return revision;
    }

    public RecordPayload GetPayload()
    {
        return payload;
    }

    public AlgorithmCore GetDescriptor()
    {
        return descriptor;
    }
}
