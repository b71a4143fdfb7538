/*
 * Builds a public-key object from an encoded key structure. The byte and stream overloads parse
 * the data and hand it to the Operand overload, which dispatches on the algorithm OID. Each branch
 * reads that family's domain parameters from the algorithm identifier and decodes the key value
 * into the matching key type. The families are RSA, two Diffie-Hellman parameter layouts, ElGamal,
 * DSA, elliptic curves with named or explicit domains, three GOST variants, and fixed-length
 * X25519, X448, Ed25519 and Ed448 keys. An OID that matches no branch raises an EncodingException
 * that names it.
 */
using System;
using System.IO;

internal sealed class PublicKeyReader
{
	public static AlgorithmCore ReadPublicKey(byte[] A_0)
	{
		return ReadPublicKey(Operand.GetInstance(Asn1Object2.Parse(A_0)));
	}

	public static AlgorithmCore ReadPublicKey(Stream A_0)
	{
		return ReadPublicKey(Operand.GetInstance(Asn1Object2.Parse(A_0)));
	}

	public static AlgorithmCore ReadPublicKey(Operand A_0)
	{
		AlgorithmIdentifier2 algorithm = A_0.GetAlgorithmId();
		ObjectIdentifier2 oid = algorithm.GetAlgorithm();
		// These four OIDs share one key layout, so all of them become the same RSA key built from
		// the modulus and exponent.
		if (oid.Equals(AlgorithmIds.RsaEncryption) || oid.Equals(X509Ids.RsaAlgorithm) || oid.Equals(AlgorithmIds.RsaSsaPss) || oid.Equals(AlgorithmIds.RsaEsOaep))
		{
			RsaPublicKeyStructure dERSequence = RsaPublicKeyStructure.GetInstance(A_0.GetPublicKey());
			return new RsaKey(false, dERSequence.GetModulus(), dERSequence.GetExponent());
		}

		ItemCollection parameters;

		if (oid.Equals(MediaTypeKeys.DhPublicNumber))
		{
			parameters = ItemCollection.GetInstance(algorithm.GetParameters().ToPrimitive());
			BigNumber abstractEcX9_ = DhPublicKey.GetInstance(A_0.GetPublicKey()).GetY().GetValue();
			// The same OID can carry either parameter layout, so IsPkcsDhParameters decides how
			// the sequence is read.
			if (IsPkcsDhParameters(parameters))
			{
				return CreatePkcsDhKey(oid, abstractEcX9_, parameters);
			}
			else
			{
				DhDomainParameters ecX9_ = DhDomainParameters.GetInstance(parameters);
				BigNumber eCField_ = ecX9_.GetP().GetValue();
				BigNumber bointA_ = ecX9_.GetG().GetValue();
				BigNumber bointB_ = ecX9_.GetQ().GetValue();
				BigNumber bointC_ = null;
				// j, the validation seed and the counter are optional and stay null when absent.
				if (ecX9_.GetJ() != null)
				{
					bointC_ = ecX9_.GetJ().GetValue();
				}
				DhValidationParameters validation = null;
				ValidationParams temporalCurveG = ecX9_.GetValidationParams();
				if (temporalCurveG != null)
				{
					byte[] dataOctects_ = temporalCurveG.GetSeed().GetOctets();
					BigNumber bigIntegerN_ = temporalCurveG.GetCounter().GetValue();
					validation = new DhValidationParameters(dataOctects_, bigIntegerN_.IntValue());
				}
				return new PairFirst(abstractEcX9_, new DefaultContext(eCField_, bointA_, bointB_, bointC_, validation));
			}
		}

		if (oid.Equals(AlgorithmIds.DhKeyAgreement))
		{
			parameters = ItemCollection.GetInstance(algorithm.GetParameters().ToPrimitive());
			return CreatePkcsDhKey(oid, ((Counter)(object)A_0.GetPublicKey()).GetValue(), parameters);
		}

		if (oid.Equals(OiwIds.ElGamalAlgorithm))
		{
			ElGamalParameter oID_ = new ElGamalParameter(ItemCollection.GetInstance(algorithm.GetParameters().ToPrimitive()));

			return new ElGamalPublicKey(((Counter)(object)A_0.GetPublicKey()).GetValue(), new KeyParameters(oID_.GetP(), oID_.GetG()));
		}

		if (oid.Equals(MediaTypeKeys.DsaAlgorithm) || oid.Equals(OiwIds.DsaWithSha1))
		{
			Counter dsaPublicKey = (Counter)(object)A_0.GetPublicKey();
			Asn1Object dsaParameters = algorithm.GetParameters();
			DsaParameters keyParameters = null;
			// The parameters may be absent, in which case the key is built with null parameters.
			if (dsaParameters != null)
			{
				DsaParameter parameter = DsaParameter.GetInstance(dsaParameters.ToPrimitive());
				keyParameters = new DsaParameters(parameter.GetP(), parameter.GetQ(), parameter.GetG());
			}

			return new DsaPublicKey(dsaPublicKey.GetValue(), keyParameters);
		}

		if (oid.Equals(MediaTypeKeys.EcPublicKey))
		{
			CurveParameters curveParameters = CurveParameters.GetInstance(algorithm.GetParameters().ToPrimitive());
			CertificateData curveData;
			// A named curve is looked up by its OID, and the returned key keeps that OID.
			// Otherwise the curve is built from the explicit parameter sequence.
			if (curveParameters.IsNamedCurve())
			{
				curveData = CertificateHelper.GetByOid((ObjectIdentifier2)(object)curveParameters.GetParameters());
			}
			else
			{
				curveData = new CertificateData((ItemCollection)(object)curveParameters.GetParameters());
			}
			ByteSupplier keyData = new ByteArrayWrapper(A_0.GetPublicKeyData().GetOctets());
			CurvePoint curvePoint = new CurvePoint(curveData.GetCurve(), keyData);
			FieldElement2 point = curvePoint.GetPoint();
			if (curveParameters.IsNamedCurve())
			{
				return new Endpoint(StringTable.Get(-1703153061), point, (ObjectIdentifier2)(object)curveParameters.GetParameters());
			}
			SecretKey domain = new SecretKey(curveData);
			return new Endpoint(point, domain);
		}

		if (oid.Equals(GostIds.Gost3410x2001))
		{
			ObjectIdentifier2 publicKeyParamSet = TripleOid.FromObject(algorithm.GetParameters()).GetFirst();
			CertificateData curveData = CurveCatalog.GetByOid(publicKeyParamSet);
			if (curveData == null)
			{
				// An unknown parameter set returns null instead of throwing.
				return null;
			}
			ByteSupplier keyData;
			try
			{
				keyData = (ByteSupplier)(object)A_0.GetPublicKey();
			}
			catch (IOException ex)
			{
				throw new ArgumentException(StringTable.Get(-1703407702), ex);
			}
			// The key holds two 32-byte coordinates, each in little-endian order.
			int keySize = 32;
			int length = 2 * keySize;
			byte[] keyBytes = keyData.GetOctets();
			if (keyBytes.Length != length)
			{
				throw new ArgumentException(StringTable.Get(-1703407782));
			}
			byte[] encoded = new byte[1 + length];
			encoded[0] = 4;
			// Reverses each half into big-endian order after the 0x04 uncompressed-point prefix.
			// For example, encoded[1] takes keyBytes[31], encoded[32] takes keyBytes[0],
			// encoded[33] takes keyBytes[63], and encoded[64] takes keyBytes[32].
			for (int i = 1; i <= keySize; i++)
			{
				encoded[i] = keyBytes[keySize - i];
				encoded[i + keySize] = keyBytes[length - i];
			}
			FieldElement2 point = curveData.GetCurve().DecodePoint(encoded);
			return new Endpoint(StringTable.Get(-1703197854), point, publicKeyParamSet);
		}

		if (oid.Equals(GostIds.Gost3410x94))
		{
			TripleOid algParams = TripleOid.FromObject(algorithm.GetParameters());
			ByteSupplier keyData;
			try
			{
				keyData = (ByteSupplier)(object)A_0.GetPublicKey();
			}
			catch (IOException ex)
			{
				throw new ArgumentException(StringTable.Get(-1703407864), ex);
			}
			// The key bytes are little-endian, so they are reversed before a positive BigNumber is
			// built from them.
			byte[] keyBytes = ArrayUtil.Reverse(keyData.GetOctets());
			return new LimitedRange(new BigNumber(1, keyBytes), algParams.GetFirst());
		}

		if (oid.Equals(CompressionKeys.X25519))
		{
			// These four branches take the raw key bytes, and GetRawKey rejects any length other
			// than the type's KeySize.
			return new SharedSecret(GetRawKey(A_0, SharedSecret.KeySize), 0);
		}

		if (oid.Equals(CompressionKeys.X448))
		{
			return new X448PublicKey(GetRawKey(A_0, X448PublicKey.KeySize), 0);
		}

		if (oid.Equals(CompressionKeys.Ed25519))
		{
			return new Ed25519PublicKey(GetRawKey(A_0, Ed25519PublicKey.KeySize), 0);
		}

		if (oid.Equals(CompressionKeys.Ed448))
		{
			return new Ed448PublicKey(GetRawKey(A_0, Ed448PublicKey.KeySize), 0);
		}

		if (oid.Equals(Gost2012Ids.PublicKey256) || oid.Equals(Gost2012Ids.PublicKey512))
		{
			TripleOid dERBitString = TripleOid.FromObject(algorithm.GetParameters());
			ObjectIdentifier2 publicKeyParamSet = dERBitString.GetFirst();
			GostKeyParameters dSAParams = new GostKeyParameters(new NamedDomainParameters(publicKeyParamSet, CurveCatalog.GetByOid(publicKeyParamSet)), publicKeyParamSet, dERBitString.GetSecond(), dERBitString.GetThird());
			ByteSupplier byteStringOctets;

			try
			{
				byteStringOctets = (ByteSupplier)(object)A_0.GetPublicKey();
			}
			catch (IOException ex)
			{
				throw new ArgumentException(StringTable.Get(-1703407814), ex);
			}

			byte[] array = byteStringOctets.GetOctets();

			// The coordinate size is 32 bytes for the 256-bit OID and 64 for the 512-bit one, so
			// the key must be 64 or 128 bytes long. The point is then rebuilt as in the 2001
			// branch.
			int num = 32;

			if (oid.Equals(Gost2012Ids.PublicKey512))
			{
				num = 64;
			}

			int num2 = 2 * num;

			if (array.Length != num2)
			{
				throw new ArgumentException(StringTable.Get(-1703407894));
			}
			byte[] array2 = new byte[1 + num2];
			array2[0] = 4;
			for (int i = 1; i <= num; i++)
			{
				array2[i] = array[num - i];
				array2[i + num] = array[num2 - i];
			}

			return new Endpoint(dSAParams.GetCurve().DecodePoint(array2), (SecretKey)dSAParams);
		}

		throw new EncodingException(StringTable.Get(-1703407976) + oid);
	}

	private static byte[] GetRawKey(Operand A_0, int A_1)
	{
		byte[] array = A_0.GetPublicKeyData().GetBytes();

		if (A_1 != array.Length)
		{
			throw new EncodingException(StringTable.Get(-1703408058));
		}

		return array;
	}

	private static bool IsPkcsDhParameters(ItemCollection A_0)
	{
		// Two elements (p, g) mean the PKCS layout, and more than three mean the layout read by
		// DhDomainParameters. With exactly three, the third value is compared with the bit length
		// of p. A 2048-bit p with a third value of 256 reads as PKCS, while a third value that is
		// itself a large q exceeds 2048 and takes the other layout.
		if (A_0.GetCount() == 2)
		{
			return true;
		}
		if (A_0.GetCount() > 3)
		{
			return false;
		}
		Counter x = Counter.GetInstance(A_0[0]);
		Counter b = Counter.GetInstance(A_0[2]);
		return b.GetValue().CompareTo(BigNumber.ValueOf(x.GetValue().BitLength())) <= 0;
	}

	private static PairFirst CreatePkcsDhKey(ObjectIdentifier2 A_0, BigNumber A_1, ItemCollection A_2)
	{
		DhParameter x962Parameters = new DhParameter(A_2);
		BigNumber n = x962Parameters.GetL();
		// A missing l becomes 0, and no q is passed.
		int num = ((n == null) ? 0 : n.IntValue());

		return new PairFirst(A_1, new DefaultContext(x962Parameters.GetP(), x962Parameters.GetG(), (BigNumber)null, num), A_0);
	}
}
