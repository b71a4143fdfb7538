/*
 * Represents an object reference ordered by a primary and a secondary number, which alone decide
 * equality, hashing and sort order. It resolves lazily through the owner's provider, caching the
 * result, and can follow chains of references. It also carries a numeric value guarded by a kind
 * code, plus flag bits that ToString lists by name.
 */
using System;
using System.Text;

public sealed class OrderedEntry : Value, IComparable<OrderedEntry>
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected internal readonly int PrimaryOrder;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected internal int SecondaryOrder;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected internal Value ResolvedValue;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected internal int ValueKind;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected internal long LongValue;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected internal Context Owner;
    protected internal OrderedEntry(Context owner, int primaryOrder, int secondaryOrder)
    {
        Owner = owner;
        PrimaryOrder = primaryOrder;
        SecondaryOrder = secondaryOrder;
    }

    protected internal OrderedEntry(Context owner, int primaryOrder, int secondaryOrder, long longValue)
    {
        Owner = owner;
        PrimaryOrder = primaryOrder;
        SecondaryOrder = secondaryOrder;
        LongValue = longValue;
    }

    public int GetPrimaryOrder()
    {
        OrderedEntry self = this;
        return self.PrimaryOrder;
    }

    public int GetSecondaryOrder()
    {
        OrderedEntry self = this;
        return self.SecondaryOrder;
    }

    public Value ResolveRoot()
    {
        OrderedEntry self = this;
        return self.Resolve(true);
    }

    public Value Resolve(bool deep)
    {
        if (!deep) {
            if (ResolvedValue == null) {
                // No lookup is made for entries whose flags ToString names cloned, inline or html,
                // or when there is no owner or provider; those keep whatever SetResolved stored,
                // possibly null.
                if (!idk((short)1) && !idk((short)8) && !idk((short)2) && GetProvider() != null) {
                    ResolvedValue = GetProvider().whw(this);
                }
            }
            return ResolvedValue;
        }
        Value resolved = Resolve(false);
        // Follows at most 31 more links after the first; for a longer chain the result is still an
        // OrderedEntry rather than the final value.
        for (int depth = 0; depth < 31; depth++) {
            if (!(resolved is OrderedEntry)) {
                break;
            }
            resolved = ((OrderedEntry)resolved).Resolve(false);
        }
        return resolved;
    }

    protected internal void SetResolved(Value value)
    {
        ResolvedValue = value;
    }

    public int GetKindCode()
    {
        OrderedEntry self = this;
        return self.ValueKind;
    }

    public long GetLongValue()
    {
        OrderedEntry self = this;
        if (self.ValueKind == 0) {
            return self.LongValue;
        }
        return -1;
    }

    public int GetIntValue()
    {
        OrderedEntry self = this;
        if (self.ValueKind == 0) {
            return (int)self.LongValue;
        }
        return -1;
    }

    public override bool Equals(object obj)
    {
        if (this == obj) {
            return true;
        }
        if (obj == null || GetType() != obj.GetType()) {
            return false;
        }
        OrderedEntry other = (OrderedEntry)obj;
        // Only the two order numbers count, so entries with different owners or values can be
        // equal.
        return PrimaryOrder == other.PrimaryOrder && SecondaryOrder == other.SecondaryOrder;
    }

    public override int GetHashCode()
    {
        // For orders (2, 5) the hash is 31 * 2 + 5 = 67.
        int hash = PrimaryOrder;
        hash = 31 * hash + SecondaryOrder;
        return hash;
    }

    public int CompareTo(OrderedEntry other)
    {
        // Primary order is compared first and the secondary only breaks ties, so (1, 9) sorts
        // before (2, 0).
        if (PrimaryOrder == other.PrimaryOrder) {
            if (SecondaryOrder == other.SecondaryOrder) {
                return 0;
            }
            return (SecondaryOrder <= other.SecondaryOrder) ? -1 : 1;
        }
        else {
            return (PrimaryOrder <= other.PrimaryOrder) ? -1 : 1;
        }
    }

    public override byte GetTypeCode()
    {
        return 5;
    }

    public Context GetOwner()
    {
        OrderedEntry self = this;
        return self.Owner;
    }

    public void Register()
    {
        // Adds this entry to the registry object from its owner; with no owner this throws, unlike
        // GetDomain and GetProvider, which return null.
        dvr registry = GetOwner().hwu();
        registry.advf(this);
    }

    public bool IsMarked()
    {
        OrderedEntry self = this;
        return self.idk((short)2);
    }

    public override string ToString()
    {
        // Each set flag adds its name and a comma; the slice below drops the final character,
        // which is the comma after the last name when a flag was set.
        StringBuilder flags = new StringBuilder();
        if (idk((short)2)) {
            flags.Append("html,");
        }
        if (idk((short)8)) {
            flags.Append("inline,");
        }
        if (idk((short)32)) {
            flags.Append("inlineForm,");
        }
        if (idk((short)4)) {
            flags.Append("anonymous,");
        }
        if (idk((short)1)) {
            flags.Append("cloned,");
        }
        if (idk((short)16)) {
            flags.Append("splitChild,");
        }
        if (idk((short)128)) {
            flags.Append("absolute or fixed,");
        }
        if (idk((short)256)) {
            flags.Append("root element,");
        }
        return MessageFormatter.abzr("({0}, {1}) BoxInfo ({2})", new object[] { DataHelper.Int32ToString(GetPrimaryOrder()), DataHelper.Int32ToString(GetSecondaryOrder()), Extensions.SliceBuilder(flags, 0, Math.Max(0, flags.Length - 1)) });
    }

    protected internal brx GetDomain()
    {
        if (GetOwner() != null) {
            return GetOwner().hvw();
        }
        return null;
    }

    protected internal cko GetProvider()
    {
        if (GetOwner() != null) {
            return GetOwner().hvx();
        }
        return null;
    }

    protected internal override Value GetDefault()
    {
        return EmptyValue.Instance;
    }

    protected internal override void Apply(Value value, Context context)
    {
    }

    protected internal override Value GetChild(short index)
    {
        return base.GetChild(index);
    }

    internal void SetKindCode(int kind)
    {
        ValueKind = kind;
    }

    internal void SetLongValue(long value)
    {
        LongValue = value;
    }

    /// <summary>
    /// Setting through this method also makes the value readable, since kind 0 is the only one the
    /// getters accept.
    /// </summary>
    internal void SetLongAndReset(long value)
    {
        LongValue = value;
        ValueKind = 0;
    }

    internal void SetLongIfUnmarked(long value)
    {
        // An entry with flag 2, the one ToString names html, keeps its current value.
        if (!IsMarked()) {
            LongValue = value;
        }
    }
}
