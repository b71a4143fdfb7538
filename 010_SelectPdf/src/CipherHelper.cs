/*
 * Static helpers built on a registry cipher. CreateCipherPackage encrypts a payload under a fresh
 * random 16-byte key and an IV sized to the cipher's block. ResolveFromProvider walks a list of
 * enveloped blobs to recover the content for one recipient. ProcessCipherStream encrypts with the
 * parameters of a chain element. Both encrypting methods write into a fixed buffer and return a
 * trimmed copy. CreateInvariantCulture builds an editable culture whose patterns come from the
 * string table.
 */
using System;
using System.Globalization;

internal sealed class CipherHelper
{

    internal sealed class CipherPackage
    {
        /// <summary>
        /// Holds the random 16-byte encryption key itself; whoever decrypts Data needs it together
        /// with the IV carried in Transform.
        /// </summary>
        internal byte[] Salt;

        internal byte[] Data;

        internal AlgorithmIdentifier2 Transform;

    }

    /// <summary>
    /// Returns random bytes rather than a zeroed array.
    /// </summary>
    internal static byte[] AllocateBuffer(int count)
    {
        byte[] buffer = RandomBytes.GenerateRandomBytes(count);

        return buffer;
    }

    /// <summary>
    /// Every entry and every recipient is visited, but only the first recipient whose id matches
    /// target is decrypted with key. Later entries are still parsed, so a bad entry after the match
    /// still throws. Any exception while parsing or decrypting is wrapped in CryptoException4. No
    /// match, or a null result, also throws.
    /// </summary>
    internal static byte[] ResolveFromProvider(CipherParameter key, ChainElement target, NodeList entries)
    {
        bool found = false;
        byte[] result = null;
        for (int i = 0; i < entries.GetCount(); ++i)
        {
            try
            {
                EnvelopedContent envelope = new EnvelopedContent(entries.GetItem(i).GetBytes());
                foreach (RecordBase recipient in envelope.GetRecipients().GetAll())
                {
                    if (recipient.GetRecipientId().Matches(target) && !found)
                    {
                        result = recipient.GetContent(key);
                        found = true;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new CryptoException4(StringTable.GetString(-1702982208), ex);
            }
        }
        if (!found || result == null)
        {
            throw new CryptoException4(StringTable.GetString(-1702982294));
        }
        return result;
    }

    internal static byte[] ProcessCipherStream(ChainElement element, byte[] input, AlgorithmIdentifier2 algorithm)
    {
        byte[] buffer;
        IStringCodec cipher = CipherRegistry.GetCipher(algorithm.GetAlgorithm());
        cipher.Init(true, element.GetParameters());
        // The cipher writes into this fixed 10,000-byte buffer, so the encrypted output must fit
        // in it; only the length DoFinal reports is copied out.
        byte[] output = new byte[10000];
        buffer = output;
        int length = cipher.DoFinal(input, buffer, 0);
        byte[] result = new byte[length];
        Array.Copy(buffer, 0, result, 0, length);
        return result;
    }

    internal static CultureInfo CreateInvariantCulture()
    {
        // InvariantCulture itself is read-only, so a clone is taken before its formats are
        // overridden.
        CultureInfo culture = (CultureInfo)CultureInfo.InvariantCulture.Clone();
        culture.NumberFormat.CurrencySymbol = StringTable.GetString(-1702982371);
        culture.DateTimeFormat.ShortDatePattern = StringTable.GetString(-1702982379);
        culture.DateTimeFormat.ShortTimePattern = StringTable.GetString(-1702982362);
        culture.DateTimeFormat.LongDatePattern = StringTable.GetString(-1702982352);
        culture.DateTimeFormat.YearMonthPattern = StringTable.GetString(-1702982434);
        return culture;
    }

    internal static CipherPackage CreateCipherPackage(byte[] data)
    {
        string algorithmOid = StringTable.GetString(-1703266428);
        CipherPackage package = new CipherPackage();
        byte[] output = new byte[100];
        ObjectIdentifier2 algorithm = new ObjectIdentifier2(algorithmOid);
        byte[] key = RandomBytes.GenerateRandomBytes(16);
        IStringCodec outCipher = CipherRegistry.GetCipher(algorithm);
        KeyParameter keyParameter = new KeyParameter(key);
        byte[] iv = RandomBytes.GenerateRandomBytes(outCipher.GetBlockSize());
        ParametersWithIv parameters = new ParametersWithIv(keyParameter, iv);
        outCipher.Init(true, parameters);
        int encLen = outCipher.DoFinal(data, output, 0);
        byte[] enc = new byte[encLen];
        Array.Copy(output, 0, enc, 0, encLen);
        ItemList3 items = new ItemList3();
        // The parameters are a DER sequence of the value 58 and the wrapped IV; the 100-byte
        // output buffer above caps the ciphertext size.
        items.Add(new Counter(58));
        items.Add(new ByteArrayWrapper(iv));
        DerSequence sequence = new DerSequence(items);
        package.Salt = key;
        package.Data = enc;
        package.Transform = new AlgorithmIdentifier2(algorithm, sequence);
        return package;
    }
}
