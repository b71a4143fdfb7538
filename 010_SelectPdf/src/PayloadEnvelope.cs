/*
 * Holds a payload, an optional attribute list and a list of extra ASN.1 items. Write puts them on
 * a stream in that order, and ReadFrom reads them back in the same order. Whether the attribute
 * list is present must match on both sides: Write decides from null, and ReadFrom decides from the
 * codec.
 */
using System;
using System.Collections;
using System.IO;

sealed class PayloadEnvelope
{
    protected readonly byte[] Payload;
    protected readonly IList Attributes;
    protected readonly IList ExtraItems;

    public PayloadEnvelope(byte[] payload, IList attributes, IList extraItems)
    {
        this.Payload = payload;
        this.Attributes = attributes;
        this.ExtraItems = extraItems;
    }

    public byte[] GetPayload()
    {
        return Payload;
    }

    public IList GetAttributes()
    {
        return Attributes;
    }

    public IList GetExtraItems()
    {
        return ExtraItems;
    }

    public void Write(Stream stream)
    {
        if (Payload == null || Payload.Length == 0)
        {
            // A null or empty payload is written as a single zero byte.
            BinaryIO.ysh((byte)0, stream);
        }
        else
        {
            BinaryIO.ysl(Payload, stream);
        }

        if (Attributes != null)
        {
            // Attributes are written only when present, with nothing written in their place
            // otherwise.
            BinaryIO.ysh(Attributes, false, stream);
        }

        if (ExtraItems == null || ExtraItems.Count < 1)
        {
            // With no extra items, a zero length is written and nothing follows.
            BinaryIO.ysh(0, stream);
            return;
        }

        IList encodedItems = ListFactory.gjp(ExtraItems.Count);
        int totalLength = 0;
        foreach (object item in ExtraItems)
        {
            byte[] encoded = ((Asn1Object)item).ouh("Failed to encode one or more SignatureAndHashAlgorithms");
            encodedItems.Add(encoded);
            // Each item adds 2 bytes to the total beyond its encoding. Items of 10 and 20 bytes
            // give 34.
            totalLength += encoded.Length + 2;
        }

        BinaryIO.ysi(totalLength);
        BinaryIO.ysh(totalLength, stream);
        foreach (object encodedItem in encodedItems)
        {
            BinaryIO.ysi((byte[])encodedItem, stream);
        }
    }

    public static PayloadEnvelope ReadFrom(IObjectCodec codec, Stream stream)
    {
        // The payload length comes first, then the payload bytes are read one at a time.
        int length = BinaryIO.ysh(stream);
        byte[] payload = new byte[length];
        for (int i = 0; i < length; ++i)
        {
            payload[i] = BinaryIO.ysh(stream);
        }

        IList attributes = null;
        if (BinaryIO.ysj(codec))
        {
            attributes = BinaryIO.ysh(false, stream);
        }

        IList extraItems = ListFactory.gjr();
        // The extra items are read as one block and then decoded item by item until the block is
        // used up. The returned list is never null, even when empty.
        MemoryStream buffer = new MemoryStream(BinaryIO.yso(stream), false);
        while (buffer.Position < buffer.Length)
        {
            Asn1Object2 item = BinaryIO.ysm(BinaryIO.yso(buffer));
            extraItems.Add(ObjectIdentifier.llm(item));
        }

        return new PayloadEnvelope(payload, attributes, extraItems);
    }
}
