/// <summary>
/// Works on a password-protected ASN.1 container. DecodeEnvelope parses bytes and re-encodes them
/// using a table-named encoding. DecryptWithPassword re-encodes the inner envelope content and
/// derives a key from the password, the scheme OID, the encrypted data, the iteration count and
/// those envelope bytes. It then rebuilds the encrypted part with a cipher keyed by the result and
/// returns the re-encoded container.
/// </summary>
internal sealed class PasswordProtector {
    public static byte[] DecodeEnvelope(byte[] data) {
        byte[] input = data;
        ContentEncoder2 content = new ContentEncoder2(ItemCollection.Wrap(Asn1Object2.FromBytes(input)));
        byte[] result = content.GetEncoded(StringTable.Get(-1703257625));
        return result;
    }

    public static byte[] DecryptWithPassword(byte[] data, char[] password) {
        ContentEncoder2 content = new ContentEncoder2(ItemCollection.Wrap(Asn1Object2.FromBytes(data)));
        Envelope envelope = content.GetEnvelope();
        Asn1Object2 inner = Asn1Object2.FromBytes(ByteSupplier.GetInstance(envelope.GetContent()).GetOctets());
        // The envelope's octets are replaced with the re-encoding of the object they contain. The
        // key derivation below reads the envelope bytes after this step, so the order matters.
        envelope = new Envelope(envelope.GetContentType(), new ByteArrayWrapper(inner.GetEncoded(StringTable.Get(-1703257625))));
        EncryptedContent encrypted = content.GetEncryptedContent();
        try {
            int iterations = encrypted.GetIterations().IntValue();
            byte[] envelopeBytes = ByteSupplier.GetInstance(envelope.GetContent()).GetOctets();
            // The derivation is fed the scheme's OID, the encrypted data, the iteration count and
            // the password.
            byte[] key = KeyDeriver.DeriveKey(encrypted.GetScheme().GetAlgorithm().GetId(), encrypted.GetEncryptedData(), iterations, password, false, envelopeBytes);
            encrypted = new EncryptedContent(new CipherStream(new AlgorithmIdentifier2(encrypted.GetScheme().GetAlgorithm().GetId(), DefaultCipher.Parameters), key), encrypted.GetEncryptedData(), iterations);
        }
        catch (global::System.Exception ex) {
            // Any failure during derivation or rebuilding becomes an IOException whose message
            // ends with the original exception text.
            throw new global::System.IO.IOException(StringTable.Get(-1703388146) + ex.ToString());
        }

        ContentEncoder2 result = new ContentEncoder2(envelope, encrypted);
        return result.GetEncoded(StringTable.Get(-1703257625));
    }
}
