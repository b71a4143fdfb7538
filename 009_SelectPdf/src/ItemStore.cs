/*
 * Keeps a list of TextPair items and a parallel ObjectArray2 holding the object each item provides
 * through ISource, so index i in one always matches index i in the other. Public methods check
 * their arguments, then call a private core method that changes objectArray first and the item
 * list second at the same index. ISource.Provide returns objectArray itself, so the store is
 * represented by the array of its items' objects.
 */
using System;

internal sealed class ItemStore
: ObjectCollection2, ISource
{

    #region fields

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ObjectArray2 objectArray
        = new ObjectArray2();

    #endregion


    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="ItemStore"/> class.
    /// </summary>
    public ItemStore()
    {
    }
    #endregion Constructors

    #region Indexer

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public TextPair this[int a]
    {
        get
        {
            return (TextPair)GetItems()[a];
        }
    }

    #endregion Indexer

    #region methods

    public int Add9(TextPair a)
    {
        if (a != null)
        {
            return AddCore(a);
        }
        else
        {
            throw new ArgumentNullException(StringResolver.Decode(-75578314));
        }

    }

    public void Insert6(int a, TextPair c)
    {
        if (c == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577907));
        }

        InsertCore(a, c);
    }

    public void Remove(TextPair a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577896));
        }

        // An item that is not in the store is ignored rather than reported.
        if (GetItems().Contains(a))
        {
            RemoveCore(a);
        }
    }

    public void RemoveAt10(int a)
    {
        // Indexes outside 0..Count-1 are rejected before either list changes.
        if (a < 0 || a >= GetItems().Count)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75577897));
        }

        RemoveAtCore(a);
    }

    public bool Contains5(TextPair a)
    {
        return GetItems().Contains(a);
    }

    public int IndexOf5(TextPair a)
    {
        return GetItems().IndexOf(a);
    }

    public void Clear10()
    {
        // Both lists are emptied together so they stay the same length.
        objectArray.Clear();
        GetItems().Clear();
    }
    #endregion methods

    #region private_methods

    private int AddCore(TextPair a)
    {

        objectArray.Add(((ISource)a).Provide());

        GetItems().Add(a);

        // The item was appended, so its index is the new count minus one: adding to a store of
        // three items returns 3.
        return GetItems().Count - 1;
    }

    private void InsertCore(int a, TextPair c)
    {

        objectArray.Insert(a, ((ISource)c).Provide());

        GetItems().Insert(a, c);
    }

    private void RemoveAtCore(int a)
    {
        objectArray.RemoveAt(a);
        GetItems().RemoveAt(a);
    }

    private void RemoveCore(TextPair a)
    {
        // The index is looked up once and used for both lists, which works only because they are
        // kept in the same order.
        int c = GetItems().IndexOf(a);
        objectArray.RemoveAt(c);
        GetItems().RemoveAt(c);
    }

    #endregion //private_methods

    PdfObject2 ISource.Provide()
    {
        return objectArray;
    }
}
