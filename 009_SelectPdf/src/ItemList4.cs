/// <summary>
/// Holds page elements in the base collection. It refuses MarkerItem entries and stores a clone of
/// any LayoutContainer instead of the instance it was given. Add6 and Insert3 share these rules.
/// Clone2 builds an independent copy by duplicating each element with its type's own copy method
/// and passing the result through Add6.
/// </summary>
public sealed class ItemList4 : ObjectCollection2
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int startNumber = 1;
    public ItemList4()
    {
    }
    [System.Runtime.CompilerServices.IndexerName("auyo")]
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public TextElement3 this[int index]
    {
        get
        {
            // Returns null instead of throwing when the stored object is not a TextElement3.
            return this.GetItems()[index] as TextElement3;
        }
    }
    public int GetCount3()
    {
        return this.GetItems().Count;
    }

    public void Add6(TextElement3 item)
    {
        object element = item;
        if (element is MarkerItem)
        {
            throw new FontException(StringResolver.Decode(-75951505));
        }

        // A LayoutContainer is stored as its clone, so later changes the caller makes do not reach
        // the list. The caller's instance is also not the stored object that IndexOf or Remove5
        // would be looking for.
        if (element is LayoutContainer)
        {
            this.GetItems().Add((element as LayoutContainer).Clone());
        }
        else
        {
            this.GetItems().Add(item);
        }
    }

    public void Remove5(TextElement3 item)
    {
        // An item that is not in the list is ignored without error.
        if (this.GetItems().Contains(item))
        {
            this.GetItems().Remove(item);
        }
    }

    public void RemoveAt(int index)
    {
        this.GetItems().RemoveAt(index);
    }

    public void Clear6()
    {
        this.GetItems().Clear();
    }

    public void Insert3(int index, TextElement3 item)
    {
        object element = item;
        if (element is MarkerItem)
        {
            throw new FontException(StringResolver.Decode(-75954147));
        }

        // The same rule as in Add6 applies: the clone, not the given container, is inserted at the
        // index.
        if (element is LayoutContainer)
        {
            this.GetItems().Insert(index, (element as LayoutContainer).Clone());
        }
        else
        {
            this.GetItems().Insert(index, item);
        }
    }

    public int IndexOf(TextElement3 item)
    {
        return this.GetItems().IndexOf(item);
    }

    internal object Clone2()
    {
        System.Object current_item = null;

        ItemList4 collection = new ItemList4();

        // The foreach casts every stored object to TextElement3, so any other kind of object makes
        // it throw InvalidCastException.
        foreach (TextElement3 item in this.GetItems())
        {
            current_item = item;

            // Branches are tried in order, and only the first match copies the item; an item of
            // none of these types is left out of the copy. A LayoutContainer copy then goes
            // through Add6, which clones it again if the copy is itself a LayoutContainer.
            if (current_item is LayoutContainer)
            {
                // The as cast gives null if the copy is not a TextElement3, and Add6 then stores
                // that null.
                collection.Add6((current_item as LayoutContainer).Clone() as TextElement3);
                continue;
            }

            if (current_item is ShapeElement2)
            {
                collection.Add6((current_item as ShapeElement2).Clone() as TextElement3);
            }
            else if (current_item is AutoShape)
            {
                collection.Add6((current_item as AutoShape).Clone() as TextElement3);
            }
            else if (current_item is FormTextField)
            {
                collection.Add6((current_item as FormTextField).Clone() as TextElement3);
            }
            else if (current_item is XmlTextElement)
            {
                // XmlTextElement, MarkerElement and ChoiceField4 are copied with CloneElement,
                // Duplicate and Copy instead of Clone.
                collection.Add6((current_item as XmlTextElement).CloneElement() as TextElement3);
            }
            else if (current_item is ShapeElement)
            {
                collection.Add6((current_item as ShapeElement).Clone() as TextElement3);
            }
            else if (current_item is MarkerElement)
            {
                collection.Add6((current_item as MarkerElement).Duplicate() as TextElement3);
            }
            else if (current_item is DateTimeField)
            {
                collection.Add6((current_item as DateTimeField).Clone() as TextElement3);
            }
            else if (current_item is TextField)
            {
                collection.Add6((current_item as TextField).Clone() as TextElement3);
            }
            else if (current_item is ChoiceField4)
            {
                collection.Add6((current_item as ChoiceField4).Copy() as TextElement3);
            }
            else if (current_item is ImageElement)
            {
                collection.Add6((current_item as ImageElement).Clone() as TextElement3);
            }
            else if (current_item is LineAnnotation2)
            {
                collection.Add6((current_item as LineAnnotation2).Clone() as TextElement3);
            }
            else if (current_item is TextElement7)
            {
                collection.Add6((current_item as TextElement7).Clone() as TextElement3);
            }
            else if (current_item is DataSeries)
            {
                collection.Add6((current_item as DataSeries).Clone() as TextElement3);
            }
        }
        return collection;
    }
}
