/*
 * Provides a byte-sequence key for hash-based lookups, with an optional tag that travels with the
 * key but takes no part in equality or hashing. Each constructor computes the hash once, and
 * Equals compares the bytes one by one.
 */
using System;
using System.Text;

internal
sealed
class ByteKey2
{
    
    readonly byte[] data;
    
    readonly object tag;
    
    /// <summary>
    /// Cached by ComputeHash and never recomputed.
    /// </summary>
    int hash;
    
    public
    ByteKey2(byte value)
    {
        this.data = new byte[1];
        this.data[0] = value;
        this.ComputeHash();
    }
    
    /// <summary>
    /// The array is kept without copying, so callers must not change it afterwards, or the cached
    /// hash will no longer match its contents.
    /// </summary>
    public
    ByteKey2(byte[] data)
    {
        this.data = data;
        this.ComputeHash();
    }
    
    public
    ByteKey2(byte value, object tag) : this(value)
    {
        this.tag = tag;
    }
    
    public
    ByteKey2(byte[] data, object tag) : this(data)
    {
        this.tag = tag;
    }
    
    public
    object
    Tag()
    {
        return this.tag;
    }
    
    /// <summary>
    /// Seeds 17, then sets hash to hash*23 + byte for each byte; the single byte 5 gives 17*23+5 =
    /// 396. On long arrays the int arithmetic wraps in the default unchecked context.
    /// </summary>
    void ComputeHash()
    {
        this.hash = 17;
        for (int index = 0; index < this.data.Length; index++)
        {
            this.hash = this.hash * 23 + this.data[index];
        }
    }
    
    /// <summary>
    /// Keys with the same bytes are equal even when their tags differ, and any object that is not a
    /// ByteKey2 gives false.
    /// </summary>
    public
    override
    bool Equals(Object value)
    {
        ByteKey2 match = value as ByteKey2;
        if (match == null)
            return false;
        if (this.data.Length != match.data.Length)
            return false;
        for (int index = 0; index < this.data.Length; index++)
        {
            if (this.data[index] != match.data[index])
                return false;
        }
        return true;
    }
    
    public
    override
    int GetHashCode()
    {
        return this.hash;
    }
    
    public
    override
    string ToString()
    {
        // Writes the bytes as decimal numbers separated by single spaces, so {1, 20} gives "1 20";
        // Trim removes the trailing space.
        StringBuilder sb = new StringBuilder();
        for (int index = 0; index < this.data.Length; index++)
        {
            sb.Append(this.data[index]);
            sb.Append(' ');
        }
        return sb.ToString().Trim();
    }
}
