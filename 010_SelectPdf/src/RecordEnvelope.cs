/*
 * Pairs a HandshakeRecord with a RevisionRecord. The first constructor builds both from an
 * algorithm, keys and a time; the RevisionRecord takes the new record's zwk and zwv plus the
 * private key. The second constructor wraps existing objects, and GetSequence returns the record's
 * zwk.
 */
using System;

internal sealed class RecordEnvelope
{
    private readonly HandshakeRecord payload;
    private readonly RevisionRecord writer;

    public RecordEnvelope(KeyAlgorithm algorithm, AlgorithmCore publicKey, AlgorithmCore privateKey, DateTime time)
    {
        this.payload = new HandshakeRecord(algorithm, publicKey, time);
        this.writer = new RevisionRecord(payload.zwk(), payload.zwv(), privateKey);
    }

    public RecordEnvelope(HandshakeRecord payload, RevisionRecord writer)
    {
        this.payload = payload;
        this.writer = writer;
    }

    public long GetSequence()
    {
        return this.payload.zwk();
    }

    public HandshakeRecord GetPayload()
    {
        return this.payload;
    }

    public RevisionRecord GetWriter()
    {
        return this.writer;
    }
}
