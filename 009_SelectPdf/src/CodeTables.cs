/// <summary>
/// Holds a 17-entry count array and a 256-entry symbol array, fixed in size but filled by callers
/// through the returned references, plus a flag that callers set.
/// </summary>
sealed class CodeTables
{
    readonly byte[] m_lengthCounts = new byte[17];
    readonly byte[] m_symbols = new byte[256];
    bool m_bInitialized;

    internal CodeTables()
    {
    }

    internal byte[] GetLengthCounts()
    {
        return this.m_lengthCounts;
    }

    internal byte[] GetSymbols()
    {
        return this.m_symbols;
    }

    public bool IsInitialized()
    {
        return this.m_bInitialized;
    }

    public void SetInitialized(bool value)
    {
        this.m_bInitialized = value;
    }
}
