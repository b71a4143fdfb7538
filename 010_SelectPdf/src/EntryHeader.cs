/// <summary>
/// Parses a header entry from a ByteSource after the base header has read its part. The order is
/// one version byte, one length byte, that many name bytes, then a four-byte big-endian unsigned
/// count multiplied by 1000 into milliseconds. For example, bytes 00 00 01 2C give 300, stored as
/// 300000. A negative read inside the name raises IOException.
/// </summary>
internal sealed class EntryHeader : HeaderBase
{
	private int version;
	private byte[] nameBytes;
	private long durationMs;
	internal EntryHeader(ByteSource source) : base(source)
	{
		version = source.ReadByte();
		int length = source.ReadByte();
		nameBytes = new byte[length];
		for (int index = 0; index != length; index++)
		{
			int value = source.ReadByte();
			if (value < 0)
			{
				throw new System.IO.IOException(StringTable.qdu(-1703238101));
			}
			nameBytes[index] = (byte)value;
		}
		durationMs = (uint)(source.ReadByte() << 24 | source.ReadByte() << 16 | source.ReadByte() << 8 | source.ReadByte()) * 1000L;
	}

	public int GetVersion()
	{
		EntryHeader self = this;
		int result = self.version;
		return result;
	}

	public long GetDurationMs()
	{
		EntryHeader self = this;
		long result = self.durationMs;
		return result;
	}

	public string GetName()
	{
		EntryHeader self = this;
		string result = TextEncoding.rxq(self.nameBytes);
		return result;
	}

	public byte[] GetNameBytes()
	{
		EntryHeader self = this;
		byte[] result = ArrayUtil.umo(self.nameBytes);
		return result;
	}
}
