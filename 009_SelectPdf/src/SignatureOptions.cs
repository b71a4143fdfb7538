/// <summary>
/// Holds signing settings: a certificate, a signing key and a hash algorithm that defaults to
/// SHA256. Setting the certificate or the hash algorithm marks the options as explicitly set;
/// setting the signing key does not.
/// </summary>
internal sealed class SignatureOptions
{
	private Certificate2 certificate;

	private bool hasExplicitSettings;

	private HashAlgorithmKind hashAlgorithm = HashAlgorithmKind.SHA256;

	private SignatureFieldValidator signingKey;

	private bool hashAlgorithmResolved;

	internal SignatureOptions()
	{
	}

	internal SignatureFieldValidator GetSigningKey()
	{
		return signingKey;
	}

	internal void SetSigningKey(SignatureFieldValidator publicKeyCredentialDescriptor)
	{
		signingKey = publicKeyCredentialDescriptor;
	}

	/// <summary>
	/// Resolved once and cached: the first read with a signing key present derives the value from
	/// the key, and later reads return the cached result. With no key, the stored value is
	/// returned.
	/// </summary>
	public HashAlgorithmKind GetHashAlgorithm()
	{
		if (!hashAlgorithmResolved && signingKey != null)
		{
			hashAlgorithm = ResolveHashAlgorithm();
			hashAlgorithmResolved = true;
		}
		return hashAlgorithm;
	}

	public void SetHashAlgorithm(HashAlgorithmKind value)
	{
		hashAlgorithm = value;
		hasExplicitSettings = true;
	}

	public Certificate2 GetCertificate()
	{
		return certificate;
	}

	public void SetCertificate(Certificate2 value)
	{
		certificate = value;
		hasExplicitSettings = true;
	}

	internal bool HasExplicitSettings()
	{
		return hasExplicitSettings;
	}

	/// <summary>
	/// Compares the verifier's string with five fixed names. A null verifier, an empty string or no
	/// match all fall back to SHA256.
	/// </summary>
	private HashAlgorithmKind ResolveHashAlgorithm()
	{
		ChainSource chainSource = signingKey.GetVerifier();
		if (chainSource != null)
		{
			string text = chainSource.rul();
			if (!string.IsNullOrEmpty(text))
			{
				if (text == StringResolver.Decode(-75933326))
				{
					return HashAlgorithmKind.SHA1;
				}
				if (text == StringResolver.Decode(-75594432))
				{
					return HashAlgorithmKind.SHA256;
				}
				if (text == StringResolver.Decode(-75933385))
				{
					return HashAlgorithmKind.SHA384;
				}
				if (text == StringResolver.Decode(-75933971))
				{
					return HashAlgorithmKind.SHA512;
				}
				if (text == StringResolver.Decode(-75934067))
				{
					return HashAlgorithmKind.RIPEMD160;
				}
			}
		}
		return HashAlgorithmKind.SHA256;
	}
}
