/// <summary>
/// Holds a TokenKind owner and a string identifier. The constructor sets both, and each can later
/// be replaced through its own setter with no checks.
/// </summary>
internal sealed class Credentials
{
	private string identifier;

	private TokenKind owner;

	public Credentials(TokenKind supportedSignatureAlgorithmIdentifier, string signature)
	{
		owner = supportedSignatureAlgorithmIdentifier;
		identifier = signature;
	}

	internal void SetIdentifier(string signature)
	{
		identifier = signature;
	}

	internal string GetIdentifier()
	{
		return identifier;
	}

	internal TokenKind GetOwner()
	{
		return owner;
	}

	internal void SetOwner(TokenKind supportedSignatureAlgorithmIdentifier)
	{
		owner = supportedSignatureAlgorithmIdentifier;
	}
}
