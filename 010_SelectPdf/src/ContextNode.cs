/// <summary>
/// Node that reaches its host and document by looking up one attribute key, first on its own value
/// and then on the parent list it was built with.
/// </summary>
public abstract class ContextNode : NodeBase3<Value>, INode2 {
    protected internal AttributeList owner;

    public abstract int Ordinal();

    protected internal ContextNode( Value value, AttributeList parent ) : base( value ) { owner = parent; }

    /// <summary>
    /// The result of ResolveHost is used without a null check, so a node whose host cannot be found
    /// throws NullReferenceException here instead of returning null.
    /// </summary>
    public virtual AttributeSet GetDocument() {
        Value item = ResolveHost().ResolveRoot();
        return item as AttributeSet;
    }

    /// <summary>
    /// Looks up the afek key on this node's value, but only when that value is an AttributeSet. If
    /// that finds nothing, it looks in owner's value instead, which requires owner to be non-null
    /// at that point.
    /// </summary>
    public virtual OrderedEntry ResolveHost() {
        Value item = null;
        if( lqq() is AttributeSet ) {
            item = ( ( AttributeSet )lqq() ).aagt( AttributeKey.afek, false );
        }
        if( item == null ) {
            item = owner.lqq().aagt( AttributeKey.afek, false );
        }

        // An OrderedEntry is returned as is, an AttributeSet is first turned into one by adqh, and
        // any other result, including none, gives null.
        if( item is OrderedEntry ) {
            return ( OrderedEntry )item;
        }
        if( item is AttributeSet ) {
            return item.adqh();
        }
        return null;
    }

    public virtual AttributeKey Owner() { return owner.Owner(); }

    public virtual INode2 Parent() { return owner; }

    /// <summary>
    /// Gives null rather than an empty list, so callers walking the tree have to check for null.
    /// </summary>
    public virtual System.Collections.Generic.IList<INode2> Children() { return null; }

    protected internal override bool IsLeaf() { return false; }
}
