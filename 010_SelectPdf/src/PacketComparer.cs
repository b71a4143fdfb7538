internal sealed partial class PacketComparer
{
    /// <summary>
    /// Type codes in this set are compared with Equals and hashed with GetHashCode directly,
    /// without descending into any children.
    /// </summary>
    static readonly System.Collections.Generic.ICollection<byte> SimpleTypes = new System.Collections.Generic.HashSet<byte>() {
        7, 2, 4, 10, 6
    };

    public static bool AreEqual(Value value1, Value value2)
    {
        // Starts with a fresh seen set on every call, so cycle records from one comparison never
        // affect another.
        return AreEqual(value1, value2, new System.Collections.Generic.HashSet<bvh>());
    }

    static bool AreEqual(Value value1, Value value2, System.Collections.Generic.ICollection<bvh> seen)
    {
        // Returns true early when both arguments are the same reference, which includes both being
        // null.
        if (ReferenceEquals(value1, value2))
        {
            return true;
        }

        if (value1 == null || value2 == null)
        {
            return false;
        }

        byte nodeType = value1.GetTypeCode();
        // Differing type codes are unequal. CompareByType checks only value1's code, so its casts
        // of value2 are valid only because of this check.
        if (nodeType != value2.GetTypeCode())
        {
            return false;
        }

        // When both values report adqi, their pair of adqh entries is recorded. Meeting the same
        // pair again returns true, which stops endless recursion on cyclic references while the
        // first visit still does the full comparison. If either adqh is null, the values are
        // unequal.
        if (value1.adqi() && value2.adqi())
        {
            OrderedEntry str1 = value1.adqh();
            OrderedEntry str2 = value2.adqh();
            if (str1 == null || str2 == null)
            {
                return false;
            }

            bvh key1 = new bvh(str1, str2);
            if (seen.Contains(key1))
            {
                return true;
            }

            seen.Add(key1);
        }

        return CompareByType(value1, value2, seen);
    }

    static bool AreEqual(NodeList cell1, NodeList cell2, System.Collections.Generic.ICollection<bvh> seen)
    {
        // Lists are equal only when their lengths match and their items match in order. Each item
        // is compared recursively with the shared seen set.
        if (cell1.wlb() != cell2.wlb())
        {
            return false;
        }

        for (int i = 0; i < cell1.wlb(); ++i)
        {

            if (!AreEqual(cell1.piq(i), cell2.piq(i), seen))
            {
                return false;
            }
        }

        return true;
    }

    static bool AreEqual(AttributeSet emap1, AttributeSet emap2, System.Collections.Generic.ICollection<bvh> seen)
    {
        var map1KeySet = emap1.aagu();
        var map2KeySet = emap2.aagu();
        // Keys are taken only from the first map. After the counts match, each key's value from
        // tja in both maps must compare equal.
        if (map1KeySet.Count != map2KeySet.Count)
        {
            return false;
        }

        foreach (AttributeKey key in map1KeySet)
        {
            if (!AreEqual(emap1.tja(key), emap2.tja(key), seen))
            {
                return false;
            }
        }

        return true;

    }

    static bool CompareByType(Value value1, Value value2, System.Collections.Generic.ICollection<bvh> seen)
    {
        if (SimpleTypes.Contains(value1.GetTypeCode()))
        {
            return value1.Equals(value2);
        }

        byte nodeType = value1.GetTypeCode();
        // Code 8 numbers are compared through DataHelper.CompareDouble returning 0, not with ==.
        if (nodeType == 8)
        {
            NumberValue lnum1 = (NumberValue)value1;
            NumberValue lnum2 = (NumberValue)value2;
            return DataHelper.CompareDouble(lnum1.icy(), lnum2.icy()) == 0;
        }

        if (nodeType == 1)
        {
            return AreEqual((NodeList)value1, (NodeList)value2, seen);
        }

        if (nodeType == 3)
        {
            return AreEqual((AttributeSet)value1, (AttributeSet)value2, seen);
        }

        // Code 9 values must match first as attribute sets and then by their tiy byte arrays
        // through DataHelper.ybv.
        if (nodeType == 9)
        {
            AttributeNode byteArr1 = (AttributeNode)value1;
            AttributeNode byteArr2 = (AttributeNode)value2;
            return AreEqual((AttributeSet)byteArr1, (AttributeSet)byteArr2, seen)
                && DataHelper.ybv<byte>(byteArr1.tiy(), byteArr2.tiy());
        }

        // Any other type code is treated as unequal, even when both values share that code.
        return false;
    }

    public static int ComputeHash(Value value)
    {
        return ComputeHash(value, new System.Collections.Generic.HashSet<OrderedEntry>(), new System.Collections.Generic.Dictionary<OrderedEntry, int?>());
    }

    static int ComputeHashByType(Value value, System.Collections.Generic.ICollection<OrderedEntry> seen, System.Collections.Generic.IDictionary<OrderedEntry, int?> ignored)
    {
        var nodeType = value.GetTypeCode();
        if (SimpleTypes.Contains(nodeType))
        {
            return value.GetHashCode();
        }

        if (nodeType == 8)
        {
            // Folds the 64-bit pattern of the double by XORing its upper half into its lower half
            // and truncating. For example, bits 0x0000000100000002 give 1 ^ 2 = 3.
            long h = DataHelper.DoubleToInt64Bits(((NumberValue)value).icy());
            return (int)(h ^ (h >> 32));
        }

        if (nodeType == 1)
        {
            // The list hash depends on item order: it starts at 1 and applies 31*hash + item for
            // each item. Items hashing to 5 then 7 give (31+5)*31+7 = 1123.
            int hash = 1;
            foreach (Value item in (NodeList)value)
            {
                hash = 31 * hash + ComputeHash(item, seen, ignored);
            }

            return hash;
        }

        if (nodeType == 3)
        {
            return ComputeHash((AttributeSet)value, seen, ignored);
        }

        // Type codes not handled above hash to 0.
        if (nodeType != 9)
        {
            return 0;
        }

        AttributeNode byteArr = (AttributeNode)value;
        int hash2 = ComputeHash((AttributeSet)byteArr, seen, ignored);
        byte[] arg = byteArr.tiy();
        // Combines the attribute-set hash with a hash of the byte contents. A null array
        // contributes 0.
        var hash3 = 31 * hash2 + (arg == null ? 0 : DataHelper.ArrayHashCode(arg));
        return hash3;
    }

    static int ComputeHash(AttributeSet eMap, System.Collections.Generic.ICollection<OrderedEntry> seen, System.Collections.Generic.IDictionary<OrderedEntry, int?> ignored)
    {
        // Sums key-hash XOR value-hash over all entries, so the result does not depend on the
        // order in which aagu returns the keys.
        int hash = 0;
        foreach (AttributeKey key in eMap.aagu())
        {
            hash += ComputeHash((Value)key, seen, ignored) ^ ComputeHash(eMap.tja(key), seen, ignored);
        }

        return hash;
    }
}
