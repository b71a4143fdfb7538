/*
 * Builds a key-agreement envelope: the sender's key pair from the key provider is combined with
 * each recipient certificate's public key to agree a secret, that secret becomes a wrapping key,
 * and the content key is wrapped under it once per recipient. All four setters must run before
 * BuildEnvelope, which reads the algorithm, key material identifier, recipients and key provider.
 * For the CombinedAgreement algorithm an ephemeral pair is also generated and its public key info
 * is sent as user keying material.
 */
using System;
using System.Collections;
using System.IO;

sealed class EncryptedMessageBuilder
    : IBuilderFactory
{
    private static readonly KeyFormatter formatter = KeyFormatter.Instance;

    private ObjectIdentifier2 algorithm;

    private ObjectIdentifier2 keyMaterial;

    private IList recipients;

    private KeyPair keyProvider;

    internal void SetAlgorithm(ObjectIdentifier2 algorithm)
    {
        this.algorithm = algorithm;
    }

    internal void SetKeyMaterial(ObjectIdentifier2 keyMaterial)
    {
        this.keyMaterial = keyMaterial;
    }

    internal void SetRecipients(ICollection recipients)
    {
        this.recipients = ListFactory.CreateList(recipients);
    }

    internal void SetKeyProvider(KeyPair keyProvider)
    {
        this.keyProvider = keyProvider;
    }

    public CryptoStream BuildEnvelope(KeyParameter contentKey, RandomSource2 random)
    {
        Descriptor originator;

        byte[] keyBytes = contentKey.GetKey();
        AlgorithmCore publicKey = this.keyProvider.GetPublicKey();
        CipherParameter senderKey = this.keyProvider.GetPrivateKey();

        try
        {
            originator = new Descriptor(CreateKeyInfo(publicKey));
        }
        catch (IOException ex)
        {
            // A failure to encode the sender's public key info becomes CryptoException3, with the
            // inner exception's text appended to the message.
            throw new CryptoException3(StringTable.GetString(-1703195204) + ((ex == null) ? null : ex.ToString()));
        }

        ByteSupplier userKeyingMaterial = null;
        if (this.algorithm.GetIdentifier().Equals(AlgorithmNames.CombinedAgreement))
        {
            try
            {
                IModelSink generator = KeySizeHelper.CreateGenerator(this.algorithm);
                // The ephemeral pair is generated from parameters obtained from the sender's
                // public key.
                generator.SetSource((IPairSource)((Endpoint)(object)publicKey).CreateParameters(random));
                KeyPair ephemeralPair = generator.BuildPair();
                userKeyingMaterial = new ByteArrayWrapper((Asn1Object)new SecretKeyHolder(CreateKeyInfo(ephemeralPair.GetPublicKey()), (ByteSupplier)null));
                // From here senderKey bundles the static private key with the ephemeral private
                // and public keys, and every recipient agreement below uses this bundle.
                senderKey = new SecretKeyPair((KeyBlob)(object)senderKey, (KeyBlob)(object)ephemeralPair.GetPrivateKey(), (Endpoint)(object)ephemeralPair.GetPublicKey());
            }
            catch (IOException ex)
            {
                throw new CryptoException3(StringTable.GetString(-1703195281) + ((ex == null) ? null : ex.ToString()));
            }
            catch (EncodingException ex)
            {
                throw new CryptoException3(StringTable.GetString(-1703195361) + ((ex == null) ? null : ex.ToString()));
            }
        }

        // The agreement algorithm identifier carries, as its parameters, a sequence of the key
        // material identifier followed by DefaultCipher.Instance.
        DerSequence parameters = new DerSequence(new Asn1Object[] { this.keyMaterial, DefaultCipher.Instance });
        AlgorithmIdentifier2 agreementAlgorithm = new AlgorithmIdentifier2(this.algorithm, (Asn1Object)parameters);
        ItemList3 recipientInfos = new ItemList3();
        foreach (ChainElement recipient in this.recipients)
        {
            ElementChecker certificate;
            try
            {
                certificate = ElementChecker.GetInstance((object)Asn1Object2.Parse(recipient.GetData()));
            }
            catch (Exception)
            {
                // Any failure to parse a recipient's certificate is reported as ArgumentException,
                // and the underlying exception is not kept.
                throw new ArgumentException(StringTable.GetString(-1703195436));
            }
            ContentNode recipientId = new ContentNode(new AlgorithmId(certificate.GetIssuer(), certificate.GetSerialNumber().GetValue()));
            CipherParameter recipientKey = recipient.GetKey();
            if (this.algorithm.GetIdentifier().Equals(AlgorithmNames.CombinedAgreement))
            {
                // For the combined algorithm the recipient's single public key fills both slots of
                // KeyPair2.
                recipientKey = new KeyPair2((Endpoint)(object)recipientKey, (Endpoint)(object)recipientKey);
            }
            IBlockReader agreement = ProviderFactory.CreateProviderFor(this.algorithm, this.keyMaterial.GetIdentifier());

            agreement.Init((CipherParameter)new KeyHolder(senderKey, random));

            BigNumber secret = agreement.Compute(recipientKey);

            // KeySizeHelper gives a size in bits, so 128 becomes 16 bytes, and the agreed value is
            // turned into exactly that many bytes before it keys the wrapper.
            int keySize = KeySizeHelper.GetKeySize(this.keyMaterial) / 8;
            byte[] secretBytes = BlockCipher.ToFixedBytes(secret, keySize);
            KeyParameter wrapKey = KeyParameterFactory.Create(this.keyMaterial, secretBytes);
            IByteStream wrapper = formatter.GetWrapper(this.keyMaterial.GetIdentifier());
            wrapper.Init(true, (CipherParameter)new KeyHolder((CipherParameter)wrapKey, random));

            // The same content key bytes are wrapped separately for each recipient, and the
            // entries are added in recipient order.
            ByteSupplier encryptedKey = new ByteArrayWrapper(wrapper.Wrap(keyBytes, 0, keyBytes.Length));
            recipientInfos.Add((Asn1Object)new FrameReader(recipientId, encryptedKey));
        }
        return new CryptoStream(new SigningSource(originator, userKeyingMaterial, agreementAlgorithm, (ItemCollection)new DerSequence(recipientInfos)));
    }

    /// <summary>
    /// Used for both the sender's static and ephemeral public keys: the key's algorithm id, paired
    /// with DefaultCipher.Instance, plus the raw key data bytes.
    /// </summary>
    private static ExtensionSet2 CreateKeyInfo(AlgorithmCore key)
    {
        Operand operand = OperandFactory.Create(key);
        return new ExtensionSet2(new AlgorithmIdentifier2(operand.GetAlgorithm().GetAlgorithmId(), (Asn1Object)DefaultCipher.Instance), operand.GetKeyData().GetBytes());
    }
}
