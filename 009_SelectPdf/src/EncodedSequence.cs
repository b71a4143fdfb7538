/*
 * Wraps an encoded sequence of five to seven elements in typed fields and can rebuild an
 * equivalent sequence from them. The constructor reads the elements in a fixed order. It detects
 * an optional tagged set before the issuer by its ResourceKey type, and an optional trailing
 * tagged set by whether any element remains. FromObject accepts an existing instance or a raw
 * sequence. GetMetadata writes the fields back in the same order, using tags 0 and 1.
 */
using System;
using System.Collections;

sealed class EncodedSequence : DerEncodableBase {
    private BinaryValue _value;
    private NodeWrapper _version;
    private ValueNode _serial;
    private ElementSet _issuerTag;
    private ValueNode _issuer;
    private OctetStringValue _algorithm;
    private ElementSet _extensionsTag;

    internal EncodedSequence(EncodableSequence seq) {
        IEnumerator e = seq.GetEnumerator();
        e.MoveNext();
        this._value = (BinaryValue)e.Current;
        e.MoveNext();
        this._version = NodeWrapper.Wrap(e.Current);
        e.MoveNext();
        this._serial = ValueNode.Wrap(e.Current);
        e.MoveNext();
        // The fourth element decides the layout. A ResourceKey means the tagged set comes first
        // and the issuer is the fifth element; otherwise this element is the issuer and _issuerTag
        // stays null.
        object current = e.Current;
        if (current is ResourceKey) {
            this._issuerTag = ElementSet.GetInstanceOptional((ResourceKey)current, false);
            e.MoveNext();
            this._issuer = ValueNode.Wrap(e.Current);
        } else {
            this._issuerTag = null;
            this._issuer = ValueNode.Wrap(current);
        }
        e.MoveNext();
        this._algorithm = OctetStringValue.GetInstance(e.Current);
        // Whatever element follows the algorithm is read as the trailing tagged set, and only that
        // one element is read.
        if (e.MoveNext()) {
            this._extensionsTag = ElementSet.GetInstanceOptional((ResourceKey)e.Current, false);
            return;
        }
        this._extensionsTag = null;
    }

    internal static EncodedSequence FromObject(object obj) {
        // null comes back as null, and an existing instance is returned as the same object.
        if (obj == null || obj is EncodedSequence) {
            return (EncodedSequence)obj;
        }
        if (obj is EncodableSequence) {
            return new EncodedSequence((EncodableSequence)obj);
        }
        // Any other type is rejected, with its full type name appended to the message.
        throw new ArgumentException(StringResolver.Decode(-75932002) + obj.GetType().FullName, StringResolver.Decode(-75925112));
    }

    internal NodeWrapper GetVersion() {
        return this._version;
    }

    internal ElementSet GetIssuerTag() {
        return this._issuerTag;
    }

    internal ValueNode GetSerial() {
        return this._serial;
    }

    internal OctetStringValue GetAlgorithm() {
        return this._algorithm;
    }

    internal ValueNode GetIssuer() {
        return this._issuer;
    }

    internal ElementSet GetExtensionsTag() {
        return this._extensionsTag;
    }

    public override EncodedValue GetMetadata() {
        // Tags 0 and 1 match the two optional positions read by the constructor, so a parsed
        // sequence is rebuilt in its original element order.
        ElementList4 list = new ElementList4(new DerEncodableBase[] { this._value, this._version, this._serial });
        if (this._issuerTag != null) {
            list.AddRange(new DerEncodableBase[] { new TaggedEncoder(false, 0, this._issuerTag) });
        }
        list.AddRange(new DerEncodableBase[] { this._issuer, this._algorithm });
        if (this._extensionsTag != null) {
            list.AddRange(new DerEncodableBase[] { new TaggedEncoder(false, 1, this._extensionsTag) });
        }
        return new ElementCollection2(list);
    }
}
