/// <summary>
/// Maps each character to one byte by keeping its low eight bits, and each Body byte back to a
/// character from 0 to 255.
/// </summary>
internal sealed class Latin1Codec : Packet
{
	private static byte[] ToLatin1Bytes(string input)
	{
		byte[] array = new byte[input.Length];
		for (int i = 0; i != input.Length; i++)
		{
			array[i] = (byte)input[i];
		}
		return array;
	}

	public string ToLatin1String()
	{
		char[] array = new char[Body.Length];
		for (int i = 0; i != array.Length; i++)
		{
			array[i] = (char)(Body[i] & 0xFF);
		}
		return new string(array);
	}
}
