/*
 * Encrypts strings with AES-256 in CBC mode with PKCS7 padding, using the key from jme, and
 * decrypts the result. Encrypt draws a fresh random 16-byte IV and puts it before the ciphertext.
 * Decrypt splits the bytes at 16 and needs the same key.
 */
using System;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;

internal static partial class StringEncryptor
{
    public static byte[] Encrypt(string s)
    {
        byte[] key = jme();
        byte[] iv = new byte[16];
        new RNGCryptoServiceProvider().GetBytes(iv);

        using var aes = new RijndaelManaged();
        aes.KeySize = 256;
        aes.BlockSize = 128;
        aes.Mode = CipherMode.CBC;
        aes.Padding = PaddingMode.PKCS7;
        aes.Key = key;
        aes.IV = iv;

        using var cipher = aes.CreateEncryptor();

        var input = Encoding.UTF8.GetBytes(s);
        // PKCS7 always adds padding, so a 5-byte UTF-8 input becomes 16 bytes of ciphertext and a
        // 16-byte input becomes 32; with the IV in front, the output is 32 or 48 bytes.
        var encrypted = cipher.TransformFinalBlock(input, 0, input.Length);
        var output = new byte[iv.Length + encrypted.Length];
        Array.Copy(iv, 0, output, 0, iv.Length);
        Array.Copy(encrypted, 0, output, iv.Length, encrypted.Length);
        return output;
    }

    public static string Decrypt(byte[] bytes)
    {
        // Fewer than 16 bytes cannot hold the IV, so such input is rejected before any decryption.
        if (bytes == null || bytes.Length < 16)
        {
            throw new ArgumentException(
                ResourceStrings.msu(-1997746481));
        }

        byte[] key = jme();
        byte[] iv = new byte[16];
        Array.Copy(bytes, 0, iv, 0, 16);
        byte[] enc = new byte[bytes.Length - 16];
        Array.Copy(bytes, 16, enc, 0, enc.Length);

        using var aes = new RijndaelManaged();
        aes.KeySize = 256;
        aes.BlockSize = 128;
        aes.Mode = CipherMode.CBC;
        aes.Padding = PaddingMode.PKCS7;
        aes.Key = key;
        aes.IV = iv;

        using var cipher = aes.CreateDecryptor();

        byte[] output = cipher.TransformFinalBlock(enc, 0, enc.Length);
        return Encoding.UTF8.GetString(output);
    }
}
