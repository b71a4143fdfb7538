/*
 * Decodes run-length data: a byte n of 0–127 copies the next n+1 bytes, 129–255 repeats the next
 * byte 257−n times, and 128 ends decoding.
 */
using System.IO;
sealed class RunLengthDecoder : ArchiveTransform
{
	public override byte[] Encrypt(byte[] data, AttributeKey name, Value parms, AttributeSet attributes)
	{
		int i;
		byte n;
		MemoryStream odata = CreateOutputStream(attributes);

		for(i = 0; i < data.Length; ++i)
		{
			n = data[i];
			if(n == 128)		// EOD marker
				break;
			if(n >= 0 && n <= 127)	// case 0..127
			{
				n += 1;
				odata.Write(data, i + 1, n);
				i += n;
			}
			else if(n >= 129 && n <= 255)	// case 129..255
			{
				int c;
				++i;
				// For example, 0xFE gives 257 − 254 = 3 copies.
				n = (byte)(257 - (n & 0xff));
				for(c = 0; c < n; ++c)
					Extensions.WriteByte(odata, data[i]);
			}
		}
		return odata.ToArray();
	}
}
