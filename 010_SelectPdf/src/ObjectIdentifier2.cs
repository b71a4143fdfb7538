/*
 * Represents an ASN.1 object identifier by its dotted-decimal text and converts it to and from the
 * base-128 content bytes of its encoding. Text is validated on construction, bytes are decoded by
 * ParseIdentifier, and GetEncoded builds the bytes on first use and keeps them. FromBytes reuses
 * instances through a shared cache, and equality and hashing use only the text.
 */
using System;
using System.Configuration.Provider;
using System.Linq;
using System.Text;

public class ObjectIdentifier2
    : Asn1Object2 // object identifier
{
    private readonly string identifier;

    private byte[] contents;

    /// <summary>
    /// Shared by all instances and locked on itself in FromBytes; each slot keeps the last
    /// identifier whose encoding hashed there.
    /// </summary>
    private static readonly ObjectIdentifier2[] cache = new ObjectIdentifier2[1024];

    public ObjectIdentifier2(string identifier)
    {
        if (identifier == null)
        {
            throw new ArgumentNullException(StringTable.GetString(-1703252777));
        }
        if (!IsValidIdentifier(identifier))
        {
            throw new FormatException(StringTable.GetString(-1703252756) + identifier
                + StringTable.GetString(-1703252738));
        }

        this.identifier = identifier;
    }

    internal ObjectIdentifier2(ObjectIdentifier2 oid, string branch)
    {
        if (!IsValidBranchId(branch, 0))
        {
            throw new ArgumentException(StringTable.GetString(-1703252756) + branch
                + StringTable.GetString(-1703252852), StringTable.GetString(-1703252818));
        }

        // The branch is checked from index 0, so it may hold several arcs; it is joined to the
        // parent's text with a string-table separator.
        identifier = oid.GetIdentifier() + StringTable.GetString(-1703252805) + branch;
    }

    internal ObjectIdentifier2(byte[] enc)
    {
        identifier = ParseIdentifier(enc);
        contents = ArrayUtil.Clone(enc);
    }

    public static ObjectIdentifier2 FromObject(
        object obj)
    {
        if (obj == null || obj is ObjectIdentifier2)
        {
            return (ObjectIdentifier2)obj;
        }
        // Counts only when the primitive form is an identifier; otherwise control falls through to
        // the byte-array check and then the exception.
        if (obj is Asn1Object)
        {
            Asn1Object2 primitive = ((Asn1Object)obj).ToPrimitive();
            if (primitive is ObjectIdentifier2)
                return (ObjectIdentifier2)primitive;
        }
        if (obj is byte[])
        {
            return FromBytes((byte[])obj);
        }

        throw new ArgumentException(StringTable.GetString(-1703256519)
                + ListFactory.GetTypeName(obj), StringTable.GetString(-1703252813));
    }

    public static ObjectIdentifier2 FromAsn1(
        Asn1Helper obj,
        bool explicitly)
    {
        Asn1Object2 o = obj.GetObject();

        // With implicit tagging and an inner object that is not an identifier, that object's
        // octets are taken as the identifier's content bytes.
        if (explicitly || o is ObjectIdentifier2)
        {
            return FromObject(o);
        }

        return FromBytes(ByteSupplier.GetInstance(o).GetOctets());
    }

    public string GetIdentifier()
    {
        return identifier;
    }

    public virtual ObjectIdentifier2 Branch(
        string branchID)
    {
        return new ObjectIdentifier2(this, branchID);
    }

    public virtual bool IsBranchOf(
        ObjectIdentifier2 oid)
    {
        string id = this.GetIdentifier();
        string stem = oid.GetIdentifier();

        // The stem must be followed by a dot, so "1.2.3" is a branch of "1.2" but "1.23" is not,
        // and no identifier is a branch of itself.
        return id.Length > stem.Length && id[stem.Length] == '.'
            && ListFactory.StartsWith(id, stem);
    }

    private void WriteField(
        System.IO.Stream ms,
        long value)
    {
        // Writes the value in base 128, most significant group first, with the high bit set on
        // every byte but the last; nine bytes hold any non-negative long. For 300 the last byte is
        // 0x2C, then value 2 is written as 0x82, giving 0x82 0x2C.
        byte[] tmp = new byte[9];
        int pos = 8;
        tmp[pos] = (byte)(value & 0x7fL);
        while (value >= (1L << 7))
        {
            value >>= 7;
            tmp[--pos] = (byte)(value & 0x7f | 0x80);
        }
        ms.Write(tmp, pos, 9 - pos);
    }

    private void WriteField(
        System.IO.Stream ms,
        BigNumber value)
    {
        int byteCount = (value.GetBitLength() + 6) / 7;
        // A zero value has bit length 0 and is written as a single 0 byte.
        if (byteCount == 0)
        {
            ms.WriteByte(0);
        }
        else
        {
            BigNumber tmpValue = value;
            byte[] tmp = new byte[byteCount];
            for (int i = byteCount - 1; i >= 0; i--)
            {
                tmp[i] = (byte)(tmpValue.GetIntValue() | 0x80);
                tmpValue = tmpValue.ShiftRight(7);
            }
            // Every byte got the high bit in the loop; clearing it on the last byte marks the end
            // of the number.
            tmp[byteCount - 1] &= 0x7f;
            ms.Write(tmp, 0, tmp.Length);
        }
    }

    private void WriteContents(
        System.IO.MemoryStream bOut)
    {
        OidTokenizer aTok = new OidTokenizer(identifier);

        string token = aTok.NextToken();
        // The first two arcs share one number, first * 40 + second: "1.2.840" gives 42, written as
        // 0x2A, and then 840 is written as 0x86 0x48.
        int first = int.Parse(token) * 40;

        token = aTok.NextToken();

        // Eighteen digits plus at most 80 always fit in a long; longer arcs go through BigNumber.
        if (token.Length <= 18)
        {
            WriteField(bOut, first + long.Parse(token));
        }
        else
        {
            WriteField(bOut, new BigNumber(token).Add(BigNumber.ValueOf(first)));
        }

        while (aTok.HasMoreTokens())
        {
            token = aTok.NextToken();

            if (token.Length <= 18)
            {
                WriteField(bOut, long.Parse(token));
            }
            else
            {
                WriteField(bOut, new BigNumber(token));
            }
        }
    }

    internal byte[] GetEncoded()
    {
        lock (this)
        {
            // Encoding happens only once, under the lock; later calls return the same array.
            if (contents == null)
            {
                System.IO.MemoryStream bOut = new System.IO.MemoryStream();

                WriteContents(bOut);

                contents = bOut.ToArray();
            }
        }
        return contents;
    }

    internal override void Encode(
        EncodingWriter bufOut)
    {
        bufOut.WriteEncoded(6, this.GetEncoded());
    }

    protected override int ComputeHashCode()
    {
        return identifier.GetHashCode();
    }

    protected override bool EqualsCore(
        Asn1Object2 o)
    {
        ObjectIdentifier2 other = o as ObjectIdentifier2;

        if (other == null)
            return false;

        return identifier.Equals(other.identifier);
    }

    public override string ToString()
    {
        return identifier;
    }

    private static bool IsValidBranchId(
        string str,
        int from)
    {
        int digCount = 0;
        int i = str.Length;

        // Scans backwards from the end of the string to index from, counting digits per arc. At
        // each dot, the arc after it needs at least one digit and, if it is longer than one digit,
        // no leading '0', since str[i + 1] is its first character. So "1..2" and "1.05" fail,
        // while "1.0.5" passes.
        while (--i >= from)
        {
            char c = str[i];

            if (c == '.')
            {
                if (digCount == 0 || (digCount > 1 && str[i + 1] == '0'))
                {
                    return false;
                }

                digCount = 0;
            }
            else if ('0' <= c && c <= '9')
            {
                digCount++;
            }
            else
            {
                return false;
            }
        }

        // Here i is from - 1, so the leading arc gets the same check; an empty range fails.
        if (digCount == 0 || (digCount > 1 && str[i + 1] == '0'))
        {
            return false;
        }

        return true;
    }

    private static bool IsValidIdentifier(
        string str)
    {
        // The text needs a root digit from 0 to 2, a dot and more text after it; the rest, from
        // index 2, is checked arc by arc.
        if (str.Length < 3 || str[1] != '.')
        {
            return false;
        }

        char first = str[0];
        if (first < '0' || first > '2')
        {
            return false;
        }

        return IsValidBranchId(str, 2);
    }

    /**
     * convert the passed in bytes into a string.
     */
    private static string ParseIdentifier(
        byte[] bytes)
    {
        System.Text.StringBuilder objId = new System.Text.StringBuilder();
        long value = 0;
        BigNumber bigValue = null;
        bool first = true;

        for (int i = 0; i != bytes.Length; i++)
        {
            int b = bytes[i];

            // Below this bound a seven-bit shift cannot overflow a long; above it the arc
            // continues in BigNumber.
            if (value <= 0x00ffffffffffff80L)
            {
                value += (b & 0x7f);
                if ((b & 0x80) == 0) // end of number reached
                {
                    if (first)
                    {
                        // The first number holds two arcs: below 40 the root is 0, below 80 it is
                        // 1, otherwise it is 2 and 80 is subtracted. Bytes 0x2A 0x86 0x48 give 42,
                        // so "1.2", then (6 << 7) + 72 = 840, so "1.2.840".
                        if (value < 40)
                        {
                            objId.Append('0');
                        }
                        else if (value < 80)
                        {
                            objId.Append('1');
                            value -= 40;
                        }
                        else
                        {
                            objId.Append('2');
                            value -= 80;
                        }
                        first = false;
                    }

                    objId.Append('.');
                    objId.Append(value);
                    value = 0;
                }
                else
                {
                    value <<= 7;
                }
            }
            else
            {
                //
                // in theory objects with 10ish octets are allowed.
                //
                if (bigValue == null)
                {
                    // convert the value because it can be big
                    bigValue = BigNumber.ValueOf(value);
                }
                bigValue = bigValue.Or(BigNumber.ValueOf(b & 0x7f));
                if ((b & 0x80) == 0) // end of number reached
                {
                    if (first)
                    {
                        objId.Append('2');
                        bigValue = bigValue.Subtract(BigNumber.ValueOf(80));
                        first = false;
                    }

                    objId.Append('.');
                    objId.Append(bigValue);
                    bigValue = null;
                    // value stays large until the arc ends, which keeps later bytes of that arc on
                    // the BigNumber path; both are reset here for the next arc.
                    value = 0;
                }
                else
                {
                    bigValue = bigValue.ShiftLeft(7);
                }
            }
        }

        return objId.ToString();
    }

    internal static ObjectIdentifier2 FromBytes(
        byte[] enc)
    {
        ObjectIdentifier2 oid;
        // The low ten bits of the encoding's hash choose one of the 1024 slots.
        int hashCode = ArrayUtil.ComputeHash(enc) & 1023;

        lock (cache)
        {
            oid = cache[hashCode];

            // A hit needs a byte-for-byte equal encoding. A miss replaces the slot, so two
            // encodings that share a slot keep evicting each other.
            if (oid != null &&
                ArrayUtil.AreEqual(enc, oid.GetEncoded()))
                    return oid;

            return cache[hashCode] = new ObjectIdentifier2(enc);
        }
    }
}
