/// <summary>
/// Rewrites a document's signature contents so the signed data covers only the positions linked to
/// the chosen page figures. UpdateKeyBlock is the only entry point. It reads signed data from gsi's
/// glh bytes, maps each figure through rrm to a position, exports data for those positions, stores
/// it as a new contents node, and then removes cleanupKey from the aeuf dictionary. It changes
/// nothing when the aeuf entry is missing, gsi is not arz, no figures are given, or the figure
/// count equals CountEntries.
/// </summary>
internal sealed class SignerKeyUpdater
{
    static AttributeKey cleanupKey;

    static SignerKeyUpdater()
    {
        // Built once when the class is first used; RemoveCleanupKey deletes this key from the aeuf
        // dictionary.
        cleanupKey = new AttributeKey(StringTable.qdu(-1702916496));
    }

    static SessionBase2 ReadSignedData(arz dictionary)
    {
        AttributeNode contentsBytes = dictionary.glh();
        if (contentsBytes == null)
        {
            // With no contents node, null is returned and UpdateKeyBlock stops without changes.
            return null;
        }

        byte[] block = contentsBytes.tiy();
        return (SessionBase2)FileReader.gps(block);
    }

    private static AttributeNode CreateContents(byte[] block)
    {
        AttributeKey signature = AttributeKey.aeyn;
        byte[] block1 = block;
        AttributeNode contents = new AttributeNode(block);

        // Records the block length under aeyn, so a 4096-byte block gets the value 4096.
        contents.aagt(signature, new NumberValue(block1.Length));

        return contents;
    }

    private static System.Collections.Generic.SortedSet<int> CollectPositions(System.Collections.Generic.ICollection<Bit> pageFigures, SessionBase2 cms)
    {
        // The SortedSet keeps positions in ascending order and drops duplicates, so two figures
        // that map to the same position export it once.
        var positionValues = new System.Collections.Generic.SortedSet<int>();

        foreach (var pageFigure in pageFigures)
        {
            var pageFigureNum = pageFigure.nia();
            var positionValue = cms.rrm(pageFigureNum).nhw();

            positionValues.Add(positionValue);
        }

        return positionValues;
    }

    private static bool IsPrepared(arz pageDictionary)
    {
        // A document counts as prepared when RegexMatcher matches its storage's ywk text.
        bool placeHolder = RegexMatcher.IsMatch(pageDictionary.GetStorage().ywk());
        return placeHolder;
    }

    private static void RemoveCleanupKey(PackageReference document)
    {
        var resourcesValue = document.lqq().aagu(AttributeKey.aeuf);
        resourcesValue.aagr(cleanupKey);
    }

    private static void ReplaceContents(PackageReference document, AttributeNode contents)
    {
        AttributeSet signature = (AttributeSet)document.lqq().tja(AttributeKey.aeuf);

        if (signature != null)
        {
            // Contents are replaced only when aagt reports the aeuj key; otherwise no contents
            // entry is added.
            if (signature.aagt(AttributeKey.aeuj))
            {
                signature.aagt(AttributeKey.aeuj, contents);
            }
        }
    }

    public static void UpdateKeyBlock(PackageReference document, System.Collections.Generic.ICollection<Bit> pageFigures)
    {
        bool isPageFiguresEmpty = pageFigures.Count == 0;
        if ((document.lqq().aagu(AttributeKey.aeuf) == null) || (!(document.gsi() is arz)) || (document.gsi().CountEntries() == pageFigures.Count)
            || isPageFiguresEmpty)
        {
            return;
        }

        bool arePreparedForSigning = IsPrepared((arz)document.gsi());

        SessionBase2 cms;
        try
        {
            cms = ReadSignedData((arz)document.gsi());
        }
        catch (System.Exception)
        {
            // A read failure is tolerated only for prepared documents, which return with no
            // changes. For any other document the exception is rethrown.
            if (!arePreparedForSigning)
            {
                throw;
            }

            return;
        }

        if (cms == null)
        {
            return;
        }

        System.Collections.Generic.SortedSet<int> pageValues = CollectPositions(pageFigures, cms);
        AttributeNode contents = CreateContents(cms.GetExportedData(pageValues, true));

        // Only non-prepared documents get a new document id, and it is assigned before the
        // contents are replaced.
        if (!arePreparedForSigning)
        {
            AssignDocumentId(document);
        }

        ReplaceContents(document, contents);

        RemoveCleanupKey(document);
    }

    private static void AssignDocumentId(PackageReference document)
    {
        // The id comes from CharTableHelper.CreateRandomPrefixed applied to the storage text. It
        // is written under aeln both on lqq and on its aeuf dictionary, so both hold the same id.
        string documentId = CharTableHelper.CreateRandomPrefixed(document.gsi().GetStorage().ywk());
        document.lqq().aagt(AttributeKey.aeln, new AttributeKey(documentId));
        document.lqq().aagu(AttributeKey.aeuf).aagt(AttributeKey.aeln, new AttributeKey(documentId));
    }
}
