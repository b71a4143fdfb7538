/*
 * Holds eight big integers in a fixed order and converts them to and from a nine-element encodable
 * sequence that begins with the integer 0.
 */
using System;
internal sealed class TextMetricsSet : DerEncodableBase
{
	private BigInteger firstValue;
	private BigInteger secondValue;
	private BigInteger thirdValue;
	private BigInteger fourthValue;
	private BigInteger fifthValue;
	private BigInteger sixthValue;
	private BigInteger seventhValue;
	private BigInteger eighthValue;
	/// <summary>
	/// Arguments are stored in order into the first to eighth values.
	/// </summary>
	internal TextMetricsSet(BigInteger version, BigInteger issuerAndSerialNumber, BigInteger digestAlgorithm, BigInteger authenticatedAttributes, BigInteger digestEncryptionAlgorithm, BigInteger encryptedDigest, BigInteger unathenticatedAttributes, BigInteger idsOfAttributeCertificates)
	{
		this.firstValue = version;
		this.secondValue = issuerAndSerialNumber;
		this.thirdValue = digestAlgorithm;
		this.fourthValue = authenticatedAttributes;
		this.fifthValue = digestEncryptionAlgorithm;
		this.sixthValue = encryptedDigest;
		this.seventhValue = unathenticatedAttributes;
		this.eighthValue = idsOfAttributeCertificates;
	}
	public TextMetricsSet(EncodableSequence seq)
	{
		// Element 0 must be the integer 0, or an ArgumentException is thrown. The sequence needs
		// at least nine elements, and element k fills value k.
		if (((BinaryValue)seq[0]).ToBuffer().IntValue() != 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75924972));
		}
		this.firstValue = ((BinaryValue)seq[1]).ToBuffer();
		this.secondValue = ((BinaryValue)seq[2]).ToBuffer();
		this.thirdValue = ((BinaryValue)seq[3]).ToBuffer();
		this.fourthValue = ((BinaryValue)seq[4]).ToBuffer();
		this.fifthValue = ((BinaryValue)seq[5]).ToBuffer();
		this.sixthValue = ((BinaryValue)seq[6]).ToBuffer();
		this.seventhValue = ((BinaryValue)seq[7]).ToBuffer();
		this.eighthValue = ((BinaryValue)seq[8]).ToBuffer();
	}
	internal BigInteger FirstValue()
	{
		return this.firstValue;
	}
	internal BigInteger SecondValue()
	{
		return this.secondValue;
	}
	internal BigInteger ThirdValue()
	{
		return this.thirdValue;
	}
	internal BigInteger FourthValue()
	{
		return this.fourthValue;
	}
	internal BigInteger FifthValue()
	{
		return this.fifthValue;
	}
	internal BigInteger SixthValue()
	{
		return this.sixthValue;
	}
	internal BigInteger SeventhValue()
	{
		return this.seventhValue;
	}
	internal BigInteger EighthValue()
	{
		return this.eighthValue;
	}
	public override EncodedValue GetMetadata()
	{
		// Writes the leading 0 and then the values in the same order the sequence constructor
		// reads them, so the two round-trip.
		return new ElementCollection2(new DerEncodableBase[9]
		{
			new BinaryValue(0),
			new BinaryValue(this.FirstValue()),
			new BinaryValue(this.SecondValue()),
			new BinaryValue(this.ThirdValue()),
			new BinaryValue(this.FourthValue()),
			new BinaryValue(this.FifthValue()),
			new BinaryValue(this.SixthValue()),
			new BinaryValue(this.SeventhValue()),
			new BinaryValue(this.EighthValue())
		});
	}
}
