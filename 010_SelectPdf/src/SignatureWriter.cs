/*
 * Routes all written data into the digest. Begin selects signing or verifying, checks that the
 * key's adbd() flag matches that mode, resets the digest and configures the signer. Finish hashes
 * the data and packs the signer's two numbers into one fixed-length array, and Verify splits a
 * signature the same way, so the two must agree on layout.
 */
using System;

/// <summary>
/// Signs or verifies data by hashing it and passing the hash to a signer
/// </summary>
internal sealed class SignatureWriter : IStringStream
{
    private readonly IByteBuffer digest;
    private readonly ILookupSource signer;
    private readonly int signatureSize;
    private int halfSize;
    private bool forSigning;

    public SignatureWriter(ILookupSource signer, IByteBuffer digest)
    {
        this.signer = signer;
        this.digest = digest;
        // The signature is twice the digest output length, so ewg() returning 32 gives a 64-byte
        // signature with two 32-byte halves.
        halfSize = digest.ewg();
        signatureSize = halfSize * 2;
    }

    public string BuildLabel()
    {
        return digest.ewf() + StringTable.qdu(-1703192618) + signer.Label();
    }

    public void Begin(bool forSigning, CipherParameter parameters)
    {
        this.forSigning = forSigning;
        AlgorithmCore key;
        // A KeyHolder is unwrapped through ttd() to reach the key, but the original parameters are
        // still passed to the signer.
        if (parameters is KeyHolder)
            key = (AlgorithmCore)((KeyHolder)parameters).ttd();
        else
            key = (AlgorithmCore)parameters;

        if (forSigning && !key.adbd())
            throw new CryptoException3(StringTable.qdu(-1703175935));
        if (!forSigning && key.adbd())
            throw new CryptoException3(StringTable.qdu(-1703175899));

        // Resetting here drops any bytes written before Begin, so the hash covers only data
        // written after it.
        Reset();
        signer.Configure(forSigning, parameters);
    }

    public void WriteByte(byte input)
    {
        digest.ewf(input);
    }

    public void Write(byte[] input, int offset, int length)
    {
        digest.ewf(input, offset, length);
    }

    public byte[] Finish()
    {
        if (!forSigning)
            throw new InvalidOperationException(StringTable.qdu(-1703181475));

        byte[] hash = new byte[digest.ewg()];
        digest.ewf(hash, 0);

        try
        {
            BigNumber[] signature = signer.Encrypt(hash);
            byte[] result = new byte[signatureSize];
            byte[] r = signature[0].jjq();
            byte[] s = signature[1].jjq();
            // s is right-aligned in the first half and r in the second, and the new array's zeros
            // pad shorter values on the left. A value longer than halfSize gives a negative index,
            // which throws and is wrapped below.
            s.CopyTo(result, halfSize - s.Length);
            r.CopyTo(result, signatureSize - r.Length);
            return result;
        }
        catch (Exception ex)
        {
            throw new CryptoWrapException(ex.Message, ex);
        }
    }

    public bool Verify(byte[] signature)
    {
        if (forSigning)
            throw new InvalidOperationException(StringTable.qdu(-1703176004));

        byte[] hash = new byte[digest.ewg()];
        digest.ewf(hash, 0);

        BigNumber r;
        BigNumber s;
        try
        {
            // Reads r from the second half and s from the first, matching the layout written by
            // Finish.
            r = new BigNumber(1, signature, halfSize, halfSize);
            s = new BigNumber(1, signature, 0, halfSize);
        }
        catch (Exception ex)
        {
            throw new CryptoWrapException(StringTable.qdu(-1703181552), ex);
        }

        return signer.Verify(hash, r, s);
    }

    public void Reset()
    {
        digest.ewi();
    }
}
