/// <summary>
/// Looks up an identifier in the table a subclass supplies and returns the matching entry's
/// payload, or null when there is no table or no entry.
/// </summary>
internal abstract class BindingProvider : IFontResolver
{
    #region ::: Abstract Methods :::
    protected abstract ExpressionTable GetSource();
    #endregion // :::: Abstract Methods ::::

    #region ::: Virtual Methods :::
    public virtual OctetStringValue ResolveFont(ObjectIdentifier a)
    {
        var hash = GetSource();
        if (hash != null)
        {
            var inner = hash.Find(a);
            if (inner != null)
            {
                return inner.GetPayload();
            }
        }
        return null;
    }
    #endregion // :::: Virtual Methods ::::
}
