/// <summary>
/// Decodes a sequence by position into its fields and keeps the sequence so it can be returned
/// unchanged. If the first element is tagged, it holds a depth value; if not, every later index
/// shifts down by one and the depth defaults to 0. After the fixed fields, trailing tagged items
/// are matched by tag number to two bit strings and an option table. GetMetadata returns the stored
/// sequence, so changes to the fields never reach the encoding.
/// </summary>
internal sealed class ServiceCall : DerEncodableBase {
    internal EncodableSequence sequence;

    internal BinaryValue depthValue = null;

    internal BinaryValue typeRef;

    internal ValueNode version;

    internal DistinguishedName kind;

    internal SourceItem keyType;

    internal SourceItem valueType;

    internal DistinguishedName mode = null;

    internal ObjectPair flags = null;

    internal BitString firstHandler = null;

    internal BitString secondHandler = null;

    internal ExpressionTable options;

    internal ServiceCall(EncodableSequence items) {
        int offset = 0;

        sequence = items;
        // When the first element is untagged, offset becomes -1, so typeRef is read from index 0,
        // the range pair from index 3 and flags from index 5.
        if ((object)items[0] is TaggedEncoder || (object)items[0] is ResourceKey) {
            depthValue = BinaryValue.FromEncoded((ResourceKey)(object)items[0], true);
        }
        else {
            offset = -1;
            depthValue = new BinaryValue(0);
        }

        typeRef = BinaryValue.FromObject((object)items[offset + 1]);
        version = ValueNode.Wrap(items[offset + 2]);
        kind = DistinguishedName.FromObject((object)items[offset + 3]);
        // This element must be a sequence of at least two items, read as keyType then valueType.
        EncodableSequence range = (EncodableSequence)(object)items[offset + 4];
        keyType = SourceItem.FromObject((object)range[0]);
        valueType = SourceItem.FromObject((object)range[1]);
        mode = DistinguishedName.FromObject((object)items[offset + 5]);
        flags = ObjectPair.FromObject((object)items[offset + 6]);
        // The loop visits every element after flags, from the last back to the first. With offset
        // 0 and ten elements, i runs 3, 2, 1 and reads indexes 9, 8, 7. Unknown tag numbers are
        // ignored. A later item with the same tag is visited first, so the earlier item's value is
        // the one kept.
        for (int i = items.GetCount() - (offset + 6) - 1; i > 0; i--) {
            ResourceKey item = (object)items[offset + 6 + i] as ResourceKey;
            switch (item.GetKind()) {
            case 1:
                firstHandler = BitString.FromTagged(item, false);
                break;
            case 2:
                secondHandler = BitString.FromTagged(item, false);
                break;
            case 3:
                options = ExpressionTable.Create((object)item);
                break;
            }
        }
    }

    internal static ServiceCall FromObject(object value) {
        if (value is ServiceCall) {
            return (ServiceCall)value;
        }

        if (value != null) {
            return new ServiceCall(EncodableSequence.ParseObject(value));
        }

        return null;
    }

    /// <summary>
    /// Adds one to the stored value, so both an explicit 0 and the untagged default give 1.
    /// </summary>
    internal int GetDepth() {
        return (depthValue.ToBuffer().GetIntValue() + 1);
    }

    internal BinaryValue GetTypeRef() {
        return typeRef;
    }

    internal ValueNode GetVersion() {
        return version;
    }

    internal DistinguishedName GetKind() {
        return kind;
    }

    internal SourceItem GetKeyType() {
        return keyType;
    }

    internal SourceItem GetValueType() {
        return valueType;
    }

    internal DistinguishedName GetMode() {
        return mode;
    }

    internal ObjectPair GetFlags() {
        return flags;
    }

    internal BitString GetFirstHandler() {
        return firstHandler;
    }

    internal BitString GetSecondHandler() {
        return secondHandler;
    }

    internal ExpressionTable GetOptions() {
        return options;
    }

    public override EncodedValue GetMetadata() {
        return sequence;
    }
}
