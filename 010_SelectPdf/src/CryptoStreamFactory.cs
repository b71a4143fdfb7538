/*
 * Hands out streams that compress on write or decompress on read. They are built on two ZStream2
 * states set up once in the constructor and shared by every stream this factory returns.
 */
using System.IO;

internal sealed class CryptoStreamFactory : IStreamFilter
{
    protected readonly ZStream2 EncodingTable;

    protected readonly ZStream2 DecodingTable;

    public CryptoStreamFactory(int engineCount)
    {
        EncodingTable = new ZStream2();
        EncodingTable.InflateDefault();

        DecodingTable = new ZStream2();
        DecodingTable.InitDeflateWindow(engineCount);
    }

    /// <summary>
    /// Uses the state set up by InitDeflateWindow(engineCount) with compress true; the decrypt
    /// stream uses the InflateDefault state with compress false.
    /// </summary>
    public Stream CreateEncryptStream(Stream stream)
    {
        return new TransformStream(stream, DecodingTable, true);
    }

    public Stream CreateDecryptStream(Stream stream)
    {
        return new TransformStream(stream, EncodingTable, false);
    }

    protected sealed class TransformStream : CompressionStream
    {
        public TransformStream(Stream streamContext, ZStream2 cryptState,
                   bool encrypt) : base(streamContext, cryptState)
        {
            compress = encrypt;
            SetFlushMode(2);
        }

        /// <summary>
        /// Does nothing, so calling Flush does not push buffered data to the inner stream.
        /// </summary>
        public override void Flush()
        {
        }
    }
}
