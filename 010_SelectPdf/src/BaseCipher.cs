/// <summary>
/// Abstract cipher whose subclasses supply transformation, verification, stream creation and key
/// checks, each taking an ExtraData argument. The virtual overloads without it pass null, so
/// subclasses must accept a null ExtraData; SetParameters stores Parameters for subclasses to read.
/// </summary>
internal abstract class BaseCipher : ISerializer
{
	protected IObjectCodec Parameters;

	public abstract byte[] Transform(ExtraData extra, AlgorithmCore key, byte[] data);

	public abstract bool VerifyData(ExtraData extra, byte[] data, AlgorithmCore key, byte[] signature);

	public abstract IStringStream CreateEncryptor(ExtraData extra, AlgorithmCore key);

	public abstract IStringStream CreateDecryptor(ExtraData extra, AlgorithmCore key);

	public abstract bool IsKeySupported(AlgorithmCore key);

	public virtual void SetParameters(IObjectCodec parameters)
	{
		Parameters = parameters;
	}

	public virtual byte[] Encrypt(AlgorithmCore key, byte[] data)
	{
		return Transform(null, key, data);
	}

	public virtual bool VerifyData(byte[] data, AlgorithmCore key, byte[] signature)
	{
		return VerifyData(null, data, key, signature);
	}

	public virtual IStringStream CreateEncryptor(AlgorithmCore key)
	{
		return CreateEncryptor(null, key);
	}

	public virtual IStringStream CreateDecryptor(AlgorithmCore key)
	{
		return CreateDecryptor(null, key);
	}
}
