/*
 * Pairs a key with a property dictionary, which is a new map by default. Equality compares only
 * the key, so wrappers with different properties still count as equal.
 */
using System;
using System.Collections;

internal sealed class KeyWrapper3
    : PropertyBag
{
    private readonly ChainElement key;
    public KeyWrapper3(ChainElement key)
        : base(ListFactory.CreateMap())
    {
        this.key = key;
    }
    public KeyWrapper3(ChainElement key, IDictionary properties)
        : base(properties)
    {
        this.key = key;
    }
    public ChainElement Key()
    {
        return key;
    }
    public override bool Equals(object obj)
    {
        KeyWrapper3 other = obj as KeyWrapper3;
        if (other == null)
        {
            return false;
        }
        return key.Equals(other.key);
    }
    public override int GetHashCode()
    {
        // Complementing the key's hash still gives equal hashes for equal keys.
        return ~key.GetHashCode();
    }
}
