using System;
using System.Collections;
using System.Security.Cryptography;
using System.Text;

/// <summary>
/// Encrypts and decrypts byte arrays and strings with RSA by cutting the input into blocks the key
/// can handle and joining the per-block results. Every public Encrypt or Decrypt call first loads
/// the key from key.GetLabel() as XML into the one shared provider, so that key stays loaded until
/// the next call or ClearKey. Encryption uses PKCS#1 v1.5 padding, which limits each plaintext
/// block to the key length minus 11 bytes, while each ciphertext block is exactly the key length.
/// The string variants only wrap the byte methods with UTF-16 or ASCII conversion.
/// </summary>
internal sealed class RsaCipher
{
    private RSACryptoServiceProvider rsa;
    private RsaKeyFactory keyFactory;

    public RsaCipher()
    {
        keyFactory = new RsaKeyFactory();
        rsa = keyFactory.CreateRsaProvider();
    }

    public void ClearKey()
    {
        if (rsa != null)
        {
            rsa.Clear();
        }
    }

    public byte[] Encrypt(AnnotationHolder key, byte[] data)
    {
        rsa.FromXmlString(key.GetLabel());
        // With a 1024-bit key each block holds 128 - 11 = 117 bytes, so 300 input bytes split into
        // 117, 117 and 66 and produce 3 x 128 = 384 bytes of ciphertext.
        int blockSize = GetKeySizeInBytes() - 11;
        int offset = 0;
        ArrayList result = new ArrayList();
        while (offset < data.Length)
        {
            byte[] block, encrypted;
            // Full blocks take blockSize bytes and the last one takes whatever remains; an empty
            // input skips the loop and returns an empty array.
            if (offset + blockSize <= data.Length)
            {
                block = new byte[blockSize];
                Array.Copy(data, offset, block, 0, blockSize);
                encrypted = EncryptBlock(block);
                offset += blockSize;
            }
            else
            {
                block = new byte[data.Length - offset];
                Array.Copy(data, offset, block, 0, data.Length - offset);
                encrypted = EncryptBlock(block);
                offset = data.Length;
            }

            result.AddRange(encrypted);
        }

        // The ArrayList holds each byte boxed, and ToArray with typeof(byte) unboxes them into one
        // contiguous result.
        return (byte[])result.ToArray(typeof(byte));
    }

    public byte[] EncryptUnicode(AnnotationHolder key, string text)
    {
        byte[] encrypted = Encrypt(key, GetUnicodeBytes(text));
        return encrypted;
    }

    public byte[] EncryptAscii(AnnotationHolder key, string text)
    {
        byte[] encrypted = Encrypt(key, GetAsciiBytes(text));
        return encrypted;
    }

    public byte[] Decrypt(AnnotationHolder key, byte[] data)
    {
        rsa.FromXmlString(key.GetLabel());
        int offset;
        byte[] block;
        // Ciphertext is split into whole key-length blocks, so the 384 bytes from the example
        // above come back as three 128-byte blocks; a length that is not a multiple leaves a short
        // last block, which goes to the provider as it is.
        int blockSize = GetKeySizeInBytes();
        offset = 0;
        ArrayList result = new ArrayList();
        while (offset < data.Length)
        {
            byte[] decrypted;
            if (offset + blockSize <= data.Length)
            {
                block = new byte[blockSize];
                Array.Copy(data, offset, block, 0, blockSize);
                decrypted = DecryptBlock(block);
                offset += blockSize;
            }
            else
            {
                block = new byte[data.Length - offset];
                Array.Copy(data, offset, block, 0, data.Length - offset);
                decrypted = DecryptBlock(block);
                offset = data.Length;
            }

            result.AddRange(decrypted);
        }

        return (byte[])result.ToArray(typeof(byte));
    }

    public string DecryptUnicode(AnnotationHolder key, byte[] data)
    {
        string text = GetUnicodeString(Decrypt(key, data));
        return text;
    }

    public string DecryptAscii(AnnotationHolder key, byte[] data)
    {
        string text = GetAsciiString(Decrypt(key, data));
        return text;
    }

    private int GetKeySizeInBytes() => this.rsa.KeySize / 8;

    private byte[] EncryptBlock(byte[] block)
    {
        // Passing false selects PKCS#1 v1.5 padding instead of OAEP, which is what the minus-11
        // block size in Encrypt assumes.
        byte[] encrypted = this.rsa.Encrypt(block, false);
        return encrypted;
    }

    private byte[] DecryptBlock(byte[] block)
    {
        byte[] decrypted = this.rsa.Decrypt(block, false);
        return decrypted;
    }

    private byte[] GetUnicodeBytes(string text)
    {
        // UnicodeEncoding here means UTF-16 little-endian with two bytes per character and no byte
        // order mark from GetBytes.
        UnicodeEncoding encoding = new UnicodeEncoding();
        byte[] bytes = encoding.GetBytes(text);
        return bytes;
    }

    private string GetUnicodeString(byte[] bytes)
    {
        UnicodeEncoding encoding = new UnicodeEncoding();
        string text = encoding.GetString(bytes);
        return text;
    }

    private byte[] GetAsciiBytes(string text)
    {
        // Characters outside ASCII become '?', so DecryptAscii cannot restore them.
        ASCIIEncoding encoding = new ASCIIEncoding();
        byte[] bytes = encoding.GetBytes(text);
        return bytes;
    }

    private string GetAsciiString(byte[] bytes)
    {
        ASCIIEncoding encoding = new ASCIIEncoding();
        string text = encoding.GetString(bytes);
        return text;
    }
}
