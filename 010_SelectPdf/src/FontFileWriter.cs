/// <summary>
/// Sets up encryption with a 256-bit key. WriteBlock keeps the key with a length of 32 bytes.
/// WriteHeader writes two entries of 5 and a nested filter dictionary holding the BuildResult
/// recipients and a length of 256, then names which filter applies where. InitializeState ignores
/// its arguments.
/// </summary>
sealed class FontFileWriter : StreamCipher
{
    public override void InitializeState(int revision, int keyLength)
    {
    }
    protected internal override string GetIdentifier()
    {
        return StringTable.qdu(-1703198063);
    }
    protected internal override void WriteBlock(byte[] key, int length)
    {
        ors = key;
        ort = 32;
    }

    protected internal override void WriteHeader(AttributeSet dictionary, bool encryptMetadata, bool embeddedFilesOnly)
    {
        dictionary.aagt(AttributeKey.aeth, AttributeKey.aeju);
        dictionary.aagt(AttributeKey.afkc, AttributeKey.aejp);
        dictionary.aagt(AttributeKey.afft, new NumberValue(5));
        dictionary.aagt(AttributeKey.afno, new NumberValue(5));
        NodeList recipients = BuildResult();
        AttributeSet filter = new AttributeSet();
        filter.aagt(AttributeKey.afgd, recipients);
        // The false boolean entry is added only when metadata is to stay unencrypted.
        if (!encryptMetadata)
        {
            filter.aagt(AttributeKey.aesb, BooleanValue.pkp);
        }

        filter.aagt(AttributeKey.aenq, AttributeKey.aejw);
        filter.aagt(AttributeKey.aeym, new NumberValue(256));
        AttributeSet filters = new AttributeSet();
        filters.aagt(AttributeKey.aepv, filter);
        dictionary.aagt(AttributeKey.aenp, filters);
        // With embeddedFilesOnly, the two remaining entries get a different name and the nested
        // filter is named under a separate key. Otherwise, both entries name the nested filter.
        if (embeddedFilesOnly)
        {
            dictionary.aagt(AttributeKey.aers, AttributeKey.aepv);
            dictionary.aagt(AttributeKey.afjt, AttributeKey.aews);
            dictionary.aagt(AttributeKey.afjs, AttributeKey.aews);
            return;
        }

        dictionary.aagt(AttributeKey.afjt, AttributeKey.aepv);
        dictionary.aagt(AttributeKey.afjs, AttributeKey.aepv);
    }
}
