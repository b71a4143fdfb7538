/// <summary>
/// Maps a compression level to one of five shared preset instances that the static constructor
/// creates once, each holding a name read from the string table. ForLevel returns the instance for
/// the four known levels and the default preset for any other value, so the same level always
/// yields the same object. Describe puts a fixed prefix before the stored name, and DisplayName
/// returns the same string for every preset.
/// </summary>
internal sealed class CompressionPreset : INameProvider, ITitleProvider
{
	private static readonly CompressionPreset HighCompression;

	private static readonly CompressionPreset MidCompression;

	private static readonly CompressionPreset LowCompression;

	private static readonly CompressionPreset LosslessCompression;

	private static readonly CompressionPreset DefaultCompression;

	private readonly string name;

	static CompressionPreset()
	{
		HighCompression = new CompressionPreset(StringTable.qdu(-1702906194));
		MidCompression = new CompressionPreset(StringTable.qdu(-1702906185));
		LowCompression = new CompressionPreset(StringTable.qdu(-1702906279));
		LosslessCompression = new CompressionPreset(StringTable.qdu(-1702906269));
		DefaultCompression = new CompressionPreset(StringTable.qdu(-1702906360));
	}

	private CompressionPreset(string name)
	{
		this.name = name;
	}

	public static CompressionPreset ForLevel(m level)
	{
		switch (level)
		{
		case m.LOSSLESS_COMPRESSION:
			return LosslessCompression;
		case m.LOW_COMPRESSION:
			return LowCompression;
		case m.MID_COMPRESSION:
			return MidCompression;
		case m.HIGH_COMPRESSION:
			return HighCompression;
		default:
			return DefaultCompression;
		}
	}

	public string Describe()
	{
		return StringTable.qdu(-1702906345) + name;
	}

	public string DisplayName()
	{
		return StringTable.qdu(-1702906314);
	}
}
