/*
 * Parses a signed container from a stream and exposes its digest algorithms, signer entries,
 * content and two entry sets. The constructor keeps one digest per canonical algorithm name and
 * decides which content and content type apply. Signers, entry sets and the three relation sources
 * are built on first request and cached. GetPackageStream routes the content through every digest,
 * and GetParts turns the digests' hashes into signers. The static writers read one container and
 * copy its content and sets into a new one through BundleWriter, swapping in new signers or new
 * sets.
 */
using System;
using System.Collections;
using System.IO;

internal sealed partial class PackageReader : drf
{
    private static readonly ReflectionMapper Mapper = ReflectionMapper.Instance;

    private dbb signedData;
    private ObjectIdentifier2 contentType;
    private Result signedContent;
    private IDictionary digests;
    private ICollectionEx digestOids;
    private dbs signers;
    private IAttributeValue primaryEntries;
    private IAttributeValue secondaryEntries;
    private bool entriesLoaded;
    private IContainerSource relationsByName;
    private IContainerSource relationsByType;
    private IContainerSource relationsByTarget;

    public PackageReader(Result content, Stream input)
        : base(input)
    {
        try
        {
            signedContent = content;
            signedData = dbb.zjn((object)acrw.xfs(16));
            digests = ListFactory.gjs();
            digestOids = new OidList();

            INamedNode algorithms = signedData.zjo();
            IReaderSource entry;
            while ((entry = algorithms.ffu()) != null)
            {
                AlgorithmIdentifier2 algorithm = AlgorithmIdentifier2.xkf((object)entry.ekp());
                // An algorithm whose encoding fails is skipped, so it gets neither a digest nor a
                // stored identifier.
                try
                {
                    string oid = algorithm.xkg().GetIdentifier();
                    string name = Mapper.GetCanonicalName(oid);
                    // Identifiers that map to the same canonical name share one digest, and only
                    // the first identifier is kept, so digests and digestOids always grow
                    // together.
                    if (!digests.Contains(name))
                    {
                        digests[name] = Mapper.LoadWithFallback(name);
                        digestOids.Add(oid);
                    }
                }
                catch (EncodingException)
                {
                }
            }

            cpr contentInfo = signedData.zjp();
            IStreamSource octets = (IStreamSource)contentInfo.xfs(4);
            // Supplied content takes precedence over embedded octets. In that case the embedded
            // result only has qzs called on it.
            if (octets != null)
            {
                Result embedded = new Result(contentInfo.xfs().GetIdentifier(), octets.gxc());
                if (signedContent == null)
                {
                    signedContent = embedded;
                }
                else
                {
                    embedded.qzs();
                }
            }

            // When there is no content at all, the type comes from the content info. Otherwise it
            // comes from the chosen content's own identifier.
            contentType = signedContent == null ? contentInfo.xfs() : new ObjectIdentifier2(signedContent.qzq());
        }
        catch (IOException e)
        {
            throw new CertificateException(StringTable.qdu(-1703191236) + e.Message, e);
        }
    }

    public int CountParts()
    {
        return signedData.zjn().gvv();
    }

    /// <summary>
    /// Returns a new OidList built from the digest identifiers in the order they were collected.
    /// </summary>
    public ICollectionEx GetWarnings()
    {
        return new OidList((IEnumerable)digestOids);
    }

    public dbs GetParts()
    {
        // Hashes are taken from the digests only on the first call. Later calls return the cached
        // signers unchanged.
        if (signers == null)
        {
            LoadEntries();
            IList list = ListFactory.gjr();
            IDictionary hashes = ListFactory.gjs();
            foreach (object key in digests.Keys)
            {
                hashes[key] = HashUtilities.qdj((IByteBuffer)digests[key]);
            }

            try
            {
                INamedNode infos = signedData.zjs();
                IReaderSource info;
                while ((info = infos.ffu()) != null)
                {
                    axe signerInfo = axe.ove((object)info.ekp());
                    string name = Mapper.GetCanonicalName(signerInfo.ovh().xkg().GetIdentifier());
                    // A signer whose algorithm was never collected, or was skipped during parsing,
                    // finds no entry here and is given a null hash.
                    byte[] hash = (byte[])hashes[name];
                    list.Add(new Signer(signerInfo, contentType, (IValueStore)null, (IPayloadSource)new yd(hash)));
                }
            }
            catch (IOException e)
            {
                throw new CertificateException(StringTable.qdu(-1703191236) + e.Message, e);
            }

            signers = new dbs((ICollection)list);
        }
        return signers;
    }

    public IContainerSource GetRelationsByName(string name)
    {
        // The name argument is used only when the source is first built. Later calls return the
        // cached source whatever name they pass, and the same holds for the other two relation
        // getters.
        if (relationsByName == null)
        {
            LoadEntries();
            relationsByName = Mapper.CreateFromArgs(name, primaryEntries);
        }
        return relationsByName;
    }

    public IContainerSource GetRelationsByType(string name)
    {
        if (relationsByType == null)
        {
            LoadEntries();
            relationsByType = Mapper.CreateFromList(name, primaryEntries);
        }
        return relationsByType;
    }

    public IContainerSource GetRelationsByTarget(string name)
    {
        if (relationsByTarget == null)
        {
            LoadEntries();
            relationsByTarget = Mapper.CreateFromEntries(name, secondaryEntries);
        }
        return relationsByTarget;
    }

    private void LoadEntries()
    {
        if (entriesLoaded)
        {
            return;
        }
        // The flag is set before loading, so after a failure the entry fields stay null and
        // loading is never retried.
        entriesLoaded = true;

        try
        {
            primaryEntries = ToAttributeValue(signedData.zjq());
            secondaryEntries = ToAttributeValue(signedData.zjr());
        }
        catch (IOException e)
        {
            throw new CertificateException(StringTable.qdu(-1703191353), e);
        }
    }

    public ObjectIdentifier2 GetContentType()
    {
        return contentType;
    }

    public Result GetPackageStream()
    {
        if (signedContent == null)
        {
            return null;
        }

        Stream stream = signedContent.qzr();
        // Each digest wraps the stream built so far, in the dictionary's enumeration order. With
        // digests A then B the result is dcq(dcq(content, A), B).
        foreach (IByteBuffer digest in digests.Values)
        {
            stream = new dcq(stream, digest, null);
        }
        return new Result(signedContent.qzq(), stream);
    }

    public static Stream WriteSignedPackage(Stream input, dbs newSigners, Stream output)
    {
        BundleWriter writer = new BundleWriter();
        PackageReader reader = new PackageReader(input);
        writer.rhj(newSigners);

        Result content = reader.GetPackageStream();
        // Content is copied only when the source has any, and the same flag is passed to
        // WrapStream.
        bool encapsulate = content != null;
        Stream target = writer.WrapStream(output, reader.GetContentType().GetIdentifier(), encapsulate);
        if (encapsulate)
        {
            StreamReader.fnj(content.qzr(), target);
        }

        // The three sets are added after the content is copied and before target is released, and
        // all three requests use the same name.
        writer.rhl(reader.GetRelationsByName(StringTable.qdu(-1703191301)));
        writer.rhj(reader.GetRelationsByType(StringTable.qdu(-1703191301)));
        writer.rhk(reader.GetRelationsByTarget(StringTable.qdu(-1703191301)));

        ListFactory.gjp((IDisposable)target);
        return output;
    }

    public static Stream WritePackage(Stream input, IContainerSource typeRelations, IContainerSource targetRelations, IContainerSource nameRelations, Stream output)
    {
        BundleWriter writer = new BundleWriter();
        PackageReader reader = new PackageReader(input);
        writer.AddNames((IEnumerable)reader.GetWarnings());

        Result content = reader.GetPackageStream();
        bool encapsulate = content != null;
        Stream target = writer.WrapStream(output, reader.GetContentType().GetIdentifier(), encapsulate);
        if (encapsulate)
        {
            StreamReader.fnj(content.qzr(), target);
        }

        // A null argument leaves that set out of the output; it is not copied from the source.
        if (nameRelations != null)
        {
            writer.rhl(nameRelations);
        }
        if (typeRelations != null)
        {
            writer.rhj(typeRelations);
        }
        if (targetRelations != null)
        {
            writer.rhk(targetRelations);
        }
        // The source's own signers are added last, after any supplied sets.
        writer.rhj(reader.GetParts());

        ListFactory.gjp((IDisposable)target);
        return output;
    }

    private static IAttributeValue ToAttributeValue(INamedNode node)
    {
        // A missing set yields null, which is then handed on to the Mapper factories.
        if (node == null)
        {
            return null;
        }
        return IAttributeValue.ffg((object)node.ekp());
    }
}
