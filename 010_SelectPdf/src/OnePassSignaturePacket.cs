/*
 * Holds an OpenPGP one-pass signature header: version, signature type, hash and key algorithm
 * codes, an eight-byte key ID and a nested flag. One constructor reads these fields from a
 * ByteSource in that order. The other builds a version 3 packet. WriteBody writes the same fields
 * in the same order as a OnePassSignature body.
 */
using System.IO;

internal sealed class OnePassSignaturePacket : ExtensionBase
{
    private int version;
    private int signatureType;
    private CipherSuite hashAlgorithm;
    private KeyAlgorithm keyAlgorithm;
    private long keyId;
    private int nested;

    internal OnePassSignaturePacket(ByteSource input)
    {
        version = input.ReadByte();
        signatureType = input.ReadByte();
        hashAlgorithm = (CipherSuite)input.ReadByte();
        keyAlgorithm = (KeyAlgorithm)input.ReadByte();
        // The key ID arrives most significant byte first. Each byte is shifted into its place, so
        // 0x01 followed by seven zero bytes gives 1 << 56.
        keyId |= (long)input.ReadByte() << 56;
        keyId |= (long)input.ReadByte() << 48;
        keyId |= (long)input.ReadByte() << 40;
        keyId |= (long)input.ReadByte() << 32;
        keyId |= (long)input.ReadByte() << 24;
        keyId |= (long)input.ReadByte() << 16;
        keyId |= (long)input.ReadByte() << 8;
        keyId |= (uint)input.ReadByte();
        nested = input.ReadByte();
    }

    public OnePassSignaturePacket(int signatureType, CipherSuite hashAlgorithm, KeyAlgorithm keyAlgorithm, long keyId, bool isNested)
    {
        version = 3;
        this.signatureType = signatureType;
        this.hashAlgorithm = hashAlgorithm;
        this.keyAlgorithm = keyAlgorithm;
        this.keyId = keyId;
        // The stored flag is the inverse of isNested: 1 when not nested, 0 when nested.
        nested = !isNested ? 1 : 0;
    }

    public int GetSignatureType()
    {
        return signatureType;
    }

    public KeyAlgorithm GetPublicKeyAlgorithm()
    {
        return keyAlgorithm;
    }

    public CipherSuite GetHashAlgorithm()
    {
        return hashAlgorithm;
    }

    public long GetKeyId()
    {
        return keyId;
    }

    public override void WriteBody(ByteWriter2 output)
    {
        // The body is assembled in a memory buffer first so it reaches hdv as one byte array.
        MemoryStream buffer = new MemoryStream();
        ByteWriter2 writer = new ByteWriter2(buffer);
        writer.qeg(new byte[] { (byte)version, (byte)signatureType, (byte)hashAlgorithm, (byte)keyAlgorithm });
        writer.hdx(keyId);
        writer.WriteByte((byte)nested);
        output.hdv(KeyMaterial.OnePassSignature, buffer.ToArray(), true);
    }
}
