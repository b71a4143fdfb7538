/// <summary>
/// Wraps a content key for one recipient. The algorithm named by keyName picks the cipher and its
/// IV length, and the key bytes are encrypted under wrappingKey with a fresh random IV. The OID and
/// IV are packed into the wrap algorithm identifier and combined with keyInfo into a RecipientInfo.
/// The three setters must be called before BuildEnvelope, which reads the fields without checks.
/// </summary>
internal sealed class KeyWrapper : IBuilderFactory {
    private AlgorithmIdentifier2 keyInfo;
    private KeyParameter wrappingKey;
    private string keyName;
    private static readonly KeyFormatter Formatter = KeyFormatter.Instance;

    internal void SetKeyInfo(AlgorithmIdentifier2 info) {
        keyInfo = info;
    }

    internal void SetWrappingKey(KeyParameter key) {
        wrappingKey = key;
    }

    internal void SetKeyName(string name) {
        keyName = name;
    }

    public CryptoStream BuildEnvelope(KeyParameter key, RandomSource2 random) {
        byte[] keyBytes = key.GetKey();
        string algorithm = Formatter.GetAlgorithmName(keyName);
        IByteStream cipher = Formatter.CreateCipher(algorithm);
        // The IV is 8 bytes for algorithms matching one table-named pattern and 16 bytes
        // otherwise, so its length follows the chosen cipher's block size.
        byte[] iv = new byte[ListFactory.Matches(algorithm, StringTable.Get(-1703192605)) ? 8 : 16];
        random.NextBytes(iv);
        CipherParameter parameters = new ParametersWithIv(wrappingKey, iv);
        cipher.Init(true, new KeyHolder(parameters, random));
        ByteSupplier wrapped = new ByteArrayWrapper(cipher.Process(keyBytes, 0, keyBytes.Length));
        // The OID and the IV travel together so the receiver can rebuild the same cipher to unwrap
        // the key.
        DerSequence sequence = new DerSequence(new Asn1Object[] { new ObjectIdentifier2(keyName), new ByteArrayWrapper(iv) });
        AlgorithmIdentifier2 algorithmId = new AlgorithmIdentifier2(AlgorithmIds.WrapAlgorithm, sequence);
        CryptoStream result = new CryptoStream(new RecipientInfo(keyInfo, algorithmId, wrapped));
        return result;
    }
}
