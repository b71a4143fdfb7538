/*
 * Generates a content key once, at construction, and produces cipher-wrapping output streams that
 * all use that same key and algorithm identifier. GetParameters and GetEngine expose the
 * identifier and the key to callers that need them alongside the encrypted output.
 */
using System.IO;

/// <summary>
/// Creates a random content key and wraps output streams with the matching cipher.
/// </summary>
internal sealed class StreamCipher2 : IKeyedStorage, IStorage
{
    #region Fields

    private readonly KeyParameter m_keyParameter;
    private AlgorithmIdentifier2 m_algorithmIdentifier;

    #endregion

    #region Constructors

    public StreamCipher2(ObjectIdentifier2 algorithm, int keySize, RandomSource2 random)
    {
        // A missing random source is replaced with a new one rather than rejected.
        if (random == null)
        {
            random = new RandomSource2();
        }
        CipherResult result = CipherFactory.uiy(algorithm, random);
        m_keyParameter = new KeyParameter(result.kvt());
        // The size passed on is the generated key length in bits; for example, a 16-byte key gives
        // 128.
        m_algorithmIdentifier = KeyFactory.CreateKey(algorithm, m_keyParameter.hhh().Length * 8, random);
    }

    #endregion

    #region Methods

    public object GetParameters()
    {
        return m_algorithmIdentifier;
    }

    public IPositionedStream WrapStream(Stream output)
    {
        // Every call builds its cipher from the same stored key and identifier.
        object cipher = CipherUtilities.rms(true, m_keyParameter, m_algorithmIdentifier);
        if (cipher is ITextCodec)
        {
            cipher = new BlockModeAdapter((ITextCodec)cipher);
        }
        // Without a target stream, the output goes to an in-memory buffer.
        if (output == null)
        {
            output = new MemoryStream();
        }
        return new CryptoStreamWriter((IStringCodec)cipher, output);
    }

    public CipherParameter GetEngine()
    {
        return m_keyParameter;
    }

    #endregion
}
