/*
 * Represents an ASN.1 tagged object as a tag number, a constructed flag and content octets. The
 * octets come from raw parts, or from another object's encoding, or from the item encodings of a
 * list joined in order. Another object's encoding is kept whole when tagging is explicit and has
 * its header removed when it is implicit. Encode writes the octets back with identifier bits 0x40,
 * plus 0x20 when constructed. ToImplicitTag rewrites the object's own encoding under a new
 * one-byte identifier.
 */
using System;
using System.IO;
class TaggedObject
	: Asn1Object2
{
	private readonly bool			isConstructed;
	private readonly int			tag;
	private readonly byte[]	octets;
	internal TaggedObject(
		bool		isConstructed,
		int			tagNo,
		byte[]  octets)
	{
		this.isConstructed = isConstructed;
		this.tag = tagNo;
		this.octets = octets;
	}
	public TaggedObject(
		bool		explicitly,
		int			tagNo,
		Asn1Object obj)
	{
		Asn1Object2 primitive = obj.ekp();
		byte[] encoded = primitive.oui();
		this.isConstructed = Asn1Helper.xvo(explicitly, primitive);
		this.tag = tagNo;
		if (explicitly) {
			this.octets = encoded;
		} else {
			// Implicit tagging keeps only the contents, so the inner identifier and length bytes
			// are cut off; this assumes the identifier is the single byte at index 0.
			int lenBytes = GetLengthOfHeader(encoded);
			byte[] tmp = new byte[encoded.Length - lenBytes];
			Array.Copy(encoded, lenBytes, tmp, 0, tmp.Length);
			this.octets = tmp;
		}
	}
	public TaggedObject(
		int		tagNo,
		ItemList3 vec)
	{
		this.tag = tagNo;
		this.isConstructed = true;
		MemoryStream bOut = new MemoryStream();
		for (int i = 0; i != vec.evp(); i++) {
			try {
				byte[] bytes = vec[i].oui();
				bOut.Write(bytes, 0, bytes.Length);
			} catch (IOException e) {
				throw new InvalidOperationException(StringTable.qdu(-1703253339), e);
			}
		}
		this.octets = bOut.ToArray();
	}
	/// <summary>
	/// Counts the identifier and length bytes from the byte at index 1: 0x05 gives 2, 0x80
	/// (indefinite length) gives 2, and 0x82 gives 2 + 2 = 4. More than four length bytes throws.
	/// </summary>
	private int GetLengthOfHeader(byte[] data)
	{
		int length = data[1];
		if (length == 128) {
			return 2; // indefinite-length encoding
		}
		if (length > 127) {
			int size = length & 127;
			if (size > 4) {
				throw new InvalidOperationException(StringTable.qdu(-1703256095) + size);
			}
			return size + 2;
		}
		return 2;
	}
	public bool IsConstructedForm()
	{
		return this.isConstructed;
	}
	public byte[] GetContents()
	{
		return this.octets;
	}
	public int GetTagNumber()
	{
		return this.tag;
	}
	public Asn1Object2 ToAsn1Object()
	{
		return Asn1Object2.ixv(GetContents());
	}
	/// <summary>
	/// Replace writes the new tag as a single identifier byte, which can only hold tag numbers
	/// below 31.
	/// </summary>
	public Asn1Object2 ToImplicitTag(int tagNo)
	{
		if (tagNo >= 31)
		{
			throw new IOException(StringTable.qdu(-1703253426));
		}
		byte[] orig = ouh();
		byte[] tmp = Replace(tagNo, orig);
		if ((orig[0] & 0x20) != 0)
		{
			// setting the constructed bit
			tmp[0] |= 0x20;
		}
		return Asn1Object2.ixv(tmp);
	}
	internal override void Encode(
		EncodingWriter			w)
	{
		int cFlag = 0x40;
		if (isConstructed)
		{
			cFlag |= 0x20;
		}
		w.adah(cFlag, tag, octets);
	}
	protected override bool IsEqualTo(
		Asn1Object2			obj)
	{
		if (!(obj is TaggedObject))
			return false;

		TaggedObject other = (TaggedObject)obj;

		return isConstructed == other.isConstructed && tag == other.tag && ArrayUtil.umn(octets, other.octets);
	}
	protected override int GetHashCode()
	{
		return isConstructed.GetHashCode() ^ tag ^ ArrayUtil.umn(octets);
	}
	/// <summary>
	/// Skips the original identifier, following bytes with bit 0x80 set when it is a high tag
	/// number (0x1F 0x81 0x05 leaves index at 3), then puts tagNo in front of the remaining bytes.
	/// </summary>
	private byte[] Replace(
		int		tagNo,
		byte[]  orig)
	{
		int tmp = orig[0] & 0x1f;
		int index = 1;

		//
		// a high tag number.
		//
		if (tmp == 0x1f)
		{
			int b = orig[index++];
			// X.690-0207 8.1.2.4.2
			// "c) bits 7 to 1 of the first subsequent octet shall not all be zero."
			if ((b & 0x7F) == 0)
			{
				throw new IOException(StringTable.qdu(-1703258009));
			}

			while ((b & 0x80) != 0)
			{
				b = orig[index++];
			}
		}

		int tmp2 = orig.Length - index;
		byte[] tmp3 = new byte[1 + tmp2];

		tmp3[0] = (byte)tagNo;
		Array.Copy(orig, index, tmp3, 1, tmp2);

		return tmp3;
	}
}
