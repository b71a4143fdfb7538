/*
 * Wraps a parsed archive whose top object must be the trailer with exactly one signer entry, and
 * prepares to unlock it for a given user. The constructor parses the public key info from the
 * archive's value store and pulls key data from the signer's signed attributes into a KeyHolder.
 * Verify then checks the caller's ChainElement against that key data and asks the signer to
 * recover the content key. The remaining methods pass straight through to the archive or signer.
 */
using System;
using System.IO;
using System.Collections;

internal sealed class SignatureVerifier
{
    private readonly Archive archive;
    private readonly Signer signer;
    private readonly PublicKeyInfo publicKeyInfo;
    private readonly KeyHolder keyHolder;

    public SignatureVerifier(Archive encryptable)
    {
        int length;
        archive = encryptable;
        if (!archive.fvt().Equals(AlgorithmIds.eti))
        {
            throw new VerificationException("The encryptable object has to be the trailer.");
        }

        Attribute2 attribute;
        ICollection signers = archive.fvr().zmh();
        // Zero signer entries and several signer entries are both rejected.
        if (signers.Count != 1)
        {
            string text = "The encrypted file contains ";
            int count = signers.Count;
            length = count;
            throw new ArgumentException(text + length + ", but only 1 is supported in SelectPdf.");
        }

        IEnumerator enumerator = signers.GetEnumerator();
        enumerator.MoveNext();
        signer = (Signer)enumerator.Current;
        try
        {
            IValueStore store = archive.fvu();
            // The store is serialized to bytes and reparsed, so the public key info is built from
            // its encoded form.
            MemoryStream memoryStream = new MemoryStream();
            store.WriteTo(memoryStream);
            publicKeyInfo = new PublicKeyInfo(KeyFactory3.iwf(Asn1Object2.ixv(memoryStream.ToArray())));
            attribute = signer.vte()[AlgorithmIds.etx];
            if (attribute != null)
            {
                // Under the etx attribute the first value can take either form: a sequence yields
                // an RsaKey2 from its first element, and anything else is read as a DerSet giving
                // KeyParameters2.
                if (attribute.msk()[0] is Asn1Sequence)
                {
                    Asn1Sequence sequence = Asn1Sequence.fbg(attribute.msk()[0]);
                    keyHolder = new KeyHolder(RsaKey2.ugm(sequence.fbg()[0]));
                }
                else
                {
                    DerSet set = DerSet.nfa(attribute.msk()[0]);
                    keyHolder = new KeyHolder(KeyParameters2.abpz(set.nfa()[0]));
                }
            }
            else
            {
                // Without etx, the ety attribute is the fallback and must hold a sequence; an
                // archive lacking both is an error.
                attribute = signer.vte()[AlgorithmIds.ety];
                if (attribute == null)
                {
                    throw new VerificationException("The unencrypted data wrapper in the trailer is invalid.");
                }

                Asn1Sequence sequence2 = Asn1Sequence.fbg(attribute.msk()[0]);
                keyHolder = new KeyHolder(RsaKey2.ugm(sequence2.fbg()[0]));
            }
        }
        catch (CertificateException ex2)
        {
            // The new exception carries the certificate error's inner exception, not the
            // certificate error itself.
            throw new PackageException(ex2.Message, ex2.InnerException);
        }
    }

    public PublicKeyInfo GetPublicKey()
    {
        return publicKeyInfo;
    }

    public HashValue GetSignatureInfo()
    {
        return signer.vsv();
    }

    public AttributeTable GetSignedAttributes()
    {
        return signer.vte();
    }

    public AttributeTable GetUnsignedAttributes()
    {
        return signer.vtf();
    }

    public IContainerSource GetNamedRecord(string id)
    {
        return archive.fvq(id);
    }

    public IContainerSource GetNamedSection(string id)
    {
        return archive.fvr(id);
    }

    public IContainerSource GetRootRecord()
    {
        return archive.fvq();
    }

    public IContainerSource GetNamedEntry(string id)
    {
        return archive.fvp(id);
    }

    public void Verify(ChainElement element)
    {
        try
        {
            // The steps run in order: digest comparison, then identity and recipient checks when
            // the holder has uus() data, then validation and content-key recovery. A wrong
            // password therefore fails before any recovery is tried.
            byte[] digest = HashUtilities.qdj(keyHolder.uup(), element.yea());
            if (!ArrayUtil.ump(keyHolder.uur(), digest))
            {
                throw new VerificationException("The digest of the file key and other file key data do not match. This probably means that the provided user password was wrong.");
            }

            if (keyHolder.uus() != null)
            {
                if (!keyHolder.uus().ozf().gvt().Equals(element.ydi()))
                {
                    throw new VerificationException("The provided user identity object identifier does not match the identifier in the envelope data. The envelope data cannot be decrypted.");
                }

                DigestAlgorithmIdentifier[] recipients = keyHolder.uus().oze().adfe();
                ObjectIdentifier fingerprint = cff.uyu(element);
                bool found = false;
                // Looks for a recipient whose spo() is 4 and whose spp() identifier equals the
                // fingerprint from cff.uyu; one match is enough.
                for (int i = 0; i != recipients.Length; i++)
                {
                    if (recipients[i].spo() == 4 && ObjectIdentifier.llm(recipients[i].spp()).llm(fingerprint))
                    {
                        found = true;
                        break;
                    }
                }

                if (!found)
                {
                    throw new VerificationException("The recipients info in the envelope data does not contain an entry that matches the fingerprint of the provided user certificate. The envelope data cannot be decrypted.");
                }
            }

            Validator.rby(element);
            // The public key info is handed to the element before signer.vst, which reports
            // recovery success as a bool.
            element.yde(publicKeyInfo.jup());
            if (!signer.vst(element))
            {
                throw new VerificationException("Unable to recover envelope content encryption key.");
            }
        }
        catch (CertificateException ex)
        {
            // A certificate error with an inner cause is rewrapped around that cause, otherwise
            // around the error itself. Crypto and encoding errors always become PackageException
            // too.
            if (ex.InnerException != null)
            {
                throw new PackageException(ex.Message, ex.InnerException);
            }

            throw new PackageException("The unablt to decrypt envelope due to " + ex, ex);
        }
        catch (CryptoException2 ex2)
        {
            throw new PackageException("The unable to decrypt envelope due to " + ex2, ex2);
        }
        catch (EncodingException ex3)
        {
            throw new PackageException("Unable to unlock envelope due to " + ex3.Message, ex3);
        }
    }

    public Archive GetArchive()
    {
        return archive;
    }

    public byte[] GetRawContent()
    {
        // Same as GetNamedBytes("document").
        return archive.fvs("document");
    }

    public byte[] GetNamedBytes(string id)
    {
        return archive.fvs(id);
    }

    /// <summary>
    /// Holds exactly one key form; each constructor sets the other one to null.
    /// </summary>
    private sealed class KeyHolder
    {
        private KeyParameters2 keyParameters;
        private RsaKey2 rsaKey;

        internal KeyHolder(KeyParameters2 keyParameters)
        {
            this.keyParameters = keyParameters;
            rsaKey = null;
        }

        internal KeyHolder(RsaKey2 rsaKey)
        {
            this.rsaKey = rsaKey;
            keyParameters = null;
        }
    }
}
