/// <summary>
/// Holds a page mode that defaults to NextPage and mirrors it into the observers' entries.
/// SetPageMode writes the mode's name under its key only when the value actually changes, so
/// constructing with NextPage writes nothing there. Initialize writes a fixed name entry together
/// with the current mode.
/// </summary>
internal sealed class PageModeState : NodeBase
{
    private awa pageMode = awa.NextPage;
    public PageModeState(awa mode)
    {
        SetPageMode(mode);
    }
    public awa GetPageMode()
    {
        return pageMode;
    }
    public void SetPageMode(awa mode)
    {
        if (pageMode != mode) {
            pageMode = mode;
            GetObservers().SetKeyText(StringResolver.Decode(-75685673), pageMode.ToString());
        }
    }
    protected override void Initialize()
    {
        base.Initialize();
        GetObservers().SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75577207)));
        GetObservers().SetEntry(StringResolver.Decode(-75685673), new PdfName(pageMode.ToString()));
    }
}
