/*
 * Signs a stream of written bytes, feeding each byte both to a signer stream built from the key
 * algorithm and cipher suite and to a separate digest buffer. StartHandshake must run first,
 * because it sets the type and revision and starts the signer. Bytes then arrive through WriteByte
 * or WriteBytes, and type 1 has its line endings rewritten to CR LF. Finish writes a version-4
 * header of attributes and a trailer, closes the signer, and packs the signature, its attributes
 * and two digest bytes into a DataWriter. The FinishWith methods first write framed records or
 * fields.
 */
using System;
using System.IO;

internal sealed class HandshakeWriter
{
	/// <summary>
	/// A shared empty array, so the attribute lists are never null and need no null checks.
	/// </summary>
	private static readonly Packet[] EmptyAttributes = new Packet[0];

	private KeyAlgorithm keyAlgorithm;
	private CipherSuite cipherSuite;
	private RevisionRecord revision;
	private IStringStream signerStream;
	private IByteBuffer digestBuffer;
	private int type;
	/// <summary>
	/// Holds the previous byte seen in text mode, so a CR LF pair can be told apart from a lone LF.
	/// </summary>
	private byte lastByte;

	private Packet[] extraAttributes = EmptyAttributes;
	private Packet[] attributes = EmptyAttributes;

	public HandshakeWriter(KeyAlgorithm keyAlgorithm, CipherSuite cipherSuite)
	{
		this.keyAlgorithm = keyAlgorithm;
		this.cipherSuite = cipherSuite;
		this.digestBuffer = HashUtilities.qdk(KeyMaterialFactory.aaeu(cipherSuite));
		this.signerStream = HashFactory.yvl(KeyMaterialFactory.aaeu(keyAlgorithm, cipherSuite));
	}

	public void StartHandshake(int type, RevisionRecord revision)
	{
		StartHandshake(type, revision, null);
	}

	public void StartHandshake(int type, RevisionRecord revision, RandomSource2 random)
	{
		this.revision = revision;
		this.type = type;
		try
		{
			CipherParameter parameters = revision.GetDescriptor();
			// When a random source is given, the descriptor is wrapped with it in a KeyHolder
			// before the signer begins.
			if (random != null)
			{
				parameters = new KeyHolder(revision.GetDescriptor(), random);
			}
			signerStream.Begin(true, parameters);
		}
		catch (CryptoException3 e)
		{
			throw new PipelineException(StringTable.qdu(-1703237164), e);
		}
		digestBuffer.ewi();
		// Cleared so that a leading LF is not mistaken for the second half of a CR LF pair.
		lastByte = 0;
	}

	public void WriteByte(byte value)
	{
		if (type == 1)
		{
			WriteTextByte(value);
			return;
		}
		UpdateByte(value);
	}

	/// <summary>
	/// Normalizes line endings: CR becomes CR LF, an LF straight after a CR is dropped, and a lone
	/// LF becomes CR LF. For example, the bytes 'a', 10, 'b' and the bytes 'a', 13, 10, 'b' both
	/// reach the signer as 'a', 13, 10, 'b'.
	/// </summary>
	private void WriteTextByte(byte value)
	{
		if (value == 13)
		{
			WriteLineEnding();
		}
		else if (value == 10)
		{
			if (lastByte != 13)
			{
				WriteLineEnding();
			}
		}
		else
		{
			UpdateByte(value);
		}
		lastByte = value;
	}

	private void WriteLineEnding()
	{
		UpdateByte(13);
		UpdateByte(10);
	}

	private void UpdateByte(byte value)
	{
		signerStream.WriteByte(value);
		digestBuffer.ewf(value);
	}

	public void WriteBytes(byte[] buffer)
	{
		WriteBytes(buffer, 0, buffer.Length);
	}

	public void WriteBytes(byte[] buffer, int offset, int count)
	{
		if (type == 1)
		{
			int end = offset + count;
			for (int i = offset; i != end; i++)
			{
				WriteTextByte(buffer[i]);
			}
			return;
		}
		// Data that is not text goes to each sink unchanged, in a single call.
		signerStream.Write(buffer, offset, count);
		digestBuffer.ewf(buffer, offset, count);
	}

	public void SetAttributes(ExtensionSet set)
	{
		attributes = set == null ? EmptyAttributes : set.tfo();
	}

	public void SetExtraAttributes(ExtensionSet set)
	{
		extraAttributes = set == null ? EmptyAttributes : set.tfo();
	}

	public Recipient CreateContext(bool isNested)
	{
		return new Recipient(new OnePassSignaturePacket(type, cipherSuite, keyAlgorithm, revision.GetRevision(), isNested));
	}

	public DataWriter Finish()
	{
		byte[] header;
		Packet[] hashed = attributes;
		Packet[] extra = extraAttributes;
		// A creation-time attribute with the current UTC time is added to the hashed list only
		// when the caller's hashed list has none.
		if (!HasAttribute(attributes, ExtensionKind.CreationTime))
		{
			hashed = Prepend(hashed, new TimestampCodec(false, DateTime.UtcNow));
		}
		// An issuer attribute carrying the revision number is added to the extra list only when
		// neither list already has one.
		if (!HasAttribute(attributes, ExtensionKind.IssuerKeyId) && !HasAttribute(extraAttributes, ExtensionKind.IssuerKeyId))
		{
			extra = Prepend(extra, new BigEndianCodec(false, revision.GetRevision()));
		}

		int version = 4;
		try
		{
			MemoryStream stream = new MemoryStream();
			for (int i = 0; i != hashed.Length; i++)
			{
				hashed[i].WriteTo(stream);
			}
			byte[] data = stream.ToArray();

			// The header is laid out as version, type, key algorithm, cipher suite, a two-byte
			// big-endian length of the attribute data, and then the data. For example, 10 bytes of
			// attributes give a 16-byte header with length bytes 0, 10.
			MemoryStream headerStream = new MemoryStream(data.Length + 6);
			headerStream.WriteByte((byte)version);
			headerStream.WriteByte((byte)type);
			headerStream.WriteByte((byte)keyAlgorithm);
			headerStream.WriteByte((byte)cipherSuite);
			headerStream.WriteByte((byte)(data.Length >> 8));
			headerStream.WriteByte((byte)data.Length);
			headerStream.Write(data, 0, data.Length);
			header = headerStream.ToArray();
		}
		catch (IOException e)
		{
			throw new PipelineException(StringTable.qdu(-1703194345), e);
		}

		// The header is signed and digested after all message bytes, so it must be written last.
		signerStream.Write(header, 0, header.Length);
		digestBuffer.ewf(header, 0, header.Length);

		// The trailer is the version, then 255, then the header length as four big-endian bytes.
		// The 16-byte header above gives 4, 255, 0, 0, 0, 16.
		header = new byte[]
		{
			(byte)version,
			255,
			(byte)(header.Length >> 24),
			(byte)(header.Length >> 16),
			(byte)(header.Length >> 8),
			(byte)header.Length
		};

		signerStream.Write(header, 0, header.Length);
		digestBuffer.ewf(header, 0, header.Length);

		byte[] signature = signerStream.Finish();
		byte[] digest = HashUtilities.qdj(digestBuffer);
		// Only the first two digest bytes are kept, as a prefix stored with the signature.
		byte[] prefix = new byte[] { digest[0], digest[1] };
		// RSA key algorithms pack the signature with aaev; every other algorithm uses aaeu.
		BitStringHolder[] values = keyAlgorithm == KeyAlgorithm.RsaSign || keyAlgorithm == KeyAlgorithm.RsaGeneral
			? KeyMaterialFactory.aaev(signature)
			: KeyMaterialFactory.aaeu(signature);
		return new DataWriter(new HandshakeMessage(type, revision.GetRevision(), keyAlgorithm, cipherSuite, hashed, extra, prefix, values));
	}

	/// <summary>
	/// Each FinishWith method writes its framed content through the signer before Finish adds the
	/// header and trailer.
	/// </summary>
	public DataWriter FinishWithText(string text, HandshakeRecord record)
	{
		WriteRecord(record);
		WriteField(180, TextEncoding.rxr(text));
		return Finish();
	}

	public DataWriter FinishWithChain(CertificateChain chain, HandshakeRecord record)
	{
		WriteRecord(record);
		try
		{
			MemoryStream stream = new MemoryStream();
			Certificate[] certificates = chain.adyw();
			for (int i = 0; i < certificates.Length; i++)
			{
				certificates[i].zqc(stream);
			}
			WriteField(209, stream.ToArray());
		}
		catch (IOException e)
		{
			throw new PipelineException(StringTable.qdu(-1703194213), e);
		}
		return Finish();
	}

	public DataWriter FinishWithPair(HandshakeRecord first, HandshakeRecord second)
	{
		WriteRecord(first);
		WriteRecord(second);
		return Finish();
	}

	public DataWriter FinishWithMessage(HandshakeRecord record)
	{
		WriteRecord(record);
		return Finish();
	}

	private byte[] Encode(HandshakeRecord record)
	{
		try
		{
			return record.zvx.ltp();
		}
		catch (IOException e)
		{
			throw new PipelineException(StringTable.qdu(-1703194250), e);
		}
	}

	private bool HasAttribute(Packet[] packets, ExtensionKind kind)
	{
		for (int i = 0; i != packets.Length; i++)
		{
			if (packets[i].GetTag() == kind)
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// The new packet goes first, and the existing packets follow in their order.
	/// </summary>
	private Packet[] Prepend(Packet[] packets, Packet packet)
	{
		Packet[] replacement = new Packet[packets.Length + 1];
		replacement[0] = packet;
		packets.CopyTo(replacement, 1);
		return replacement;
	}

	/// <summary>
	/// Frames the data as a one-byte tag and a four-byte big-endian length. It writes through
	/// WriteBytes, so text-mode rewriting still applies.
	/// </summary>
	private void WriteField(int tag, byte[] data)
	{
		WriteBytes(new byte[]
		{
			(byte)tag,
			(byte)(data.Length >> 24),
			(byte)(data.Length >> 16),
			(byte)(data.Length >> 8),
			(byte)data.Length
		});
		WriteBytes(data);
	}

	/// <summary>
	/// Frames an encoded record with byte 153 and a two-byte big-endian length.
	/// </summary>
	private void WriteRecord(HandshakeRecord record)
	{
		byte[] data = Encode(record);
		WriteBytes(new byte[]
		{
			153,
			(byte)(data.Length >> 8),
			(byte)data.Length
		});
		WriteBytes(data);
	}
}
