/*
 * Holds an ElementStyle2 that callers get either as the held instance, once it is marked shared,
 * or as a new ElementStyle2 built from it. MarkShared swaps in a new instance first. Release
 * clears an unshared value, after which GetOrClone and MarkShared throw InvalidOperationException.
 */
using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

internal class SnapshotWrapper: IPathSource
{
    protected internal ElementStyle2 wrapped;
    private bool shared;

    public SnapshotWrapper(ElementStyle2 ctm)
    {
        this.wrapped = ctm;
    }

    public virtual ElementStyle2 GetOrClone()
    {
        this.EnsureHasValue();
        if (this.shared)
        {
            return this.wrapped;
        }

        return new ElementStyle2(this.wrapped);
    }

    public virtual bool IsShared()
    {
        return this.shared;
    }

    public virtual void MarkShared()
    {
        this.EnsureHasValue();
        this.shared = true;
        // Clone current instance
        this.wrapped = new ElementStyle2(this.wrapped);
    }

    public virtual void Release()
    {
        if (!this.shared)
        {
            this.wrapped = null;
        }
    }

    protected internal virtual void EnsureHasValue()
    {
        if (this.wrapped == null)
            throw new InvalidOperationException(StringTable.qdu(-1702975641));
    }
}
