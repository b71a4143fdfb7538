/*
 * Encrypts and decrypts UTF-8 text with AES-256 in CBC mode with PKCS7 padding, using the key from
 * artv and a fresh random 16-byte IV for each call. Encrypt writes the IV ahead of the ciphertext
 * and Decrypt splits it off again, so both sides must use the same key.
 */
using System;
using System.Security.Cryptography;
using System.Text;

internal static partial class AesStringCipher
{
    /// <summary>
    /// Encrypts a given string using the built-in key.
    /// </summary>
    /// <param name="text">Text to be encrypted.</param>
    /// <returns>The encrypted version of the string, prefixed by its initialization vector.</returns>
    public static byte[] Encrypt(string text)
    {
        byte[] key = artv();
        // A new IV each time means encrypting the same text twice gives different bytes.
        byte[] iv = new byte[0x10];
        (new RNGCryptoServiceProvider()).GetBytes(iv);
        using (RijndaelManaged cipher = new RijndaelManaged())
        {
            cipher.KeySize = 0x100;
            cipher.BlockSize = 0x80;
            cipher.Mode = CipherMode.CBC;
            cipher.Padding = PaddingMode.PKCS7;
            cipher.Key = key;
            cipher.IV = iv;
            using (ICryptoTransform encryptor = cipher.CreateEncryptor())
            {
                byte[] plain = Encoding.UTF8.GetBytes(text);
                byte[] encrypted = encryptor.TransformFinalBlock(plain, 0, plain.Length);

                // Output length is 16 plus the padded text: 5 text bytes give 32, and 16 give 48
                // because PKCS7 always adds padding.
                byte[] result = new byte[iv.Length + encrypted.Length];
                Array.Copy(iv, 0, result, 0, iv.Length);
                Array.Copy(encrypted, 0, result, iv.Length, encrypted.Length);
                return result;
            }
        }
    }

    /// <summary>
    /// Decrypts data that was encrypted using the Encrypt function.
    /// </summary>
    /// <param name="data">The data to be decrypted.</param>
    /// <returns>A decrypted version of the string.</returns>
    public static string Decrypt(byte[] data)
    {
        // Data of exactly 16 bytes passes this check with an empty message.
        if (data == null || data.Length < 0x10)
            throw new ArgumentException(StringResolver.Decode(-75728787));
        byte[] key = artv();
        byte[] message;
        byte[] iv = new byte[0x10];              // Get the initialization vector from the encrypted input
        Array.Copy(data, 0, iv, 0, 0x10);
        message = new byte[data.Length - 0x10];               // Get the message (minus the IV) that we are using.
        Array.Copy(data, 0x10, message, 0, message.Length);
        using (RijndaelManaged cipher = new RijndaelManaged())
        {
            cipher.KeySize = 0x100;
            cipher.BlockSize = 0x80;
            cipher.Mode = CipherMode.CBC;
            cipher.Padding = PaddingMode.PKCS7;
            cipher.Key = key;
            cipher.IV = iv;
            using (ICryptoTransform decryptor = cipher.CreateDecryptor())
            {
                // A wrong key or altered data usually fails padding removal with a
                // CryptographicException, but can also yield garbled text.
                byte[] plain = decryptor.TransformFinalBlock(message, 0, message.Length);
                return Encoding.UTF8.GetString(plain);
            }
        }
    }
}
