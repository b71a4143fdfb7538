/*
 * Low-level helpers for the rest of the library. PushbackStream lets a reader take one byte from a
 * stream and give it back. KeyBlock writes and parses a record made of an algorithm byte, a
 * length-prefixed key and a trailer of fixed size. Checksums sizes binary tables and sums them as
 * big-endian 32-bit words. InsertionOrderDictionary pairs a hash map with a linked list, so
 * lookups stay constant-time while enumeration follows insertion order. The types share no state;
 * each instance owns its own fields and collections.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

internal sealed class PushbackStream : StreamBase
{
    /// <summary>
    /// Holds the byte given back by SetPushback, or -1 when none is held; stored values are masked
    /// to 0..255, so -1 can never be a real byte.
    /// </summary>
    private int _nextByte = -1;

    public PushbackStream(Stream stream) : base(stream) { }

    public override int ReadByte()
    {
        // A held byte is returned and cleared before the wrapped stream is touched, so the first
        // read after SetPushback always yields that byte.
        if (_nextByte != -1)
        {
            int result = _nextByte;
            _nextByte = -1;
            return result;
        }

        return base.ReadByte();
    }

    public override int Read(byte[] buffer, int offset, int count)
    {
        // Only the held byte is returned, even when count asks for more, so callers must loop
        // until they have enough; with count 0 the byte stays held and the call passes to the
        // wrapped stream.
        if (_nextByte != -1 && count > 0)
        {
            buffer[offset] = (byte) _nextByte;
            _nextByte = -1;
            return 1;
        }

        return base.Read(buffer, offset, count);
    }

    /// <summary>
    /// Gives back one byte for the next ReadByte or Read to return. Only one byte can be held at a
    /// time, so a second call before that byte is read throws.
    /// </summary>
    public void SetPushback(int b)
    {
        if (_nextByte != -1)
        {
            throw new InvalidOperationException(StringTable.qdu(-1703399906));
        }

        // Keeps the low eight bits, e.g. 0x1FF is stored as 0xFF.
        _nextByte = b & 0xff;
    }
}

internal sealed partial class KeyBlock
{
    protected readonly byte Algorithm;
    protected readonly byte[] Key;
    protected readonly int TrailerLength;

    /// <summary>
    /// Rejects an algorithm byte that aqk.nkl refuses, a null key, a key of 65536 bytes or more (so
    /// its length is at most 65535), and a trailer shorter than 16 bytes; every KeyBlock, including
    /// those built by Read, meets these rules.
    /// </summary>
    public KeyBlock(byte algorithm, byte[] key, int trailerLength)
    {
        if (!aqk.nkl(algorithm))
        {
            throw new ArgumentException(StringTable.qdu(-1703169123), StringTable.qdu(-1703169208));
        }
        if (key == null || key.Length >= 65536)
        {
            throw new ArgumentException(StringTable.qdu(-1703169211), StringTable.qdu(-1703169177));
        }
        if (trailerLength < 16)
        {
            throw new ArgumentException(StringTable.qdu(-1703169156), StringTable.qdu(-1703169254));
        }

        Algorithm = algorithm;
        // The array is kept by reference, not copied, so later changes by the caller show up in
        // what WriteTo emits.
        Key = key;
        TrailerLength = trailerLength;
    }

    /// <summary>
    /// Emits, in order, the algorithm byte, the key length, the key bytes and then TrailerLength
    /// trailer bytes; Read expects this same order.
    /// </summary>
    public void WriteTo(IObjectCodec codec, Stream stream)
    {
        BinaryIO.ysh(Algorithm, stream);
        BinaryIO.ysi(Key.Length);
        BinaryIO.ysh((byte) (Key.Length >> 8), stream);
        BinaryIO.ysh((byte) Key.Length, stream);
        stream.Write(Key, 0, Key.Length);

        // The trailer starts as zeros, and its size comes only from TrailerLength; its bytes are
        // whatever codec.rva().tsj leaves in it.
        byte[] trailer = new byte[TrailerLength];
        codec.rva().tsj(trailer);
        stream.Write(trailer, 0, trailer.Length);
    }

    /// <summary>
    /// Parses the layout that WriteTo produces. An algorithm byte refused by aqk.nkl raises
    /// AlertException before anything else is read, and a null result from buffer.jkh makes the
    /// method return null instead of throwing.
    /// </summary>
    public static KeyBlock Read(Stream stream)
    {
        byte algorithm = BinaryIO.ysh(stream);
        if (!aqk.nkl(algorithm))
        {
            throw new AlertException((byte) 47);
        }

        int keyLength = BinaryIO.ysi(stream);

        var buffer = new xd();
        // Everything left in the stream is pulled into the buffer, so any data after the trailer
        // is counted as part of the trailer.
        StreamReader.fnj(stream, buffer);

        byte[] key = buffer.jkh(keyLength);
        if (key == null)
        {
            return null;
        }

        BinaryIO.ysi(buffer.Length);
        // The trailer length is whatever remains after the key, e.g. 52 buffered bytes with a
        // 32-byte key gives 20. The trailer bytes are dropped, and the constructor still throws if
        // fewer than 16 remain.
        int trailerLength = (int) buffer.Length - key.Length;

        return new KeyBlock(algorithm, key, trailerLength);
    }
}

internal sealed class ParameterBinder : IRecordTransform
{
    protected readonly FieldElement Parameters;

    public ParameterBinder(FieldElement parameters)
    {
        Parameters = parameters;
    }

    /// <summary>
    /// Passes the stored Parameters to element.okt and returns its result unchanged; the binder
    /// holds no other state.
    /// </summary>
    public FieldElement2 AddFixedPoint(FieldElement2 element)
    {
        return element.okt(Parameters);
    }
}

internal sealed class Checksums
{
    /// <summary>
    /// Version 0x10000 gives 12 plus 4 bytes per entry, version 0x20000 adds 12 more, and any other
    /// version yields 0. For example, version 0x20000 with count 3 gives 12 + 12 + 4*3 = 36.
    /// </summary>
    public static int ComputeSize(int version, int count)
    {
        int size = 0;
        if (version == 0x20000)
        {
            size += 12;
        }
        if (version == 0x10000 || version == 0x20000)
        {
            size += 12 + 4 * count;
        }
        return size;
    }

    /// <summary>
    /// Sums the range as big-endian 32-bit words; additions wrap on overflow because C# arithmetic
    /// is unchecked by default.
    /// </summary>
    public static int ComputeChecksum(byte[] data, int offset, int length)
    {
        int i;
        int sum = 0;
        int j;
        // Clearing the low two bits rounds down to a multiple of four, e.g. length 7 gives 4, one
        // whole word.
        int aligned = length & ~3;
        for (i = 0; i < aligned; i += 4)
        {
            sum += UnsignedConvert.UnsignedFromByte(data[offset + i]) << 24
                 | UnsignedConvert.UnsignedFromByte(data[offset + i + 1]) << 16
                 | UnsignedConvert.UnsignedFromByte(data[offset + i + 2]) << 8
                 | UnsignedConvert.UnsignedFromByte(data[offset + i + 3]);
        }
        // Leftover bytes form one last word padded with zeros on the right. For length 7, bytes 4,
        // 5 and 6 have j & 3 equal to 0, 1 and 2, so they are shifted by 24, 16 and 8, as if a
        // zero byte followed them.
        if (length != aligned)
        {
            int last = 0;
            for (j = aligned; j < length; j++)
            {
                last |= UnsignedConvert.UnsignedFromByte(data[offset + j]) << 24 - 8 * (j & 3);
            }
            sum += last;
        }
        return sum;
    }

    /// <summary>
    /// Plain holder of an offset, a count and a terminal flag; it does no checking, and all its
    /// fields stay writable.
    /// </summary>
    public sealed class LabelInfo
    {
        public int Offset;
        public int Count;
        public bool IsTerminal;

        public LabelInfo(int offset, int count, bool isTerminal)
        {
            Offset = offset;
            Count = count;
            IsTerminal = isTerminal;
        }
    }

    /// <summary>
    /// Ordering looks only at Priority, read as unsigned, so -1 sorts after 5, and keys with equal
    /// Priority compare equal whatever their other fields hold.
    /// </summary>
    public sealed class SortKey : IComparable<SortKey>
    {
        public int Priority;
        public int Group;
        public int Sequence;
        public int Level;
        public int Score;
        public int Offset;
        public int Size;

        public int CompareTo(SortKey other)
        {
            return UnsignedConvert.CompareUnsigned(Priority, other.Priority);
        }
    }
}

/// <summary>
/// Each key is held twice: _nodes maps it to its list node for constant-time lookup and removal,
/// and _list keeps the nodes in insertion order for enumeration. Every change updates both, so they
/// always hold the same keys.
/// </summary>
internal sealed class InsertionOrderDictionary<TKey, TValue> : IDictionary<TKey, TValue>
{
    private Dictionary<TKey, LinkedListNode<KeyValuePair<TKey, TValue>>> _nodes;
    private LinkedList<KeyValuePair<TKey, TValue>> _list;

    public InsertionOrderDictionary()
    {
        _nodes = new Dictionary<TKey, LinkedListNode<KeyValuePair<TKey, TValue>>>();
        _list = new LinkedList<KeyValuePair<TKey, TValue>>();
    }

    public InsertionOrderDictionary(int capacity)
    {
        _nodes = new Dictionary<TKey, LinkedListNode<KeyValuePair<TKey, TValue>>>(capacity);
        _list = new LinkedList<KeyValuePair<TKey, TValue>>();
    }

    public void Add(TKey key, TValue value)
    {
        var node = new LinkedListNode<KeyValuePair<TKey, TValue>>(new KeyValuePair<TKey, TValue>(key, value));
        // The map is updated first, so a duplicate key throws from Dictionary.Add before the node
        // reaches the list, which leaves both structures unchanged.
        _nodes.Add(key, node);
        _list.AddLast(node);
    }

    public bool ContainsKey(TKey key)
    {
        return _nodes.ContainsKey(key);
    }

    public ICollection<TKey> Keys
    {
        // A new view is built on each call, but it wraps the live list and map, so it reflects
        // later changes.
        get { return new KeyCollectionView(_list, _nodes); }
    }

    public bool Remove(TKey key)
    {
        if (!_nodes.ContainsKey(key))
        {
            return false;
        }

        // The stored node is unlinked directly, with no scan of the list.
        _list.Remove(_nodes[key]);
        _nodes.Remove(key);
        return true;
    }

    /// <summary>
    /// Empties both structures, just like the explicit ICollection Clear.
    /// </summary>
    public void Clear2()
    {
        _nodes.Clear();
        _list.Clear();
    }

    public bool TryGetValue(TKey key, out TValue value)
    {
        if (_nodes.ContainsKey(key))
        {
            KeyValuePair<TKey, TValue> pair = _nodes[key].Value;
            value = pair.Value;
            return true;
        }

        value = default(TValue);
        return false;
    }

    public ICollection<TValue> Values
    {
        get { return new ValueCollectionView(_list); }
    }

    public TValue this[TKey key]
    {
        // A missing key throws KeyNotFoundException from the map, unlike TryGetValue.
        get { return _nodes[key].Value.Value; }
        set
        {
            // Replacing an existing key puts the new node right after the old one and then drops
            // the old one, so the key keeps its place; only new keys go to the end.
            if (_nodes.ContainsKey(key))
            {
                LinkedListNode<KeyValuePair<TKey, TValue>> oldNode = _nodes[key];
                var newNode = new LinkedListNode<KeyValuePair<TKey, TValue>>(new KeyValuePair<TKey, TValue>(key, value));
                _list.AddAfter(oldNode, newNode);
                _list.Remove(oldNode);
                _nodes[key] = newNode;
                return;
            }

            Add(key, value);
        }
    }

    void ICollection<KeyValuePair<TKey, TValue>>.Add(KeyValuePair<TKey, TValue> item)
    {
        Add(item.Key, item.Value);
    }

    void ICollection<KeyValuePair<TKey, TValue>>.Clear()
    {
        _nodes.Clear();
        _list.Clear();
    }

    bool ICollection<KeyValuePair<TKey, TValue>>.Contains(KeyValuePair<TKey, TValue> item)
    {
        if (!_nodes.ContainsKey(item.Key))
        {
            return false;
        }

        KeyValuePair<TKey, TValue> pair = _nodes[item.Key].Value;
        // A pair matches only if its key exists and the stored value equals item.Value under the
        // default comparer.
        return EqualityComparer<TValue>.Default.Equals(pair.Value, item.Value);
    }

    void ICollection<KeyValuePair<TKey, TValue>>.CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex)
    {
        // Pairs are copied in insertion order.
        _list.CopyTo(array, arrayIndex);
    }

    int ICollection<KeyValuePair<TKey, TValue>>.Count
    {
        get { return _nodes.Count; }
    }

    bool ICollection<KeyValuePair<TKey, TValue>>.IsReadOnly
    {
        get { return false; }
    }

    bool ICollection<KeyValuePair<TKey, TValue>>.Remove(KeyValuePair<TKey, TValue> item)
    {
        if (_nodes.ContainsKey(item.Key))
        {
            KeyValuePair<TKey, TValue> pair = _nodes[item.Key].Value;
            // When the key exists but the value differs, the pair is left in place and false is
            // returned.
            if (EqualityComparer<TValue>.Default.Equals(pair.Value, item.Value))
            {
                Remove(item.Key);
                return true;
            }
        }

        return false;
    }

    IEnumerator<KeyValuePair<TKey, TValue>> IEnumerable<KeyValuePair<TKey, TValue>>.GetEnumerator()
    {
        // Enumeration follows insertion order, and changing the dictionary during it makes the
        // LinkedList enumerator throw.
        return _list.GetEnumerator();
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return _list.GetEnumerator();
    }

    /// <summary>
    /// Read-only view of the keys: mutators throw NotSupportedException, Contains asks the map, and
    /// enumeration walks the shared list in insertion order.
    /// </summary>
    public sealed class KeyCollectionView : ICollection<TKey>
    {
        private LinkedList<KeyValuePair<TKey, TValue>> _list;
        private Dictionary<TKey, LinkedListNode<KeyValuePair<TKey, TValue>>> _nodes;

        public KeyCollectionView(LinkedList<KeyValuePair<TKey, TValue>> list, Dictionary<TKey, LinkedListNode<KeyValuePair<TKey, TValue>>> nodes)
        {
            _list = list;
            _nodes = nodes;
        }

        public void Add(TKey item)
        {
            throw new NotSupportedException();
        }

        public void Clear()
        {
            throw new NotSupportedException();
        }

        public bool Contains(TKey item)
        {
            return _nodes.ContainsKey(item);
        }

        public void CopyTo(TKey[] array, int arrayIndex)
        {
            foreach (KeyValuePair<TKey, TValue> pair in _list)
            {
                // Keys are written in insertion order, starting at arrayIndex.
                array[arrayIndex++] = pair.Key;
            }
        }

        public int Count
        {
            get { return _list.Count; }
        }

        public bool IsReadOnly
        {
            get { return true; }
        }

        public bool Remove(TKey item)
        {
            throw new NotSupportedException();
        }

        public IEnumerator<TKey> GetEnumerator()
        {
            return new KeyEnumerator(_list);
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return new KeyEnumerator(_list);
        }

        /// <summary>
        /// Wraps the list enumerator and exposes only each pair's key; Dispose leaves the inner
        /// enumerator untouched.
        /// </summary>
        public struct KeyEnumerator : IEnumerator<TKey>
        {
            private IEnumerator<KeyValuePair<TKey, TValue>> _inner;

            public KeyEnumerator(LinkedList<KeyValuePair<TKey, TValue>> list)
            {
                _inner = list.GetEnumerator();
            }

            public TKey Current
            {
                get { return _inner.Current.Key; }
            }

            public void Dispose()
            {
            }

            object System.Collections.IEnumerator.Current
            {
                get { return _inner.Current.Key; }
            }

            public bool MoveNext()
            {
                return _inner.MoveNext();
            }

            public void Reset()
            {
                _inner.Reset();
            }
        }
    }

    /// <summary>
    /// Read-only view of the values in insertion order; it holds only the list, so Count and
    /// enumeration track the live dictionary.
    /// </summary>
    public sealed class ValueCollectionView : ICollection<TValue>
    {
        private LinkedList<KeyValuePair<TKey, TValue>> _list;

        public ValueCollectionView(LinkedList<KeyValuePair<TKey, TValue>> list)
        {
            _list = list;
        }

        public void Add(TValue item)
        {
            throw new NotSupportedException();
        }

        public void Clear()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Values have no index, so this scans every pair, in time linear in the count.
        /// </summary>
        public bool Contains(TValue item)
        {
            foreach (KeyValuePair<TKey, TValue> pair in _list)
            {
                if (EqualityComparer<TValue>.Default.Equals(item, pair.Value))
                {
                    return true;
                }
            }

            return false;
        }

        public void CopyTo(TValue[] array, int arrayIndex)
        {
            foreach (KeyValuePair<TKey, TValue> pair in _list)
            {
                array[arrayIndex++] = pair.Value;
            }
        }

        public int Count
        {
            get { return _list.Count; }
        }

        public bool IsReadOnly
        {
            get { return true; }
        }

        public bool Remove(TValue item)
        {
            throw new NotSupportedException();
        }

        public IEnumerator<TValue> GetEnumerator()
        {
            return new ValueEnumerator(_list);
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return new ValueEnumerator(_list);
        }

        /// <summary>
        /// Works like KeyEnumerator but yields each pair's value.
        /// </summary>
        public struct ValueEnumerator : IEnumerator<TValue>
        {
            private IEnumerator<KeyValuePair<TKey, TValue>> _inner;

            public ValueEnumerator(LinkedList<KeyValuePair<TKey, TValue>> list)
            {
                _inner = list.GetEnumerator();
            }

            public TValue Current
            {
                get { return _inner.Current.Value; }
            }

            public void Dispose()
            {
            }

            object System.Collections.IEnumerator.Current
            {
                get { return _inner.Current.Value; }
            }

            public bool MoveNext()
            {
                return _inner.MoveNext();
            }

            public void Reset()
            {
                _inner.Reset();
            }
        }
    }
}
