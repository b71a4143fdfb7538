/*
 * Wraps a string, optionally checked to hold only characters up to 127, and writes it as UTF-8
 * bytes under tag 22. IsEqualTo and the hash-based ContentLength both rest on ordinal equality of
 * the wrapped string, so they agree with each other.
 */
using System;
using System.Text;

namespace Select.Pdf
{
	internal sealed partial class AsciiName : NamedItem2
	{
		internal AsciiName(string @string, bool validate)
		{
			if (@string == null)
			{
				string text = StringResolver.Decode(-75931721);
				throw new ArgumentNullException(text);
			}
			if (validate && !AsciiName.IsAscii(@string))
			{
				string text = StringResolver.Decode(-75931838);
				throw new ArgumentException(text);
			}
			this.value = @string;
		}

		public override string GetDescription()
		{
			return this.value;
		}

		internal byte[] GetEncodedBytes()
		{
			return Encode(this.GetUtf8Bytes());
		}

		internal byte[] GetUtf8Bytes()
		{
			return Encoding.UTF8.GetBytes(this.value);
		}

		internal override void WriteTo(TlvWriter asn1OutputStream)
		{
			asn1OutputStream.WriteBytes(22, this.GetUtf8Bytes());
		}

		public override int ContentLength()
		{
			return this.value.GetHashCode();
		}

		protected override bool IsEqualTo(EncodedValue asn1Object)
		{
			AsciiName other = asn1Object as AsciiName;
			return other != null && this.value.Equals(other.value);
		}

		/// <summary>
		/// A null argument is returned as null rather than rejected, and any object that is not an
		/// AsciiName throws.
		/// </summary>
		internal static AsciiName FromObject(object obj)
		{
			if (obj == null || obj is AsciiName)
			{
				return (AsciiName)obj;
			}
			string text = StringResolver.Decode(-75586439);
			throw new ArgumentException(text);
		}

		internal static AsciiName FromSource(ResourceKey source, bool isExplicit)
		{
			EncodedValue @object = source.GetSourceKey();
			// When isExplicit is true, anything other than an AsciiName or null throws inside
			// FromObject. Otherwise a non-AsciiName value must be an OctetStringValue, and its
			// octets go to the one-argument constructor.
			if (isExplicit || @object is AsciiName)
			{
				return AsciiName.FromObject(@object);
			}
			return new AsciiName(((OctetStringValue)@object).GetOctets());
		}

		internal static bool IsAscii(string text)
		{
			for (int i = 0; i < text.Length; i++)
			{
				if (text[i] > '\u007f')
				{
					return false;
				}
			}
			return true;
		}

		private string value;
	}
}
