/*
 * Holds an ordered list of cipher states and decrypts a byte by passing it through each state in
 * the order they were added, with the output of one feeding the next.
 */
using System.Collections.Generic;

/// <summary>
///chain of cipher states
/// </summary>
internal sealed class FilterChain2
{
    #region consts
    #endregion

    #region members
    private readonly System.Collections.Generic.List<
    CipherState> digest;
    #endregion

    #region events
    #endregion

    #region constructors
    public FilterChain2()
    {
    digest = new System.Collections.Generic.List<
    CipherState>();
    }
    #endregion

    #region properties
    public bool HasFilters() { return digest.Count != 0; }
    #endregion

    #region methods
    public void Add(CipherState filter) { digest.Add(filter); }

    public byte DecryptByte(byte data)
    {
        // At least one filter must be added first, since with an empty list the index 0 access
        // throws; HasFilters reports whether the list is empty.
        byte result = this.digest[0].DecryptByte(data);
        for (int i = 1; i < digest.Count; ++i)
            result = digest[i].DecryptByte(result);
        return result;
    }
    #endregion
}
