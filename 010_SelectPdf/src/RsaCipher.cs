/// <summary>
/// Encrypts and decrypts data of any length with RSA by cutting it into blocks. Each call first
/// loads the key from XML into the one shared provider, so an instance serves one key at a time and
/// concurrent calls with different keys would overwrite each other's key. Plaintext is cut into
/// KeySize/8 - 11 byte pieces and ciphertext into full KeySize/8 pieces. The resulting blocks are
/// concatenated. The text helpers convert strings to bytes as UTF-16 or ASCII around the byte
/// methods.
/// </summary>
internal sealed class RsaCipher {
    private global::System.Security.Cryptography.RSACryptoServiceProvider provider;
    private RsaKeyGenerator keyGenerator;

    public RsaCipher() {
        keyGenerator = new RsaKeyGenerator();
        provider = keyGenerator.CreateRsaProvider();
    }

    public void ClearKey() {
        if (provider != null) {
            global::System.Security.Cryptography.RSACryptoServiceProvider current = provider;
            // Clears the provider's key material; the field still points to the cleared provider.
            current.Clear();
        }
    }

    public byte[] EncryptBlocks(KeyBuilder key, byte[] data) {
        provider.FromXmlString(key.GetXml());
        // 11 bytes per block are reserved for PKCS#1 v1.5 padding, since Encrypt is called without
        // OAEP. For example, a 1024-bit key gives 128 − 11 = 117 plaintext bytes per block. 300
        // bytes then split as 117, 117 and 66, giving 3 × 128 = 384 ciphertext bytes.
        int blockSize = GetBlockSize() - 11;
        int position = 0;
        global::System.Collections.ArrayList output = new global::System.Collections.ArrayList();
        // Empty input skips the loop and returns an empty array without touching the provider.
        while (position < data.Length) {
            byte[] block;
            byte[] encrypted;
            if (position + blockSize <= data.Length) {
                block = new byte[blockSize];
                global::System.Array.Copy(data, position, block, 0, blockSize);
                encrypted = EncryptBlock(block);
                position = position + blockSize;
            }
            else {
                // The last piece is shorter; padding still expands it to a full modulus-sized
                // block.
                block = new byte[data.Length - position];
                global::System.Array.Copy(data, position, block, 0, data.Length - position);
                encrypted = EncryptBlock(block);
                position = data.Length;
            }

            output.AddRange(encrypted);
        }

        // The ArrayList holds boxed bytes; ToArray with typeof(byte) unboxes them into a byte[].
        return (byte[])output.ToArray(typeof(byte));
    }

    public byte[] EncryptUnicode(KeyBuilder key, string text) {
        KeyBuilder current = key;
        byte[] bytes = GetUnicodeBytes(text);
        byte[] result = EncryptBlocks(current, bytes);
        return result;
    }

    public byte[] EncryptAscii(KeyBuilder key, string text) {
        KeyBuilder current = key;
        byte[] bytes = GetAsciiBytes(text);
        byte[] result = EncryptBlocks(current, bytes);
        return result;
    }

    public byte[] DecryptBlocks(KeyBuilder key, byte[] data) {
        provider.FromXmlString(key.GetXml());
        // Ciphertext blocks are full modulus size, so no padding allowance is subtracted here. The
        // input is expected to be the output of EncryptBlocks under the same key size.
        int blockSize = GetBlockSize();
        int position;
        position = 0;
        global::System.Collections.ArrayList output = new global::System.Collections.ArrayList();
        while (position < data.Length) {
            byte[] block;
            byte[] decrypted;
            if (position + blockSize <= data.Length) {
                block = new byte[blockSize];
                global::System.Array.Copy(data, position, block, 0, blockSize);
                decrypted = DecryptBlock(block);
                position = position + blockSize;
            }
            else {
                block = new byte[data.Length - position];
                global::System.Array.Copy(data, position, block, 0, data.Length - position);
                decrypted = DecryptBlock(block);
                position = data.Length;
            }

            output.AddRange(decrypted);
        }

        return (byte[])output.ToArray(typeof(byte));
    }

    public string DecryptToUnicode(KeyBuilder key, byte[] data) {
        KeyBuilder current = key;
        string result = GetUnicodeString(DecryptBlocks(current, data));
        return result;
    }

    public string DecryptToAscii(KeyBuilder key, byte[] data) {
        KeyBuilder current = key;
        string result = GetAsciiString(DecryptBlocks(current, data));
        return result;
    }

    private int GetBlockSize() {
        RsaCipher cipher = this;
        // KeySize is in bits; dividing by 8 gives the modulus length in bytes.
        int size = cipher.provider.KeySize / 8;
        return size;
    }

    private byte[] EncryptBlock(byte[] block) {
        RsaCipher cipher = this;
        global::System.Security.Cryptography.RSACryptoServiceProvider current = cipher.provider;
        byte[] input = block;
        // Passing false selects PKCS#1 v1.5 padding rather than OAEP, which matches the 11-byte
        // reserve.
        byte[] result = current.Encrypt(input, false);
        return result;
    }

    private byte[] DecryptBlock(byte[] block) {
        RsaCipher cipher = this;
        global::System.Security.Cryptography.RSACryptoServiceProvider current = cipher.provider;
        byte[] input = block;
        byte[] result = current.Decrypt(input, false);
        return result;
    }

    private byte[] GetUnicodeBytes(string text) {
        // UnicodeEncoding defaults to little-endian UTF-16, two bytes per BMP character, and
        // GetBytes adds no byte-order mark.
        global::System.Text.UnicodeEncoding encoding = new global::System.Text.UnicodeEncoding();
        string value = text;
        byte[] result = encoding.GetBytes(value);
        return result;
    }

    private string GetUnicodeString(byte[] bytes) {
        global::System.Text.UnicodeEncoding encoding = new global::System.Text.UnicodeEncoding();
        byte[] value = bytes;
        string result = encoding.GetString(value);
        return result;
    }

    private byte[] GetAsciiBytes(string text) {
        // ASCIIEncoding replaces characters above 127 with '?', so non-ASCII text does not survive
        // a round trip.
        global::System.Text.ASCIIEncoding encoding = new global::System.Text.ASCIIEncoding();
        string value = text;
        byte[] result = encoding.GetBytes(value);
        return result;
    }

    private string GetAsciiString(byte[] bytes) {
        global::System.Text.ASCIIEncoding encoding = new global::System.Text.ASCIIEncoding();
        byte[] value = bytes;
        string result = encoding.GetString(value);
        return result;
    }
}
