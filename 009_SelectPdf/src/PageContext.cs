/// <summary>
/// Pairs an ItemContext owner with a PdfPage4 page. Both are set in the constructor and only read
/// afterwards.
/// </summary>
internal sealed class PageContext
{
    private ItemContext owner;

    private PdfPage4 page;

    internal PageContext(ItemContext owner, PdfPage4 page)
    {
        this.owner = owner;
        this.page = page;
    }

    public ItemContext GetOwner()
    {
        return owner;
    }

    public PdfPage4 GetPage()
    {
        return page;
    }
}
