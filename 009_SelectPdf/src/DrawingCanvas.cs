/*
 * Collects form elements for an owning Document2 and keeps a named-object table that describes
 * them, linked into both the document and the catalog builder. The constructor stores its
 * arguments and creates the child collection, then OnInitialize builds the table, links it into
 * the catalog and registers it with the document. Each AddElement or AddPresentationElement
 * overload builds one element, connects it to the document where it has a converter, adds it to
 * Children and, once Finish has run, calls MarkDefault on it at once. Field-list and identifier
 * changes are written into the same table as they happen.
 */
using System;
using System.Drawing;

internal class DrawingCanvas : ITextRenderer
{
    /// <summary>
    /// Created lazily by FieldList or replaced by SetFieldList; every assignment is copied into
    /// namedObjects, and RegisterFont adds font entries to its secondary bag.
    /// </summary>
    protected ComponentBase fieldList;
    private string murlIdentifier;
    private CatalogBuilder catalog;
    protected NamedObjectTable namedObjects;
    /// <summary>
    /// Set only by Finish; after that CloseIfFinished calls MarkDefault on each new element.
    /// </summary>
    private bool finished;
    private PropertyCollection children;
    private Document2 document;

    /// <summary>
    /// Both null checks throw the same decoded message, and catalogBuilder is checked first.
    /// </summary>
    public DrawingCanvas(Document2 owner, CatalogBuilder catalogBuilder)
    {
        if (catalogBuilder == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (owner == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.document = owner;
        this.catalog = catalogBuilder;
        this.children = new PropertyCollection(owner);
        // Must run after children is assigned, because RegisterWithDocument calls StoreChangeLog,
        // which reads children.GetChangeLog(). Being virtual, an override runs before any derived
        // constructor body.
        OnInitialize();
    }

    /// <summary>
    /// The table entry is written only when the list is first created here; later changes to the
    /// returned object need no new entry.
    /// </summary>
    public virtual ComponentBase FieldList()
    {
        if (fieldList == null)
        {
            fieldList = new ComponentBase();
            UpdateFieldListEntry();
        }
        return this.fieldList;
    }

    /// <summary>
    /// Unlike FieldList, this always rewrites the table entry, even if the same object is passed
    /// again.
    /// </summary>
    public virtual void SetFieldList(ComponentBase value)
    {
        if (value == null)
            throw new Exception(StringResolver.Decode(-75901179));
        fieldList = value;
        UpdateFieldListEntry();
    }

    /// <summary>
    /// Recreated from the stored document if the collection has been cleared to null.
    /// </summary>
    public virtual IFormFieldList Children()
    {
        if (children == null)
        {
            children = new PropertyCollection(this.document);
        }
        return children;
    }

    /// <summary>
    /// The setter writes the table entry only when the value changes. Setting null stores null but
    /// leaves any earlier entry in the table, because UpdateIdentifierEntry skips null.
    /// </summary>
    internal string MurlIdentifier
    {
        get
        {
            return this.murlIdentifier;
        }
        set
        {
            if (this.murlIdentifier != value)
            {
                this.murlIdentifier = value;
                UpdateIdentifierEntry();
            }
        }
    }

    protected Document2 Worker
    {
        get { return this.document; }
    }

    /// <summary>
    /// Order matters: the table must exist before AttachToCatalog wraps it and before
    /// RegisterWithDocument fills and adds it.
    /// </summary>
    protected virtual void OnInitialize()
    {
        this.namedObjects = new NamedObjectTable();
        AttachToCatalog(catalog);
        RegisterWithDocument();
    }

    /// <summary>
    /// Supplies a fresh ResourceSet as the default palette for the one-argument tab-container
    /// overload.
    /// </summary>
    public ColorPalette2 NewPage()
    {
        return new ResourceSet();
    }

    public IPageElement AddElement(PdfPage2 sourceConverter, RectangleF pageRect)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        CheckBoxSymbol abc = new CheckBoxSymbol(sourceConverter, pageRect);
        abc.ConnectHost(Worker);
        this.Children().Add(abc);
        // A check box also needs the ZapfDingbats font, which is added to the document and the
        // field list only on first use.
        EnsureSymbolFont();
        CloseIfFinished(abc);
        return abc;
    }

    public IContainer AddElement(PdfPage2 sourceConverter)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        return AddElement(sourceConverter, NewPage());
    }

    public IContainer AddElement(PdfPage2 sourceConverter, ColorPalette2 sizePage)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (sizePage == null)
            throw new Exception(StringResolver.Decode(-75901179));
        TabContainer abc = new TabContainer(sourceConverter);
        abc.ConnectHost(Worker);
        abc.SetPalette(sizePage);
        this.Children().Add(abc);
        CloseIfFinished(abc);
        return abc;
    }

    /// <summary>
    /// RegionView overloads skip CloseIfFinished and instead call MarkUnmodified. Only origElement
    /// is checked for null here.
    /// </summary>
    internal RegionView AddUnmodifiedURLElement(PdfPage2 sourceConverter, RectangleF pagerect, EncryptedContainer origElement)
    {
        if (origElement == null)
            throw new Exception(StringResolver.Decode(-75901179));
        RegionView abc = new RegionView(sourceConverter, pagerect, origElement);
        abc.ConnectHost(Worker);
        Children().Add(abc);
        MarkUnmodified();
        return abc;
    }

    internal RegionView AddUnmodifiedURLElement(RectangleF pagerect, EncryptedContainer origElement)
    {
        if (origElement == null)
            throw new Exception(StringResolver.Decode(-75901179));
        // This RegionView is built from the document itself, so it needs no ConnectHost call.
        RegionView abc = new RegionView(Worker, pagerect, origElement);
        Children().Add(abc);
        MarkUnmodified();
        return abc;
    }

    public IRenderable AddElement(PdfPage2 sourceConverter, RectangleF region, string[] pageCustomHtmlArray)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        // The default-font overloads only check the converter and then delegate, so the full
        // overload still checks the font.
        return AddElement(sourceConverter, region, pageCustomHtmlArray,
            Worker.GetDefaultFont());
    }

    public IRenderable AddElement(PdfPage2 sourceConverter, RectangleF region, string[] pageCustomHtmlArray, Font2 derivOptions)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (derivOptions == null)
            throw new Exception(StringResolver.Decode(-75901179));
        LabelRenderer abc = new LabelRenderer(sourceConverter, region, pageCustomHtmlArray, derivOptions);
        abc.ConnectHost(Worker);
        this.Children().Add(abc);
        CloseIfFinished(abc);
        return abc;
    }

    public IEditable AddPresentationElement(PdfPage2 sourceConverter, RectangleF region, string[] pageCustomHtmlArray)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        return AddPresentationElement(sourceConverter, region, pageCustomHtmlArray,
            Worker.GetDefaultFont());
    }

    public IEditable AddPresentationElement(PdfPage2 sourceConverter, RectangleF region, string[] pageCustomHtmlArray, Font2 derivOptions)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (derivOptions == null)
            throw new Exception(StringResolver.Decode(-75901179));
        EditableComboBox abc = new EditableComboBox(sourceConverter, region, pageCustomHtmlArray, derivOptions);
        abc.ConnectHost(Worker);
        this.Children().Add(abc);
        // Only the combo box registers its font in the field list; the other text elements do not.
        RegisterFont(derivOptions);
        CloseIfFinished(abc);
        return abc;
    }

    public IArcShape AddElement(PdfPage2 sourceConverter, RectangleF region, string regionHtmlCode)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        return AddElement(sourceConverter, region, regionHtmlCode, Worker.GetDefaultFont());
    }

    public IArcShape AddElement(PdfPage2 sourceConverter, RectangleF region, string regionHtmlCode, Font2 derivOptions)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (derivOptions == null)
            throw new Exception(StringResolver.Decode(-75901179));
        TextFieldShape abc = new TextFieldShape(sourceConverter, region, regionHtmlCode, derivOptions);
        abc.ConnectHost(Worker);
        this.Children().Add(abc);
        CloseIfFinished(abc);
        return abc;
    }

    public INamedTypedItem AddPresentationElement(PdfPage2 sourceConverter, RectangleF widthRect, string regionHtmlCode)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        return AddPresentationElement(sourceConverter, widthRect, regionHtmlCode, Worker.GetDefaultFont());
    }

    public INamedTypedItem AddPresentationElement(PdfPage2 sourceConverter, RectangleF widthRect, string regionHtmlCode, Font2 derivOptions)
    {
        if (sourceConverter == null)
            throw new Exception(StringResolver.Decode(-75901179));
        if (derivOptions == null)
            throw new Exception(StringResolver.Decode(-75901179));
        ImageButton abc = new ImageButton(sourceConverter, widthRect, regionHtmlCode, derivOptions);
        abc.ConnectHost(Worker);
        this.Children().Add(abc);
        CloseIfFinished(abc);
        return abc;
    }

    /// <summary>
    /// Every child is cast to DrawableElement2, so any other child type throws
    /// InvalidCastException. The enumerator is disposed in finally when it implements IDisposable.
    /// The flag is set only after the loop, so elements added later are handled by CloseIfFinished.
    /// </summary>
    public virtual void Finish()
    {
        IFormFieldEnumerator enmr = this.Children().CreateEnumerator();
        try
        {
            while (enmr.MoveNext())
            {
                ((DrawableElement2)enmr.NextItem()).MarkDefault();
            }
        }
        finally
        {
            IDisposable lnkd = enmr as IDisposable;
            if (lnkd != null)
                lnkd.Dispose();
        }
        finished = true;
    }

    private void RegisterWithDocument()
    {
        StoreChangeLog();
        // MarkUnmodified later removes this same ConfigEntry key.
        namedObjects.AddNamedItem(StringResolver.Decode(-75619328), new ConfigEntry(true));
        Worker.AddObject(namedObjects);
    }

    protected void StoreChangeLog()
    {
        // Overwrites the entry, so calling it again stores the current change log.
        namedObjects.SetNamed(StringResolver.Decode(-75577849), children.GetChangeLog());
    }

    private void UpdateIdentifierEntry()
    {
        if (MurlIdentifier != null)
        {
            TextString abc = new TextString(murlIdentifier);
            namedObjects.SetNamed(StringResolver.Decode(-75519733), abc);
        }
    }

    private void UpdateFieldListEntry()
    {
        if (fieldList != null)
        {
            namedObjects.SetNamed(StringResolver.Decode(-75577821), fieldList);
        }
    }

    /// <summary>
    /// A null catalog is ignored. DetachFromCatalog removes the same key.
    /// </summary>
    internal void AttachToCatalog(CatalogBuilder cookies)
    {
        if (cookies != null)
        {
            WrappedSource abc = new WrappedSource(namedObjects);
            cookies.SetNamed(StringResolver.Decode(-75619215), abc);
        }
    }

    private void DetachFromCatalog(CatalogBuilder cookies)
    {
        if (cookies != null)
        {
            cookies.RemoveNamed(StringResolver.Decode(-75619215));
        }
    }

    private void MarkUnmodified()
    {
        // Replaces the entry that RegisterWithDocument added under the ConfigEntry key with a
        // fixed numeric entry under another key.
        namedObjects.SetNamed(StringResolver.Decode(-75577840), new FixedValue(3L));
        namedObjects.RemoveNamed(StringResolver.Decode(-75619328));
    }

    internal void RegisterFont(Font2 derOp)
    {
        if (derOp == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        TextMetricsProxy proxy = derOp as TextMetricsProxy;
        WrappedSource abc = new WrappedSource(proxy.GetSource() as PdfObject);
        // Entries are keyed by the font's display text. FieldList() creates the field list first
        // if needed.
        FieldList().GetSecondaryBag().AddNamedItem(proxy.GetDisplayText(), abc);
    }

    private void EnsureSymbolFont()
    {
        // Checks the font library through its ControlCollection indexer, so the font is added and
        // registered only when it is absent.
        if ((Worker.GetFontLibrary() as ControlCollection)[StandardFontFace.ZapfDingbats] == null)
        {
            Font2 fd = Worker.GetFontLibrary().AddWithSharedFont(StandardFontFace.ZapfDingbats);
            RegisterFont(fd);
        }
    }

    /// <summary>
    /// Undoes the registration: removes the table from the document's object registry and its key
    /// from the catalog.
    /// </summary>
    private void OnStateChanged(object o, StateChangedEventArgs args)
    {
        Worker.GetObjectRegistry().RemoveItem(namedObjects);
        DetachFromCatalog(catalog);
    }

    private void CloseIfFinished(DrawableElement2 cqv)
    {
        if (finished)
            cqv.MarkDefault();
    }
}
