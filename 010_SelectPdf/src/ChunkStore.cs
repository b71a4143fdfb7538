/*
 * Collects byte arrays in arrival order. Each AppendChunkPair adds both arrays, and GetChunks
 * returns the live list, not a copy.
 */
using System.Collections.Generic;

internal sealed class ChunkStore
    : CommandSink
{
    private IList<byte[]> chunks = new List<byte[]>();
    public ChunkStore()
    {
    }
    public IList<byte[]> GetChunks()
    {
        return chunks;
    }
    internal override void AppendChunkPair(byte[] first, byte[] second)
    {
        chunks.Add(first);
        chunks.Add(second);
    }
}
