/*
 * Chooses handler objects by the kind number BinaryIO.GetKind derives from resultIndex:
 * CreateEncoder routes kinds to four overridable creators, and CreateReader routes them to node
 * types built over the entries list. Subclasses supply the creators they support, since each
 * default throws AlertException(80).
 */
using System.Collections;

abstract class NodeFactoryBase
    : ConfigurableCodec
{
    /// <summary>
    /// Every creator in this group throws by default, so a kind routed to one that a subclass has
    /// not overridden fails instead of returning null.
    /// </summary>
    protected virtual IHashingFilter CreateLeadNode()
    {
        throw new AlertException(80);
    }

    protected virtual IHashingFilter CreateTailNode()
    {
        throw new AlertException(80);
    }

    protected virtual IDecoder CreateSourceNode()
    {
        throw new AlertException(80);
    }

    protected virtual IHashingFilter CreateTargetNode()
    {
        throw new AlertException(80);
    }

    protected virtual DefaultContext GetDefaultMode()
    {
        return ContextRegistry.Default;
    }

    public override IDataSource CreateEncoder()
    {
        // Kinds 11 and 20 yield null instead of an error, so callers must allow for a missing
        // encoder; kinds 2 and 4 and any unlisted value throw.
        switch (BinaryIO.GetKind(resultIndex))
        {
            case 11:
            case 20:
                return null;

            case 17:
                return this.CreateTailNode();

            case 3:
                return this.CreateLeadNode();

            case 5:
            case 19:
                return this.CreateTargetNode();

            case 1:
                return this.CreateSourceNode();

            case 2:
            case 4:
            default:
                throw new AlertException(80);
        }
    }

    public override IObjectSerializer CreateReader()
    {
        // The kind is kept and passed on because one creator serves several kinds; for example,
        // CreateSetNode handles both 3 and 5.
        int num = BinaryIO.GetKind(resultIndex);
        switch (num)
        {
            case 1:
                return this.CreateEmptyNode();

            case 3:
            case 5:
                return this.CreateSetNode(num);

            case 7:
            case 9:
            case 11:
                return this.CreateCompoundSequence(num);

            case 16:
            case 18:
            case 20:
                return this.CreateKeyedNode(num);

            case 17:
            case 19:
                return this.CreateIndexedNode(num);

            case 2:
            case 4:
            case 6:
            case 8:
            case 10:
            case 12:
            case 13:
            case 14:
            case 15:
            default:
                throw new AlertException(80);
        }
    }

    protected virtual IObjectSerializer CreateCompoundSequence(int kind)
    {
        IList list = this.entries;
        // No predicate is supplied, and the node takes its mode from GetDefaultMode, which a
        // subclass can override.
        IPredicate predicate = null;
        return new CompoundSequenceNode(kind, list, predicate, this.GetDefaultMode());
    }


    protected virtual IObjectSerializer CreateSetNode(int kind)
    {
        IList list = this.entries;
        IPredicate predicate = null;
        return new SetNode(kind, list, predicate, this.GetDefaultMode());
    }

    protected virtual IObjectSerializer CreateKeyedNode(int kind)
    {
        IList list = this.entries;
        // Keyed and indexed nodes also receive fieldIds, auxCodes and defaultBytes along with the
        // entries.
        return new SignedEnvelope(kind, list, this.fieldIds, auxCodes, defaultBytes);
    }


    protected virtual IObjectSerializer CreateIndexedNode(int kind)
    {
        IList list = this.entries;
        return new IndexedNode(kind, list, this.fieldIds, auxCodes, defaultBytes);
    }

    protected virtual IObjectSerializer CreateEmptyNode()
    {
        return new EmptyNode(entries);
    }
}
