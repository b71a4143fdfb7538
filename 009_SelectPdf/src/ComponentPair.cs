/// <summary>
/// Pairs a name with the object it refers to.
/// </summary>
internal struct ComponentPair
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public PdfName primary;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public PdfObject2 secondary;

    /// <summary>
    /// Stores both references as given, with no null checks. Copies of the struct refer to the same
    /// name and object.
    /// </summary>
    internal ComponentPair(PdfName primary, PdfObject2 secondary)
    {
        this.primary = primary;
        this.secondary = secondary;
    }
}
