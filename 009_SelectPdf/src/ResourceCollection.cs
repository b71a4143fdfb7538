/*
 * Keeps the form fields of a document bound to a shared session store, which also records every
 * field name. Adding a field while the store is not running merges it into an existing field
 * container of the same name instead of adding it as a new item. In that case, the new field's
 * model becomes a child of the existing field and is listed in the existing field's extra data.
 * Insertion accepts only names already registered in the store. Removing or clearing items unbinds
 * them from the store.
 */
using System.Collections.Generic;
using System.Diagnostics;

// Represents a collection of form fields
//
// <remarks>Not thread safe.</remarks>
public sealed class ResourceCollection : ItemCollection15
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ScriptSession store;

    internal ScriptSession Store()
    {
        return store;
    }

    internal void Store(ScriptSession a)
    {
        // AddItem, ClearItems2 and ContainsName use the store without a null check, so it must be
        // set before items are added, inserted or cleared.
        if (a == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75633986));
        }

        store = a;
    }

    protected override int AddItem(PropertyNode a)
    {
        a.SetBinding(Store());
        // A DocumentNode2 is registered under its label and other nodes under their name; a null
        // result falls back to a fresh GUID string, so a name is always registered.
        string text = string.Empty;
        if ((object)a is DocumentNode2)
        {
            text = ((object)a as DocumentNode2).Label();
        }
        else
        {
            text = a.GetName(); // Name
        }

        if (text == null)
        {
            text = System.Guid.NewGuid().ToString();
        }

        store.GetNames().Add(text);
        // While the store is running, the item gets a unique name and is added as a separate item.
        if (store.GetIsRunning())
        {
            string str = store.MakeUniqueName(text);
            a.SetName(str);
        }
        else if (GetCount() > 0)
        {
            foreach (PropertyNode item in this)
            {
                // The match compares GetName on both items, not the registered label, and both
                // items must be field containers.
                if (item.GetName() != a.GetName() || !((object)a is IFieldContainer) || !((object)item is IFieldContainer))
                {
                    continue;
                }

                PropertyBag3 properties = ((object)a as IFieldContainer).Model().GetProperties();
                if (properties != null)
                {
                    // One entry is removed from the new field's own properties before it becomes a
                    // child of the existing field.
                    properties.Remove(StringResolver.Decode(-75609455));
                }

                ((object)a as IFieldContainer).Model().SetParent(item);
                // A widget's model is taken off its page's annotation list or renderer once it is
                // merged.
                if ((object)a is WidgetAnnotation)
                {
                    if ((object)a.GetPage() is PdfPage4)
                    {
                        ((object)a.GetPage() as PdfPage4).EnsureAnnotations().Remove((ContentElement)((WidgetAnnotation)((object)a)).Model());
                    }
                    else if ((object)a.GetPage() is PageElement)
                    {
                        ((object)a.GetPage() as PageElement).GetRenderer().Remove((ContentElement)((WidgetAnnotation)((object)a)).Model());
                    }
                }

                // The existing field's own model is added only once and comes first, followed by
                // each merged field's model.
                if (!((object)item as IFieldContainer).ExtraData.Contains(new ValueReference((ISource)((object)item as IFieldContainer).Model())))
                {
                    ((object)item as IFieldContainer).ExtraData.Add(new ValueReference((ISource)((object)item as IFieldContainer).Model()));
                }

                ((object)item as IFieldContainer).ExtraData.Add(new ValueReference((ISource)((object)a as IFieldContainer).Model()));
                item.GetProperties().SetEntry(StringResolver.Decode(-75619268), ((object)item as IFieldContainer).ExtraData);
                // The merged item is not added to the collection; the returned index is that of
                // the last item already present.
                return GetCount() - 1;
            }
        }
        else
        {
            return base.AddItem(a);
        }

        return base.AddItem(a);
    }

    protected override void InsertItem(int a, PropertyNode c)
    {
        // Only names already registered in the store, for example through AddItem, can be
        // inserted; any other name throws LayoutException.
        if (!ContainsName(c.GetName()))
        {
            throw new LayoutException(string.Format(Caption, c.GetName()));
        }

        c.SetBinding(Store());
        base.InsertItem(a, c);
    }

    protected override void RemoveItem(PropertyNode a)
    {
        // The item is unbound from the store before the base class removes it.
        a.SetBinding(null);
        base.RemoveItem(a);
    }

    protected override void RemoveItemAt(int a)
    {
        ((PropertyNode)(object)GetChildren()[a]).SetBinding(null);
        base.RemoveItemAt(a);
    }

    protected override void ClearItems2()
    {
        foreach (PropertyNode item in this)
        {
            // Each item's relations are applied and then cleared before its owner, properties and
            // binding are reset; the base list is emptied last.
            store.ApplyItemRelations(item);
            store.ClearRelations(item);
            item.SetOwner(null);
            item.GetProperties().Clear5();
            item.SetBinding(null);
        }

        base.ClearItems2();
    }

    private bool ContainsName(string a)
    {
        return store.GetNames().Contains(a);
    }
}
