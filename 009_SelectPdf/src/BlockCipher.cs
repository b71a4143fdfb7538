internal sealed partial class BlockCipher
{
	/// <summary>
	/// Members are numbered 0, 1 and 2 in declaration order, not by their bit counts.
	/// </summary>
	internal enum KeySize
	{
		Bits128,
		Bits192,
		Bits256
	}

	private int keyWordCount;

	private int blockWordCount;

	private int roundCount;

	private byte[] key;

	private byte[,] substitutionBox;

	private byte[,] inverseSubstitutionBox;

	private byte[,] roundConstants;

	private byte[,] keySchedule;

	private byte[,] state;

	private KeySize keySize;

	private byte[] initializationVector;

	private byte[] previousBlock;

	private byte[] currentBlock;

	private byte[] inputBuffer;

	private byte[] outputBuffer;

	private byte[] saltBytes;

	private string password;

	private int bufferOffset = 0;

	private int bufferLength;

	/// <summary>
	/// ApplySettings runs before the password is stored, so during that call the password field is
	/// still null.
	/// </summary>
	internal BlockCipher(CipherSettings settings, string password)
	{
		this.ApplySettings(settings);
		this.password = password;
		return;
	}
}
