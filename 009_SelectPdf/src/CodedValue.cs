/// <summary>
/// Pairs an unsigned 16-bit code with a StateKind, which defaults to StateKind.Undefined when only
/// the code is given. Both are fixed at construction because the setters are private, and ToString
/// formats the two through a resolved format string.
/// </summary>
internal sealed class CodedValue
{
    private ushort code;
    private StateKind kind;

    public CodedValue(ushort code)
    {
        this.SetCode(code);
        this.SetKind(StateKind.Undefined);
    }

    public CodedValue(ushort code, StateKind kind)
    {
        SetCode(code);
        SetKind(kind);
    }

    public ushort GetCode()
    {
        return this.code;
    }

    private void SetCode(ushort value)
    {
        this.code = value;
    }

    public StateKind GetKind()
    {
        return this.kind;
    }

    private void SetKind(StateKind value)
    {
        this.kind = value;
    }

    public override string ToString()
    {
        return string.Format(StringResolver.Decode(-75588897), this.GetCode(), this.GetKind());
    }
}
