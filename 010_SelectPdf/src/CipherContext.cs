/*
 * Sets up encryption for a document. The constructors hand the encryption dictionary and keys to
 * uku, and WriteEncryptionDictionary fills a dictionary with converted keys, numeric entries and a
 * crypt filter entry. CreateStream and CreateTransform both build on the ors and ort fields with a
 * fixed offset of 0.
 */
using System;
using System.IO;

#pragma warning disable CS1591
#pragma warning disable CS0618
#pragma warning disable CS1573

internal sealed partial class CipherContext
    : CipherBase
{
    private bool isNewerVersion;

    protected internal bool ExtendedFlag;

    public CipherContext(AttributeSet dictionary, byte[] firstKey, byte[] secondKey, int permissions, bool encryptMetadata,
        bool embeddedFilesOnly, AttributeNames2 version) : base() {
        // A null version counts as older. The flag is set only when the version compares at or
        // above AttributeNames2.htc. It later selects 6 rather than 5 for the afft entry.
        isNewerVersion = (version != null) && (version.CompareTo(
            AttributeNames2.htc) >= 0);
        uku(dictionary, firstKey, secondKey, permissions, encryptMetadata, embeddedFilesOnly);
    }

    public CipherContext(AttributeSet dictionary, byte[] firstKey) : base()
    

    {
        uku(dictionary, firstKey);
    }

    public bool IsExtended() {
        return ExtendedFlag;
    }

    public override void SetSize(int first, int second) {
    }

    public override InnerStreamWrapper CreateStream(
        Stream output)
    {
        return new TransformWriteStream(output, ors, 0, ort);
    }

    public override IBlockSource CreateTransform() {
        return new CipherBlockTransform(ors, 0, ort);
    }

    /// <summary>
    /// Each key is converted by StreamCopier.rye before it is stored. All filter entries go into
    /// one set stored under afjn in the filters set, which is attached under aenp last.
    /// </summary>
    private void WriteEncryptionDictionary(AttributeSet dictionary, byte[] firstKey, byte[] secondKey,
        byte[] thirdKey, bool encryptMetadata, bool embeddedFilesOnly) {
        dictionary.aagt(AttributeKey.afce, new FilterKey(StreamCopier.rye(firstKey)));
        dictionary.aagt(AttributeKey.afmu, new FilterKey(StreamCopier.rye(secondKey)));
        dictionary.aagt(AttributeKey.afeb, new FilterKey(StreamCopier.rye(thirdKey)));
        dictionary.aagt(AttributeKey.afft, new NumberValue(isNewerVersion ? 6 : 5));
        dictionary.aagt(AttributeKey.afno, new NumberValue(5));

        AttributeSet filter = new AttributeSet();
        filter.aagt(AttributeKey.aeym, new NumberValue(32));

        // The aesb entry is written only when metadata is not encrypted; otherwise it is absent.
        if (!encryptMetadata) {
            dictionary.aagt(AttributeKey.aesb, BooleanValue.pkp);
        }

        if (embeddedFilesOnly) {
            filter.aagt(AttributeKey.aelj, AttributeKey.aert);
            dictionary.aagt(AttributeKey.aers, AttributeKey.afjn);
            dictionary.aagt(AttributeKey.afjt, AttributeKey.aews);
            dictionary.aagt(AttributeKey.afjs, AttributeKey.aews);
        } else {
            filter.aagt(AttributeKey.aelj, AttributeKey.aeqx);
            dictionary.aagt(AttributeKey.afjt, AttributeKey.afjn);
            dictionary.aagt(AttributeKey.afjs, AttributeKey.afjn);
        }

        filter.aagt(AttributeKey.aenq, AttributeKey.aejw);

        AttributeSet filters = new AttributeSet();
        filters.aagt(AttributeKey.afjn, filter);

        dictionary.aagt(AttributeKey.aenp, filters);
    }

    private byte[] ComputeKey(byte[] first, byte[] second,
        int offset, int length) {
        return uku(first, second, offset, length, null);
    }

    /// <summary>
    /// Compares only the first length bytes. Both arrays must hold at least that many bytes, or
    /// indexing throws. A length of 0 returns true.
    /// </summary>
    private static bool CompareBytes(byte[] first, byte[] second,
        int length) {
        for (int j = 0; j < length; ++j) {
            if (first[j] != second[j]) {
                return false;
            }
        }
        return true;
    }
}
