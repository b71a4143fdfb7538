/*
 * Loads a document's form field tree into a canvas whose children are the leaf fields, and queues
 * the changed dictionaries for output when the document is saved. The constructor resolves the
 * field array, flattens it depth-first through LoadFields into the _fields table, copies the
 * leaves into the children list, and registers OnBeforeWrite with the document. Each read of
 * Children() through this class sets a boolean entry in the field dictionary and marks the tree
 * modified. UpdateDocument checks that flag together with the one set by Finish. An optional
 * ResourceDocument is kept as the root, and its XML is written back when its lookup reports
 * changes.
 */
using System;
using System.Collections;
using System.Text;

internal sealed class FormFieldNode : DrawingCanvas
{
    /// <summary>
    /// Resolves indirect entries and supplies object ids for everything this node loads or creates.
    /// </summary>
    private PdfWriter _writer;
    /// <summary>
    /// Set whenever Children() or Finish runs; it makes UpdateDocument queue the field dictionary
    /// or the catalog.
    /// </summary>
    private bool _modified;
    /// <summary>
    /// Set only by Finish; it makes UpdateDocument remove the catalog entry and queue the catalog
    /// through AddToDocument instead.
    /// </summary>
    private bool _finished;
    private ComponentBase _fieldList;
    /// <summary>
    /// Payloads created by the indexer, keyed by their stream dictionary; the table is created on
    /// first use.
    /// </summary>
    private Hashtable _payloads;
    private ResourceDocument _resourceDocument;
    /// <summary>
    /// Leaf fields keyed by their 0-based load order, filled by LoadFields and read back in the
    /// constructor.
    /// </summary>
    private Hashtable _fields = new Hashtable();

    public FormFieldNode(Document2 document, PdfWriter writer, NamedObjectTable dictionary)
        : base(document, document.GetTrailer())
    {
        // Both arguments are required, and both checks raise the same message.
        if (writer == null) { throw new Exception(StringResolver.Decode(-75901179)); }
        if (dictionary == null) { throw new Exception(StringResolver.Decode(-75901179)); }

        this.FieldDictionary = dictionary;
        this._writer = writer;

        PdfObject fieldsEntry = dictionary.GetItem(StringResolver.Decode(-75577849));
        // The entry is resolved through the writer, so a direct array and a reference to one both
        // yield a PdfArray.
        PdfArray fieldsArray = writer.WriteObject(fieldsEntry) as PdfArray;

        this.InitializeFields();

        // LoadFields returns how many leaves it stored under keys 0 to cnt-1, so this loop copies
        // them in load order.
        for (int i = 0, cnt = this.LoadFields(fieldsArray); i < cnt; i++)
        {
            // The base list is used here rather than the override, so loading neither sets the
            // boolean entry nor marks the tree modified.
            FormFieldControl field = this._fields[i] as FormFieldControl;
            (base.Children() as PropertyCollection).AddItem(field);
        }

        // The entry is wrapped only when it resolves to a dictionary, and the wrapper receives the
        // same object id as that dictionary.
        NamedObjectTable resources = writer.WriteObject(this.FieldDictionary.GetItem(StringResolver.Decode(-75577821))) as NamedObjectTable;
        if (resources != null)
        {
            this.FieldListCache = new ComponentBase(resources, writer);
            writer.CopyObjectId(resources, this.FieldListCache);
        }

        // From here on, every write of the document first renders and syncs this tree.
        this.AttachTo(document);

        // The ResourceDocument exists only when this entry is present; otherwise GetRoot returns
        // null and the root steps in AddChild and UpdateDocument are skipped.
        if (this.FieldDictionary.GetItem(StringResolver.Decode(-75569468)) != null)
        {
            this._resourceDocument = new ResourceDocument(this._writer, this.FieldDictionary.GetItem(StringResolver.Decode(-75569468)));
        }
    }

    /// <summary>
    /// Returns the single payload attached to a stream dictionary and creates it on the first
    /// request. The stream and the new payload are appended to the writer's content, and a
    /// reference to the payload is added to the stream's array entry. Later requests return the
    /// cached payload, so that reference is added only once per stream.
    /// </summary>
    internal BufferedPayload this[NamedObjectTable stream]
    {
        get
        {
            if (this._payloads == null)
            {
                this._payloads = new Hashtable();
            }

            BufferedPayload payload = this._payloads[stream] as BufferedPayload;
            if (payload != null)
            {
                return payload;
            }

            this._writer.AppendToContent(stream);
            payload = new BufferedPayload();
            this._payloads[stream] = payload;
            this._writer.AppendToContent(payload);

            PdfObject entry = stream.GetItem(StringResolver.Decode(-75671123));
            PdfArray items;
            // A referenced entry may point to an array, which is extended. It may instead point to
            // one payload; a new array holding that reference then replaces it on the stream, and
            // the new payload's reference is appended. Any other target raises an exception.
            if (entry is WrappedSource)
            {
                PdfObject resolved = this._writer.WriteObject(entry);
                if (resolved is PdfArray)
                {
                    items = resolved as PdfArray;
                }
                else if (resolved is BufferedPayload)
                {
                    items = new PdfArray();
                    items.AddItem(entry);
                    stream.SetNamed(StringResolver.Decode(-75671123), items);
                }
                else
                {
                    throw new Exception(StringResolver.Decode(-75892597));
                }
            }
            else if (entry == null)
            {
                items = new PdfArray();
                stream.SetNamed(StringResolver.Decode(-75671123), items);
            }
            else
            {
                items = this._writer.WriteObject(entry) as PdfArray;
            }

            items.AddItem(new WrappedSource(payload));
            return payload;
        }
    }

    internal ResourceDocument GetRoot()
    {
        return this._resourceDocument;
    }

    /// <summary>
    /// Wraps each change-log item that is not already a WrappedSource before comparing it with
    /// node. Going through Children() also marks the tree modified.
    /// </summary>
    internal bool ContainsNode(WrappedSource node)
    {
        foreach (PdfObject item in (this.Children() as PropertyCollection).GetChangeLog())
        {
            WrappedSource wrapped = item is WrappedSource ? item as WrappedSource : new WrappedSource(item);
            if (wrapped == node)
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Does nothing unless ContainsNode reports the field. Otherwise it queues the field for output
    /// and, when a root exists, invalidates the root's lookup.
    /// </summary>
    internal void AddChild(FormFieldControl field)
    {
        if (!this.ContainsNode(new WrappedSource(field)))
        {
            return;
        }

        this.GetDocument().AddObject(field);
        if (this.GetRoot() == null)
        {
            return;
        }

        this.GetRoot().GetLookup().Invalidate();
    }

    /// <summary>
    /// Built lazily from the resources entry on first call and reused afterwards; this wrapper is
    /// created without the writer.
    /// </summary>
    public override ComponentBase FieldList()
    {
        if (this._fieldList == null)
        {
            NamedObjectTable resources = this._writer.WriteObject(this.FieldDictionary.GetItem(StringResolver.Decode(-75577821))) as NamedObjectTable;
            this._fieldList = new ComponentBase(resources);
        }
        return this._fieldList;
    }

    public override void SetFieldList(ComponentBase fieldList)
    {
    }

    protected override void OnInitialize()
    {
    }

    /// <summary>
    /// Because the loop goes through Children(), the boolean entry is also set, and the next write
    /// takes the rebuild path in UpdateDocument.
    /// </summary>
    public override void Finish()
    {
        for (int i = 0, cnt = this.Children().Count; i < cnt; i++)
        {
            this.Children()[i].HasOverride(true);
        }
        this._finished = true;
        this._modified = true;
    }

    /// <summary>
    /// Every call, internal ones included, sets the boolean entry to true and marks the tree
    /// modified before returning the children.
    /// </summary>
    public override IFormFieldList Children()
    {
        this.MarkNeedAppearances();
        return base.Children();
    }

    internal void AttachTo(Document2 document)
    {
        document.AddBeforeWriteHandler(new Callback(this.OnBeforeWrite));
    }

    /// <summary>
    /// Walks the field tree without recursion. Each frame holds an array, the position reached in
    /// it, and the context, value and text inherited from its parent. A node field pushes the
    /// current frame and continues with its kids; a leaf is stored under the next count. For fields
    /// [A with kids a1 and a2, B], the table ends as a1→0, a2→1, B→2, and 3 is returned.
    /// </summary>
    private int LoadFields(PdfArray fieldsArray)
    {
        Stack frames = new Stack();
        int count = 0;
        bool running = true;

        TraversalFrame frame = new TraversalFrame(fieldsArray, 0);

        // Only the root frame takes this text from the field dictionary; deeper frames inherit
        // theirs from the parent field.
        PdfObject appearance = this.FieldDictionary.GetItem(StringResolver.Decode(-75519733));
        if (appearance != null)
        {
            frame.Text = this._writer.WriteObject(appearance) as TextString;
        }

        while (running)
        {
            while (frame.Items != null && frame.Index < frame.Items.Count)
            {
                PdfObject item = frame.Items[frame.Index];
                NamedObjectTable fieldDictionary = this._writer.WriteObject(item) as NamedObjectTable;

                FormFieldControl field = null;
                // An entry whose FormFieldControl constructor throws is skipped and is not
                // counted.
                try
                {
                    field = new FormFieldControl(this, this._writer, fieldDictionary, frame.Context, frame.Value, frame.Text);
                }
                catch
                {
                }

                if (field != null)
                {
                    if (field.Kind() == FieldKind.Node)
                    {
                        // The parent's index is advanced before it is pushed, so after the kids
                        // are done it resumes at the next sibling.
                        frame.Index++;
                        frames.Push(frame);
                        frame = new TraversalFrame(field.GetKids(), 0, field.GetContext(), field.GetValue(), field.GetText());
                        break;
                    }

                    this._fields[count++] = field;
                    this._writer.CopyObjectId(fieldDictionary, field);
                }

                frame.Index++;
            }

            // The stack is empty only while the root frame is current, so finishing the root ends
            // the walk. A finished child frame is replaced by its parent.
            if (frames.Count == 0)
            {
                running = false;
            }
            else if (frame.Items.Count == frame.Index)
            {
                frame = (TraversalFrame)frames.Pop();
            }
        }

        return count;
    }

    /// <summary>
    /// Renders each child not yet rendered, from last to first, and then syncs the document
    /// entries. Using the base list keeps this pass from setting the boolean entry.
    /// </summary>
    private void OnBeforeWrite(object sender, StateChangedEventArgs e)
    {
        for (int i = base.Children().Count - 1; i >= 0; i--)
        {
            IRenderable2 renderable = base.Children()[i] as IRenderable2;
            if (renderable != null && !renderable.IsRendered())
            {
                renderable.Render(sender as Document2);
            }
        }

        this.UpdateDocument(sender as Document2);
    }

    /// <summary>
    /// After Finish, the catalog entry is removed, the catalog is queued and registered, and the
    /// field dictionary is taken out of the registry. After a plain change, the field dictionary is
    /// queued when the catalog refers to it through a WrappedSource; otherwise the catalog itself
    /// is queued.
    /// </summary>
    private void UpdateDocument(Document2 document)
    {
        CatalogBuilder catalog = document.GetTrailer();

        if (this._finished)
        {
            catalog.RemoveNamed(StringResolver.Decode(-75619215));
            this.AddToDocument(catalog);
            document.GetObjectRegistry().AddItem(catalog);
            if (document.GetObjectRegistry().ContainsItem(this.FieldDictionary))
            {
                document.GetObjectRegistry().RemoveItem(this.FieldDictionary);
            }
        }
        else if (this._modified)
        {
            if (catalog.GetItem(StringResolver.Decode(-75619215)) is WrappedSource)
            {
                document.AddObject(this.FieldDictionary);
            }
            else
            {
                document.AddObject(catalog);
            }
        }

        // The root's XML is written back only when its lookup is modified. It goes into the root's
        // resource if there is one, or else as UTF-8 into the payload the root returns for this
        // key. With neither, an exception is raised.
        if (this.GetRoot() != null && this.GetRoot().GetLookup().IsModified())
        {
            if (this.GetRoot().GetResource() != null)
            {
                this.GetRoot().GetResource().SetBytes(this.GetRoot().GetDocument().Value);
                return;
            }

            if (this.GetRoot()[StringResolver.Decode(-75951117)] != null)
            {
                BufferedPayload payload = this.GetRoot()[StringResolver.Decode(-75951117)];
                payload.SetBytes(Encoding.UTF8.GetBytes(this.GetRoot().GetLookup().GetXml()));
                document.AddObject(payload);
                return;
            }

            throw new Exception(StringResolver.Decode(-75892457));
        }
    }

    private void AddToDocument(NamedObjectTable dictionary)
    {
        this.GetDocument().AddObject(dictionary);
    }

    private void MarkNeedAppearances()
    {
        this.FieldDictionary.SetNamed(StringResolver.Decode(-75619328), new ConfigEntry(true));
        this._modified = true;
    }

    /// <summary>
    /// One level of the field walk; the last three members default to null for the root frame.
    /// </summary>
    private struct TraversalFrame
    {
        public PdfArray Items;
        public int Index;
        public ObjectUri Context;
        public FixedValue Value;
        public TextString Text;

        public TraversalFrame(PdfArray items, int index, ObjectUri context = null, FixedValue value = null, TextString text = null)
        {
            Items = items;
            Index = index;
            Context = context;
            Value = value;
            Text = text;
        }
    }
}
