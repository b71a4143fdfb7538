/*
 * Holds one page's layout: bounds, title, description, a PlacedText style and a page number, all
 * set by the constructor, plus item and annotation lists that start empty. Every value is plain
 * get and set with no validation.
 */
using System.Drawing;
using System.Collections;

internal sealed class PageLayout7
{
    public PageLayout7(RectangleF bounds, string title, string description, PlacedText style, int pageNumber)
    {
        this.bounds = bounds;
        this.title = title;
        this.description = description;
        this.style = style;
        this.pageNumber = pageNumber;
    }

    public string GetTitle()
    {
        return this.title;
    }

    public void SetTitle(string value)
    {
        this.title = value;
    }

    public string GetDescription()
    {
        return this.description;
    }

    public void SetDescription(string value)
    {
        this.description = value;
    }

    public RectangleF GetBounds()
    {
        return this.bounds;
    }

    public void SetBounds(RectangleF value)
    {
        this.bounds = value;
    }

    /// <summary>
    /// Returns the live list, so a caller that adds to it changes this layout directly.
    /// </summary>
    public ArrayList GetItems()
    {
        return this.items;
    }

    /// <summary>
    /// Replaces the list reference; null is accepted and is then returned by GetItems.
    /// </summary>
    public void SetItems(ArrayList value)
    {
        this.items = value;
    }

    public ArrayList GetAnnotations()
    {
        return this.annotations;
    }

    public void SetAnnotations(ArrayList value)
    {
        this.annotations = value;
    }

    public PlacedText GetStyle()
    {
        return this.style;
    }

    public void SetStyle(PlacedText value)
    {
        this.style = value;
    }

    public int GetPageNumber()
    {
        return this.pageNumber;
    }

    public void SetPageNumber(int value)
    {
        this.pageNumber = value;
    }

    private string title;

    private string description;

    /// <summary>
    /// The constructor always overwrites this value, so callers never see the Empty default.
    /// </summary>
    private RectangleF bounds = RectangleF.Empty;

    /// <summary>
    /// Each instance gets its own list, and the constructor leaves both lists untouched.
    /// </summary>
    private ArrayList items = new ArrayList();

    private ArrayList annotations = new ArrayList();

    private PlacedText style;

    private int pageNumber;
}
