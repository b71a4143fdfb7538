/*
 * Pairs one private key with an engine for byte transforms, choosing RSA, DSA or elliptic-curve
 * from the key's type. The constructor checks all inputs up front and configures the engine with
 * the codec. TransformBytes then runs the engine with that key, passing the extra data first when
 * the codec requires it.
 */
using System;

/// <summary>
/// Basic asymmetric cryptosystem
/// </summary>
internal sealed class AsymmetricTransform : ByteTransform
{
    protected readonly IObjectCodec options;
    protected readonly RecordSet2 keyStore;
    protected readonly AlgorithmCore payload;
    protected readonly ExtraData extras;
    protected readonly ISerializer engine;

    /// <summary>
    /// All checks run before the engine is built, so a bad argument never leaves a half-configured
    /// instance. Extra data is required only when BinaryIO.RequiresExtras reports that the codec
    /// needs it.
    /// </summary>
    public AsymmetricTransform(IObjectCodec codec, RecordSet2 store, AlgorithmCore key, ExtraData extraData)
    {
        if (store == null)
        {
            throw new ArgumentNullException(StringTable.Get(-1703178590));
        }

        if (store.IsEmpty())
        {
            throw new ArgumentException(StringTable.Get(-1703178397), StringTable.Get(-1703178561));
        }

        if (key == null)
        {
            throw new ArgumentNullException(StringTable.Get(-1703178681));
        }

        if (!key.IsPrivate())
        {
            throw new ArgumentException(StringTable.Get(-1703178465), StringTable.Get(-1703178660));
        }

        if (BinaryIO.RequiresExtras(codec) && extraData == null)
        {
            throw new ArgumentException(StringTable.Get(-1703178647), StringTable.Get(-1703178740));
        }

        if (key is RsaKey)
        {
            this.engine = new RsaEngine();
        }
        else if (key is DsaKey)
        {
            this.engine = new DsaEngine();
        }
        else if (key is KeyBlob)
        {
            this.engine = new EcEngine();
        }
        else
        {
            throw new ArgumentException(StringTable.Get(-1703178434) + ListFactory.GetTypeName(key), StringTable.Get(-1703178727));
        }
        this.engine.SetParameters(codec);
        this.options = codec;
        this.keyStore = store;
        this.payload = key;
        this.extras = extraData;
    }

    public override RecordSet2 KeyProvider
    {
        get
        {
            return this.keyStore;
        }
    }

    /// <summary>
    /// Encrypt
    /// </summary>
    public override byte[] TransformBytes(byte[] input)
    {
        // An engine failure surfaces as an AlertException that wraps the original exception.
        try
        {
            if (BinaryIO.RequiresExtras(this.options))
            {
                return this.engine.Transform(this.extras, this.payload, input);
            }
            return this.engine.Encrypt(this.payload, input);
        }
        catch (EngineException ex)
        {
            throw new AlertException(80, ex);
        }
    }

    public override ExtraData GetOutput
    {
        get
        {
            return this.extras;
        }
    }
}
