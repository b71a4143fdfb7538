/// <summary>
/// Builder for afjc nodes that reads and writes entries of its lqq() attribute set. Each setter
/// stores through fuj and casts the result back, so calls can be chained. WithKey and
/// WithCollection merge a key or list into the current name node with ValueMerger.yqr and store the
/// merged set. WithFloats wraps the array in a NodeList under the same key GetSchema reads, and
/// GetSchema converts it with ColorConverter.odz.
/// </summary>
internal sealed class ValueBuilder2 : ElementBuilder
{
    public override AttributeKey GetNodeKind()
    {
        return AttributeKey.afjc;
    }

    public AttributeSet GetNameNode()
    {
        return lqq().aagu(AttributeKey.aemt);
    }

    public ValueBuilder2 SetNameNode(AttributeSet value)
    {
        return (ValueBuilder2)fuj(AttributeKey.aemt, value);
    }

    public ValueBuilder2 WithKey(AttributeKey key)
    {
        return SetNameNode(ValueMerger.yqr(GetNameNode(), key));
    }

    public ValueBuilder2 WithCollection(NodeList list)
    {
        return SetNameNode(ValueMerger.yqr(GetNameNode(), list));
    }

    public NodeList GetValueList()
    {
        return lqq().aags(AttributeKey.afgb);
    }

    public ValueBuilder2 SetValueList(NodeList list)
    {
        return (ValueBuilder2)fuj(AttributeKey.afgb, list);
    }

    public AttributeSet GetTypeNode()
    {
        return lqq().aagu(AttributeKey.aelu);
    }

    public ValueBuilder2 SetTypeNode(AttributeSet value)
    {
        return (ValueBuilder2)fuj(AttributeKey.aelu, value);
    }

    public ColorValue2 GetSchema()
    {
        return ColorConverter.odz(lqq().aags(AttributeKey.aewo));
    }

    public ValueBuilder2 SetDetails(NodeList list)
    {
        return (ValueBuilder2)fuj(AttributeKey.aewo, list);
    }

    public ValueBuilder2 WithFloats(float[] values)
    {
        return SetDetails(new NodeList(values));
    }
}
