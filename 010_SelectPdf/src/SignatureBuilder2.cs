/*
 * Assembles a signed certificate-status response. Record calls queue one entry per certificate,
 * holding its status and times. A later signing call converts every queued entry, DER-encodes the
 * response data and writes it through a session from the given IStateSource, whose result becomes
 * the signature bits. That signature is wrapped with the algorithm identifier and an optional
 * certificate chain. The entry list and the extensions value stay on the instance, so everything
 * recorded before a signing call goes into that response.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

internal sealed partial class SignatureBuilder2
{
	private sealed partial class RecordedEntry
	{
		internal CertificateId Target;
		internal CertStatusInfo Credential;
		internal GeneralizedTime Created;
		internal GeneralizedTime Expires;
		internal OidCatalog Key;
		private RecordedEntry(CertificateId A_0, DefaultHolder A_1, GeneralizedTime A_2, GeneralizedTime A_3, OidCatalog A_4)
		{
			this.Target = A_0;
			// A null status becomes the default CertStatusInfo and UnknownStatus becomes status 2.
			// Any other holder is cast to RevokedStatus, which throws InvalidCastException for
			// other types. The revocation reason is attached only when present.
			if (A_1 == null)
			{
				this.Credential = new CertStatusInfo();
			}
			else if (A_1 is UnknownStatus)
			{
				this.Credential = new CertStatusInfo(2, DefaultCipher.Instance);
			}
			else
			{
				RevokedStatus temp = (RevokedStatus)(object)A_1;
				RevocationReason temp2 = temp.HasRevocationReason() ? new RevocationReason(temp.GetRevocationReason()) : null;
				this.Credential = new CertStatusInfo(new RevokedInfo(new GeneralizedTime(temp.GetRevocationDate()), temp2));
			}
			this.Created = A_2;
			this.Expires = A_3;
			this.Key = A_4;
		}
	}

	private OidCatalog extensions;

	private ResponderId responderId;

	private readonly IList entries = ListFactory.CreateList();

	public SignatureBuilder2(ResponderId A_0)
	{responderId = A_0;	}

	public SignatureBuilder2(AlgorithmCore A_0)
	{responderId = new ResponderId(A_0);	}

	public void Record(CertificateId A_0, DefaultHolder A_1)
	{		entries.Add(new RecordedEntry(A_0, A_1, DateTime.UtcNow, null));	}

	public void Record(CertificateId A_0, DefaultHolder A_1, OidCatalog A_2)
	{
		entries.Add(new RecordedEntry(A_0, A_1, DateTime.UtcNow, A_2));
	}

	public void Record(CertificateId A_0, DefaultHolder A_1, DateTime A_2, OidCatalog A_3)
	{
		entries.Add(new RecordedEntry(A_0, A_1, DateTime.UtcNow, A_2, A_3));
	}

	public void Record(CertificateId A_0, DefaultHolder A_1, DateTime A_2, DateTime A_3, OidCatalog A_4)
	{
		entries.Add(new RecordedEntry(A_0, A_1, A_2, A_3, A_4));
	}

	/// <summary>
	/// Stores the value that is passed as the last argument of ResponseData when the response is
	/// generated.
	/// </summary>
	public void SetSigningKey(OidCatalog A_0)
	{
		extensions = A_0;
	}

	private BasicResponse GenerateResponse(IStateSource A_0, ChainElement[] A_1, DateTime A_2)
	{
		ObjectIdentifier2 signingAlgorithm = ((AlgorithmIdentifier2)A_0.Storage()).GetAlgorithm();
		ItemList3 c = new ItemList3();
		foreach (RecordedEntry item in entries)
		{
			try
			{
				c.Add(item.ToResponse());
			}
			catch (Exception ex2)
			{
				// Any failure while converting an entry aborts the whole response, and the
				// original exception is kept as the inner exception.
				throw new ResponseException(StringTable.Get(-1703389320), ex2);
			}
		}
		ResponseData gen = new ResponseData(responderId.ToAsn1Object(), new GeneralizedTime(A_2), new DerSequence(c), extensions);
		byte[] ocspResp;
		BitString rEqq = null;
		try
		{
			// The full DER encoding is written and the stream closed before the session result is
			// read as the signature bytes.
			IStreamHolder session = A_0.OpenSession();
			ocspResp = gen.GetDerEncoded();
			session.GetStream().Write(ocspResp, 0, ocspResp.Length);
			ListFactory.Close(session.GetStream());
			rEqq = new BitString(((IBitStream)session.GetResult()).GetBytes());
		}
		catch (Exception ex)
		{
			throw new ResponseException(StringTable.Get(-1703389409) + ex, ex);
		}
		DerSequence chain = null;
		// A null or empty chain leaves the certificate field null; otherwise each certificate is
		// re-parsed from its own encoding.
		if (A_1 != null && A_1.Length != 0)
		{
			ItemList3 c2 = new ItemList3();
			try
			{
				for (int i = 0; i != A_1.Length; i++)
				{
					c2.Add(CertificateStructure.GetInstance(Asn1Object2.Parse(A_1[i].GetEncoded())));
				}
			}
			catch (IOException ex2)
			{
				throw new ResponseException(StringTable.Get(-1703198476), ex2);
			}
			catch (CryptoException2 ex2)
			{
				throw new ResponseException(StringTable.Get(-1703198481), ex2);
			}
			chain = new DerSequence(c2);
		}
		AlgorithmIdentifier2 c3 = SignatureAlgorithms.GetAlgorithmIdentifier(signingAlgorithm);
		return new BasicResponse(new BasicResponseData(gen, c3, rEqq, chain));
	}

	public BasicResponse SignText(string A_0, AlgorithmCore A_1, ChainElement[] A_2, DateTime A_3)
	{
		return SignText(A_0, A_1, A_2, A_3, null);
	}

	public BasicResponse SignText(string A_0, AlgorithmCore A_1, ChainElement[] A_2, DateTime A_3, RandomSource2 A_4)
	{
		// Only the string is checked for null; the random source may be null, as the shorter
		// overload passes it.
		if (A_0 == null)
		{
			throw new ArgumentException(StringTable.Get(-1703389385));
		}
		return GenerateResponse(new ResourceBinding(A_0, A_1, A_4), A_2, A_3);
	}

	public BasicResponse SignNonNull(IStateSource A_0, ChainElement[] A_1, DateTime A_2)
	{
		if (A_0 == null)
		{
			throw new ArgumentException(StringTable.Get(-1703389462));
		}
		return GenerateResponse(A_0, A_1, A_2);
	}

	public IEnumerable GetEntries()
	{
		// Returns the algorithm names from SignatureAlgorithms, not the recorded entries.
		return SignatureAlgorithms.GetAlgorithmNames();
	}
}
