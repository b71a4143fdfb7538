/*
 * Pairs a BackingItemList owner with a target page, and the constructor rejects null for either
 * one with a plain Exception. Because this is a struct, default(ResourceReference) skips the
 * constructor, so both getters can still return null.
 */
using System;

internal struct ResourceReference {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private BackingItemList owner;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfPage2 target;

    public ResourceReference(BackingItemList owner, PdfPage2 target) {
        if (owner == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (target == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.owner = owner;
        this.target = target;
    }

    public BackingItemList GetOwner() {
        return owner;
    }

    public PdfPage2 GetTarget() {
        return target;
    }
}
