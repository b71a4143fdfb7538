/*
 * Holds a byte payload, taken either directly from an octet string or as a hash of an object pair,
 * and writes it out through a PayloadWriter. FromObject picks the constructor by the runtime type
 * of its argument.
 */
using System;

internal sealed class EncodedPayload : DerEncodableBase
{
    private byte[] aba;
    internal EncodedPayload(OctetStringValue fRawFont)
    {
        aba = fRawFont.GetOctets();
    }
    internal EncodedPayload(ObjectPair fFontData)
    {
        aba = ComputeDigest(fFontData);
    }
    internal static EncodedPayload FromObject(object a)
    {
        // The checks run in order. A LookupKey is first turned into a handle, and that handle goes
        // through the checks again. Null matches no 'is' test, so it ends in the ArgumentException
        // like any other unsupported type.
        if (a is EncodedPayload)
        {
            return (EncodedPayload)a;
        }
        if (a is ObjectPair)
        {
            return new EncodedPayload((ObjectPair)a);
        }
        if (a is OctetStringValue)
        {
            return new EncodedPayload((OctetStringValue)a);
        }
        if (a is LookupKey)
        {
            return EncodedPayload.FromObject(LookupKey.CreateHandle((LookupKey)a));
        }
        throw new System.ArgumentException(StringResolver.Decode(-75586439));
    }
    internal byte[] GetPayload()
    {
        return aba;
    }
    public override EncodedValue GetMetadata()
    {
        return new PayloadWriter(aba);
    }
    internal static ObjectPair ToPayloadPackage(FlaggedKey fRes)
    {
        object candidate = fRes;
        // Only a DualKeyPair is accepted; any other key, including null, throws.
        if (candidate is DualKeyPair)
        {
            DualKeyPair fXImage = (DualKeyPair)candidate;
            return new ObjectPair(new ValueNode(KeyRegistry.apue, BinaryChunk.reg), new PairedValues(fXImage.GetFirst(), fXImage.GetSecond()).GetMetadata());
        }
        throw new System.Exception(StringResolver.Decode(-75933206));
    }
    private static byte[] ComputeDigest(ObjectPair DataFS)
    {
        ByteSink fMs = new Sha1Hasher();
        // The buffer is sized by the hasher's ReadInt32, the pair's bytes are written into the
        // hasher, and WriteFrom then fills the buffer from offset 0; that buffer is what gets
        // returned.
        byte[] bChu = new byte[fMs.ReadInt32()];
        byte[] MPS = DataFS.ypv().syq();
        fMs.WriteBytes(MPS, 0, MPS.Length);
        fMs.WriteFrom(bChu, 0);
        return bChu;
    }
}
