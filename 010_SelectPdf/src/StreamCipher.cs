/*
 * Derives a per-object key and writes the encryption dictionary for an AES filter. WriteBlock must
 * run first to set the base key, and InitializeState must run for each object before its streams
 * are made. The read stream and write transform both use the key and length that InitializeState
 * computes.
 */
using System.IO;
using System.Text;

class StreamCipher
    : SignatureWriterBase
{
    private static readonly byte[] KeySalt = Encoding.ASCII.GetBytes("KEY_SALT_PLACEHOLDER");

    public override InnerStreamWrapper CreateReadStream(Stream stream)
    {
        return new TransformWriteStream(stream, ors, 0, ort);
    }

    public override IBlockSource CreateWriteTransform()
    {
        return new CipherBlockTransform(ors, 0, ort);
    }

    public override void InitializeState(int objectNumber, int generation)
    {
        // The buffer is reset so bytes from the previous object do not carry into this key.
        oru.ewi();
        // The object number's low three bytes and the generation's low two bytes are stored low
        // byte first. Object 0x012345 with generation 0 gives 45 23 01 00 00.
        orv[0] = (byte)objectNumber;
        orv[1] = (byte)(objectNumber >> 8);
        orv[2] = (byte)(objectNumber >> 16);
        orv[3] = (byte)generation;
        orv[4] = (byte)(generation >> 8);

        Extensions.WriteBytes(oru, orr);
        Extensions.WriteBytes(oru, orv);
        Extensions.WriteBytes(oru, KeySalt);

        ors = Extensions.ToByteArray(oru);
        // Key length is the base key length plus 5, capped at 16. A 5-byte base key gives 10, and
        // a 16-byte one gives 21, cut to 16.
        ort = orr.Length + 5;

        if (ort > 16)
        {
            ort = 16;
        }
    }

    protected internal override string GetIdentifier()
    {
        return "AES";
    }

    protected internal override void WriteBlock(byte[] key, int bits)
    {
        // Keeps the first bits / 8 bytes of the key, so the key must be at least that long.
        this.orr = new byte[bits / 8];
        System.Array.Copy(key, 0, orr, 0, orr.Length);
    }

    protected internal override void WriteHeader(AttributeSet dictionary, bool encryptMetadata, bool embeddedOnly)
    {
        dictionary.aagt(AttributeKey.aeth, AttributeKey.aeju);
        dictionary.aagt(AttributeKey.afkc, AttributeKey.aejp);
        dictionary.aagt(AttributeKey.afft, new NumberValue(4));
        dictionary.aagt(AttributeKey.afno, new NumberValue(4));

        // The list from BuildResult is stored in the filter entry under afgd.
        NodeList entries = BuildResult();

        AttributeSet filter = new AttributeSet();
        filter.aagt(AttributeKey.afgd, entries);
        // This entry is written only when metadata is left unencrypted.
        if (!encryptMetadata)
        {
            filter.aagt(AttributeKey.aesb, BooleanValue.pkp);
        }
        filter.aagt(AttributeKey.aenq, AttributeKey.aejv);
        filter.aagt(AttributeKey.aeym, new NumberValue(128));

        AttributeSet filters = new AttributeSet();
        filters.aagt(AttributeKey.aepv, filter);

        dictionary.aagt(AttributeKey.aenp, filters);

        // embeddedOnly sets aers to the filter name and gives afjt and afjs the value aews.
        // Otherwise both point to the filter.
        if (embeddedOnly)
        {
            dictionary.aagt(AttributeKey.aers, AttributeKey.aepv);
            dictionary.aagt(AttributeKey.afjt, AttributeKey.aews);
            dictionary.aagt(AttributeKey.afjs, AttributeKey.aews);
        }
        else
        {
            dictionary.aagt(AttributeKey.afjt, AttributeKey.aepv);
            dictionary.aagt(AttributeKey.afjs, AttributeKey.aepv);
        }
    }
}
