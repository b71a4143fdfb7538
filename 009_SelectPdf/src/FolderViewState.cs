/*
 * Keeps a collection's view settings twice: as typed fields and as entries in a PropertyBag3,
 * which ISource.Provide hands out. The public constructor starts a bag with a default type entry.
 * The internal one adopts an existing bag and reads the view item and view mode back from it. Each
 * setter updates its field and writes the matching entry right away, so the bag stays in step with
 * the fields as long as changes go through the setters.
 */
using System;

/// <summary>
/// Represents the view settings of a document collection
/// </summary>
public sealed class FolderViewState : ISource
{
    // attributes

    private AnnotationObject annotation;
    private PageCache viewItem;
    private PortfolioViewState viewMode;
    private DataCompressor iconSize;

    // privates

    private PropertyBag3 dictionary = new PropertyBag3();

    /// <summary>
    /// Creates an instance of FolderViewState
    /// </summary>
    public FolderViewState()
    {
        SetDefaultType();
    }

    /// <summary>
    /// A null dict keeps the bag made by the field initializer, without the default type entry that
    /// the public constructor adds.
    /// </summary>
    internal FolderViewState(PropertyBag3 dict)
    {
        if (dict != null)
        {
            dictionary = dict;

            PropertyBag3 artifact = null;

            // The view item entry may be stored directly or behind a ValueReference. Any other
            // type leaves viewItem null.
            if (dictionary.GetValue(StringResolver.Decode(-75579433)) is PropertyBag3)
                artifact = (dictionary.GetValue(StringResolver.Decode(-75579433)) as PropertyBag3);
            else if (dictionary.GetValue(StringResolver.Decode(-75579433)) is ValueReference)
                artifact = (dictionary.GetValue(StringResolver.Decode(-75579433)) as ValueReference).GetValue() as PropertyBag3;

            if (artifact != null)
                this.viewItem = new PageCache(artifact);

            // A missing or unrecognised name leaves viewMode at its enum default. Calling ViewMode
            // here writes back the same name that was just read.
            PdfName tmpSubtypeName = dictionary.GetValue(StringResolver.Decode(-75594014)) as PdfName;

            if (tmpSubtypeName != null)
            {
                if (tmpSubtypeName.GetName().Equals(StringResolver.Decode(-75684883)))
                    ViewMode(PortfolioViewState.Details);
                else if (tmpSubtypeName.GetName().Equals(StringResolver.Decode(-75685771)))
                    ViewMode(PortfolioViewState.Tile);
                else if (tmpSubtypeName.GetName().Equals(StringResolver.Decode(-75685031)))
                    ViewMode(PortfolioViewState.Hidden);
            }
        }
    }

    // properties

    /// <summary>
    /// Gets the view item.
    /// </summary>
    public PageCache ViewItem() => this.viewItem;

    /// <summary>
    /// Gets the view mode.
    /// </summary>
    public PortfolioViewState ViewMode() => this.viewMode;

    /// <summary>
    /// Gets the icon size entry.
    /// </summary>
    public DataCompressor IconSize() => this.iconSize;

    // methods

    private void SetDefaultType()
    {
        this.dictionary.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75569658)));
    }

    /// <summary>
    /// Sets the view item.
    /// </summary>
    /// <param name="value">The view item</param>
    public void ViewItem(PageCache value)
    {
        this.viewItem = value;
        this.dictionary.SetWrapped(StringResolver.Decode(-75579433), this.viewItem);
    }

    /// <summary>
    /// Sets the view mode.
    /// </summary>
    /// <param name="value">The view mode</param>
    public void ViewMode(PortfolioViewState value)
    {
        // A value other than these three updates the field but leaves the previous entry in the
        // bag.
        viewMode = value;

        if (viewMode == PortfolioViewState.Details)
            dictionary.SetEntry(StringResolver.Decode(-75594014), new PdfName(StringResolver.Decode(-75684883)));
        else if (viewMode == PortfolioViewState.Hidden)
            dictionary.SetEntry(StringResolver.Decode(-75594014), new PdfName(StringResolver.Decode(-75685031)));
        else if (viewMode == PortfolioViewState.Tile)
            dictionary.SetEntry(StringResolver.Decode(-75594014), new PdfName(StringResolver.Decode(-75685771)));
    }

    /// <summary>
    /// Sets the icon size entry.
    /// </summary>
    /// <param name="value">The icon size entry</param>
    public void IconSize(DataCompressor value)
    {
        this.iconSize = value;
        // The value must not be null, since its Path() is read at once. The bag stores that path
        // as a TextValue, not the object itself.
        this.dictionary.SetEntry(StringResolver.Decode(-75684883), new TextValue(this.iconSize.Path()));
    }

    PdfObject2 ISource.Provide()
    {
        // Returns the live bag, so changes made through it are seen by this object's later entries
        // and vice versa.
        return dictionary;
    }
}
