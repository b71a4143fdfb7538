/*
 * Holds an ordered list of encodable elements treated as a set. Elements are appended with
 * AddElement and can be put in order of their encoded bytes with SortElements. Equality compares
 * sizes and then the elements' metadata position by position, with null entries standing in as
 * BinaryChunk.reg. ContentLength folds the count and the element hashes into one number.
 * GetInstance and GetInstanceOptional turn sets, providers, raw bytes, encodable objects and keyed
 * values into an ElementSet, or throw ArgumentException.
 */
using System;

internal abstract class ElementSet : EncodedValue, System.Collections.IEnumerable
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.IList elements;

    protected internal ElementSet(int capacity)
    {
        // Capacity only presizes the backing ArrayList; the set starts empty.
        elements = new System.Collections.ArrayList(capacity);
    }

    internal object GetElements()
    {
        // Returns the live backing list, not a copy.
        return elements;
    }

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal DerEncodableBase this[int index]
    {
        get
        {
            return ((DerEncodableBase)elements[index]);
        }
    }

    internal int Count()
    {
        return elements.Count;
    }

    internal IChainedProvider CreateEnumeration()
    {
        // The enumerator records the element count at the moment it is created.
        return new ElementSetEnumerator(this);
    }

    internal DerEncodableBase[] ToArray()
    {
        // Copies in current order, so calling it after SortElements yields the sorted order.
        var result = new DerEncodableBase[Count()];
        for (var index = 0; index < Count(); ++index)
        {
            result[index] = this[index];
        }

        return result;
    }

    public override int ContentLength()
    {
        // Starts from the count, then for each element multiplies by 17 and XORs in the element's
        // hash, or the encoded length of BinaryChunk.reg for a null. For example, one element with
        // hash 5 gives 1*17=17, then 17^5=20.
        var hash = Count();
        foreach (var element in this)
        {
            hash *= 17;
            if (element == null)
            {
                hash ^= BinaryChunk.reg.EncodedLength();
                continue;
            }

            hash ^= element.GetHashCode();
        }

        return hash;
    }

    protected override bool IsEqualTo(EncodedValue value)
    {
        if (!(value is ElementSet other))
        {
            return false;
        }
        if (Count() != other.Count())
        {
            return false;
        }

        var first = GetEnumerator();
        var second = other.GetEnumerator();
        // The counts already match, so both enumerators end together; the comparison is by
        // position, not by membership.
        while (first.MoveNext() && second.MoveNext())
        {
            var left = GetCurrentElement(first).GetMetadata();
            var right = GetCurrentElement(second).GetMetadata();
            if (left.Equals(right))
                continue;
            return false;
        }
        return true;
    }

    private DerEncodableBase GetCurrentElement(System.Collections.IEnumerator enumerator)
    {
        var element = (DerEncodableBase)enumerator.Current;
        if (element == null)
        {
            return BinaryChunk.reg;
        }

        return element;
    }

    private bool LessThanOrEqual(byte[] left, byte[] right)
    {
        // Byte-wise lexicographic order: the first differing byte decides, and when one array is a
        // prefix of the other the shorter counts as smaller or equal. For example, [1, 2] against
        // [1, 2, 3] returns true, and [1, 3] against [1, 2] returns false.
        var length = Math.Min(left.Length, right.Length);
        for (var i = 0; i != length; i++)
        {
            if (left[i] != right[i])
            {
                return left[i] < right[i];
            }
        }
        return length == left.Length;
    }

    protected internal void AddElement(DerEncodableBase element)
    {
        elements.Add(element);
    }

    public override string ToString()
    {
        return elements.ToString();
    }

    public static ElementSet GetInstance(object value)
    {
        // Null passes through as null.
        if (value == null || value is ElementSet)
        {
            return (ElementSet)value;
        }

        if (value is IChainedProvider provider)
        {
            // A provider is unwrapped to its metadata and tried again.
            return GetInstance((object)provider.GetMetadata());
        }

        if (value is byte[] bytes)
        {
            try
            {
                // Bytes are parsed first; a parse failure surfaces as ArgumentException carrying
                // the IOException message.
                return GetInstance((object)EncodedValue.FromBytes(bytes));
            }
            catch (System.IO.IOException e)
            {
                throw new ArgumentException(StringResolver.Decode(-75586913) + e.Message);
            }
        }

        if (value is DerEncodableBase obj && obj.GetMetadata() is ElementSet set)
        {
            return set;
        }

        throw new ArgumentException(
            StringResolver.Decode(-75586860) + value.GetType().FullName,
            StringResolver.Decode(-75587000));
    }

    public static ElementSet GetInstanceOptional(
        ResourceKey key,
        bool   isExplicit)
    {
        // Explicit mode requires a shared key and casts its object directly. Otherwise a shared
        // key wraps its single object in a new collection, a set is returned as it is, and a
        // sequence is copied element by element into a new list.
        var obj = key.GetSourceKey();
        if (isExplicit)
        {
            if (!key.GetShared())
                throw new ArgumentException(StringResolver.Decode(-75587001));
            return (ElementSet)obj;
        }

        if (key.GetShared())
        {
            return new ItemCollection2(new DerEncodableBase[] { obj });
        }

        if (obj is ElementSet set)
            return set;

        if (obj is EncodableSequence sequence)
        {
            var list = new ElementList4(Array.Empty<DerEncodableBase>());
            foreach (DerEncodableBase element in sequence)
            {
                list.AddRange(new DerEncodableBase[] { element });
            }
            return new ItemCollection2(list, false);
        }
        throw new ArgumentException(
            StringResolver.Decode(-75586860) + key.GetType().FullName,
            StringResolver.Decode(-75618577));
    }

    public virtual System.Collections.IEnumerator GetEnumerator()
    {
        return elements.GetEnumerator();
    }

    protected internal void SortElements()
    {
        // Bubble sort on encoded bytes. After each comparison, current holds the larger of the
        // pair, which after a swap already sits at index + 1. lastSwap shrinks to where the last
        // swap happened, since everything beyond it is in order. For example, encodings [3], [1],
        // [2] become [1], [2], [3] in one pass, with last ending at 1; the next pass makes no swap
        // and stops.
        if (elements.Count > 1)
        {
            var swapped = true;
            var lastSwap = elements.Count - 1;

            while (swapped)
            {
                var index = 0;
                var last = 0;
                var current = ((DerEncodableBase)elements[0]).GetEncoded();
                swapped = false;
                for (; index != lastSwap; index++)
                {
                    var next = ((DerEncodableBase)elements[index + 1]).GetEncoded();
                    if (LessThanOrEqual(current, next))
                    {
                        current = next;
                    }
                    else
                    {
                        var temp = elements[index];
                        elements[index] = elements[index + 1];
                        elements[index + 1] = temp;
                        swapped = true;
                        last = index;
                    }
                }

                lastSwap = last;
            }
        }
    }

    private sealed class ElementSetEnumerator : IChainedProvider, IMetadataProvider
    {
        private readonly int max;
        private readonly ElementSet set;
        private int position;

        public ElementSetEnumerator(ElementSet set)
        {
            this.set = set;
            max = set.Count();
        }
    }
}
