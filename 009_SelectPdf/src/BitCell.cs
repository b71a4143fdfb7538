/// <summary>
/// Wraps one uint, read and written only through GetValue and SetValue.
/// </summary>
internal struct BitCell
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    uint m_code;

    internal uint GetValue()
    {
        return this.m_code;
    }

    internal void SetValue(uint value)
    {
        this.m_code = value;
    }
}
