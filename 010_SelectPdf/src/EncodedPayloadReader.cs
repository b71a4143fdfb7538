/*
 * Wraps an EncryptedBlock and turns its bytes into a DecodedPayload. The factory picks a stream
 * reader from block.txe() and reads over an in-memory copy of block.txf(). The inner stream is
 * handed to ListFactory.gjp once reading has ended, whether or not it succeeded.
 */
using System;

internal sealed class EncodedPayloadReader
{
    private EncryptedBlock block;

    public EncodedPayloadReader(EncryptedBlock block)
    {
        this.block = block;
    }

    public EncryptedBlock GetPayload()
    {
        return block;
    }

    public byte[] GetBytes()
    {
        return block.txf();
    }

    public byte[] GetEncodedBytes()
    {
        return block.ouh();
    }

    public DecodedPayload Decode(IResultFactory factory)
    {
        try
        {
            IPositionedStream stream = factory.hff(block.txe()).hjt((System.IO.Stream)new ReadOnlyMemoryStream(block.txf()));
            System.IO.Stream inner = stream.pgi();
            byte[] data;
            try
            {
                data = StreamReader.fnk(stream.pgi());
            }
            finally
            {
                ListFactory.gjp((IDisposable)inner);
            }
            return DecodedPayload.qkd((object)data);
        }
        catch (Exception e)
        {
            throw new WrapperException(StringTable.qdu(-1703388112) + e.Message, e);
        }
    }
}
