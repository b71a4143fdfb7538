/*
 * Keeps a form-field element's settings in fields and mirrors most of them into its property
 * dictionary, either at once in setters or later in Draw. The Document, ZoomScale and StatusText
 * setters write only when the value really changes, while HighlightKind writes every time.
 * Initialize writes the fixed entries and the page table reference. Draw raises the changed event
 * and then writes the appearance entries, preferring render options over the syntax highlighter.
 */
using System;
using System.Threading;

internal sealed class DocumentView : ContentElement
{
    private PropertyNode document;
    private ResourceHolder renderOptions;
    private TextStyle3 pageDetails;
    private TextAlignment zoomScale;
    private StyleSet spooler;
    private ShapeFormat syntaxHighlighter;
    private string statusText;
    private EventHandler changed;
    private BorderSettings pageTable = new BorderSettings();
    private ShapeStyle keyBindings = new ShapeStyle();
    /// <summary>
    /// Invert is the default, but its dictionary entry is written only after the HighlightKind
    /// setter runs.
    /// </summary>
    private HighlightMode highlightKind = HighlightMode.Invert;

    public PropertyNode Document
    {
        get
        {
            return this.document;
        }
        set
        {
            if (this.document != value)
            {
                this.document = value;
                // A non-null document is stored as a reference entry, while null removes the entry
                // instead of writing a null value.
                if (this.document != null)
                {
                    this.GetProperties().SetItem(StringResolver.Decode(-75609455), new ValueReference(this.document));
                    return;
                }
                this.GetProperties().Remove(StringResolver.Decode(-75609455));
            }
        }
    }

    /// <summary>
    /// Creating render options writes nothing to the dictionary; Draw adds the entry, and whether
    /// render options exist decides which appearance source Draw uses.
    /// </summary>
    public ResourceHolder GetOrCreateRenderOptions()
    {
        if (this.renderOptions == null)
        {
            this.renderOptions = new ResourceHolder();
        }
        return this.renderOptions;
    }

    public ResourceHolder RenderOptions
    {
        set
        {
            this.renderOptions = value;
        }
    }

    public TextStyle3 GetOrCreatePageDetails()
    {
        if (this.pageDetails == null)
        {
            this.pageDetails = new TextStyle3();
        }
        return this.pageDetails;
    }

    public BorderSettings PageTable
    {
        get
        {
            return this.pageTable;
        }
    }

    public ShapeStyle KeyBindings
    {
        get
        {
            return this.keyBindings;
        }
    }

    public HighlightMode HighlightKind
    {
        get
        {
            return this.highlightKind;
        }
        set
        {
            this.highlightKind = value;
            // Written on every assignment, even when the mode is unchanged.
            this.GetProperties().SetName(StringResolver.Decode(-75685031), this.GetHighlightCode(this.highlightKind));
        }
    }

    public TextAlignment ZoomScale
    {
        get
        {
            return this.zoomScale;
        }
        set
        {
            if (this.zoomScale != value)
            {
                this.zoomScale = value;
                // The enum is stored as its integer value, so reordering TextAlignment members
                // changes what gets written.
                this.GetProperties().SetItem(StringResolver.Decode(-75685724), new NumericValue((int)this.zoomScale));
            }
        }
    }

    public StyleSet GetOrCreateSpooler()
    {
        if (this.spooler == null)
        {
            this.spooler = new StyleSet();
            // The reference is registered only when the spooler is first created, so later calls
            // return the cached object without writing again.
            this.GetProperties().SetReference(StringResolver.Decode(-75519770), this.spooler);
        }
        return this.spooler;
    }

    public ShapeFormat GetOrCreateSyntaxHighlighter()
    {
        if (this.syntaxHighlighter == null)
        {
            this.syntaxHighlighter = new ShapeFormat(this);
        }
        return this.syntaxHighlighter;
    }

    public ShapeFormat SyntaxHighlighter
    {
        internal get
        {
            return this.syntaxHighlighter;
        }
        set
        {
            if (this.syntaxHighlighter != value)
            {
                this.syntaxHighlighter = value;
            }
        }
    }

    internal string StatusText
    {
        get
        {
            return this.statusText;
        }
        set
        {
            if (this.statusText != value)
            {
                this.statusText = value;
                this.GetProperties().SetName(StringResolver.Decode(-75564402), value);
            }
        }
    }

    internal void AddChangedHandler(EventHandler value)
    {
        // Lock-free add: combine with the last seen delegate and retry until no other thread has
        // replaced the field in between.
        EventHandler current = this.changed;
        EventHandler previous;
        do
        {
            previous = current;
            EventHandler combined = (EventHandler)Delegate.Combine(previous, value);
            current = Interlocked.CompareExchange(ref this.changed, combined, previous);
        }
        while (current != previous);
    }

    internal void RemoveChangedHandler(EventHandler value)
    {
        EventHandler current = this.changed;
        EventHandler previous;
        do
        {
            previous = current;
            EventHandler remaining = (EventHandler)Delegate.Remove(previous, value);
            current = Interlocked.CompareExchange(ref this.changed, remaining, previous);
        }
        while (current != previous);
    }

    protected override void Initialize()
    {
        base.Initialize();
        // Adds the Print flag to whatever flags Alignment reports and keeps the existing ones.
        this.SetFlags(this.Alignment() | AnnotationFlags.Print);
        this.GetProperties().SetItem(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75578022)));
        this.GetProperties().SetReference(StringResolver.Decode(-75575025), this.pageTable);
    }

    protected void RaiseChanged(EventArgs evt)
    {
        if (this.changed != null)
        {
            this.changed(this, evt);
        }
    }

    protected override void Draw()
    {
        base.Draw();
        // Read-only state is refreshed only for a checkbox document, and only when the dictionary
        // has pending modifications.
        if (this.Document is CheckBox)
        {
            if (this.GetProperties().IsModified)
            {
                this.Document.UpdateReadOnly();
            }
        }
        // Subscribers run before the branch below, so a handler can still set render options or
        // the highlighter and change what this draw writes.
        this.RaiseChanged(new EventArgs());
        if (this.renderOptions != null)
        {
            this.GetProperties().SetReference(StringResolver.Decode(-75574937), this.renderOptions);
            this.GetProperties().SetReference(StringResolver.Decode(-75577383), this.keyBindings);
        }
        else
        {
            // Without render options, the highlighter is used only if it has a fill; otherwise the
            // appearance entry is set to null.
            if (this.syntaxHighlighter != null && this.syntaxHighlighter.GetFillInternal() != null)
            {
                this.GetProperties().SetReference(StringResolver.Decode(-75574937), this.syntaxHighlighter);
            }
            else
            {
                this.GetProperties().SetItem(StringResolver.Decode(-75574937), (PdfObject2)null);
            }
            this.GetProperties().SetReference(StringResolver.Decode(-75577383), this.keyBindings);
            // This clears the same entry that StatusText writes, so a status text survives a draw
            // only when render options are present.
            this.GetProperties().SetItem(StringResolver.Decode(-75564402), (PdfObject2)null);
        }
        if (this.pageDetails != null)
        {
            // Written from the details object's ToString, and only after GetOrCreatePageDetails
            // has been called at least once.
            this.GetProperties().SetItem(StringResolver.Decode(-75519733), new TextValue(this.pageDetails.ToString()));
        }
    }

    private string GetHighlightCode(HighlightMode mode)
    {
        // Invert has no case of its own and shares the default code with any unlisted value.
        switch (mode)
        {
            case HighlightMode.NoHighlighting:
                return StringResolver.Decode(-75685673);
            case HighlightMode.Outline:
                return StringResolver.Decode(-75685646);
            case HighlightMode.Push:
                return StringResolver.Decode(-75685735);
            default:
                return StringResolver.Decode(-75685020);
        }
    }
}
