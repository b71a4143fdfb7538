/*
 * Runs one elliptic-curve key agreement for key-exchange values 16 to 20, checking certificates,
 * parameters and flags against that value. Three fields carry the state. Seal is the peer's
 * validated public point, taken from the certificate in ApplyKey or read from a stream in
 * ApplyStream or ReadSeal. Signer is the ephemeral key from Serialize or SetOutput, and Cipher,
 * from SetSource, takes Signer's place when set. ComputeSignature combines Seal with Cipher or
 * Signer, so it must run after both sides are set.
 */
using System;
using System.Collections;
using System.IO;

internal class SignedEnvelope : MessageBase
{
	protected ISerializer Handler;

	protected int[] Sequence;

	protected byte[] Key;

	protected byte[] Nonce;

	protected AlgorithmCore Payload;

	protected IEncoder2 Cipher;

	protected KeyBlob Signer;

	protected Endpoint Seal;

	public SignedEnvelope(int keyExchange, IList supportedAlgorithms, int[] sequence, byte[] key, byte[] nonce)
		: base(keyExchange, supportedAlgorithms)
	{
		// Only 17 and 19 get a handler; 16, 18 and 20 leave it null, which makes ApplyKey use the
		// certificate key itself as Seal.
		switch (keyExchange)
		{
		case 19:
			Handler = new RsaEngine();
			break;
		case 17:
			Handler = new EcEngine();
			break;
		case 16:
		case 18:
		case 20:
			Handler = null;
			break;
		default:
			throw new InvalidOperationException(StringTable.Get(-1703180810));
		}
		Sequence = sequence;
		Key = key;
		Nonce = nonce;
	}

	public override void ApplyHandler(IObjectCodec handler)
	{
		base.ApplyHandler(handler);
		if (Handler != null)
		{
			Handler.SetParameters(handler);
		}
	}

	public override void ValidateState()
	{
		if (KeyExchange != 20)
		{
			throw new AlertException(10);
		}
	}

	public override void ApplyKey(RecordSet2 records)
	{
		if (KeyExchange == 20)
		{
			throw new AlertException(10);
		}
		if (records.IsEmpty())
		{
			throw new AlertException(50);
		}
		CertificateEntry entry = records.GetItem(0);
		Operand keyInfo = entry.GetPublicKeyInfo();
		try
		{
			Payload = PublicKeyReader.ReadPublicKey(keyInfo);
		}
		catch (Exception ex)
		{
			throw new AlertException(43, ex);
		}
		// Without a handler the key must be an Endpoint and the certificate must carry usage bit
		// 8; with one, the key must pass IsKeySupported and the certificate must carry usage bit
		// 128.
		if (Handler == null)
		{
			try
			{
				Seal = EcUtilities.ValidatePublicKey((Endpoint)Payload);
			}
			catch (InvalidCastException ex)
			{
				throw new AlertException(46, ex);
			}
			BinaryIO.ValidateUsage(entry, 8);
		}
		else
		{
			if (!Handler.IsKeySupported(Payload))
			{
				throw new AlertException(46);
			}
			BinaryIO.ValidateUsage(entry, 128);
		}
		base.ApplyKey(records);
	}

	public override bool IsSigned()
	{
		int keyExchange = KeyExchange;
		if (keyExchange == 17 || keyExchange == 19 || keyExchange == 20)
		{
			return true;
		}
		return false;
	}

	public override byte[] Serialize()
	{
		// Values 16 and 18 return null; otherwise GenerateEphemeralKey writes into the buffer and
		// its result is kept in Signer.
		if (!IsSigned())
		{
			return null;
		}
		MemoryStream output = new MemoryStream();
		Signer = EcUtilities.GenerateEphemeralKey(Context.GetSecureRandom(), Sequence, Key, output);
		return output.ToArray();
	}

	public override void ApplyStream(Stream input)
	{
		if (!IsSigned())
		{
			throw new AlertException(10);
		}
		SecretKey parameters = EcUtilities.ReadParameters(Sequence, Key, input);
		byte[] point = BinaryIO.ReadOpaque8(input);
		Seal = EcUtilities.ValidatePublicKey(EcUtilities.DeserializePublicKey(Key, parameters, point));
	}

	public override void ValidateFlags(PayloadEnvelope envelope)
	{
		if (KeyExchange == 20)
		{
			throw new AlertException(40);
		}
		foreach (byte flag in envelope.GetPayload())
		{
			// For example {1, 65} passes, while {3} raises alert 47.
			if (flag != 1 && flag != 2 && (flag < 64 || flag > 66))
			{
				throw new AlertException(47);
			}
		}
	}

	public override void SetSource(IDataSource source)
	{
		if (KeyExchange == 20)
		{
			throw new AlertException(80);
		}
		if (source is IEncoder2)
		{
			Cipher = (IEncoder2)source;
			return;
		}
		// An IHashingFilter passes without being stored, so Cipher stays null and SetOutput will
		// still make an ephemeral key.
		if (!(source is IHashingFilter))
		{
			throw new AlertException(80);
		}
	}

	public override void SetOutput(Stream output)
	{
		// Seal must already be set, because the new key takes its parameters.
		if (Cipher == null)
		{
			Signer = EcUtilities.GenerateEphemeralKey(Context.GetSecureRandom(), Nonce, Seal.GetParameters(), output);
		}
	}

	public override void ValidateKey(RecordSet2 records)
	{
		if (KeyExchange == 20)
		{
			throw new AlertException(10);
		}
	}

	public override void ReadSeal(Stream input)
	{
		// A Seal from the certificate or ApplyStream is kept; otherwise Signer must exist, since
		// its parameters decode the point.
		if (Seal != null)
		{
			return;
		}
		byte[] point = BinaryIO.ReadOpaque8(input);
		SecretKey parameters = Signer.GetParameters();
		Seal = EcUtilities.ValidatePublicKey(EcUtilities.DeserializePublicKey(Nonce, parameters, point));
	}

	public override byte[] ComputeSignature()
	{
		if (Cipher != null)
		{
			return Cipher.GenerateAgreement(Seal);
		}
		if (Signer != null)
		{
			return EcUtilities.CalculateAgreement(Seal, Signer);
		}
		throw new AlertException(80);
	}
}
