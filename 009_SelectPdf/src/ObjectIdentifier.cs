/*
 * Holds an ASN.1 object identifier as dotted decimal text and converts between that text and its
 * content bytes. The text constructors check the digits-and-periods form. The byte constructor
 * decodes with ParseContents and stores the bytes, while GetEncoded4 builds bytes from the text on
 * first use through WriteContents and WriteField. Equality compares only the text, and
 * FromBytesCached shares instances for repeated byte arrays through a 1024-slot table.
 */
using System;
using System.IO;
using System.Text;

#region sealed class ObjectIdentifier
/// <summary>
/// This class represents an ASN.1 object identifier.
/// </summary>
internal sealed class ObjectIdentifier : EncodedValue
{
    #region Member variable declaration
    private string _identifier;
    private byte[] _encoded;
    /// <summary>
    /// Indexed by the low 10 bits of the byte-array hash. Each slot holds one instance, and a
    /// different identifier landing on the same slot replaces it.
    /// </summary>
    private static readonly ObjectIdentifier[] Cache = new ObjectIdentifier[1024];
    #endregion

    #region Constructors and Destructors
    internal ObjectIdentifier(string identifier)
    {
        if (identifier == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75931867));
        }
        if (!IsValidIdentifier(identifier))
        {
            throw new FormatException(StringResolver.Decode(-75931856));
        }
        _identifier = identifier;
    }

    /// <summary>
    /// The branch may hold several dotted numbers, such as "2.5". Only the branch is validated
    /// before it is appended to the parent's text after the decoded separator.
    /// </summary>
    internal ObjectIdentifier(ObjectIdentifier parent, string branch)
    {
        if (!IsValidBranch(branch, 0))
        {
            throw new ArgumentException(StringResolver.Decode(-75932479));
        }
        _identifier = parent.GetText() + StringResolver.Decode(-75678977) + branch;
    }

    internal ObjectIdentifier(byte[] contents)
    {
        _identifier = ParseContents(contents);
        _encoded = ByteUtilities.CloneBytes(contents);
    }
    #endregion

    #region Public methods
    public string GetText()
    {
        return _identifier;
    }

    public ObjectIdentifier Child(string branch)
    {
        return new ObjectIdentifier(this, branch);
    }

    /// <summary>
    /// The lock makes concurrent first calls build the bytes only once; later calls return the
    /// stored array.
    /// </summary>
    internal byte[] GetEncoded4()
    {
        lock (this)
        {
            if (_encoded == null)
            {
                MemoryStream stream = new MemoryStream();
                WriteContents(stream);
                _encoded = stream.ToArray();
            }
        }
        return _encoded;
    }

    internal override void WriteTo(TlvWriter writer)
    {
        // Tag 6 is the ASN.1 universal tag for object identifiers.
        writer.WriteBytes(6, GetEncoded4());
    }

    public override int ContentLength()
    {
        return _identifier.GetHashCode();
    }

    protected override bool IsEqualTo(EncodedValue other)
    {
        ObjectIdentifier identifier = other as ObjectIdentifier;
        if (identifier == null)
        {
            return false;
        }
        return _identifier.Equals(identifier._identifier);
    }

    public override string ToString()
    {
        return _identifier;
    }

    /// <summary>
    /// Null passes through as null, an existing instance is returned unchanged, byte contents go
    /// through the shared cache, and any other type throws ArgumentException.
    /// </summary>
    internal static ObjectIdentifier FromObject(object value)
    {
        if (value == null || value is ObjectIdentifier)
        {
            return (ObjectIdentifier)value;
        }
        if (value is byte[])
        {
            return FromBytesCached((byte[])value);
        }
        throw new ArgumentException(StringResolver.Decode(-75932439));
    }

    internal static ObjectIdentifier FromReference(ResourceKey key, bool isExplicit)
    {
        return FromObject(key.GetSourceKey());
    }

    internal static ObjectIdentifier FromBytesCached(byte[] contents)
    {
        // Example: a hash of 2049 masks to slot 1. A cached instance is returned only when its
        // encoded bytes equal the input; otherwise a new instance takes over the slot.
        int index = ByteUtilities.ComputeHash(contents) & 1023;
        lock (Cache)
        {
            ObjectIdentifier cached = Cache[index];
            if (cached != null && ByteUtilities.ArraysEqual(contents, cached.GetEncoded4()))
            {
                return cached;
            }
            return Cache[index] = new ObjectIdentifier(contents);
        }
    }
    #endregion

    #region Private methods
    /// <summary>
    /// Writes one base-128 field, most significant group first, with bit 128 set on every byte but
    /// the last. Example: 840 is 6*128+72, so 72 (0x48) goes last and 6|128 (0x86) before it,
    /// giving 86 48. Nine bytes are enough, since the 63 bits of a non-negative long need at most
    /// nine groups of seven.
    /// </summary>
    private void WriteField(Stream stream, long fieldValue)
    {
        byte[] result = new byte[9];
        int pos = 8;
        result[pos] = (byte)(fieldValue & 127L);
        while (fieldValue >= 128L)
        {
            fieldValue >>= 7;
            result[--pos] = (byte)(fieldValue & 127L | 128L);
        }
        stream.Write(result, pos, 9 - pos);
    }

    private void WriteField(Stream stream, BigInteger fieldValue)
    {
        int byteCount = (fieldValue.aqso() + 6) / 7;
        if (byteCount == 0)
        {
            stream.WriteByte(0);
            return;
        }
        BigInteger remaining = fieldValue;
        byte[] bytes = new byte[byteCount];
        for (int i = byteCount - 1; i >= 0; i--)
        {
            bytes[i] = (byte)(remaining.aqsu() & 127 | 128);
            remaining = remaining.aqsq(7);
        }
        // Clears the continuation bit on the last byte so the decoder knows where the field ends.
        bytes[byteCount - 1] &= 127;
        stream.Write(bytes, 0, bytes.Length);
    }

    /// <summary>
    /// The first two arcs share one field worth first*40+second, so "1.2.840" writes 42 (0x2A) and
    /// then 86 48. A part of up to 18 digits always fits a long, so only longer parts use
    /// BigInteger.
    /// </summary>
    private void WriteContents(MemoryStream stream)
    {
        PathSplitter parts = new PathSplitter(_identifier);
        string part = parts.NextPart();
        int first = int.Parse(part) * 40;
        part = parts.NextPart();
        if (part.Length <= 18)
        {
            WriteField(stream, first + long.Parse(part));
        }
        else
        {
            WriteField(stream, new BigInteger(part).aqsl(BigInteger.aqsn(first)));
        }
        while (parts.HasMore())
        {
            part = parts.NextPart();
            if (part.Length <= 18)
            {
                WriteField(stream, long.Parse(part));
            }
            else
            {
                WriteField(stream, new BigInteger(part));
            }
        }
    }

    /// <summary>
    /// Scans right to left down to start: every period needs a digit after it, and the text must
    /// begin with a digit. So "1..2", "5.", ".5" and an empty branch all fail.
    /// </summary>
    private static bool IsValidBranch(string branch, int start)
    {
        bool periodAllowed = false;
        int pos = branch.Length;
        while (--pos >= start)
        {
            char ch = branch[pos];
            if ('0' <= ch && ch <= '9')
            {
                periodAllowed = true;
                continue;
            }
            if (ch == '.')
            {
                if (!periodAllowed)
                {
                    return false;
                }
                periodAllowed = false;
            }
            else
            {
                return false;
            }
        }
        return periodAllowed;
    }

    /// <summary>
    /// Requires a first arc of 0, 1 or 2 followed by a period, then checks the rest, from index 2,
    /// with IsValidBranch. "1.2.840" passes; "3.1" and "1" fail.
    /// </summary>
    private static bool IsValidIdentifier(string identifier)
    {
        if (identifier.Length < 3 || identifier[1] != '.')
        {
            return false;
        }
        char first = identifier[0];
        if (first < '0' || first > '2')
        {
            return false;
        }
        return IsValidBranch(identifier, 2);
    }

    /// <summary>
    /// Each byte adds its low 7 bits, and while bit 128 is set the total shifts left by 7. The
    /// first finished field splits into two arcs at 40 and 80: 2A 86 48 gives 42, read as "1.2",
    /// then 6 shifted to 768 plus 72 gives ".840". Past the long bound a field continues in
    /// BigInteger, and a first field that large is always given arc 2.
    /// </summary>
    private static string ParseContents(byte[] contents)
    {
        StringBuilder text = new StringBuilder();
        long value = 0L;
        BigInteger bigValue = null;
        bool first = true;
        for (int i = 0; i != contents.Length; i++)
        {
            int b = contents[i];
            if (value <= 72057594037927808L)
            {
                value += b & 127;
                if ((b & 128) == 0)
                {
                    if (first)
                    {
                        if (value < 40L)
                        {
                            text.Append('0');
                        }
                        else if (value < 80L)
                        {
                            text.Append('1');
                            value -= 40L;
                        }
                        else
                        {
                            text.Append('2');
                            value -= 80L;
                        }
                        first = false;
                    }
                    text.Append('.');
                    text.Append(value);
                    value = 0L;
                }
                else
                {
                    value <<= 7;
                }
            }
            else
            {
                if (bigValue == null)
                {
                    bigValue = BigInteger.aqsn(value);
                }
                bigValue = bigValue.aqsu(BigInteger.aqsn(b & 127));
                if ((b & 128) == 0)
                {
                    if (first)
                    {
                        text.Append('2');
                        bigValue = bigValue.aqso(BigInteger.aqsn(80L));
                        first = false;
                    }
                    text.Append('.');
                    text.Append(bigValue);
                    bigValue = null;
                    value = 0L;
                }
                else
                {
                    bigValue = bigValue.aqst(7);
                }
            }
        }
        return text.ToString();
    }
    #endregion
}
#endregion
