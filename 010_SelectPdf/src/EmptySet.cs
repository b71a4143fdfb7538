/*
 * A read-only set that never holds an element. Enumeration yields nothing, membership and overlap
 * queries answer as they would for an empty collection, and every operation that would change the
 * set throws.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

internal sealed class EmptySet<T> : ISet<T>
{
    public IEnumerator<T> GetEnumerator()
    {
        yield break;
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
        return this.GetEnumerator();
    }

    /// <summary>
    /// This Add throws NotSupportedException, while the explicit ISet&lt;T&gt;.Add below throws
    /// InvalidOperationException, so the exception type depends on the interface the call goes
    /// through.
    /// </summary>
    public void Add(T item)
    {
        throw new NotSupportedException(StringTable.qdu(-1702957026));
    }

    public void UnionWith(IEnumerable<T> other)
    {
        throw new NotSupportedException(StringTable.qdu(-1702957026));
    }

    public void IntersectWith(IEnumerable<T> other)
    {
        throw new NotSupportedException(StringTable.qdu(-1702957026));
    }

    public void ExceptWith(IEnumerable<T> other)
    {
        throw new NotSupportedException(StringTable.qdu(-1702957026));
    }

    public void SymmetricExceptWith(IEnumerable<T> other)
    {
        throw new NotSupportedException(StringTable.qdu(-1702957026));
    }

    /// <summary>
    /// An empty set is a subset of any sequence, so other is never enumerated.
    /// </summary>
    public bool IsSubsetOf(IEnumerable<T> other)
    {
        return true;
    }

    /// <summary>
    /// True only when other yields no element. Any stops after the first element and throws
    /// ArgumentNullException for a null other.
    /// </summary>
    public bool IsSupersetOf(IEnumerable<T> other)
    {
        return !other.Any();
    }

    public bool IsProperSupersetOf(IEnumerable<T> other)
    {
        return false;
    }

    public bool IsProperSubsetOf(IEnumerable<T> other)
    {
        return other.Any();
    }

    public bool Overlaps(IEnumerable<T> other)
    {
        return false;
    }

    public bool SetEquals(IEnumerable<T> other)
    {
        return !other.Any();
    }

    bool ISet<T>.Add(T item)
    {
        throw new InvalidOperationException();
    }

    /// <summary>
    /// Clear, CopyTo and Remove succeed with no effect, since there is nothing to clear, copy or
    /// remove; CopyTo writes nothing into array.
    /// </summary>
    public void Clear()
    {
    }

    public bool Contains(T item)
    {
        return false;
    }

    public void CopyTo(T[] array, int arrayIndex)
    {
    }

    public bool Remove(T item)
    {
        return false;
    }

    public int Count
    {
        get
        {
            return 0;
        }
    }

    public bool IsReadOnly
    {
        get
        {
            return true;
        }
    }
}
