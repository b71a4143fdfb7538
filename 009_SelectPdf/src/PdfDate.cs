/*
 * Holds a date as its stored text and converts it to DateTime values or ASCII bytes written under
 * a fixed tag. Parsing first rewrites the text into a normalized form: missing seconds or a
 * missing zone part are filled in, and any sign and offset are split apart. A second form adds a
 * prefix chosen from the first digit. Equality and the hash both use the exact stored text.
 */
using System;
using System.Text;
using System.Globalization;

internal class PdfDate : EncodedValue
{
	private string time;

	/// <summary>
	/// Text is rejected at construction if it cannot be parsed, with the format error rewrapped as
	/// an argument error.
	/// </summary>
	internal PdfDate(string value)
		: base()
	{
		if (value == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75932177));
		}
		time = value;
		try {
			this.ToDateTime();
		} catch (FormatException e) {
			throw new ArgumentException(StringResolver.Decode(-75932166) + e.Message);
		}
	}

	internal PdfDate(DateTime d_date)
		: base()
	{
		time = d_date.ToString(StringResolver.Decode(-75932281), DateTimeFormatInfo.InvariantInfo) + StringResolver.Decode(-75685461);
	}

	internal PdfDate(byte[] bytes)
		: base()
	{
		time = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length);
	}

	internal static PdfDate GetInstance(object obj)
	{
		// Null passes through as null.
		if (obj == null || obj is PdfDate) {
			return (PdfDate)obj;
		}
		throw new ArgumentException(StringResolver.Decode(-75586439));
	}
	
	internal static PdfDate GetInstance(ResourceKey element, bool explicitly)
	{
		EncodedValue value = element.GetSourceKey();
		PdfDate result;
		// An explicit tag, or a value that is already a date, is cast. Otherwise the raw octets
		// are read as ASCII date text.
		if (explicitly || value is PdfDate) {
			result = PdfDate.GetInstance((object)value);
		} else {
			result = new PdfDate(((OctetStringValue)value).GetOctets());
		}
		return result;
	}
	
	public DateTime ToDateTime()
	{
		return DateTime.ParseExact(this.ToNormalizedString(), StringResolver.Decode(-75932246), DateTimeFormatInfo.InvariantInfo).ToUniversalTime();
	}
	
	internal DateTime ToUtcDateTime()
	{
		return DateTime.ParseExact(this.ToPdfDateString(), StringResolver.Decode(-75932239), DateTimeFormatInfo.InvariantInfo).ToUniversalTime();
	}

	private byte[] ToAsciiBytes()
	{
		return System.Text.Encoding.ASCII.GetBytes(this.time);
	}
	
	internal override void WriteTo(TlvWriter writer)
	{
		writer.WriteBytes(23, ToAsciiBytes());
	}
	
	/// <summary>
	/// Comparison uses the exact text, so two texts for the same instant are still unequal.
	/// ContentLength hashes the same text to stay consistent with this.
	/// </summary>
	protected override bool IsEqualTo(EncodedValue other)
	{
		PdfDate date = other as PdfDate;
		return date != null && this.time.Equals(date.time);
	}

	public override int ContentLength()
	{
		return this.time.GetHashCode();
	}

	public override string ToString()
	{
		return this.time;
	}

	internal string ToPdfDateString()
	{
		string text = this.ToNormalizedString();
		// The prefix is picked by whether the first character is '5' or higher.
		return ((text[0] >= '5') ? StringResolver.Decode(-75511028) : StringResolver.Decode(-75511035)) + text;
	}
	
	internal string ToNormalizedString()
	{
		// Without a sign, an 11-character value keeps its first 10 characters, and any other value
		// keeps its first 12. A fixed suffix is added in both cases.
		if (this.time.IndexOf('-') < 0 && this.time.IndexOf('+') < 0) {
			if (this.time.Length == 11) {
				return this.time.Substring(0, 10) + StringResolver.Decode(-75932334);
			}
			return this.time.Substring(0, 12) + StringResolver.Decode(-75932320);
		} else {
			int num = this.time.IndexOf('-');
			if (num < 0) {
				num = this.time.IndexOf('+');
			}
			string text = this.time;
			// A sign three characters from the end has hours but no minutes, so a suffix is
			// appended first. The text is then split into the part before the sign, the sign with
			// two digits, and two more digits.
			if (num == this.time.Length - 3) {
				text += StringResolver.Decode(-75510831);
			}
			if (num == 10) {
				return text.Substring(0, 10) + StringResolver.Decode(-75932304) + text.Substring(10, 3) + StringResolver.Decode(-75686886) + text.Substring(13, 2);
			}
			return text.Substring(0, 12) + StringResolver.Decode(-75932404) + text.Substring(12, 3) + StringResolver.Decode(-75686886) + text.Substring(15, 2);
		}
	}
}
