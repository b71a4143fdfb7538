/*
 * Turns hexadecimal text into bytes, two digits per byte with the first as the high nibble, so the
 * digits 4 and 1 give 0x41. Whitespace is skipped, byte 62 stops decoding, and any other non-hex
 * byte throws.
 */
using System.IO;

internal sealed class HexDecoder : ArchiveTransform
{
	public static byte[] Decode(byte[] data)
	{
		return Decode(data, new MemoryStream());
	}

	public override byte[] Encrypt(byte[] bytes, AttributeKey name, Value parms, AttributeSet filters)
	{
		MemoryStream baseStream = CreateOutputStream(filters);
		bytes = Decode(bytes, baseStream);
		return bytes;
	}

	private static byte[] Decode(byte[] data, MemoryStream output)
	{
		bool flag = true;
		int num = 0;
		for (int i = 0; i < data.Length; i++)
		{
			int num2 = data[i] & 0xFF;
			if (num2 == 62)
			{
				break;
			}
			if (CharClassifier.IsWhitespace(num2))
			{
				continue;
			}
			int num3 = ByteSink.GetHexValue(num2);
			if (num3 == -1)
			{
				throw new CryptoException4(StringTable.Get(-1702930768));
			}
			if (flag)
			{
				num = num3;
			}
			else
			{
				Extensions.WriteByte(output, (byte)((num << 4) + num3));
			}
			flag = !flag;
		}
		// An odd digit count leaves one nibble pending, written as a high nibble, so a lone A
		// gives 0xA0.
		if (!flag)
		{
			Extensions.WriteByte(output, (byte)(num << 4));
		}
		return output.ToArray();
	}
}
