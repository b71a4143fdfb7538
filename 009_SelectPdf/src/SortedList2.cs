/*
 * Keeps key-value pairs with the keys in a sorted array and the values in a Hashtable keyed by the
 * same objects, so each entry lives in both stores and every mutation must update both. Add and
 * Insert place a new key by binary search under the comparer, and RemoveAt6 shifts the array left
 * and drops the table entry. Each mutation increments version, which Enumerator2 records so that
 * it can refuse to run after a change. KeyList and ValueList are views over the same instance,
 * created on first use, and SynchronizedSortedList forwards its overridden members to a wrapped
 * list while holding a lock on that list's SyncRoot.
 */
using System;
using System.Collections;
using System.Diagnostics;

[Serializable]
internal partial class SortedList2 : IDictionary, ICloneable {   
    /// <summary>
    /// Sorted keys fill slots 0 to size - 1, and the slots from size onward are null or unused, so
    /// the array length is the capacity, not the count.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Object[] keys;       
    /// <summary>
    /// Maps each key in keys to its value, and must hold exactly the same key set as keys.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Hashtable table;        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int size;
    /// <summary>
    /// Incremented by every mutation; enumerators compare their saved copy against it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int version;        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private IComparer comparer;
    /// <summary>
    /// Created on the first GetKeyList call and reused after that.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private KeyList keyList;        
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ValueList valueList;

    public SortedList2() {
        keys = new Object[16];
        table = new Hashtable(16);
        comparer = Comparer.Default;
    }

    /// <summary>
    /// Zero is accepted and gives an empty array; the first Insert then grows it to 16 through
    /// EnsureCapacity.
    /// </summary>
    public SortedList2(int initialCapacity) {
        if(initialCapacity < 0) {
            throw new Exception(StringResolver.Decode(-75892505));
        }
        
        keys = new Object[initialCapacity];
        table = new Hashtable(initialCapacity);
        comparer = Comparer.Default;
    }

    /// <summary>
    /// A null comparer leaves in place the Comparer.Default set by the chained constructor.
    /// </summary>
    public SortedList2(IComparer comparer) : this() {
        if (comparer != null) {
            this.comparer = comparer;
        }
    }

    /// <summary>
    /// The conditional lets a null d get past the chained call that sizes the array, so the
    /// explicit null check below can throw its own exception.
    /// </summary>
    public SortedList2(IDictionary d, IComparer comparer) : this(comparer, (d != null) ? d.Count : 0) {
        if (d == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        
        // The chained constructor sized the key array to d.Count, so this copy fits.
        d.Keys.CopyTo(keys, 0);
        table = new Hashtable(d);            
        // Sorting with the comparer argument gives the order that the binary searches rely on; the
        // table copy needs no order.
        Array.Sort(keys, comparer);
        size = d.Count;
    }               
    
    public virtual int Capacity() {
        return keys.Length;
    }

    /// <summary>
    /// Only the key array is resized; the Hashtable grows by itself. A value below size throws, and
    /// a value of zero, which can only get through when size is zero, gives 16 slots rather than
    /// none.
    /// </summary>
    public virtual void SetCapacity(int value) {
        if (value != keys.Length) {
            if (value < size) {
                throw new Exception(StringResolver.Decode(-75901179));
            }

            if (value > 0) {
                Object[] newKeys = new Object[value];

                if (size > 0) {
                    Array.Copy(keys, 0, newKeys, 0, size);
                }

                keys = newKeys;                        
            } else {
                keys = new Object[16];
            }
        }
    }   

    public virtual int Count {
        get { return size; }
    }
    
    public virtual ICollection Keys {
        get { return GetKeyList(); }
    }        

    public virtual ICollection Values {
        get { return GetValueList(); }
    }
    
    public virtual bool IsReadOnly {
        get { return false; }
    }
    
    public virtual bool IsFixedSize {
        get { return false; }
    }        

    public virtual bool IsSynchronized {
        get { return false; }
    }

    public virtual Object SyncRoot {
        get { return this; }
    }        
    
    /// <summary>
    /// A read goes straight to the table, so a missing key gives null. A write replaces an existing
    /// value without touching the key array, or falls through to Add so that a new key gets its
    /// sorted position.
    /// </summary>
    public virtual object this[object key] {
        get { return table[key]; }
        set {
            if (key == null) {
                throw new Exception(StringResolver.Decode(-75901179));
            }

            if (table.ContainsKey(key)) {
                table[key] = value;
            } else {
                Add(key, value);
            }

            // Add has already bumped version for a new key, so that path increments it twice;
            // either way, open enumerators stop working.
            version++;
        }
    }

    public static SortedList2 Synchronized(SortedList2 table) {
        if (table == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return new SynchronizedSortedList(table);
    }        

    /// <summary>
    /// The duplicate check runs against the table, so the binary search that follows is expected to
    /// miss and return the complement of the insertion point. For keys [b, d] and a new key c, the
    /// search returns ~1, which is -2, and ~(-2) gives index 1, so c lands between b and d.
    /// </summary>
    public virtual void Add(Object Key, Object value) {
        if( Key == null ) {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        if( table.ContainsKey(Key) ) {
            throw new Exception(StringResolver.Decode(-75897012));
        }

        int index = Array.BinarySearch(keys, 0, size, Key, comparer);
        Insert(~index, Key, value);
    }

    /// <summary>
    /// Both stores are replaced with new 16-slot ones rather than emptied in place, so any capacity
    /// set earlier is lost.
    /// </summary>
    public virtual void Clear() {
        version++;

        size = 0;
        keys = new Object[16];
        table = new Hashtable(16);
    }
    

    /// <summary>
    /// The clone gets its own key array and Hashtable, but the key and value objects are shared
    /// with this list; the comparer reference and the version carry over.
    /// </summary>
    public virtual Object Clone() {
        ///Shallow copy...
        SortedList2 clone = new SortedList2(size);

        Array.Copy(keys, 0, clone.keys, 0, size);

        clone.table = new Hashtable(table);
        clone.size = size;
        clone.version = version;
        clone.comparer = comparer;            

        return clone;
    }

        /// <summary>
        /// GetKey returns the value at a position and GetByIndex returns the key, so each pass
        /// clones the value, which must implement ICloneable or the cast throws, and adds it under
        /// the original key object. The capacity of Count + 1 means the copy never needs to grow.
        /// </summary>
        public SortedList2 CloneDeep() {            
        int count = Count;
        SortedList2 clone = new SortedList2(count + 1);
        clone.comparer = comparer;

        for (int i = 0; i < count; ++i)
        {
            Object key = GetKey(i);
            key=((ICloneable)key).Clone();                                
            clone.Add(GetByIndex(i), key);
        }
        return clone;
    }

    /// <summary>
    /// As IDictionary requires, the argument is tested as a key, not as a value.
    /// </summary>
    public virtual bool Contains(Object value) {
        return table.ContainsKey(value);
    }

    public virtual bool ContainsKey(Object key) {
        return table.ContainsKey(key);
    }
    public virtual bool ContainsValue(Object value) {
        return table.ContainsValue(value);
    }

    /// <summary>
    /// Writes one DictionaryEntry per key in sorted order. With Count 3 and arrayIndex 2, slots 2
    /// to 4 are filled, so the array needs a length of at least 5.
    /// </summary>
    public virtual void CopyTo(Array array, int arrayIndex) {
        if(array == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
                    
        if(array.Rank != 1) {
            throw new Exception();
        }

        if(arrayIndex < 0) {
            throw new Exception(StringResolver.Decode(-75903327));
        }

        if(array.Length - arrayIndex < Count) {
            throw new Exception();
        }

        for(int i = 0; i < Count; i ++) {
            DictionaryEntry entry = new DictionaryEntry(keys[i], table[keys[i]]);
            array.SetValue(entry, (i + arrayIndex));
        }
   }
   
    /// <summary>
    /// Takes the key at the sorted position and returns its value from the table; the ValueList
    /// indexer reads values through this method.
    /// </summary>
    public virtual Object GetKey(int index) {
        if((index < 0) || (index >= size)) {
            throw new Exception(StringResolver.Decode(-75903327));
        }

        return table[keys[index]];
    }
    
    /// <summary>
    /// Returns the key itself at the sorted position; the KeyList indexer reads keys through this
    /// method.
    /// </summary>
    public virtual Object GetByIndex(int index) {
        if ((index < 0) || (index >= size)) {
            throw new Exception(StringResolver.Decode(-75903327));
        }

        return keys[index];
    }        
    
    public virtual IList GetKeyList() {
        if(keyList == null) {
            keyList = new KeyList(this);
        }
        return keyList;
    }       
   
    /// <summary>
    /// The first call builds the view. Later calls refresh its values array through UpdateValues
    /// and then return the same instance.
    /// </summary>
    public virtual IList GetValueList() {
        if(valueList == null) {
            valueList = new ValueList(this);
        } else {
            valueList.UpdateValues();
        }
        return valueList;
    }

    /// <summary>
    /// Every miss becomes -1, which drops the insertion point that the complement from BinarySearch
    /// would carry.
    /// </summary>
    public virtual int IndexOfKey(Object key) {
        if( key == null ) {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = Array.BinarySearch(keys,  0, size, key, comparer);
        
        if(index < 0) {
            return -1;
        }

        return index;
    }

    /// <summary>
    /// Finds a table entry whose value Equals the argument, then scans the sorted array for that
    /// entry's key. When several keys share the value, the Hashtable's enumeration order decides
    /// which one is picked, not the sorted position.
    /// </summary>
    public virtual int IndexOfValue(Object value) {
        Object objKey = null;
        IDictionaryEnumerator ide = table.GetEnumerator();
        ide.Reset();
        
        while(ide.MoveNext()) {
            if(Object.Equals(ide.Value, value)) {
                objKey = ide.Key;
                break;
            }
        }

        // A stored key can't be null, because Add and the indexer reject null keys, so null here
        // means nothing matched.
        if (objKey == null) {
            return -1;
        }

        return Array.IndexOf(keys, objKey, 0, size);
    }
    
    /// <summary>
    /// Size drops first so that after the shift it names the last occupied slot. With size 5 and
    /// index 1, size becomes 4, keys 2 to 4 move down to slots 1 to 3, and slot 4 is cleared so the
    /// array keeps no stale reference.
    /// </summary>
    public virtual void RemoveAt6(int index) {
        if((index < 0) || (index >= size)) {
            throw new Exception(StringResolver.Decode(-75903327));
        }

        size--;

        Object key = keys[index]; 

        if (index < size) {
            Array.Copy(keys, index + 1, keys, index, size - index);
        }            
        
        keys[size] = null;

        table.Remove(key);
        version++;
    }
    
    /// <summary>
    /// An absent key is ignored, while a null key throws from IndexOfKey.
    /// </summary>
    public virtual void Remove(Object key) {
       int index = IndexOfKey(key);

        if(index >= 0) {
            RemoveAt6(index);
        }
    }

    
    /// <summary>
    /// Replaces the value of the key at that position; the key order does not change.
    /// </summary>
    public virtual void SetValueAt(int index, Object value) {
        if((index < 0) || (index >= size)) {
            throw new Exception(StringResolver.Decode(-75903327));
        }

        table[keys[index]] = value;
        version++;
    }

    /// <summary>
    /// On an empty list this leaves 16 slots, because SetCapacity treats zero that way.
    /// </summary>
    public virtual void TrimToSize() {
        SetCapacity(size);
    }

    /// <summary>
    /// Covers the whole range and yields DictionaryEntry items in sorted key order.
    /// </summary>
    public virtual IDictionaryEnumerator GetEnumerator() {
        return new Enumerator2(this, 0, size, Enumerator2.ReturnEntries);
    }
    
    IEnumerator IEnumerable.GetEnumerator() {
        return new Enumerator2(this, 0, size, Enumerator2.ReturnEntries);
    }

    /// <summary>
    /// The array grows only when it is full. Keys from index upward move one slot right, then the
    /// new key is written and the table gets the value.
    /// </summary>
    private void Insert(int index, Object key, Object value) {
        if (size == keys.Length) {
            EnsureCapacity(size + 1);
        }

        if (index < size) {
            Array.Copy(keys, index, keys, index + 1, size - index);
        }

        keys[index] = key;
        table[key] = value;
        size++;
        version++;
    }

    /// <summary>
    /// Doubles the current length, or starts at 16 from an empty array, so a full 16-slot array
    /// grows to 32; the requested size is used only when doubling falls short.
    /// </summary>
    private void EnsureCapacity(int sizeRequired) {
        int newCapacity = (keys.Length == 0) ? 16 : keys.Length * 2;
        if (newCapacity < sizeRequired) {
            newCapacity = sizeRequired;
        }
                    
        SetCapacity(newCapacity); 
    }        

    /// <summary>
    /// A read-only view that reads the owner's keys and size directly, so later mutations show up
    /// without any refresh.
    /// </summary>
    [Serializable]
    private sealed class KeyList : IList {    
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SortedList2 sortedList;            

        internal KeyList(SortedList2 sortedList) {
            this.sortedList = sortedList;
        }           

        public int Count {
            get { return sortedList.size; }
        }

        public bool IsReadOnly {
            get { return true; }
        }

        public bool IsFixedSize {
            get { return true; }
        }            

        public bool IsSynchronized {
            get { return sortedList.IsSynchronized; }
        }

        public Object SyncRoot {
            get { return sortedList.SyncRoot; }
        }

        public int Add(Object value) {
            throw new NotSupportedException();
        }

        public void Clear() {
            throw new NotSupportedException();
        }

        public bool Contains(Object value) {
            return sortedList.Contains(value);
        }

        /// <summary>
        /// Copies the raw sorted key slots, and a null array is passed on to Array.Copy.
        /// </summary>
        public void CopyTo(Array array, int index) {
            if(array != null && array.Rank != 1) {
                throw new Exception();
            }
            Array.Copy(sortedList.keys, 0, array, index, sortedList.Count);                
        }

        public void Insert(int index, Object value) {
            throw new NotSupportedException();
        }
    
        public Object this[int index] { 
            get { return sortedList.GetByIndex(index); }            
            set { throw new NotSupportedException(); }
        }              

        public IEnumerator GetEnumerator() {
            return new Enumerator2(sortedList, 0, sortedList.Count, Enumerator2.ReturnKeys);
        }

        /// <summary>
        /// Searches with the owner's comparer, so a key is found whenever the comparer reports it
        /// equal, even if it is a different object.
        /// </summary>
        public int IndexOf(Object value) {
            if (value == null) {
                throw new Exception(StringResolver.Decode(-75901179));
            }
            int ret = Array.BinarySearch(sortedList.keys, 0, sortedList.Count, value, sortedList.comparer);
            if (ret >= 0) {
                return ret;
            }
            return -1;
        }            

        public void Remove(Object value) {
            throw new NotSupportedException();
        }

        public void RemoveAt(int index) {
            throw new NotSupportedException();
        }
        
    }
            

    /// <summary>
    /// Walks positions startIndex to endIndex - 1 of the owner's key array and reads each value
    /// from the table as it goes. The version saved at creation makes MoveNext, Reset, Key, Value
    /// and Entry throw once the owner has changed.
    /// </summary>
    [Serializable] 
    private sealed class Enumerator2 : IDictionaryEnumerator, ICloneable {            
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SortedList2 sortedList;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Object key;           
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Object value;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int index;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int startIndex;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int endIndex;         
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int version;            
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool current;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int getObjectRetType;            

        /// <summary>
        /// These select what Current returns: keys for KeyList, values for ValueList, and entries
        /// for the dictionary itself.
        /// </summary>
        internal const int ReturnEntries = 3;
        internal const int ReturnKeys = 1;
        internal const int ReturnValues = 2;

        internal Enumerator2(SortedList2 table, int index, int count, int getObjRetType) {
            sortedList = table;
            this.index = index;
            startIndex = index;
            endIndex = index + count;
            version = table.version;
            getObjectRetType = getObjRetType;               
            current = false;
        }

        /// <summary>
        /// The copy starts with the same owner, position and saved version, and then advances on
        /// its own.
        /// </summary>
        public Object Clone() {
            return MemberwiseClone();
        }

        public Object Key {
            get {
                if (version != sortedList.version) {
                    throw new InvalidOperationException();
                }
                if (!current) {
                    throw new InvalidOperationException();
                }
                return key;                    
            }
        }

        /// <summary>
        /// Once the range is used up, key and value are cleared and current is false, so the
        /// accessors throw until Reset is called.
        /// </summary>
        public bool MoveNext() {
            if (version != sortedList.version) {
                throw new InvalidOperationException();
            }

            if(index < endIndex) {
                key = sortedList.keys[index];
                value = sortedList.table[key];
                index ++;
                current = true;
                return true;
            }
            key = null;
            value = null;
            current = false;
            return false;
        }         

        public DictionaryEntry Entry {
            get {
                if (version != sortedList.version) {
                    throw new InvalidOperationException();
                }
                if (!current) {
                    throw new InvalidOperationException();
                }
                return new DictionaryEntry(key, value);
            }
        } 

        /// <summary>
        /// Picks the form of the result from getObjectRetType; any value other than ReturnKeys or
        /// ReturnValues gives a DictionaryEntry.
        /// </summary>
        public Object Current {
            get {
                if(!current) {
                    throw new InvalidOperationException();
                }
                if(getObjectRetType == ReturnKeys) {
                    return key;
                } else if(getObjectRetType == ReturnValues) {
                    return value;
                } else {
                    return new DictionaryEntry(key, value);
                }
            }
        }

        public Object Value {
            get {
                if (version != sortedList.version) {
                    throw new InvalidOperationException();
                }
                if (!current) {
                    throw new InvalidOperationException();
                }
                return value;
            }
        }

        /// <summary>
        /// Goes back to startIndex with no current element, so MoveNext must run before the
        /// accessors work again.
        /// </summary>
        public void Reset() {
            if (version != sortedList.version) {
                throw new InvalidOperationException();
            }
            
            index = startIndex;             
            current = false;
            key = null;
            value = null;
        }
    }

    [Serializable]
    private sealed partial class ValueList : IList {            
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SortedList2 sortedList;
        /// <summary>
        /// The array read by CopyTo and IndexOf; it is refreshed through UpdateValues when the view
        /// is built and on each GetValueList call.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Array values;

        internal ValueList(SortedList2 sortedList) {
            this.sortedList = sortedList;
            UpdateValues();
        }           
        
        public int Count {
            get { return sortedList.size; }            
        }

        public bool IsReadOnly {
            get { return true; }
        }

        public bool IsFixedSize {
            get { return true; }
        }            

        public bool IsSynchronized {
            get { return sortedList.IsSynchronized; }
        }

        public Object SyncRoot {
            get { return sortedList.SyncRoot; }
        }

        public int Add(Object value) {
            throw new NotSupportedException();
        }

        public void Clear() {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Uses the table's value scan rather than the values array.
        /// </summary>
        public bool Contains(Object value) {
            return sortedList.ContainsValue(value);
        }

        public void CopyTo(Array array, int arrayIndex) {
            if(array != null && array.Rank != 1) {
                throw new Exception();                
            }
            Array.Copy(values, 0, array, arrayIndex, sortedList.Count);                
        }

        public void Insert(int index, Object value) {
            throw new NotSupportedException();
        }
        /// <summary>
        /// A read goes to GetKey, which returns the value at the position. A write goes through
        /// SetValueAt and bumps the owner's version.
        /// </summary>
        public Object this[int index] { 
            get {return sortedList.GetKey(index); }            
            set { sortedList.SetValueAt(index, value); }
        }              

        public IEnumerator GetEnumerator() {
            return new Enumerator2(sortedList, 0, sortedList.Count, Enumerator2.ReturnValues);
        }

        /// <summary>
        /// Searches only the first Count slots of values, and gives -1 on a miss.
        /// </summary>
        public int IndexOf(Object value) {
            int ret = Array.IndexOf(values, value, 0, sortedList.Count);
            return ret;
        }
        
        public void Remove(Object value) {
            throw new NotSupportedException();
        }

        public void RemoveAt(int index) {
            throw new NotSupportedException();
        }
    }
    

    /// <summary>
    /// Each overridden member locks root before forwarding to list. Root is the wrapped list's
    /// SyncRoot, which for a plain SortedList2 is the list itself, so outside code that locks that
    /// object is excluded from these calls.
    /// </summary>
    [Serializable]
    private sealed class SynchronizedSortedList : SortedList2 {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SortedList2 list;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Object root;            

        /// <summary>
        /// The base default constructor also runs, so the wrapper allocates its own 16-slot stores
        /// as well.
        /// </summary>
        internal SynchronizedSortedList(SortedList2 l) {
            list = l;
            root = l.SyncRoot;
        }           
        
        public override int Count {
            get { lock(root) { return list.Count; } }
        }
        
        public override bool IsSynchronized {
            get { return true; }
        }

        public override object this[object key] {
            get { lock(root) { return list[key]; } }
            set { lock(root) { list[key] = value; } }
        }

        public override Object SyncRoot {
            get { return root; }
        }
        public override bool IsReadOnly {
            get { return list.IsReadOnly; }
        }

        public override bool IsFixedSize {
            get { return list.IsFixedSize; }
        }            

        public override void Add(Object key, Object value) {
            lock(root) { list.Add(key, value); }
        }

        public override void Clear() {
            lock(root) { list.Clear(); }
        }

        public override Object Clone() {
            lock(root) { return list.Clone(); }
        }

        public override bool Contains(Object key) {
            lock(root) { return list.Contains(key); }
        }

        public override void CopyTo(Array array, int arrayIndex) {
            lock(root) { list.CopyTo(array, arrayIndex); }
        }
        
        /// <summary>
        /// The lock covers only the creation of the enumerator; iteration happens outside it, and
        /// the enumerator is bound to list's version.
        /// </summary>
        public override IDictionaryEnumerator GetEnumerator() {
            lock(root) { return list.GetEnumerator(); }
        }

        public override bool ContainsKey(Object key) {
            lock(root) { return list.ContainsKey(key); }
        }

        public override IList GetKeyList() {
            lock(root) { return list.GetKeyList(); }
        }

        public override IList GetValueList() {
            lock(root) { return list.GetValueList(); }
        }

        public override int IndexOfKey(Object key) {
            lock(root) { return list.IndexOfKey(key); }
        }

        public override Object GetByIndex(int index) {
            lock(root) { return list.GetByIndex(index); }
        }

        public override Object GetKey(int index) {
            lock(root) { return list.GetKey(index); }
        }

        public override bool ContainsValue(Object value) {
            lock(root) { return list.ContainsValue(value); }
        }

        public override int IndexOfValue(Object value) {
            lock(root) { return list.IndexOfValue(value); }
        }

        public override void RemoveAt6(int index) {
            lock(root) { list.RemoveAt6(index); }
        }

        public override void SetValueAt(int index, Object value) {
            lock(root) { list.SetValueAt(index, value); }
        }

        public override int Capacity() {
            lock(root) { return list.Capacity(); }
        }

        public override void SetCapacity(int value) {
            lock(root) { list.SetCapacity(value); }
        }

        public override void TrimToSize() {
            lock(root) { list.TrimToSize(); }
        }

        public override void Remove(Object key) {
            lock(root) { list.Remove(key); }
        }           
        
    }
}
