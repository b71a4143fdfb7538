/// <summary>
/// Byte stream contract: reads strings, ints, lengths and byte ranges; writes bytes; flushes.
/// </summary>
internal interface ByteSink
{
	string ReadString();
	int ReadInt32();
	int ReadLength();
	void WriteByte(byte value);
	void WriteBytes(byte[] buffer, int offset, int count);
	void ReadBytes(byte[] buffer, int offset, int count);
	int WriteFrom(byte[] buffer, int offset);
	void Flush();
}
