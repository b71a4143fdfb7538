/*
 * Represents a tagged reference: an integer Kind, an underlying DerEncodableBase Source and a
 * Shared flag. Equality compares the kind, the flag and the source's metadata. Resolve picks an
 * octet-string, sequence or set view for ranks 4, 16 and 17, and otherwise returns the raw
 * metadata or throws.
 */
using System;

internal class ResourceKey : EncodedValue, BaseSource, IMetadataProvider
{
    internal int Kind;
    internal DerEncodableBase Source;
    internal bool Shared = true;

    /// <summary>
    /// This constructor always sets Shared to true; the other one takes the value from its caller.
    /// </summary>
    protected ResourceKey(int index, DerEncodableBase object_reference): base()
    {
        this.Shared = true;

        this.Kind = index;
        this.Source = object_reference;
    }

    protected ResourceKey(bool indirect, int index, DerEncodableBase object_reference): base()
    {
        this.Shared = indirect;

        this.Kind = index;
        this.Source = object_reference;
    }

    public int GetKind()
    {
        return this.Kind;
    }

    internal bool GetShared()
    {
        return this.Shared;
    }

    internal bool IsNull()
    {
        return false;
    }

    internal static ResourceKey Unwrap(ResourceKey reference, bool throw_exception)
    {
        if (!throw_exception)
            throw new System.ArgumentException("The reference must not be null!");

        return (ResourceKey)reference.GetSourceKey();
    }

    /// <summary>
    /// Null passes through and returns null; any non-null value that is not a ResourceKey throws.
    /// </summary>
    internal static ResourceKey From(object arg)
    {
        if (arg != null && !(arg is ResourceKey))
            throw new System.ArgumentException("The argument must be a valid reference and not null!");

        return (ResourceKey)arg;
    }

    /// <summary>
    /// Sources are compared through their GetMetadata results, not as objects.
    /// </summary>
    protected override bool IsEqualTo(EncodedValue other)
    {
        ResourceKey rs = other as ResourceKey;

        if (rs == null)
            return false;

        return (this.Kind == rs.Kind) && (this.Shared == rs.Shared) && object.Equals(this.GetSourceKey(), rs.GetSourceKey());
    }

    /// <summary>
    /// XORs the hash of Kind with the Source's hash, or returns the Kind hash alone when Source is
    /// null.
    /// </summary>
    public override int ContentLength()
    {
        int hash_code = this.Kind.GetHashCode();

        if (this.Source != null)
            hash_code ^= this.Source.GetHashCode();

        return hash_code;
    }

    internal EncodedValue GetSourceKey()
    {
        if (this.Source != null)
            return this.Source.GetMetadata();

        return null;
    }

    /// <summary>
    /// For any other rank, necessary returns the source metadata, which is null without a Source;
    /// otherwise it throws, naming the rank.
    /// </summary>
    public IMetadataProvider Resolve(int rank, bool necessary)
    {
        if (rank == 4)
            return OctetStringValue.GetOctetStringOptional(this, necessary).AsPrimitive();

        if (rank == 16)
            return EncodableSequence.ParseEncodable(this, necessary).CreateView();

        if (rank == 17)
            return ElementSet.GetInstanceOptional(this, necessary).CreateEnumeration();

        if (necessary)
            return this.GetSourceKey();

        throw new System.Exception("Getting wrong object type with the given rank: " + rank.ToString());
    }

    /// <summary>
    /// For Kind 3 with a null Source, this gives "reference 3," because concatenating null adds
    /// nothing.
    /// </summary>
    public override string ToString()
    {
        return "reference " + this.Kind.ToString() + "," + ((this.Source == null) ? null : this.Source.ToString());
    }
}
