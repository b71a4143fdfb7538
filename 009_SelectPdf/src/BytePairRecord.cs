/// <summary>
/// Reads a short version record: it skips two leading bytes, stores the third as Major, and stores
/// the value returned by ReadTagged as Minor.
/// </summary>
internal sealed class BytePairRecord : SourceReader
{
	private byte _major;
	private byte _minor;

	public byte GetMajor()
	{
		return _major;
	}

	public void SetMajor(byte dchtMajor)
	{
		_major = dchtMajor;
	}

	public byte GetMinor()
	{
		return _minor;
	}

	public void SetMinor(byte dchtMinor)
	{
		_minor = dchtMinor;
	}

	public override void Apply(BinaryDataReader2 dchtReader)
	{
		dchtReader.ReadByte2();
		dchtReader.ReadByte2();
		SetMajor(dchtReader.ReadByte2());
		SetMinor(dchtReader.ReadTagged());
	}
}
