/*
 * Implements a byte-wise stream cipher whose key update follows the traditional ZIP encryption
 * scheme. Three 32-bit keys advance through CRC-32 steps and a linear congruential step, and each
 * output byte is the data byte XOR a key byte taken from the third key. Encrypt and Decrypt both
 * feed the plaintext byte back into the keys, so two instances starting from the same password
 * stay in step. The header methods add or check a 12-byte encrypted header whose last byte holds
 * the high byte of a CRC-32, which reveals a wrong password.
 */
using System;
using System.IO;
using System.Text;

internal sealed partial class CrcEncryptor
{
    private Stream stream;

    private string password;

    private uint checksum;

    /// <summary>
    /// Set up by InitializeKeys through SetPassword and changed by every byte processed, so state
    /// carries from one call to the next.
    /// </summary>
    private uint[] keys;

    private Crc32 crc;

    internal CrcEncryptor(Stream stream, string password)
    {
        this.stream = stream;
        this.SetPassword(password);
    }

    internal CrcEncryptor(string password, uint checksum)
    {
        this.SetPassword(password);
        this.checksum = checksum;
    }

    private void SetPassword(string password)
    {
        this.password = password;
        this.InitializeKeys();
    }

    private void UpdateKeys(byte value)
    {
        this.keys[0] = this.crc.UpdateCrc(this.keys[0], (uint)value);
        // Adds the low byte of keys[0], then multiplies and adds one, with uint arithmetic
        // wrapping at 2^32.
        this.keys[1] = (this.keys[1] + (this.keys[0] & 255U)) * 134775813U + 1U;
        this.keys[2] = this.crc.UpdateCrc(this.keys[2], this.keys[1] >> 24);
    }

    internal void AbsorbText(string text)
    {
        byte[] bytes = Encoding.UTF8.GetBytes(text);
        for (int i = 0; i < bytes.Length; i++)
        {
            this.UpdateKeys(bytes[i]);
        }
    }

    internal void AbsorbChecked(string text)
    {
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75759060));
        }
        this.AbsorbText(text);
    }

    internal byte[] Encrypt(byte[] data)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75759045));
        }
        long num = (long)data.Length;
        byte[] array = new byte[num];
        for (int i = 0; i < (int)num; i++)
        {
            byte plain = data[i];
            // The key byte is taken before the keys advance, and they advance with the plaintext,
            // the same order Decrypt follows after recovering it.
            array[i] = (byte)(data[i] ^ this.NextKeyByte());
            this.UpdateKeys(plain);
        }
        return array;
    }

    internal byte[] Decrypt(byte[] data)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75759050));
        }
        long num = (long)data.Length;
        byte[] array = new byte[num];
        for (int i = 0; i < (int)num; i++)
        {
            byte b = (byte)(data[i] ^ this.NextKeyByte());
            this.UpdateKeys(b);
            array[i] = b;
        }
        return array;
    }

    internal byte[] DecryptWithHeader(byte[] data)
    {
        int num = 12;
        byte[] array = new byte[num];
        Buffer.BlockCopy(data, 0, array, 0, num);
        byte[] array2 = new byte[data.Length - num];
        Buffer.BlockCopy(data, num, array2, 0, array2.Length);
        this.AbsorbText(this.password);
        // Only byte 11 of the decrypted header is checked, against the top 8 bits of the checksum.
        // The header must be decrypted first because that advances the keys used for the body.
        if (this.Decrypt(array)[11] != (this.checksum >> 24 & 255U))
        {
            throw new Exception(StringResolver.Decode(-75758643));
        }
        return this.Decrypt(array2);
    }

    internal byte[] EncryptWithHeader(byte[] data)
    {
        this.AbsorbChecked(this.password);
        byte[] array = ArchiveEntry.GenerateRandomBytes(12);
        // Needs the stream constructor. The CRC-32 covers the whole stream from position 0, and
        // its top byte is placed in the random header before encryption.
        this.stream.Position = 0L;
        this.checksum = Crc32.ComputeStreamCrc(this.stream, (int)this.stream.Length);
        array[11] = (byte)(this.checksum >> 24);
        byte[] src = this.Encrypt(array);
        byte[] src2 = this.Encrypt(data);
        byte[] array2 = new byte[data.Length + array.Length];
        Buffer.BlockCopy(src, 0, array2, 0, src.Length);
        Buffer.BlockCopy(src2, 0, array2, src.Length, src2.Length);
        return array2;
    }

    private byte NextKeyByte()
    {
        // Keeps the low 16 bits of keys[2] with bit 1 set, multiplies them by that value XOR 1,
        // and keeps bits 8 to 15. Example: low bits 0 give 2 * 3 = 6, so the key byte is 0.
        ushort num = (ushort)(this.keys[2] & 65535U | 2U);
        return (byte)(num * (num ^ 1) >> 8);
    }
}
