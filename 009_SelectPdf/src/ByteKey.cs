/*
 * Dictionary key wrapping a byte sequence plus an optional tag; equality and hash cover only the
 * bytes, so keys with the same bytes match whatever their tags, and the hash is computed once at
 * construction.
 */
using System;

internal sealed class ByteKey
{
    private readonly byte[] bytes;
    private readonly object tag;
    private int hashCode;

    public ByteKey(byte character)
    {
        this.bytes = new byte[] { character };
        ComputeHash();
    }

    public ByteKey(byte[] characters)
    {
        // The array is kept, not copied; changing its contents afterwards leaves the stored hash
        // stale and breaks lookups.
        this.bytes = characters;
        ComputeHash();
    }

    public ByteKey(byte character, object data) : this(character)
    {
        this.tag = data;
    }

    public ByteKey(byte[] characters, object data) : this(characters)
    {
        this.tag = data;
    }

    public object GetTag()
    {
        return this.tag;
    }

    private void ComputeHash()
    {
        // Example: bytes {1,2} give 17*23+1 = 392, then 392*23+2 = 9018.
        this.hashCode = 17;
        for (int i = 0; i < bytes.Length; i++) this.hashCode = this.hashCode * 23 + bytes[i];
    }

    public override bool Equals(object obj)
    {
        ByteKey other = default(ByteKey);
        if ((other = obj as ByteKey) == null) return false;
        if (this.bytes.Length != other.bytes.Length) return false;
        for (int i = 0; i < this.bytes.Length; i++) if (this.bytes[i] != other.bytes[i]) return false;
        return true;
    }

    public override int GetHashCode()
    {
        return this.hashCode;
    }

    public override string ToString()
    {
        System.Text.StringBuilder sb = new System.Text.StringBuilder();
        byte[] lAllBytes = this.bytes;
        foreach (int lByte in lAllBytes)
        {
            sb.Append(lByte);
            sb.Append(' ');
        }
        // Prints decimal byte values separated by spaces, e.g. "65 66"; Trim drops the trailing
        // space.
        return sb.ToString().Trim();
    }
}
