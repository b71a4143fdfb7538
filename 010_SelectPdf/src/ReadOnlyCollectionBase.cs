/*
 * Abstract base for read-only collections. Subclasses supply lookup, copying, counting,
 * enumeration and the ICollection flags, while every mutating ICollectionEx member throws
 * NotSupportedException and IsFrozen reports true unless overridden.
 */
using System;
using System.Collections;

internal abstract class ReadOnlyCollectionBase : ICollectionEx, ICollection, IEnumerable
{
    public abstract bool Contains(object item);

    public abstract void CopyTo(Array array, int index);

    public abstract int Count
    {
        get;
    }

    public abstract IEnumerator GetEnumerator();

    public abstract bool IsFixedSize
    {
        get;
    }

    public abstract bool IsReadOnly
    {
        get;
    }

    public abstract bool IsSynchronized
    {
        get;
    }

    public abstract object SyncRoot
    {
        get;
    }

    /// <summary>
    /// The mutators are virtual, so a subclass may override them. Left as they are, any Add,
    /// AddRange, Clear, Remove or RemoveRange call fails at runtime.
    /// </summary>
    public virtual void Add(object item)
    {
        throw new NotSupportedException();
    }

    public virtual void AddRange(IEnumerable items)
    {
        throw new NotSupportedException();
    }

    public virtual void Clear()
    {
        throw new NotSupportedException();
    }

    public virtual bool IsFrozen
    {
        get { return true; }
    }

    public virtual void Remove(object item)
    {
        throw new NotSupportedException();
    }

    public virtual void RemoveRange(IEnumerable items)
    {
        throw new NotSupportedException();
    }
}
