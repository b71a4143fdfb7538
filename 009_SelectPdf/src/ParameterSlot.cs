/// <summary>
/// PDF object that carries owner, active-flag, index and priority values but no content. It has no
/// child, reports a fixed label to any accessor, and cloning it yields a fresh, empty instance.
/// </summary>
internal sealed class ParameterSlot : PdfObject2
{
    #region Variables and properties

    private Holder owner = null;
    [System.Runtime.CompilerServices.SpecialName]
    public Holder GetOwner() { return owner; }
    [System.Runtime.CompilerServices.SpecialName]
    public void SetOwner(Holder value) { owner = value; }

    private bool isActive = false;
    [System.Runtime.CompilerServices.SpecialName]
    public bool GetIsActive() { return isActive; }
    [System.Runtime.CompilerServices.SpecialName]
    public void SetIsActive(bool value) { isActive = value; }

    private int index = 0;
    [System.Runtime.CompilerServices.SpecialName]
    public int GetIndex() { return index; }
    [System.Runtime.CompilerServices.SpecialName]
    public void SetIndex(int value) { index = value; }

    /// <summary>
    /// Starts at -1, while index starts at 0.
    /// </summary>
    private int priority = -1;
    [System.Runtime.CompilerServices.SpecialName]
    public int GetPriority() { return priority; }
    [System.Runtime.CompilerServices.SpecialName]
    public void SetPriority(int value) { priority = value; }

    #endregion

    [System.Runtime.CompilerServices.SpecialName]
    public PdfObject2 GetChild()
    {
        return null;
    }

    public void Accept(IValueAccessor accessor)
    {
        // Uses the same resolved string as the placeholder for null labels in PaintSettings.
        accessor.SetLabel(StringResolver.Decode(-75673258));
    }

    /// <summary>
    /// The writer is ignored and no field is copied, so the clone's owner, flag, index and priority
    /// return to their defaults.
    /// </summary>
    public PdfObject2 Clone(DocumentWriter2 writer)
    {
        return new ParameterSlot();
    }
}
