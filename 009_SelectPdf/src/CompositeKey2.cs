/// <summary>
/// Key whose hash mixes its byte data with the parent and owner hashes. The hash starts at
/// length+1. It then walks the bytes from last to first, multiplying by 257 and XOR-ing each byte
/// in. For example, data {1,2} gives 3, then 3*257^2 = 769, then 769*257^1 = 197632. Equals
/// compares the byte arrays element by element, the parents through Equals and the owners
/// through IsEquivalentTo. Two null
/// arrays, or two null owners, count as equal.
/// </summary>
internal sealed class CompositeKey2 : ParameterSet
{
    public override int GetHashCode()
    {
        int hash = 0;
        if (GetData() != null) {
            int i = GetData().Length;
            hash = i + 1;
            while (--i >= 0) {
                hash *= 257;
                hash ^= GetData()[i];
            }
        }
        BigInteger parent = GetParent();
        if (parent != null) {
            hash ^= parent.GetHashCode();
        }
        DistinguishedName owner = GetOwner();
        if (owner != null) {
            hash ^= owner.GetHashCode();
        }
        return hash;
    }
    public override bool Equals(object obj)
    {
        if (obj == this) {
            return true;
        }
        CompositeKey2 other = obj as CompositeKey2;
        if (other == null) {
            return false;
        }
        return AreEqual(GetData(), other.GetData()) && object.Equals(GetParent(), other.GetParent())
            && AreEqual(GetOwner(), other.GetOwner());
    }
    private bool AreEqual(DistinguishedName first, DistinguishedName second)
    {
        if (first == null) {
            return second == null;
        }
        return first.IsEquivalentTo(second);
    }
    private bool AreEqual(byte[] first, byte[] second)
    {
        if (first == second) {
            return true;
        }
        if (first == null || second == null) {
            return false;
        }
        int i = first.Length;
        if (i != second.Length) {
            return false;
        }
        while (--i >= 0) {
            if (first[i] != second[i]) {
                return false;
            }
        }
        return true;
    }
}
