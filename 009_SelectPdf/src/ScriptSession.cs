/*
 * Manages the form fields of a document: it keeps a property dictionary that wraps the field
 * collection, reacts to changes of that dictionary and tidies the fields. The constructor
 * registers the session with the collection. Unless the collection's stored owner is a
 * FormDataManager, it also hooks HandleStateChanged to the dictionary's changing event. Each such
 * event may switch refresh off, runs ProcessItems unless isFinished is set, then writes the
 * refresh flag into the dictionary. ProcessItems drops removable fields: it merges their inherited
 * resources into the owner, initializes them, takes them out of the collection and unlinks them
 * from their parents and children. Other fields get load or read-only updates.
 */
using System;
using System.Collections.Generic;

public class ScriptSession : ISource
{
    /// <summary>
    /// Created lazily by GetSymbolTable, which also stores it in properties on that first call.
    /// </summary>
    private ImageResourceCache symbolTable;

    private bool isLoaded;

    /// <summary>
    /// Written into properties as an int whenever it changes; a non-default value makes
    /// HandleStateChanged switch refresh off.
    /// </summary>
    private FieldKind2 currentTarget;

    private ResourceCollection items = new ResourceCollection();

    private PropertyBag3 properties = new PropertyBag3();

    /// <summary>
    /// Written into properties by HandleStateChanged, and only while items is non-empty and the
    /// session is initialized.
    /// </summary>
    private bool shouldRefresh = true;

    private bool isDirty;

    private bool isRunning = true;

    /// <summary>
    /// Names in use, reached by callers through GetNames as the live list; MakeUniqueName renames
    /// the last duplicate in place.
    /// </summary>
    private List<string> names = new List<string>();

    /// <summary>
    /// Every name passed to MakeUniqueName, recorded before any renaming happens.
    /// </summary>
    private List<string> requestedNames = new List<string>();

    private bool hasErrors;

    private bool isReady;

    internal Dictionary<PropertyBag3, DocumentCanvas> canvases = new Dictionary<PropertyBag3, DocumentCanvas>();

    private bool isInitialized;

    private bool canEdit = true;

    private bool isActive;

    internal bool isFinished;

    private bool isPaused;

    internal bool isEnabled;

    private DocumentWriter host;

    public ScriptSession()
    {
        // Registers this session with the collection before the collection is wrapped into the
        // dictionary.
        items.Store(this);
        properties.SetWrapped(StringResolver.Decode(-75577849), (ISource)items);
        if (!((object)items.Store() is FormDataManager))
        {
            // Subscribed while isInitialized is still false, so a change raised during
            // construction writes no refresh flag from the handler.
            properties.AddChangingHandler(new FrameHandler(HandleStateChanged));
        }

        isInitialized = true;
    }

    public DocumentWriter GetHost()
    {
        return host;
    }

    public void SetHost(DocumentWriter value)
    {
        host = value;
    }

    internal bool GetIsActive()
    {
        return isActive;
    }

    internal void SetIsActive(bool value)
    {
        isActive = value;
    }

    public bool GetIsPaused()
    {
        return isPaused;
    }

    public void SetIsPaused(bool value)
    {
        isPaused = value;
    }

    public bool GetCanEdit()
    {
        return canEdit;
    }

    public void SetCanEdit(bool value)
    {
        canEdit = value;
    }

    internal List<string> GetNames()
    {
        return names;
    }

    internal bool HasErrors()
    {
        return hasErrors;
    }

    internal void SetHasErrors(bool value)
    {
        hasErrors = value;
    }

    public ResourceCollection GetItems()
    {
        return items;
    }

    public bool GetIsDirty()
    {
        return isDirty;
    }

    public void SetIsDirty(bool value)
    {
        isDirty = value;
    }

    public virtual bool IsLoaded()
    {
        return isLoaded;
    }

    public virtual void SetIsLoaded(bool value)
    {
        isLoaded = value;
    }

    public bool GetIsRunning()
    {
        return isRunning;
    }

    public void SetIsRunning(bool value)
    {
        isRunning = value;
    }

    internal virtual bool GetShouldRefresh()
    {
        return shouldRefresh;
    }

    internal virtual void SetShouldRefresh(bool value)
    {
        if (shouldRefresh != value)
        {
            shouldRefresh = value;
        }
    }

    internal virtual FieldKind2 GetCurrentTarget()
    {
        return currentTarget;
    }

    internal virtual void SetCurrentTarget(FieldKind2 value)
    {
        if (currentTarget != value)
        {
            currentTarget = value;
            // Stored as the enum's integer value, and only when the target actually changes.
            properties.SetInt(StringResolver.Decode(-75577840), (int)currentTarget);
        }
    }

    internal virtual ImageResourceCache GetSymbolTable()
    {
        // The table is created on the first call and placed in properties once; later calls return
        // the same instance.
        if (symbolTable == null)
        {
            symbolTable = new ImageResourceCache();
            properties.SetEntry(StringResolver.Decode(-75577821), symbolTable);
        }

        return symbolTable;
    }

    internal virtual void SetSymbolTable(ImageResourceCache value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577800));
        }

        // Replaces the field only; properties is not touched here.
        symbolTable = value;
    }

    internal virtual PropertyBag3 GetProperties()
    {
        return properties;
    }

    internal virtual void SetProperties(PropertyBag3 value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577400));
        }

        properties = value;
    }

    public bool GetIsReady()
    {
        return isReady;
    }

    public void SetIsReady(bool value)
    {
        isReady = value;
    }

    internal bool GetIsInitialized()
    {
        return isInitialized;
    }

    internal void SetIsInitialized(bool value)
    {
        isInitialized = value;
    }

    PdfObject2 ISource.Provide()
    {
        // ISource hands out the session's dictionary, the same object GetProperties returns.
        return properties;
    }

    internal virtual void HandleStateChanged(object sender, ContextEventArgs2 e)
    {
        if (currentTarget != default(FieldKind2))
        {
            // Runs before the flag is written below, so a non-default target always ends up as
            // false in the dictionary.
            SetShouldRefresh(false);
        }

        if (!isFinished)
        {
            ProcessItems();
        }

        // No flag is written for an empty collection or before initialization; Initialize sets
        // both refresh and initialized.
        if (items.GetCount() > 0 && GetIsInitialized())
        {
            properties.SetBool(StringResolver.Decode(-75619328), shouldRefresh);
        }
    }

    internal virtual void ResetState()
    {
        // Afterwards items and properties are null, so HandleStateChanged, ProcessItems and
        // anything else that reads them would throw; the name lists and canvas map are emptied but
        // kept.
        if (items != null)
        {
            items.Clear3();
            items = null;
        }

        if (properties != null)
        {
            properties.Clear5();
            properties = null;
        }

        names.Clear();
        requestedNames.Clear();
        canvases.Clear();
    }

    private void ProcessItems()
    {
        // Count is read on every pass because removable items are taken out of the collection
        // during the loop.
        for (var index = 0; index < items.GetCount(); index++)
        {
            var item = items[index];
            if (item.GetAllowsLoad())
            {
                // Items that allow loading lose this entry from their dictionary when it is
                // present.
                if (item.GetProperties().ContainsKey2(StringResolver.Decode(-75519770)))
                {
                    item.GetProperties().Remove(StringResolver.Decode(-75519770));
                }
            }

            if (item.GetAllowsSave())
            {
                // Defaults to 0 when the entry is missing, so such an item counts as removable.
                var flags = 0;
                var itemProperties = item.GetProperties();
                if (itemProperties.ContainsKey2(StringResolver.Decode(-75684969)))
                {
                    flags = ((itemProperties.GetValue(StringResolver.Decode(-75684969)) as NumericValue).IntValue());
                }

                // Only an exact value of 6 keeps the item; for example, a missing entry gives 0
                // and the item is removed.
                if (flags != 6)
                {
                    // Order matters: resources are merged while the item still knows its owner.
                    // ApplyItemRelations must also read the item's child list before
                    // ClearRelations empties it, or the parents would keep references to those
                    // children.
                    MergeInheritedResources(item);
                    item.Initialize();
                    items.Remove3(item);
                    ApplyItemRelations(item);
                    ClearRelations(item);
                    // Removal shifts later items down one place, and without this step the next
                    // item would be skipped. For example, removing A from [A, B, C] at index 0
                    // puts B at 0; index drops to -1 and the loop brings it back to 0.
                    index--;
                }
            }
            else if (item is DocumentNode2)
            {
                if (item is TextFieldWidget)
                {
                    // Only text fields that have this entry or own child widgets get this
                    // treatment.
                    if (item.GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) || ((TextFieldWidget)item).GetChildWidgets().GetCount() > 0)
                    {
                        if (HasErrors() && item.GetProperties().ContainsKey2(StringResolver.Decode(-75577383)))
                        {
                            // The entry is read as an inline dictionary first and as a reference
                            // to a dictionary second.
                            var appearance = (item.GetProperties().GetValue(StringResolver.Decode(-75577383)) as PropertyBag3);
                            if (appearance == null)
                            {
                                appearance = ((item.GetProperties().GetValue(StringResolver.Decode(-75577383)) as ValueReference).GetValue() as PropertyBag3);
                            }

                            if (appearance.ContainsKey2(StringResolver.Decode(-75575274)))
                            {
                                appearance.Remove(StringResolver.Decode(-75575274));
                            }
                        }

                        // OnLoaded runs here only when no error was recorded; the calls below
                        // still run in either case.
                        if (!HasErrors())
                        {
                            ((DocumentNode2)item).OnLoaded();
                        }
                    }
                }

                // A signature validator with no target set only updates read-only state. Other
                // nodes run OnLoaded while the session is not loaded, and UpdateReadOnly
                // otherwise.
                if ((item is DocumentNode2) && GetCurrentTarget() == default(FieldKind2) && item is SignatureFieldValidator)
                {
                    item.UpdateReadOnly();
                }
                else if (item is DocumentNode2 && !IsLoaded())
                {
                    ((DocumentNode2)item).OnLoaded();
                }
                else
                {
                    item.UpdateReadOnly();
                }
            }
        }
    }

    private void MergeInheritedResources(PropertyNode item)
    {
        // Copies entries from one dictionary of the table returned by
        // __n5230b0ab818c1e4beeb5a503().GetSymbolTable() into the matching dictionary of the
        // owner's table. Only keys the owner lacks are added, so the owner's values win.
        var sessionTable = item.__n5230b0ab818c1e4beeb5a503().GetSymbolTable();
        if (sessionTable.ContainsKey2(StringResolver.Decode(-75596960)))
        {
            // The source dictionary may be held inline or behind a reference.
            var source = (sessionTable.GetValue(StringResolver.Decode(-75596960)) as ValueReference) != null ? ((sessionTable.GetValue(StringResolver.Decode(-75596960)) as ValueReference).GetValue() as PropertyBag3) : (sessionTable.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
            foreach (PdfName name in source.GetKeys())
            {
                // The owner table is looked up again for every key, so a dictionary created on an
                // earlier pass is found and extended on the next one.
                var ownerTable = item.__nbd3c38190abe05eacd06bcb7().__nb507e7ba8e4e38eddee13c9a();
                PropertyBag3 target = null;
                if ((ownerTable.GetValue(StringResolver.Decode(-75596960))) is PropertyBag3)
                {
                    target = ((ownerTable.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3);
                }
                else if ((ownerTable.GetValue(StringResolver.Decode(-75596960)) as ValueReference) != null)
                {
                    target = ((ownerTable.GetValue(StringResolver.Decode(-75596960)) as ValueReference).GetValue() as PropertyBag3);
                }

                if (target == null || !target.ContainsKey3(name))
                {
                    var reference = (source[name] as ValueReference);
                    // With no dictionary in the owner yet, a new one holding just this entry is
                    // created and set; later keys are then added to it.
                    if (target == null)
                    {
                        var created = new PropertyBag3();
                        created.GetEntries().Add(name, reference);
                        ownerTable.SetValue(StringResolver.Decode(-75596960), (PdfObject2)created);
                    }
                    else
                    {
                        target.GetEntries().Add(name, reference);
                    }
                }
            }
        }
    }

    internal void ApplyItemRelations(PropertyNode item)
    {
        // Detaches the item from the field tree. If the item has a child list, each child is
        // removed from its own parent's child array. Otherwise the item itself is removed from its
        // parent's array; that parent comes from the item's parent entry or, failing that, from
        // the owner's document node.
        var itemProperties = item.GetProperties();
        if (itemProperties.ContainsKey2(StringResolver.Decode(-75619268)))
        {
            var kids = (itemProperties.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2);
            for (var index = 0; index < kids.GetCount(); index++)
            {
                var kidReference = (kids[index] as ValueReference);
                var kid = (kidReference.GetValue() as PropertyBag3);
                // Each child is expected to hold its parent as a reference.
                var parent = ((kid.GetValue(StringResolver.Decode(-75685735)) as ValueReference).GetValue() as PropertyBag3);
                if (parent.ContainsKey2(StringResolver.Decode(-75575491)))
                {
                    if ((parent.GetValue(StringResolver.Decode(-75575491)) as ValueReference) != null)
                    {
                        var parentKids = ((parent.GetValue(StringResolver.Decode(-75575491)) as ValueReference).GetValue() as ObjectArray2);
                        parentKids.Remove(kidReference);
                        // The array is marked dirty and set back on the parent so the change is
                        // recorded there.
                        parentKids.MarkDirty();
                        parent.SetEntry(StringResolver.Decode(-75575491), parentKids);
                    }
                    else if ((parent.GetValue(StringResolver.Decode(-75575491)) as ObjectArray2) != null)
                    {
                        // When the array is inline and the item's owner is a page, the child is
                        // also taken out of the page's annotations.
                        if (item.__nbd3c38190abe05eacd06bcb7() != null && item.__nbd3c38190abe05eacd06bcb7() is PdfPage4)
                        {
                            var page = ((PdfPage4)item.__nbd3c38190abe05eacd06bcb7());
                            var annotations = page.EnsureAnnotations();
                            if (annotations != null)
                            {
                                var position = annotations.GetStore().IndexOf(kidReference);
                                // IndexOf yields -1 when the child is not listed, and this range
                                // check skips that case.
                                if (position >= 0 && position < annotations.GetCount())
                                {
                                    page.EnsureAnnotations().RemoveAt4(position);
                                }
                            }
                        }

                        var parentKids = (parent.GetValue(StringResolver.Decode(-75575491)) as ObjectArray2);
                        parentKids.Remove(kidReference);
                        parentKids.MarkDirty();
                        parent.SetEntry(StringResolver.Decode(-75575491), parentKids);
                    }
                }
            }
        }
        else
        {
            ValueReference parentReference = null;
            if (itemProperties.ContainsKey2(StringResolver.Decode(-75685735)))
            {
                parentReference = (itemProperties.GetValue(StringResolver.Decode(-75685735)) as ValueReference);
            }
            else
            {
                // With no parent entry, the owner's document node serves as the parent.
                parentReference = new ValueReference(item.__nbd3c38190abe05eacd06bcb7().GetDocumentNode());
            }

            var parent = (parentReference.GetValue() as PropertyBag3);
            if (parent.ContainsKey2(StringResolver.Decode(-75575491)))
            {
                var parentKids = (DocumentWriter2.UnwrapIndirect(parent.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2);
                parentKids.Remove(new ValueReference(itemProperties));
                parentKids.MarkDirty();
                parent.SetEntry(StringResolver.Decode(-75575491), parentKids);
            }
        }
    }

    internal void ClearRelations(PropertyNode item)
    {
        // Empties the item's child list in place and stores the same array back on the item; an
        // item without the entry is left alone.
        var itemProperties = item.GetProperties();
        if (itemProperties.ContainsKey2(StringResolver.Decode(-75619268)))
        {
            var kids = (itemProperties.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2);
            kids.Clear();
            itemProperties.SetEntry(StringResolver.Decode(-75619268), kids);
        }
    }

    internal virtual string MakeUniqueName(string name)
    {
        // Every request is recorded in requestedNames. A name found once or not at all comes back
        // unchanged. Only when names holds it twice or more is the last copy replaced by the name
        // plus a separator plus the final group of a new GUID, and that new name returned. For
        // example, with names [a, b, a], asking for a rewrites index 2 and returns the suffixed
        // name.
        var result = name;
        requestedNames.Add(result);
        if (names.Contains(name))
        {
            var first = names.IndexOf(name);
            var last = names.LastIndexOf(name);
            if (first != last)
            {
                // A GUID string splits on hyphens into five groups; parts[4] is the last one,
                // twelve hex characters long.
                var parts = System.Guid.NewGuid().ToString().Split(new char[] { '-' });
                result = name + StringResolver.Decode(-75684051) + parts[4];
                names.RemoveAt(last);
                names.Add(result);
            }
        }

        return result;
    }

    public void Initialize(bool refresh)
    {
        // Sets refresh before marking the session initialized; the dictionary only receives the
        // flag on the next HandleStateChanged.
        SetShouldRefresh(refresh);
        SetIsInitialized(true);
        SetIsActive(true);
    }
}
