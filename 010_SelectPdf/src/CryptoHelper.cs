/*
 * Provides text-level hashing, symmetric encryption and random key generation. Every binary input
 * and output passes through ByteTextCodec.goo, while message text is UTF-8 encoded. ComputeHash
 * runs Pbkdf2Generator over the message and salt with 2048 iterations. The two text ciphers share
 * CreateCipher, and their setups differ only in direction and in whether an iv is used.
 */
using System;
using System.Text;

/// <summary>
/// Contains hashing, encryption and random key generation methods. For internal use.
/// </summary>
internal sealed class CryptoHelper {

	/// <summary>
	/// Derives a hash of the message using the salt.
	/// </summary>
	public static String ComputeHash(String message, String salt) {
		byte[] text = System.Text.Encoding.UTF8.GetBytes(message);
		bzb digest = new bzb();
		Pbkdf2Generator generator = new Pbkdf2Generator(digest);
		generator.heo(text, ByteTextCodec.goo(salt), 2048);
		// The size requested is eight times digest.ewg(); an ewg() of 32, for example, asks
		// CreateParameters for 256.
		return ByteTextCodec.goo(((KeyParameter) generator.CreateParameters(digest.ewg() * 8)).hhh());
	}

	/// <summary>
	/// Decrypts the text with the key and the optional iv.
	/// </summary>
	public static String DecryptText(String text, String key, String iv) {
		byte[] dest = CreateCipher(false, key, iv).gzk(ByteTextCodec.goo(text));
		return System.Text.Encoding.UTF8.GetString(dest, 0, dest.Length);
	}

	/// <summary>
	/// Encrypts the text with the key and the optional iv.
	/// </summary>
	public static String EncryptText(String start, String key, String iv) {
		bool forEncryption = true;
		return ByteTextCodec.goo(CreateCipher(forEncryption, key, iv).gzk(System.Text.Encoding.UTF8.GetBytes(start)));
	}

	/// <summary>
	/// Creates a random string of size bytes.
	/// </summary>
	/// <param name="size"></param>
	/// <returns></returns>
	public static String RandomKey(int size) {
		byte[] result = new byte[size];
		RandomSource2.aaso(StringTable.qdu(-1703408009), true).NextBytes(result);
		return ByteTextCodec.goo(result);
	}

	private static IStringCodec CreateCipher(bool forEncryption, string key, string iv) {
		KeyParameter keyP;
		CipherParameter cipherP;
		BufferedCipher buffCipher = new BufferedCipher(new CipherModeWrapper(new aoq()), new azm());
		keyP = new KeyParameter(ByteTextCodec.goo(key));
		// A null or zero-length iv selects the key alone, while any other iv is decoded and paired
		// with the key.
		if (iv != null && iv.Length >= 1) {
			cipherP = new ParametersWithIv(keyP, ByteTextCodec.goo(iv));
		} else {
			cipherP = keyP;
		}
		((IStringCodec) buffCipher).gzj(forEncryption, cipherP);
		return buffCipher;
	}
}
