/*
 * Builds a buffered payload that carries two PDF arrays and an integer entry as named items. The
 * constructor adds the GetLength2 value once. WriteTo adds the two arrays under their names if
 * they are absent, runs the OnInitialize hook, then hands off to the base writer.
 */
using System;
using System.Diagnostics;

internal abstract class CompositeBase : BufferedPayload
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfArray secondary;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfArray primary;

    protected abstract int GetLength2();

    /// <summary>
    /// GetLength2 is abstract and called here, so a subclass override runs before that subclass's
    /// constructor body has set any fields.
    /// </summary>
    public CompositeBase()
    {
        EnsureLengthEntry();
    }

    public PdfArray Primary()
    {
        return primary;
    }

    public void SetPrimary(PdfArray b)
    {
        if ((object)primary != b)
        {
            primary = b;
        }
    }

    public PdfArray Secondary()
    {
        return secondary;
    }

    public void SetSecondary(PdfArray b)
    {
        if ((object)secondary != b)
        {
            secondary = b;
        }
    }

    public override void WriteTo(CompressingWriter a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901133));
        }

        RegisterHandlers();
        OnInitialize();

        base.WriteTo(a);
    }

    private void EnsureLengthEntry()
    {
        if (!ContainsName(StringResolver.Decode(-75501956)))
        {
            FixedValue fixedValue = new FixedValue(GetLength2());
            AddNamedItem(StringResolver.Decode(-75501956), fixedValue);
        }
    }

    /// <summary>
    /// Each array is added only if ContainsName reports its name absent, so arrays replaced after
    /// the first WriteTo are not picked up.
    /// </summary>
    protected virtual void RegisterHandlers()
    {
        if (!ContainsName(StringResolver.Decode(-75502077)))
        {
            AddNamedItem(StringResolver.Decode(-75502077), Secondary());
        }

        if (!ContainsName(StringResolver.Decode(-75501205)))
        {
            AddNamedItem(StringResolver.Decode(-75501205), Primary());
        }
    }

    protected virtual void OnInitialize()
    {
    }
}
