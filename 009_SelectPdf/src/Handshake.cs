/*
 * Builds a DER-encoded time-stamp request: version 1, a message imprint pairing an algorithm
 * identifier with the caller's hash, a fresh random nonce and the certificate-request flag.
 * GetSessionKey returns the nonce from the latest BuildPacket and is null before the first call.
 */
using System;
using System.Security.Cryptography;

internal sealed class Handshake : EncodedValue
{
	private IntegerValue version;

	private AlgorithmBlob algorithm;

	private BooleanValue certificateRequested;

	private byte[] nonce;

	internal byte[] GetSessionKey()
	{
		return nonce;
	}

	public Handshake(bool requestCertificate)
	{
		certificateRequested = new BooleanValue(requestCertificate);
		version = new IntegerValue(1L);
	}

	public byte[] BuildPacket(byte[] hashedData)
	{
		ValueNode algorithmIdentifier = new ValueNode(new ObjectIdentifierValue(StringResolver.Decode(-75933431)), (EncodedValue)BinaryChunk.reg);
		ElementList4 obj = new ElementList4(Array.Empty<DerEncodableBase>());
		byte[] array = new byte[8];
		RandomNumberGenerator.Create().GetBytes(array);
		// Clearing the top bit keeps the 8-byte integer positive, and a zero first byte becomes 1
		// so the value never begins with a zero byte.
		array[0] &= 127;
		if (array[0] == 0)
		{
			array[0] = 1;
		}
		nonce = array;
		obj.AddRange(new DerEncodableBase[1] { new IntegerValue(1L) });
		obj.AddRange(new DerEncodableBase[1] { new EncodableSequence(new DerEncodableBase[2]
		{
			algorithmIdentifier,
			new OctetStringValue(hashedData)
		}) });
		obj.AddRange(new DerEncodableBase[1] { new IntegerValue(array) });
		obj.AddRange(new DerEncodableBase[1] { certificateRequested });
		EncodableSequence sequence = new EncodableSequence(obj);
		return sequence.GetEncoded3();
	}
}
