/// <summary>
/// Derives a key parameter from the password text and salt with PBKDF2, sized by KeyFormatter's key
/// size for the requested algorithm.
/// </summary>
internal sealed class Pbkdf2KeySpec : PasswordKeySpec
{
	internal override KeyParameter CreateKeyParameters(string algorithm)
	{
		Pbkdf2Generator generator = new Pbkdf2Generator();
		generator.Init(IGenerator.ToBytes(TextChars), SaltBytes, KeySize);
		return (KeyParameter)generator.CreateParameters(algorithm, KeyFormatter.Instance.GetKeySize(algorithm));
	}
}
