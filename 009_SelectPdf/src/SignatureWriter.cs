/*
 * Signs a finished PDF in two passes over the output. When the signature dictionary is saved, the
 * saving HandleEvent fills its entries from the handler. It then writes zero-filled room for the
 * signature contents and for the byte range, and records their offsets in the fields. When the
 * complete content is available, the content HandleEvent writes the real byte range over its room
 * and reads the bytes before and after the contents gap. It then gets a signature from one of
 * several paths (a blob from a subscriber, SHA-1 CMS, chain-based, the certificate's own aclz,
 * timestamp-only, or a value stored in the dictionary) and overwrites the reserved gap in place.
 * The saving pass must run first, because every offset the second pass uses comes from it.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;
using siok = System.IO;

internal sealed partial class SignatureWriter : ISource
{
    #region Fields

    uint lastUpdateId;

    Document3 document;
    /// <summary>
    /// Output position where the contents room begins. Set by WriteContentsPlaceholder, it is also
    /// the length of the first signed range and the place the signature is later written.
    /// </summary>
    int contentsOffset;
    /// <summary>
    /// Output position just past the contents room, which is the start of the second signed range.
    /// </summary>
    int contentsEnd;
    /// <summary>
    /// Start of the room reserved for the byte range numbers, which WriteAt overwrites during the
    /// content HandleEvent.
    /// </summary>
    int byteRangeOffset;
    /// <summary>
    /// Positions of the two 16-byte strings written by WriteReferenceEntries. The content
    /// HandleEvent overwrites them with serialized data only when the first one is greater than
    /// zero.
    /// </summary>
    int firstReferenceOffset;
    int secondReferenceOffset;
    /// <summary>
    /// Underlying stream of the finished output, captured in the content HandleEvent.
    /// ComputeSha1Signature and CopyStream read it, so they only work after that handler has set
    /// it.
    /// </summary>
    siok.Stream stream;

    /// <summary>
    /// Stays null when the dictionary-only constructor is used, which sends the content HandleEvent
    /// to the branch that copies a stored value.
    /// </summary>
    SignatureHandler handler;
    /// <summary>
    /// The signature dictionary that ISource.Provide hands out and that the Update and Set methods
    /// fill.
    /// </summary>
    PropertyBag3 dictionary = new PropertyBag3();

    /// <summary>
    /// Set to false in ComputeChainSignature when the chosen key entry has more than one chain
    /// record.
    /// </summary>
    bool singleCertificate = true;

    Certificate certificate;

    /// <summary>
    /// Four values {start1, length1, start2, length2}, set in the content HandleEvent. The signing
    /// helpers walk them in pairs to select the signed bytes.
    /// </summary>
    long[] byteRange = new long[4];

    #endregion

    #region Constructors

    /// <summary>
    /// Both doc and signatureHandler are required, but cert may be null, which sends every later
    /// branch down its no-certificate path. Both HandleEvent overloads are registered, on the
    /// document and on the dictionary, so saving and content completion drive the two passes.
    /// </summary>
    internal SignatureWriter(Document3 doc, SignatureHandler signatureHandler, Certificate cert)
    {
        if (doc == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923614));
        }
        if (signatureHandler == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923591));
        }
        document = doc;
        handler = signatureHandler;
        certificate = cert;

        doc.apns(new Document3.StateChangedHandler(HandleEvent));
        dictionary.AddChangingHandler(new FrameHandler(HandleEvent));
    }

    /// <summary>
    /// Replaces the freshly created dictionary with the supplied one and leaves handler null. As a
    /// result the saving pass skips UpdateSignature, and the content pass uses the branch that
    /// copies a value already stored in the dictionary.
    /// </summary>
    internal SignatureWriter(Document3 doc, PropertyBag3 signatureDictionary)
    {
        if (doc == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923596));
        }
        document = doc;
        dictionary = signatureDictionary;
        doc.apns(new Document3.StateChangedHandler(HandleEvent));
        dictionary.AddChangingHandler(new FrameHandler(HandleEvent));
    }

    /// <summary>
    /// With no certificate, signing later depends on a renderer for a timestamp or on a subscriber
    /// to RaiseStateChanged.
    /// </summary>
    internal SignatureWriter(Document3 doc, SignatureHandler signatureHandler)
    {
        if (doc == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923709));
        }
        if (signatureHandler == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923682));
        }
        document = doc;
        handler = signatureHandler;
        doc.apns(new Document3.StateChangedHandler(HandleEvent));
        dictionary.AddChangingHandler(new FrameHandler(HandleEvent));
    }
    #endregion

    #region Properties
    public bool IsFlagSet()
    {
        return dictionary.IsVisible();
    }

    public void SetFlag(bool value)
    {
        dictionary.SetVisible(value);
    }
    #endregion

    #region Back Channel Method

    #region Update Signature
    /// <summary>
    /// The reference entry is added only when the handler certifies and this dictionary is the one
    /// the document's catalog entry points to. The remaining entries are always rewritten, so each
    /// save refreshes the signing date.
    /// </summary>
    void UpdateSignature()
    {
        if (handler.CheckCertified() && IsReferencedSignature())
        {
            AddReferenceEntry();
        }

        SetFilterEntry();
        SetSigningDate();
        SetConstantEntry();
        SetFormatEntry();
    }
    #endregion

    /// <summary>
    /// Each of these optional entries is written only when the handler returns a non-null value, so
    /// an earlier value stays unless it is replaced.
    /// </summary>
    void UpdateInfo()
    {
        SetLocationEntry();
        SetReasonEntry();
        SetSignerNameEntry();
        SetTitleEntry();
    }

    private void SetReasonEntry()
    {
        if (handler.GetReason() != null)
        {
            dictionary.SetEntry(StringResolver.Decode(-75570909), new TextValue(handler.GetReason()));
        }
    }

    private void SetSignerNameEntry()
    {
        if (handler.GetSignerName() != null)
        {
            dictionary.SetEntry(StringResolver.Decode(-75570894), new TextValue(handler.GetSignerName()));
        }
    }

    /// <summary>
    /// Only an external handler with a renderer and no certificate gets the second filter value.
    /// Every other case writes the first one.
    /// </summary>
    private void SetFilterEntry()
    {
        if (certificate != null)
        {
            dictionary.SetKeyText(StringResolver.Decode(-75527449), StringResolver.Decode(-75619178));
        }
        else if (handler.GetRenderer() != null && handler.IsExternal)
        {
            dictionary.SetKeyText(StringResolver.Decode(-75527449), StringResolver.Decode(-75619156));
        }
        else
        {
            dictionary.SetKeyText(StringResolver.Decode(-75527449), StringResolver.Decode(-75619178));
        }
    }

    void SetTitleEntry()
    {
        if (handler != null && handler.Title != null)
        {
            dictionary.SetEntry(StringResolver.Decode(-75528125), handler.Title);
        }
    }

    /// <summary>
    /// The zone part is taken from the last six characters of DateTimeOffset.Now.ToString(), which
    /// is expected to end with an offset such as +02:00. From that example the code appends '+',
    /// '0', '2', the decoded separator, '0', '0' and the separator again, skipping the colon at
    /// Length - 3.
    /// </summary>
    private void SetSigningDate()
    {
        string date = string.Format(StringResolver.Decode(-75923691), System.DateTime.Now);
        var offset = System.DateTimeOffset.Now.ToString().ToCharArray();
        date += offset[offset.Length - 6];
        date += offset[offset.Length - 5];
        date += offset[offset.Length - 4];
        date += StringResolver.Decode(-75668445);
        date += offset[offset.Length - 2];
        date += offset[offset.Length - 1];
        date += StringResolver.Decode(-75668445);
        dictionary.SetEntry(StringResolver.Decode(-75685696), new TextValue(date));
    }

    private void SetLocationEntry()
    {
        if (handler.GetLocation() != null)
        {
            dictionary.SetEntry(StringResolver.Decode(-75570922), new TextValue(handler.GetLocation()));
        }
    }

    private void SetConstantEntry()
    {
        dictionary.SetKeyText(StringResolver.Decode(-75501114), StringResolver.Decode(-75923664));
    }

    /// <summary>
    /// Chooses the format value so it matches the path the content HandleEvent will take. The
    /// condition inside the aclw branch is the same one used there to pick ComputeChainSignature
    /// over ComputeSha1Signature, so the two must be changed together. CADES always gets its own
    /// value.
    /// </summary>
    private void SetFormatEntry()
    {
        if (certificate != null)
        {
            if (certificate.aclw)
            {
                // When aqxt() is false, the hash kind is forced to SHA1 before aqxr() is read
                // below and in ComputeChainSignature.
                if (handler.GetProperties().aqxt() == false)
                {
                    handler.GetProperties().aqxq(HashAlgorithmKind.SHA1);
                }
                if ((handler.GetProperties().aqxr() != 0 && IsKeyExportable()) || (handler.GetRenderer() != null || handler.GetProperties().aqxs() == Certificate2.CADES))
                {
                    dictionary.SetKeyText(StringResolver.Decode(-75570824), handler.GetProperties().aqxs() == Certificate2.CADES ? StringResolver.Decode(-75570936) : StringResolver.Decode(-75924284));
                }
                else
                {
                    dictionary.SetKeyText(StringResolver.Decode(-75570824), handler.GetProperties().aqxs() == Certificate2.CADES ? StringResolver.Decode(-75570936) : StringResolver.Decode(-75924254));
                }
            }
            else
            {
                dictionary.SetKeyText(StringResolver.Decode(-75570824), handler.GetProperties().aqxs() == Certificate2.CADES ? StringResolver.Decode(-75570936) : StringResolver.Decode(-75924284));
            }
        }
        else
        {
            if (handler.GetRenderer() != null && handler.IsExternal)
            {
                dictionary.SetKeyText(StringResolver.Decode(-75570824), StringResolver.Decode(-75938582));
            }
            else
            {
                dictionary.SetKeyText(StringResolver.Decode(-75570824), handler.GetProperties().aqxs() == Certificate2.CADES ? StringResolver.Decode(-75570936) : StringResolver.Decode(-75924284));
            }
        }
    }
    #endregion

    #region Front Method

    /// <summary>
    /// Reserves size * 2 + 2 zero bytes, for example 16384 gives 32770 and 8192 gives 16386. The
    /// doubling fits the later output, where acla writes two characters per byte, as the halved
    /// padding count in the content HandleEvent shows.
    /// </summary>
    private void WriteContentsPlaceholder(IValueAccessor writer)
    {
        writer.SetLabel(StringResolver.Decode(-75924236));
        contentsOffset = (int)writer.GetPosition();
        uint size = 16384U;
        if (certificate != null)
        {
            // The smaller room is used only with a certificate and no renderer. When a renderer
            // adds a timestamp, the larger size is kept.
            if (handler != null && handler.GetRenderer() == null)
            {
                size = 8192U;
            }
        }
        var placeholder = new byte[size * 2 + 2];
        writer.SetBytes(placeholder);
        // Everything between contentsOffset and contentsEnd is excluded from the signed byte
        // ranges.
        contentsEnd = (int)writer.GetPosition();
        writer.SetLabel(StringResolver.Decode(-75751888));
    }

    private void WriteByteRangePlaceholder(IValueAccessor writer)
    {
        writer.SetLabel(StringResolver.Decode(-75924347));
        byteRangeOffset = (int)writer.GetPosition();
        // The four numbers that WriteAt later writes, with their separators, must fit in the room
        // these 32 labels take, or they would run into the closing label.
        for (int index = 0; index < 32; index++)
        {
            writer.SetLabel(StringResolver.Decode(-75665965));
        }
        writer.SetLabel(StringResolver.Decode(-75924312));
    }

    /// <summary>
    /// Any failure, including a key that is not an RSACryptoServiceProvider so that the cast yields
    /// null, is reported as not exportable instead of being thrown.
    /// </summary>
    private bool IsKeyExportable()
    {
        bool exportPrivateKey = false;
        try
        {
            exportPrivateKey = (certificate.acmg().PrivateKey as System.Security.Cryptography.RSACryptoServiceProvider).CspKeyContainerInfo.Exportable;
        }
        catch
        {
            exportPrivateKey = false;
        }
        return exportPrivateKey;
    }

    /// <summary>
    /// Reads the catalog entry from document.apoe(), follows its indirect value and compares the
    /// result with this dictionary by Equals.
    /// </summary>
    private bool IsReferencedSignature()
    {
        PropertyBag3 entry = DocumentWriter2.UnwrapIndirect(document.apoe().GetValue(StringResolver.Decode(-75619217))) as PropertyBag3;
        PdfObject2 reference = DocumentWriter2.UnwrapIndirect(entry.GetValue(StringResolver.Decode(-75564811)));
        return dictionary.Equals(reference);
    }

    /// <summary>
    /// Writes two reference dictionaries inline. Each holds a 16-byte string whose position is
    /// recorded so the content HandleEvent can overwrite it, paired with a range array of that
    /// position and 34.
    /// </summary>
    private void WriteReferenceEntries(IValueAccessor writer)
    {
        if (IsReferencedSignature())
        {
            var root = writer.GetPayload().apoe();

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75759493)));
            writer.SetLabel(StringResolver.Decode(-75684667));
            writer.SetLabel(StringResolver.Decode(-75578629));
            writer.SetLabel(StringResolver.Decode(-75924314));

            PropertyBag3 transformParams = new PropertyBag3();
            transformParams[StringResolver.Decode(-75685825)] = new PdfName(StringResolver.Decode(-75924407));
            transformParams[StringResolver.Decode(-75685735)] = new NumericValue((int)handler.GetChangePolicy());
            transformParams[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75587904));
            writer.SetDescriptor(transformParams);

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924409)));

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75564811)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75527449)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75581859)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924375)));

            // The position is taken before the placeholder string is written, so it points at the
            // string itself.
            int position = (int)writer.GetPosition();
            firstReferenceOffset = position;

            writer.SetDescriptor(new TextValue(new byte[16]));

            var range = new ObjectArray2();
            range.Add(new NumericValue(position));
            range.Add(new NumericValue(34));

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924353)));
            writer.SetDescriptor(range);

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924480)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75933365)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75576503)));

            // Both references point back at the catalog object returned by the payload's apoe().
            ValueReference rootReference = new ValueReference(root);
            writer.SetLabel(StringResolver.Decode(-75665965));
            writer.SetDescriptor(rootReference);
            writer.SetLabel(StringResolver.Decode(-75578640));
            writer.SetLabel(StringResolver.Decode(-75578629));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75587904)));

            transformParams = new PropertyBag3();
            transformParams[StringResolver.Decode(-75685825)] = new PdfName(StringResolver.Decode(-75924407));
            ObjectArray2 fields = new ObjectArray2();
            // The field list holds the single name taken from the handler's session target.
            fields.Add(new TextValue(handler.GetSessionTarget().__nf22d0bd086c4994b1c4cbb27()));
            transformParams[StringResolver.Decode(-75577849)] = fields;
            transformParams[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75587904));
            transformParams[StringResolver.Decode(-75574825)] = new PdfName(StringResolver.Decode(-75924457));
            writer.SetDescriptor(transformParams);

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924409)));

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924447)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75527449)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75581859)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924375)));

            // The second reference repeats the first pattern, with the serialized page resources
            // as its target.
            position = (int)writer.GetPosition();
            secondReferenceOffset = position;

            writer.SetDescriptor(new TextValue(new byte[16]));

            range = new ObjectArray2();
            range.Add(new NumericValue(position));
            range.Add(new NumericValue(34));

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924353)));
            writer.SetDescriptor(range);

            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75924480)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75933365)));
            writer.SetDescriptor(new PdfName(StringResolver.Decode(-75576503)));
            writer.SetLabel(StringResolver.Decode(-75665965));
            writer.SetDescriptor(new ValueReference(root));
            writer.SetLabel(StringResolver.Decode(-75578640));
            writer.SetLabel(StringResolver.Decode(-75684651));
            writer.SetLabel(StringResolver.Decode(-75665965));
        }
    }

    /// <summary>
    /// Content pass. It writes the byte range, reads the two signed parts, obtains a signature and
    /// writes it over the contents room in place. The output must already hold the room left by the
    /// saving pass.
    /// </summary>
    private void HandleEvent(object sender, ContentEventArgs args)
    {
        if (sender == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75924432));
        }
        if (args == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75924017));
        }

        // The afbk value is saved and afbe is cleared while bytes are patched. It is put back at
        // the end so the surrounding state is unchanged.
        bool wasUpdated = document.apnu().afbk();
        document.apnu().afbe(false);

        BufferedWriter2 output = args.Content();
        // head holds bytes [0, contentsOffset) and tail holds bytes [contentsEnd, size), the two
        // signed parts around the gap.
        byte[] head = new byte[contentsOffset];
        int tailLength = (int)args.Content().GetSize() - contentsEnd;
        byte[] tail = new byte[tailLength];

        // Example: contentsOffset 1200, contentsEnd 33970 and size 40000 give tailLength 6030 and
        // the byte range 0 1200 33970 6030. The appended label must be one that int.Parse
        // tolerates.
        string byteRangeStart = StringResolver.Decode(-75924006);
        string firstLength = contentsOffset + StringResolver.Decode(-75665965);
        string secondStart = contentsEnd + StringResolver.Decode(-75665965);
        string secondLength = tailLength.ToString();

        // Each WriteAt returns the next offset, so the four strings land one after another from
        // byteRangeOffset. Because this happens before the tail is read, the signed bytes include
        // the final numbers.
        int position = WriteAt(output, byteRangeStart, byteRangeOffset);
        position = WriteAt(output, firstLength, position);
        position = WriteAt(output, secondStart, position);
        WriteAt(args.Content(), secondLength, position);

        byteRange = new long[] { 0, int.Parse(firstLength), int.Parse(secondStart), int.Parse(secondLength) };

        // SetPosition is followed by reads on the underlying stream, so the writer's position
        // change is what places those reads.
        stream = output.GetUnderlyingStream();
        output.SetPosition(0);
        stream.Read(head, 0, head.Length);
        output.SetPosition((long)contentsEnd);
        stream.Read(tail, 0, tail.Length);

        byte[][] parts = new byte[2][];
        parts[0] = head;
        parts[1] = tail;

        // Without credentials, the whole signed content is offered to subscribers through
        // RaiseStateChanged. A signature they place in the blob is used instead of one computed
        // here.
        SignatureBlob blob = null;
        if (handler != null && handler.GetCredentials() == null)
        {
            var combined = new byte[head.Length + tail.Length];
            head.CopyTo(combined, 0);
            tail.CopyTo(combined, head.Length);

            blob = new SignatureBlob(combined);
            handler.RaiseStateChanged(blob);
        }

        // Writes an opening label, the signature characters, zero bytes for the rest of the gap
        // (half the remaining character count, since each byte takes two characters) and a closing
        // label. This fills the room up to contentsEnd without moving any later byte.
        if (blob != null && blob.itt() != null)
        {
            string hex = TextValue.acla(blob.itt());
            args.Content().SetPosition((long)contentsOffset);
            args.Content().SetLabel(StringResolver.Decode(-75684075));
            args.Content().SetLabel(hex);
            int padding = (contentsEnd - (int)args.Content().GetPosition()) / 2;
            byte[] zeros = new byte[padding];
            args.Content().SetLabel(TextValue.acla(zeros));
            args.Content().SetLabel(StringResolver.Decode(-75684059));
        }
        else
        {
            // The reference strings are filled only for a certifying handler whose dictionary is
            // the referenced one, and only when WriteReferenceEntries has recorded a position.
            if (handler != null && handler.CheckCertified() == true && IsReferencedSignature() == true && firstReferenceOffset > 0)
            {
                PageSerializer serializer = new PageSerializer();
                byte[] serialized = serializer.Serialize(args.Content().GetPayload());
                args.Content().SetPosition((long)firstReferenceOffset);
                args.Content().SetDescriptor(new TextValue(serialized));

                PageSerializer pageSerializer = new PageSerializer();
                byte[] serializedPage = pageSerializer.SerializeResources((handler.GetSessionTarget().__nbd3c38190abe05eacd06bcb7() as PdfPage4));
                args.Content().SetPosition((long)secondReferenceOffset);
                args.Content().SetDescriptor(new TextValue(serializedPage));
            }

            if (certificate != null)
            {
                string signatureHex = string.Empty;

                // aclw follows the same condition as SetFormatEntry. Otherwise, when aclv is
                // false, the certificate object signs the two parts itself through aclz, and the
                // remaining case builds a chain signature.
                if (certificate.aclw)
                {
                    if ((handler.GetProperties().aqxr() != 0 && IsKeyExportable()) || (handler.GetRenderer() != null || handler.GetProperties().aqxs() == Certificate2.CADES))
                    {
                        signatureHex = TextValue.acla(ComputeChainSignature());
                    }
                    else
                    {
                        signatureHex = ComputeSha1Signature();
                    }
                }
                else if (certificate.aclv == false)
                {
                    var signatureValue = new TextValue(certificate.aclz(parts));
                    signatureHex = TextValue.acla(signatureValue.acle());
                }
                else
                {
                    signatureHex = TextValue.acla(ComputeChainSignature());
                }

                args.Content().SetPosition((long)contentsOffset);
                args.Content().SetLabel(StringResolver.Decode(-75684075));
                args.Content().SetLabel(signatureHex);
                int padding = (contentsEnd - (int)args.Content().GetPosition()) / 2;
                args.Content().SetLabel(TextValue.acla(new byte[padding]));
                args.Content().SetLabel(StringResolver.Decode(-75684059));

            }
            else if (certificate == null && (handler != null))
            {
                if (handler.GetRenderer() != null)
                {
                    string timestampHex = string.Empty;
                    timestampHex = TextValue.acla(ComputeTimestampSignature());

                    args.Content().SetPosition((long)contentsOffset);
                    args.Content().SetLabel(StringResolver.Decode(-75684075));
                    args.Content().SetLabel(timestampHex);
                    int padding = (contentsEnd - (int)args.Content().GetPosition()) / 2;
                    args.Content().SetLabel(TextValue.acla(new byte[padding]));
                    args.Content().SetLabel(StringResolver.Decode(-75684059));
                }
            }
            else
            {
                if (dictionary.ContainsKey2(StringResolver.Decode(-75671123)) == true)
                {
                    TextValue signatureValue = dictionary.GetValue(StringResolver.Decode(-75671123)) as TextValue;
                    args.Content().SetPosition((long)contentsOffset);
                    args.Content().SetBytes(signatureValue.ackz(output.GetPayload()));
                }
            }
        }
        document.apnu().afbe(wasUpdated);
    }

    /// <summary>
    /// Loads the whole output into memory and reads only the byte-range sections through
    /// SectionStream in 8192-byte chunks. It hashes them with SHA-1 and wraps the digest in a CMS,
    /// returned as acla text. The loop stops when Read returns 0 or less, which SectionStream does
    /// at the end of the last range.
    /// </summary>
    private string ComputeSha1Signature()
    {
        System.Security.Cryptography.HashAlgorithm sha1 = new System.Security.Cryptography.SHA1CryptoServiceProvider();
        stream.Position = 0;
        byte[] data = new byte[stream.Length];
        stream.Read(data, 0, (int)stream.Length);
        stream.Position = 0;
        int[] range = new int[4];

        for (int i = 0; i < 4; i++)
        {
            range[i] = (int)byteRange[i];
        }
        var section = new SectionStream(null, data, range);

        int read = 0;
        var buffer = new byte[8192];
        while ((read = section.Read(buffer, 0, 8192)) > 0)
        {
            sha1.TransformBlock(buffer, 0, read, buffer, 0);
        }
        sha1.TransformFinalBlock(buffer, 0, 0);
        // detached is false, so the digest itself becomes the encapsulated content of the CMS.
        byte[] signature = CreateCmsSignature(sha1.Hash, certificate.acmg(), false);

        byte[] copy = new byte[signature.Length];
        Array.Copy(signature, 0, copy, 0, signature.Length);
        return TextValue.acla(copy);
    }

    /// <summary>
    /// Builds an attached SignedCms over the given bytes. When a renderer is present, it adds a
    /// timestamp as an unsigned attribute under the decoded OID.
    /// </summary>
    private byte[] CreateCmsSignature(byte[] digest, System.Security.Cryptography.X509Certificates.X509Certificate2 signingCertificate, bool detached)
    {
        var cms = new System.Security.Cryptography.Pkcs.SignedCms(new System.Security.Cryptography.Pkcs.ContentInfo(digest), detached);
        var signer = new System.Security.Cryptography.Pkcs.CmsSigner(signingCertificate);

        System.Security.Cryptography.X509Certificates.X509Chain chain = new System.Security.Cryptography.X509Certificates.X509Chain();
        chain.Build(signingCertificate);
        // With more than one chain element, the intermediates are included and the root left out.
        // A single element means only the signing certificate is embedded.
        if (chain.ChainElements.Count > 1)
        {
            signer.IncludeOption = System.Security.Cryptography.X509Certificates.X509IncludeOption.ExcludeRoot;
        }
        else
        {
            signer.IncludeOption = System.Security.Cryptography.X509Certificates.X509IncludeOption.EndCertOnly;
        }

        if (handler.GetRenderer() != null)
        {
            // The timestamp request is built from the digest through Handshake and passed to the
            // renderer. The response is encoded with TlvWriter into the bytes stored in the
            // attribute.
            var packet = digest;
            var built = new Handshake(true).BuildPacket(packet);
            packet = built;
            EncodedValue timestamp = SignedPackage.abdn(handler.GetRenderer().arsy(packet), handler.GetRenderer().arsy());
            siok.MemoryStream buffer = new siok.MemoryStream();
            TlvWriter tlvWriter = new TlvWriter(buffer);
            timestamp.WriteTo(tlvWriter);
            byte[] encodedTimestamp = buffer.ToArray();
            tlvWriter.akrs.Dispose();
            buffer.Dispose();
            System.Security.Cryptography.AsnEncodedData attribute = new System.Security.Cryptography.Pkcs.Pkcs9AttributeObject(new System.Security.Cryptography.Oid(StringResolver.Decode(-75935611)), encodedTimestamp);
            signer.UnsignedAttributes.Add(attribute);
        }
        // silent is false, so the platform may prompt the user, for example for a smart-card PIN,
        // while signing.
        cms.ComputeSignature(signer, false);
        byte[] encoded = cms.Encode();

        return encoded;
    }

    /// <summary>
    /// Builds the signature with ChainSource, using one of two key sources. When aclw is false, it
    /// uses the first alias in aclu that passes aqlm and whose entry's nel() flag is set. When aclw
    /// is true, it uses the records in aclx with a CertificateSigner. The byte-range sections are
    /// then hashed and passed through chain.rui.
    /// </summary>
    private byte[] ComputeChainSignature()
    {
        string hashName, certificateHashName;
        int index;
        string keyHash = string.Empty;
        Signer keySigner = null;
        CertificateSigner certificateSigner = null;

        ICollection<Record> records = new List<Record>();
        if (!certificate.aclw)
        {
            string alias = string.Empty;
            foreach (string entryName in certificate.aclu.aqll())
            {
                if (certificate.aclu.aqlm(entryName))
                {
                    CertificateEntry entry = certificate.aclu.aqlk(entryName);
                    if (entry.nel().GetFlag())
                    {
                        alias = entryName;
                        break;
                    }
                }
            }

            CompositeKey compositeKey = certificate.aclu.aqlk(alias).nel() as CompositeKey;
            foreach (ObjectWrapper wrapper in certificate.aclu.aqlo(alias))
            {
                records.Add(wrapper.GetWrapped());
            }
            if (records.Count > 1)
            {
                singleCertificate = false;
            }
            // With no properties the default name is used, the same one GetHashName returns for
            // unmapped kinds.
            hashName = handler.GetProperties() != null ? GetHashName(handler.GetProperties().aqxr()) : StringResolver.Decode(-75934110);
            Signer signer = new Signer(compositeKey, hashName);
            keyHash = signer.GetKeyHash();
            keySigner = signer;
        }
        else
        {
            for (index = 0; index < certificate.aclx.Length; index++)
            {
                records.Add(certificate.aclx[index]);
            }
            // A non-exportable key, or missing properties, fixes the hash name to the one
            // GetHashName uses for SHA1, whatever aqxr() says.
            certificateHashName = handler.GetProperties() != null && IsKeyExportable() ? GetHashName(handler.GetProperties().aqxr()) : StringResolver.Decode(-75934122);
            certificateSigner = new CertificateSigner(certificate.acmg(), certificateHashName);
            keyHash = certificateSigner.HashName();
        }
        ChainSource chain = new ChainSource(null, records, keyHash, false);
        IRandomAccessStream source = CopyStream();
        // Each pair of byteRange becomes a SubStream over an in-memory copy of the output. Joined,
        // they give exactly the signed bytes without the contents gap.
        IRandomAccessStream[] sections = new IRandomAccessStream[byteRange.Length / 2];
        for (int i = 0; i < byteRange.Length; i += 2)
        {
            sections[i / 2] = new SubStream(source, byteRange[i], byteRange[i + 1]);
        }

        siok.Stream content = new SourceStream(new ConcatenatedStream(sections));

        ResourceReader reader = new ResourceReader();
        byte[] digest = reader.ReadEntry(content, keyHash);
        // The calls must stay in this order. The digest first yields the attributes to be signed.
        // Their signature is then handed back to the chain with the nonce or algorithm, and only
        // then is the final encoding produced with the renderer and format.
        byte[] attributes = chain.rui(digest, null, null, handler.GetProperties().aqxs());

        if (!certificate.aclw)
        {
            byte[] signedAttributes = keySigner.Sign(attributes);
            chain.rui(signedAttributes, null, keySigner.GetNonce());
        }
        else
        {
            byte[] signedAttributes = certificateSigner.SignData2(attributes);
            chain.rui(signedAttributes, null, certificateSigner.SignatureAlgorithm());
        }

        byte[] encoded = null;
        encoded = chain.rui(digest, handler.GetRenderer(), handler.GetProperties().aqxs(), keyHash);

        byte[] copy = new byte[encoded.Length];
        Array.Copy(encoded, 0, copy, 0, encoded.Length);
        return copy;
    }

    /// <summary>
    /// Maps the kind to a decoded hash name. Any kind without a case falls to the default name.
    /// </summary>
    private string GetHashName(HashAlgorithmKind kind)
    {
        string name;

        switch (kind)
        {
            case HashAlgorithmKind.SHA1:
                name = StringResolver.Decode(-75934122);
                break;
            case HashAlgorithmKind.SHA384:
                name = StringResolver.Decode(-75934084);
                break;
            case HashAlgorithmKind.SHA512:
                name = StringResolver.Decode(-75934194);
                break;
            case HashAlgorithmKind.RIPEMD160:
                name = StringResolver.Decode(-75934067);
                break;
            default:
                name = StringResolver.Decode(-75934110);
                break;
        }
        return name;
    }

    /// <summary>
    /// Timestamp-only path. A Signer built only from a hash name supplies the name and nonce, the
    /// byte-range sections are hashed as in ComputeChainSignature, and the renderer produces the
    /// encoded result.
    /// </summary>
    private byte[] ComputeTimestampSignature()
    {
        Signer signer = null;
        signer = new Signer(handler.GetProperties() != null ? GetHashName(handler.GetProperties().aqxr()) : StringResolver.Decode(-75934110));
        string keyHash = signer.GetKeyHash();

        ChainSource chain = new ChainSource(keyHash, false);
        IRandomAccessStream source = CopyStream();
        IRandomAccessStream[] sections = new IRandomAccessStream[byteRange.Length / 2];
        for (int i = 0; i < byteRange.Length; i += 2)
        {
            sections[i / 2] = new SubStream(source, byteRange[i], byteRange[i + 1]);
        }

        siok.Stream content = new SourceStream(new ConcatenatedStream(sections));

        ResourceReader reader = new ResourceReader();
        byte[] digest = reader.ReadEntry(content, keyHash);
        chain.rui(digest, null, signer.GetNonce());
        byte[] encoded = null;
        encoded = chain.rui(digest, handler.GetRenderer());

        byte[] copy = new byte[encoded.Length];
        Array.Copy(encoded, 0, copy, 0, encoded.Length);
        return copy;
    }

    /// <summary>
    /// Copies the entire output stream into a byte array so that SubStream sections can read it at
    /// any offset.
    /// </summary>
    private IRandomAccessStream CopyStream()
    {
        byte[] data = new byte[stream.Length];
        stream.Position = 0;
        stream.Read(data, 0, (int)stream.Length);
        return new ByteArrayStream(data);
    }

    /// <summary>
    /// Returns offset plus text.Length as the next write position. This equals the bytes written
    /// only for ASCII text, which the digit strings are.
    /// </summary>
    private int WriteAt(BufferedWriter2 writer, string text, int offset)
    {
        var bytes = Encoding.UTF8.GetBytes(text);
        writer.SetPosition((long)offset);
        writer.GetUnderlyingStream().Write(bytes, 0, bytes.Length);
        return offset + text.Length;
    }

    /// <summary>
    /// Stores a one-element array holding a reference dictionary whose transform parameters carry
    /// the handler's change policy as a number. The same layout is written by hand in
    /// WriteReferenceEntries.
    /// </summary>
    private void AddReferenceEntry()
    {
        PropertyBag3 transformParams = new PropertyBag3();
        PropertyBag3 reference = new PropertyBag3();
        ObjectArray2 references = new ObjectArray2();
        int policy = (int)handler.GetChangePolicy();
        transformParams[StringResolver.Decode(-75685825)] = new PdfName(StringResolver.Decode(-75924407));
        transformParams[StringResolver.Decode(-75685735)] = new NumericValue(policy);
        transformParams[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75587904));
        reference[StringResolver.Decode(-75924409)] = new PdfName(StringResolver.Decode(-75564811));
        reference[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75581859));
        reference[StringResolver.Decode(-75587904)] = transformParams;
        references.Add(reference);
        dictionary.SetEntry(StringResolver.Decode(-75759493), references);
    }
    #endregion

    #region Saving method

    /// <summary>
    /// Saving pass. The dictionary raises events according to the current afbk value, its entries
    /// are refreshed when a certificate or handler exists, and the two rooms are written with afbe
    /// cleared, which is restored afterwards.
    /// </summary>
    private void HandleEvent(object sender, ContextEventArgs2 args)
    {
        bool isUpdated = document.apnu().afbk();
        dictionary.SetRaiseEvents(isUpdated);

        // Signature dictionary is updated according to user input
        if (certificate != null)
        {
            UpdateSignature();
            UpdateInfo();
        }
        else if (handler != null)
        {
            UpdateSignature();
            UpdateInfo();
        }

        document.apnu().afbe(false);
        // The contents room is written before the byte range room, so byteRangeOffset always lies
        // after contentsEnd, inside the second signed part.
        WriteContentsPlaceholder(args.Context());
        WriteByteRangePlaceholder(args.Context());

        document.apnu().afbe(isUpdated);
    }

    #endregion

    #region ISource Members

    /// <summary>
    /// Hands out the live dictionary, so entries set later by the Update methods appear in what
    /// callers hold.
    /// </summary>
    PdfObject2 ISource.Provide()
    {
        return dictionary;
    }

    #endregion

    private sealed partial class SectionStream : siok.Stream
    {
        #region Instance Fields
        /// <summary>
        /// Reused one-byte buffer through which ReadByte calls Read.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        readonly byte[] singleByte = new byte[1];
        /// <summary>
        /// When null, reads come from data. Otherwise the file is sought to the current position
        /// before each read.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        siok.FileStream file;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        byte[] data;
        /// <summary>
        /// Pairs of start and length in ascending, non-overlapping order, as the forward-only Read
        /// loop needs.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        int[] ranges;
        /// <summary>
        /// Absolute offset in the source. It jumps over gaps between ranges and never moves back.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        int position;
        #endregion

        #region Constructors
        internal SectionStream(siok.FileStream sourceFile, byte[] sourceData, int[] sourceRanges)
        {
            file = sourceFile;
            data = sourceData;
            ranges = sourceRanges;
        }
        #endregion

        #region Methods
        public override int ReadByte()
        {
            if (Read(singleByte, 0, 1) == 1)
            {
                return singleByte[0] & 0xff;
            }
            return -1;
        }

        /// <summary>
        /// Returns at most count bytes and never crosses a range end in one call. With ranges
        /// {0,1200,33970,6030}, reads run from 0 to 1200, then position jumps to 33970 and reads
        /// continue to 40000, after which the end test returns -1.
        /// </summary>
        public override int Read(byte[] buffer, int offset, int count)
        {
            if (buffer == null)
            {
                throw new ArgumentNullException();
            }
            if (offset < 0 || offset > buffer.Length || count < 0 || offset + count > buffer.Length || offset + count < 0)
            {
                throw new ArgumentOutOfRangeException();
            }
            if (count == 0)
            {
                return 0;
            }
            // The end is judged by the last pair alone, so that pair must end furthest along.
            if (position >= ranges[ranges.Length - 2] + ranges[ranges.Length - 1])
            {
                return -1;
            }
            for (int i = 0; i < ranges.Length; i += 2)
            {
                int start = ranges[i];
                int end = start + ranges[i + 1];
                if (position < start)
                {
                    position = start;
                }
                if (position >= start && position < end)
                {
                    var length = Math.Min(count, end - position);
                    if (file == null)
                    {
                        Array.Copy(data, position, buffer, offset, length);
                    }
                    else
                    {
                        file.Seek(position, siok.SeekOrigin.Begin);
                        nsm(buffer, offset, length);
                    }
                    position += length;
                    return length;
                }
            }
            return -1;
        }
        #endregion

        #region Stream Overrides
        /// <summary>
        /// Only reading is supported. Length and Position always report 0 and the other members do
        /// nothing, so callers must not rely on them.
        /// </summary>
        public override bool CanRead { get { return true; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return false; } }
        public override long Length { get { return 0; } }
        public override long Position { get { return 0; } set { } }
        public override void Flush() { }
        public override long Seek(long offset, siok.SeekOrigin origin) { return 0; }
        public override void SetLength(long value) { }
        public override void Write(byte[] buffer, int offset, int count) { }
        public override void WriteByte(byte value) { }
        #endregion
    }
}
