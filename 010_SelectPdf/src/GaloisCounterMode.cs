/*
 * Provides authenticated encryption over two 16-byte block ciphers that must report the same
 * algorithm name. Associated text goes through ProcessByte and ProcessBytes into a running hash,
 * hashSum. Payload goes through the WithOutput methods, where each full block is masked by a
 * running offset before and after the cipher and folded into a checksum. Initialize must run
 * before any other call; it derives the key- and nonce-dependent masks. DoFinal pads partial
 * blocks, then writes or verifies the tag, and resets the buffers so the same key and nonce can be
 * used again.
 */
using System;
using System.Collections;

internal sealed class GaloisCounterMode : IHashSource, IStringStream2
{
    /// <summary>
    /// Always keyed for encryption (see Initialize). It produces the masks, the hashed associated
    /// blocks, the final partial-block pad and the tag; cipher, keyed in the chosen direction,
    /// handles only full data blocks.
    /// </summary>
    private readonly IDigestWriter macBlockCipher;
    private readonly IDigestWriter cipher;
    private bool forEncryption;
    private int macSize;
    private byte[] initialAssociatedText;
    private IList subkeyPowers;
    /// <summary>
    /// lastBlockKey is the cipher output of a freshly allocated block, finalKey is lastBlockKey
    /// doubled, and subkeyPowers[n] is finalKey doubled n+1 times.
    /// </summary>
    private byte[] lastBlockKey;
    private byte[] finalKey;
    /// <summary>
    /// Holds the last nonce block with its low six bits cleared, so stretch is recomputed only when
    /// that block changes.
    /// </summary>
    private byte[] nonceKey;
    private byte[] hashBlock;
    /// <summary>
    /// When decrypting this holds 16 + macSize bytes, so the last macSize bytes (the possible tag)
    /// are never processed early: with macSize 16, a block is emitted only once 32 bytes are held.
    /// </summary>
    private byte[] dataBlock;
    private int hashBlockPos;
    private int dataOff;
    private long hashBlockCount;
    private long dataBlockCount;
    private byte[] hashOffset;
    private byte[] hashSum;
    private byte[] checksum;
    private byte[] macBlock;
    /// <summary>
    /// 16 bytes of the encrypted nonce block plus 8 bytes of XORs of neighbouring bytes, so a
    /// 16-byte window can start at any bit offset from 0 to 63.
    /// </summary>
    private byte[] stretch = new byte[24];
    private byte[] initialOffset = new byte[16];
    private byte[] dataOffset = new byte[16];

    public GaloisCounterMode(IDigestWriter macBlockCipher, IDigestWriter cipher)
    {
        if (macBlockCipher == null)
            throw new ArgumentNullException(StringTable.qdu(-1703156232));
        if (macBlockCipher.ewx() != 16)
            throw new ArgumentException(StringTable.qdu(-1703156235) + 16.ToString(), StringTable.qdu(-1703156332));
        if (cipher == null)
            throw new ArgumentNullException(StringTable.qdu(-1703156319));
        if (cipher.ewx() != 16)
            throw new ArgumentException(StringTable.qdu(-1703156235) + 16.ToString(), StringTable.qdu(-1703156290));
        // The names must match because Initialize loads the same key into both ciphers.
        if (!macBlockCipher.ewv().Equals(cipher.ewv()))
            throw new ArgumentException(StringTable.qdu(-1703156405));
        this.macBlockCipher = macBlockCipher;
        this.cipher = cipher;
    }

    public IDigestWriter GetMacCipher()
    {
        return cipher;
    }

    public string AlgorithmName
    {
        get { return cipher.ewv() + StringTable.qdu(-1703156364); }
    }

    public void Initialize(bool forEncryption, CipherParameter parameters)
    {
        // Kept so that re-initializing without a key is rejected when the direction changes, since
        // the ciphers were keyed for the old direction.
        bool oldForEncryption = this.forEncryption;
        this.forEncryption = forEncryption;
        macBlock = null;
        byte[] N;
        KeyParameter keyParameter;

        if (parameters is AeadParameters)
        {
            AeadParameters param = (AeadParameters)parameters;
            N = param.pfq();
            initialAssociatedText = param.pfp();
            int macSizeBits = param.pfo();
            // The tag must be whole bytes from 64 to 128 bits: 96 gives macSize 12, and 100 is
            // rejected.
            if (macSizeBits < 64 || macSizeBits > 128 || macSizeBits % 8 != 0)
            {
                throw new ArgumentException(StringTable.qdu(-1703150563) + macSizeBits.ToString());
            }
            macSize = macSizeBits / 8;
            keyParameter = param.pfn();
        }
        else if (parameters is ParametersWithIv)
        {
            ParametersWithIv param = (ParametersWithIv)parameters;
            N = param.ioo();
            initialAssociatedText = null;
            macSize = 16;
            keyParameter = (KeyParameter)param.iop();
        }
        else
        {
            throw new ArgumentException(StringTable.qdu(-1703156479));
        }

        hashBlock = new byte[16];
        dataBlock = new byte[forEncryption ? 16 : 16 + macSize];

        // A null nonce counts as empty. More than 15 bytes is rejected because InitializeCounter
        // sets T[15 - N.Length], which must stay inside the 16-byte block.
        if (N == null)
        {
            N = new byte[0];
        }
        if (N.Length > 15)
        {
            throw new ArgumentException(StringTable.qdu(-1703156422));
        }

        if (keyParameter != null)
        {
            macBlockCipher.ewv(true, keyParameter);
            cipher.ewv(forEncryption, keyParameter);
            // Cleared after re-keying so that InitializeCounter recomputes stretch under the new
            // key.
            nonceKey = null;
        }
        else if (oldForEncryption != forEncryption)
        {
            throw new ArgumentException(StringTable.qdu(-1703149962));
        }

        lastBlockKey = new byte[16];
        macBlockCipher.ewv(lastBlockKey, 0, lastBlockKey, 0);
        finalKey = DoubleBlock(lastBlockKey);

        subkeyPowers = ListFactory.gjr();
        subkeyPowers.Add(DoubleBlock(finalKey));

        // bottom is 0..63. Example: bottom 13 gives bytes 1 and bits 5, so initialOffset[i] =
        // stretch[1+i] << 5 | stretch[2+i] >> 3. At 63 the reads reach stretch[23], the last byte.
        int bottom = InitializeCounter(N);
        int bits = bottom % 8;
        int bytes = bottom / 8;
        if (bits == 0)
        {
            Array.Copy(stretch, bytes, initialOffset, 0, 16);
        }
        else
        {
            for (int i = 0; i < 16; i++)
            {
                uint b1 = stretch[bytes];
                uint b2 = stretch[++bytes];
                initialOffset[i] = (byte)((b1 << bits) | (b2 >> (8 - bits)));
            }
        }

        hashBlockPos = 0;
        dataOff = 0;
        hashBlockCount = 0;
        dataBlockCount = 0;
        hashOffset = new byte[16];
        hashSum = new byte[16];
        // initialOffset is kept unchanged so that ResetState can restore dataOffset without
        // re-encrypting the nonce.
        Array.Copy(initialOffset, 0, dataOffset, 0, 16);
        checksum = new byte[16];

        // The initial associated text is absorbed at once, so later ProcessBytes calls add to it.
        if (initialAssociatedText != null)
        {
            ProcessBytes(initialAssociatedText, 0, initialAssociatedText.Length);
        }
    }

    /// <summary>
    /// Places the nonce right-aligned in 16 bytes, puts macSize in the top nibble of T[0] and a 1
    /// bit just before the nonce, then splits the low six bits of T[15] off as the return value.
    /// </summary>
    protected int InitializeCounter(byte[] N)
    {
        byte[] T = new byte[16];
        Array.Copy(N, 0, T, T.Length - N.Length, N.Length);
        T[0] = (byte)(macSize << 4);
        T[15 - N.Length] |= 1;
        int q = T[15] & 0x3F;
        T[15] &= 0xC0;

        // The compare uses the block after those six bits are cleared, so nonces that differ only
        // there reuse stretch and only shift the bit offset.
        if (nonceKey == null || !ArrayUtil.umn(T, nonceKey))
        {
            byte[] s_0 = new byte[16];
            nonceKey = T;
            macBlockCipher.ewv(nonceKey, 0, s_0, 0);
            Array.Copy(s_0, 0, stretch, 0, 16);
            for (int i = 0; i < 8; i++)
            {
                stretch[16 + i] = (byte)(s_0[i] ^ s_0[i + 1]);
            }
        }

        return q;
    }

    public int GetBlockSize()
    {
        return 16;
    }

    public byte[] GetMac()
    {
        // Before the first DoFinal this returns a new array of macSize bytes.
        return macBlock == null ? new byte[macSize] : ArrayUtil.umo(macBlock);
    }

    /// <summary>
    /// Encryption adds the tag to the buffered plus new bytes; decryption removes it, never going
    /// below 0. For example, 40 bytes with macSize 16 gives 24.
    /// </summary>
    public int GetUpdateOutputSize(int length)
    {
        int totalData = length + dataOff;
        if (forEncryption)
        {
            return totalData + macSize;
        }
        return totalData < macSize ? 0 : totalData - macSize;
    }

    /// <summary>
    /// Counts every buffered plus new byte, adding the tag when encrypting and removing it when
    /// decrypting: encrypting 20 bytes with nothing buffered gives 20 + macSize.
    /// </summary>
    public int GetOutputSize(int length)
    {
        int totalData = length + dataOff;
        if (forEncryption)
        {
            return totalData + macSize;
        }
        return totalData < macSize ? 0 : totalData - macSize;
    }

    public void ProcessByte(byte input)
    {
        hashBlock[hashBlockPos] = input;
        if (++hashBlockPos == hashBlock.Length)
        {
            FlushInputBlock();
        }
    }

    public void ProcessBytes(byte[] input, int inOff, int length)
    {
        for (int i = 0; i < length; i++)
        {
            hashBlock[hashBlockPos] = input[inOff + i];
            if (++hashBlockPos == hashBlock.Length)
            {
                FlushInputBlock();
            }
        }
    }

    public int ProcessByteWithOutput(byte input, byte[] output, int outOff)
    {
        // Returns 16 when a block was written, otherwise 0; when decrypting, a write needs 16 +
        // macSize bytes held.
        dataBlock[dataOff] = input;
        if (++dataOff == dataBlock.Length)
        {
            EncryptCounterBlock(output, outOff);
            return 16;
        }
        return 0;
    }

    public int ProcessBytesWithOutput(byte[] input, int inOff, int length, byte[] output, int outOff)
    {
        int resultLength = 0;
        for (int i = 0; i < length; i++)
        {
            dataBlock[dataOff] = input[inOff + i];
            if (++dataOff == dataBlock.Length)
            {
                EncryptCounterBlock(output, outOff + resultLength);
                resultLength += 16;
            }
        }
        return resultLength;
    }

    public int DoFinal(byte[] output, int offset)
    {
        byte[] tag = null;
        // When decrypting, the last macSize held bytes are the received tag; fewer bytes than that
        // is an error.
        if (!forEncryption)
        {
            if (dataOff < macSize)
            {
                throw new InvalidCipherTextException(StringTable.qdu(-1703150248));
            }
            dataOff -= macSize;
            tag = new byte[macSize];
            Array.Copy(dataBlock, dataOff, tag, 0, macSize);
        }

        // A partial associated block is padded with 0x80 and then zeros, and hashed with the
        // lastBlockKey mask.
        if (hashBlockPos > 0)
        {
            WritePadding(hashBlock, hashBlockPos);
            UpdateGhash(lastBlockKey);
        }

        // The final partial block is XORed with the cipher output of dataOffset ^ lastBlockKey.
        // The checksum takes padded plaintext: before masking when encrypting, after it when
        // decrypting, by which time the tag has already been copied out of the padded area.
        if (dataOff > 0)
        {
            if (forEncryption)
            {
                WritePadding(dataBlock, dataOff);
                XorBlocks(checksum, dataBlock);
            }

            XorBlocks(dataOffset, lastBlockKey);

            byte[] pad = new byte[16];
            macBlockCipher.ewv(dataOffset, 0, pad, 0);

            XorBlocks(dataBlock, pad);

            Guard.zmd(output, offset, dataOff, StringTable.qdu(-1703162040));
            Array.Copy(dataBlock, 0, output, offset, dataOff);

            if (!forEncryption)
            {
                WritePadding(dataBlock, dataOff);
                XorBlocks(checksum, dataBlock);
            }
        }

        // tag = E(checksum ^ dataOffset ^ finalKey) ^ hashSum, cut to macSize bytes.
        XorBlocks(checksum, dataOffset);
        XorBlocks(checksum, finalKey);
        macBlockCipher.ewv(checksum, 0, checksum, 0);
        XorBlocks(checksum, hashSum);

        macBlock = new byte[macSize];
        Array.Copy(checksum, 0, macBlock, 0, macSize);

        int resultLength = dataOff;

        if (forEncryption)
        {
            Guard.zmd(output, offset, resultLength + macSize, StringTable.qdu(-1703162040));
            Array.Copy(macBlock, 0, output, offset + resultLength, macSize);
            resultLength += macSize;
        }
        else if (!ArrayUtil.ump(macBlock, tag))
        {
            throw new InvalidCipherTextException(StringTable.qdu(-1703156525));
        }

        // Passing false keeps macBlock, so GetMac still returns the tag after DoFinal; Reset
        // clears it.
        ResetState(false);

        return resultLength;
    }

    public void Reset()
    {
        ResetState(true);
    }

    protected void ClearArray(byte[] b)
    {
        if (b != null)
        {
            Array.Clear(b, 0, b.Length);
        }
    }

    /// <summary>
    /// Fills the list lazily, each new entry doubling the last one.
    /// </summary>
    protected byte[] GetHashSubkeyPower(int n)
    {
        while (n >= subkeyPowers.Count)
        {
            subkeyPowers.Add(DoubleBlock((byte[])subkeyPowers[subkeyPowers.Count - 1]));
        }
        return (byte[])subkeyPowers[n];
    }

    protected void FlushInputBlock()
    {
        // Block i uses mask index trailing-zeros(i), so blocks 1, 2, 3 and 4 use 0, 1, 0 and 2.
        // The increment happens first, so the count is never 0 here.
        UpdateGhash(GetHashSubkeyPower(CountTrailingZeros(++hashBlockCount)));
        hashBlockPos = 0;
    }

    protected void EncryptCounterBlock(byte[] output, int outOff)
    {
        Guard.zmc(output, outOff, 16, StringTable.qdu(-1703162040));

        if (forEncryption)
        {
            XorBlocks(checksum, dataBlock);
            dataOff = 0;
        }

        // The offset is advanced before the block is masked, run through cipher and masked again.
        XorBlocks(dataOffset, GetHashSubkeyPower(CountTrailingZeros(++dataBlockCount)));

        XorBlocks(dataBlock, dataOffset);
        cipher.ewv(dataBlock, 0, dataBlock, 0);
        XorBlocks(dataBlock, dataOffset);

        Array.Copy(dataBlock, 0, output, outOff, 16);

        if (!forEncryption)
        {
            XorBlocks(checksum, dataBlock);
            // When decrypting, the held-back macSize bytes move to the front and remain as
            // buffered data.
            Array.Copy(dataBlock, 16, dataBlock, 0, macSize);
            dataOff = macSize;
        }
    }

    /// <summary>
    /// Keys, initialOffset and nonceKey survive. Buffers and counters are cleared, and the initial
    /// associated text is replayed so hashing restarts from the same point.
    /// </summary>
    protected void ResetState(bool clearMac)
    {
        macBlockCipher.ewy();
        cipher.ewy();

        ClearArray(hashBlock);
        ClearArray(dataBlock);

        hashBlockPos = 0;
        dataOff = 0;
        hashBlockCount = 0;
        dataBlockCount = 0;

        ClearArray(hashOffset);
        ClearArray(hashSum);
        Array.Copy(initialOffset, 0, dataOffset, 0, 16);
        ClearArray(checksum);

        if (clearMac)
        {
            macBlock = null;
        }

        if (initialAssociatedText != null)
        {
            ProcessBytes(initialAssociatedText, 0, initialAssociatedText.Length);
        }
    }

    /// <summary>
    /// Advances hashOffset, masks the block with it, encrypts the block in place and adds the
    /// result into hashSum.
    /// </summary>
    protected void UpdateGhash(byte[] subkey)
    {
        XorBlocks(hashOffset, subkey);
        XorBlocks(hashBlock, hashOffset);
        macBlockCipher.ewv(hashBlock, 0, hashBlock, 0);
        XorBlocks(hashSum, hashBlock);
    }

    protected static byte[] DoubleBlock(byte[] block)
    {
        byte[] result = new byte[16];
        int carry = ShiftLeftOneBit(block, result);
        // (1 - carry) << 3 is 0 when the top bit was set and 8 otherwise. So 0x87 is XORed into
        // the last byte only on carry, because 0x87 >> 8 is 0.
        result[15] ^= (byte)(0x87 >> ((1 - carry) << 3));
        return result;
    }

    /// <summary>
    /// pos must be below 16; every caller passes a partial-block count.
    /// </summary>
    protected static void WritePadding(byte[] block, int pos)
    {
        block[pos] = 0x80;
        while (++pos < 16)
        {
            block[pos] = 0;
        }
    }

    protected static int CountTrailingZeros(long x)
    {
        if (x == 0)
        {
            // The return value for 0 is unreachable from the callers above, which increment first.
            return 64;
        }

        int count = 0;
        ulong value = (ulong)x;
        while ((value & 1UL) == 0UL)
        {
            count++;
            value >>= 1;
        }
        return count;
    }

    protected static int ShiftLeftOneBit(byte[] block, byte[] output)
    {
        // Works from the last byte to the first so each carry reaches the previous byte, and
        // returns the old top bit of block[0].
        int i = 16;
        uint bit = 0;
        while (--i >= 0)
        {
            uint b = block[i];
            output[i] = (byte)((b << 1) | bit);
            bit = (b >> 7) & 1;
        }
        return (int)bit;
    }

    protected static void XorBlocks(byte[] block, byte[] val)
    {
        for (int i = 15; i >= 0; i--)
        {
            block[i] ^= val[i];
        }
    }
}
