/*
 * Recovers the content key for one recipient of a key-agreement entry. CollectEntries makes one
 * record per recipient key in a SigningSource, and all of these records share that source's
 * originator and keying material. ProcessInput takes the recipient's private key, then
 * GetSenderPublicKey finds the originator's public key, CalculateAgreedKey derives a wrapping key
 * from the two, and UnwrapSessionKey opens the encrypted key. The base class turns the resulting
 * session key into content, and failures along this path surface as CertificateException.
 */
using System;
using System.Collections;
using System.IO;

/// <summary>
/// Recipient entry whose content key is wrapped with a key agreed between originator and recipient
/// </summary>
internal sealed class KeyAgreementRecord : RecordBase
{
    private SigningSource source;
    private ByteSupplier encryptedKey;

    /// <summary>
    /// The key-encryption algorithm comes from the shared source, so all records of one source use
    /// the same agreement and wrap algorithms.
    /// </summary>
    internal KeyAgreementRecord(SigningSource source, Signature recipient, ByteSupplier encryptedKey, IContentProvider provider) : base(source.GetKeyAlgorithm(), provider)
    {
        this.source = source;
        this.recipientId = recipient;
        this.encryptedKey = encryptedKey;
    }

    /// <summary>
    /// A recipient named by issuer and serial number gets those fields, and any other recipient is
    /// taken as named by key identifier. An IOException becomes an ArgumentException, and entries
    /// added before the failure stay in the list.
    /// </summary>
    internal static void CollectEntries(IList entries, SigningSource source, IContentProvider provider)
    {
        try
        {
            foreach (object item in source.GetRecipientKeys())
            {
                FrameReader reader = FrameReader.GetInstance(((Asn1Object)item).ToPrimitive());
                Signature recipient = new Signature();
                ContentNode identifier = reader.GetIdentifier();
                AlgorithmId issuerSerial = identifier.GetIssuerSerial();
                if (issuerSerial != null)
                {
                    recipient.SetIssuer(issuerSerial.GetIssuer());
                    recipient.SetSerialNumber(issuerSerial.GetSerialNumber().GetValue());
                }
                else
                {
                    EncryptionInfo keyId = identifier.GetKeyIdentifier();
                    recipient.SetKeyIdentifier(keyId.GetPrimary().GetOctets());
                }
                entries.Add(new KeyAgreementRecord(source, recipient, reader.GetEncryptedKey(), provider));
            }
        }
        catch (IOException ex)
        {
            throw new ArgumentException(StringTable.Get(-1703195495), ex);
        }
    }

    /// <summary>
    /// An originator that carries its key inline is decoded directly. Otherwise an identifier is
    /// built from the issuer and serial number or from the subject key id, and it is passed to
    /// GetPublicKeyFromIdentifier.
    /// </summary>
    private AlgorithmCore GetSenderPublicKey(AlgorithmCore receiverKey, Descriptor originator)
    {
        ExtensionSet2 originatorKey = originator.GetOriginatorKey();
        if (originatorKey != null)
        {
            return this.GetPublicKeyFromPart(receiverKey, originatorKey);
        }
        AttributeSet2 originatorId = new AttributeSet2();
        AlgorithmId issuerSerial = originator.GetIssuerSerial();
        if (issuerSerial != null)
        {
            originatorId.SetIssuer(issuerSerial.GetIssuer());
            originatorId.SetSerialNumber(issuerSerial.GetSerialNumber().GetValue());
        }
        else
        {
            FieldSet keyId = originator.GetSubjectKeyId();
            originatorId.SetKeyIdentifier(keyId.GetBytes());
        }
        return this.GetPublicKeyFromIdentifier(originatorId);
    }

    /// <summary>
    /// The originator's key bytes are decoded under the recipient key's algorithm identifier, so
    /// both keys must share the same parameters, such as the same curve.
    /// </summary>
    private AlgorithmCore GetPublicKeyFromPart(AlgorithmCore receiverKey, ExtensionSet2 originatorKey)
    {
        AlgorithmIdentifier2 algorithm = ChainHelper.CreateKeyInfo(receiverKey).GetAlgorithm();
        return PublicKeyReader.ReadPublicKey(new Operand(algorithm, originatorKey.GetPublicKey().GetBytes()));
    }

    private AlgorithmCore GetPublicKeyFromIdentifier(AttributeSet2 originatorId)
    {
        throw new CertificateException(StringTable.Get(-1703195569));
    }

    private KeyParameter CalculateAgreedKey(string wrapAlgorithm, AlgorithmCore senderKey, AlgorithmCore receiverKey)
    {
        ObjectIdentifier2 agreementAlgorithm = this.keyEncryptionAlgorithm.GetAlgorithm();
        CipherParameter senderParameters = senderKey;
        CipherParameter receiverParameters = receiverKey;
        // For ECMQV, the ephemeral public key in the user keying material is decoded the same way
        // and paired with the originator's static key.
        if (agreementAlgorithm.GetIdentifier().Equals(AlgorithmNames.EcMqvSha1Kdf))
        {
            SecretKeyHolder keyingMaterial = SecretKeyHolder.GetInstance(Asn1Object2.FromByteArray(this.source.GetUserKeyingMaterial().GetOctets()));
            AlgorithmCore ephemeralKey = this.GetPublicKeyFromPart(receiverKey, keyingMaterial.GetEphemeralKey());
            senderParameters = new KeyPair2((Endpoint)senderParameters, (Endpoint)ephemeralKey);
            receiverParameters = new SecretKeyPair((KeyBlob)receiverParameters, (KeyBlob)receiverParameters);
        }
        IBlockReader agreement = ProviderFactory.CreateProviderFor(agreementAlgorithm, wrapAlgorithm);
        agreement.Init(receiverParameters);
        BigNumber agreedValue = agreement.CalculateAgreement(senderParameters);
        // The agreed value is turned into a key as long as the wrap algorithm's default size. For
        // example, 128 bits gives 16 bytes.
        int keySize = KeySizeHelper.GetDefaultKeySize(wrapAlgorithm) / 8;
        byte[] keyBytes = BlockCipher.IntegerToBytes(agreedValue, keySize);
        return KeyParameterFactory.CreateKeyParameter(wrapAlgorithm, keyBytes);
    }

    private KeyParameter UnwrapSessionKey(string wrapAlgorithm, KeyParameter agreedKey)
    {
        byte[] encryptedBytes = this.encryptedKey.GetOctets();
        IByteStream wrapper = TransformFactory.GetWrapper(wrapAlgorithm);
        // The false argument selects unwrapping. The recovered bytes are keyed for the content
        // algorithm, not the wrap algorithm.
        wrapper.Init(false, agreedKey);
        byte[] keyBytes = wrapper.Unwrap(encryptedBytes, 0, encryptedBytes.Length);
        return KeyParameterFactory.CreateKeyParameter(this.GetContentAlgorithmName(), keyBytes);
    }

    internal KeyParameter ProtectPayload(AlgorithmCore key)
    {
        try
        {
            // The wrap algorithm's OID is the first element of the key-encryption algorithm's
            // parameter sequence.
            string wrapAlgorithm = ObjectIdentifier2.FromObject(ItemCollection.GetInstance(this.keyEncryptionAlgorithm.GetParameters())[0]).GetIdentifier();
            AlgorithmCore senderKey = this.GetSenderPublicKey(key, this.source.GetOriginator());
            KeyParameter agreedKey = this.CalculateAgreedKey(wrapAlgorithm, senderKey, key);
            return this.UnwrapSessionKey(wrapAlgorithm, agreedKey);
        }
        catch (EncodingException ex)
        {
            throw new CertificateException(StringTable.Get(-1703192254), ex);
        }
        catch (CryptoException3 ex)
        {
            throw new CertificateException(StringTable.Get(-1703192212), ex);
        }
        catch (Exception ex)
        {
            throw new CertificateException(StringTable.Get(-1703195620), ex);
        }
    }

    public override Result ProcessInput(CipherParameter key)
    {
        // Only a private AlgorithmCore is accepted, because the agreement needs the recipient's
        // private half.
        if (!(key is AlgorithmCore))
        {
            throw new ArgumentException(StringTable.Get(-1703195586), StringTable.Get(-1703185429));
        }
        AlgorithmCore privateKey = (AlgorithmCore)key;
        if (!privateKey.IsPrivate())
        {
            throw new ArgumentException(StringTable.Get(-1703190640), StringTable.Get(-1703185440));
        }
        KeyParameter sessionKey = this.ProtectPayload(privateKey);
        return this.GetContentFromSessionKey(sessionKey);
    }
}
