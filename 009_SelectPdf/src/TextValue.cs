/*
 * Holds a PDF text string that can be built from a plain string, from a string to re-encode, or
 * from raw bytes. Byte data starting with FE FF is read as big-endian UTF-16 after those two
 * marker bytes. Any other byte data goes through BytesToString. The string and byte constructors
 * mark the value as encoded. The plain-string constructor does not.
 */
using System;
using System.Text;

internal sealed partial class TextValue : PdfObject2, IFlagSource
{
	internal enum TextEncoding
	{
		None,
		ASCII,
		Unicode
	}
	private enum TextSource
	{
		StringValue,
		ByteBuffer
	}

	private bool isEncoded;

	private string text;

	private byte[] bytes;

	private bool hexMode;

	private TextEncoding encoding;

	private bool isConverted;

	private Holder holder;

	private bool isEncrypted;

	private int objectNumber;

	private int generation = -1;

	private bool isDirty;

	private DocumentWriter2 writer;

	private TextValue clone;

	private bool isChanged;

	internal bool needsEncryption;

	internal bool isHex;

	internal bool useUnicode = true;

	private byte[] rawBytes;

	public TextValue()
		: base()
	{
	}

	public TextValue(string s)
	{
		if (s == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582438));
		}
		// A leading U+FEFF marker is dropped and bytes stay unset, unlike an unmarked string,
		// whose bytes are produced by EncodeString.
		if (s.Length > 0 && s[0] == '\ufeff')
		{
			text = s.Substring(1);
			return;
		}
		text = s;
		bytes = EncodeString(s);
	}

	public TextValue(string s, bool raw)
	{
		if (s == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582447));
		}
		// A raw or empty string is kept verbatim. Any other string is turned into bytes and
		// decoded back, so text reflects the byte form.
		if (!raw && s != string.Empty)
		{
			bytes = StringToBytes(s);
			if (bytes.Length != 0)
			{
				// Example: FE FF 00 41 decodes the remaining two bytes as UTF-16BE and yields "A".
				if (bytes.Length > 1 && bytes[0] == 254 && bytes[1] == byte.MaxValue)
				{
					text = Encoding.BigEndianUnicode.GetString(bytes, 2, bytes.Length - 2);
				}
				else
				{
					text = BytesToString(bytes);
				}
			}
			else
			{
				// If StringToBytes produced no bytes, the original string is kept as the text.
				text = s;
			}
		}
		else
		{
			text = s;
		}
		isEncoded = true;
	}

	public TextValue(byte[] buf)
	{
		if (buf == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582420));
		}
		bytes = buf;
		// An empty buffer leaves text null while bytes holds the empty array.
		if (bytes.Length != 0)
		{
			if (bytes.Length > 1 && bytes[0] == 254 && bytes[1] == byte.MaxValue)
			{
				text = Encoding.BigEndianUnicode.GetString(bytes, 2, bytes.Length - 2);
			}
			else
			{
				text = BytesToString(bytes);
			}
		}
		isEncoded = true;
	}

	public static explicit operator TextValue(string s)
	{
		if (s == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582059));
		}
		return new TextValue(s);
	}
}
