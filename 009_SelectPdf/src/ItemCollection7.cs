/*
 * Wraps a BackingItemList as a typed collection of CollectionItem values and forwards the change
 * notifications it receives through AddInserted to that backing list. The private constructor
 * subscribes OnItemsChanged before the public one stores the backing list. Changes go through List
 * and lookups go through InnerList; a null argument to any single-item method, or a null array,
 * throws.
 */
using System;
using System.Collections;

/// <summary>
/// Wrapper over an item collection.
/// </summary>
internal sealed class ItemCollection7 : NotifyingCollection, IReadOnlyItemCollection, ICollection, IEnumerable {
    private BackingItemList backingList;

    private ItemCollection7() {

        AddInserted(new CollectionHandler(OnItemsChanged));
    }

    public ItemCollection7(BackingItemList wrapper) : this() {
        if (wrapper == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.backingList = wrapper;
    }

    public CollectionItem this[int index] {
        get {
            // The cast throws when a stored element is of another type.
            return (CollectionItem)List[index];
        }
    }

    /// <summary>
    /// Adds an item.
    /// </summary>
    /// <param name="item"></param>
    public void AddItem(CollectionItem item) {
        if (item == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        List.Add(item);
    }

    /// <summary>
    /// Adds a range of items.
    /// </summary>
    /// <param name="widgets"></param>
    public void AddRange(CollectionItem[] widgets) {
        if (widgets == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Elements are added one at a time in array order, each through List.Add just as AddItem
        // does.
        for (int i = 0; i < widgets.Length; i++) {
            List.Add(widgets[i]);
        }
    }

    /// <summary>
    /// Gets a value indicating whether this item belongs to this
    /// collection.
    /// </summary>
    /// <param name="item">The item.</param>
    /// <returns>True if contains.</returns>
    public bool ContainsItem(CollectionItem item) {
        if (item == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return InnerList.Contains(item);
    }

    /// <summary>
    /// Gets the index of an item.
    /// </summary>
    /// <param name="item">The item for which to check the index.</param>
    /// <returns>The index.</returns>
    public int IndexOfItem(CollectionItem item) {
        if (item == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return InnerList.IndexOf(item);
    }

    /// <summary>
    /// Removes an item.
    /// </summary>
    /// <param name="item">The item to remove.</param>
    public void RemoveItem(CollectionItem item) {
        if (item == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        List.Remove(item);
    }

    /// <summary>
    /// Adds an item at some index.
    /// </summary>
    /// <param name="index">The index.</param>
    /// <param name="item">The item.</param>
    public void InsertItem(int index, CollectionItem item) {
        if (item == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        List.Insert(index, item);
    }

    /// <summary>
    /// Creates an enumerator for this collection.
    /// </summary>
    /// <returns>The enumerator.</returns>
    public EnumeratorBase GetReadOnlyEnumerator() {
        return new ItemEnumerator2(this);
    }

    private void OnItemsChanged(object o, ChangeArgs e) {
        // When events are suppressed the change stops here. Otherwise it is raised on the backing
        // list, which must be an ItemGroup or the cast throws.
        if (SuppressEvents()) {
            return;
        }
        ItemCollection7 wrapper = this;
        ((ItemGroup)(object)wrapper.backingList).RaiseChanged(e);
    }
}
