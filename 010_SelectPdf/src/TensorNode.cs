/// <summary>
/// Builds a function-object node as a set of attributes. Each getter reads one AttributeKey from
/// GetAttributes. Each With method stores a value through SetValue and casts the returned builder
/// back to TensorNode, so calls can be chained. The first and third operands are treated as
/// alternatives: setting either while the other is present logs a message but still stores the
/// value, so both can end up set. WithOperator and ApplyOperand merge a new item into the second
/// scalar instead of replacing it. WithValues and WithFirstValues wrap raw floats in a NodeList
/// first.
/// </summary>
internal abstract class TensorNode : ElementBuilder
{
    /// <summary>
    /// Re-export the AttributeKey values so callers can reach them through this type.
    /// </summary>
    public static readonly AttributeKey PrimaryKind = AttributeKey.PrimaryKind;
    public static readonly AttributeKey SecondaryKind = AttributeKey.SecondaryKind;

    public static TensorNode CreateWeighted(ElementContext context, float[] values)
    {
        WeightedNode node = new WeightedNode(context, values);
        return node;
    }

    public static TensorNode CreateScaled(ElementContext context, float[] values)
    {
        ScaledNode node = new ScaledNode(context, values);
        return node;
    }

    public virtual NodeList GetFirstOperand()
    {
        NodeList operand = GetAttributes().GetNodeList(AttributeKey.FirstOperand);
        return operand;
    }

    public virtual TensorNode WithFirstOperand(NodeList operand)
    {
        // Logged at Warn level; the reverse order in WithThirdOperand logs at Info instead.
        if (GetAttributes().ContainsKey(AttributeKey.ThirdOperand))
        {
            LogFactory.GetLogger(GetType()).Warn(StringTable.GetString(-1702977158));
        }
        // The cast assumes SetValue returns a TensorNode; any other builder type would throw
        // InvalidCastException.
        TensorNode result = (TensorNode)SetValue(AttributeKey.FirstOperand, operand);
        return result;
    }

    public virtual TensorNode WithFirstValues(float[] values)
    {
        if (GetAttributes().ContainsKey(AttributeKey.ThirdOperand))
        {
            LogFactory.GetLogger(GetType()).Warn(StringTable.GetString(-1702977158));
        }
        TensorNode result = (TensorNode)SetValue(AttributeKey.FirstOperand, new NodeList(values));
        return result;
    }

    public virtual NodeList GetSecondOperand()
    {
        NodeList operand = GetAttributes().GetNodeList(AttributeKey.SecondOperand);
        return operand;
    }

    public virtual TensorNode WithSecondOperand(NodeList operand)
    {
        TensorNode result = (TensorNode)SetValue(AttributeKey.SecondOperand, operand);
        return result;
    }

    public virtual AttributeSet GetFirstScalar()
    {
        AttributeSet scalar = GetAttributes().GetAttributeSet(AttributeKey.FirstScalar);
        return scalar;
    }

    public virtual TensorNode WithFirstScalar(AttributeSet scalar)
    {
        TensorNode result = (TensorNode)SetValue(AttributeKey.FirstScalar, scalar);
        return result;
    }

    public virtual NodeList GetThirdOperand()
    {
        NodeList operand = GetAttributes().GetNodeList(AttributeKey.ThirdOperand);
        return operand;
    }

    public virtual TensorNode WithThirdOperand(NodeList operand)
    {
        if (GetAttributes().ContainsKey(AttributeKey.FirstOperand))
        {
            LogFactory.GetLogger(GetType()).Info(StringTable.GetString(-1702977234));
        }
        TensorNode result = (TensorNode)SetValue(AttributeKey.ThirdOperand, operand);
        return result;
    }

    public virtual AttributeSet GetSecondScalar()
    {
        AttributeSet scalar = GetAttributes().GetAttributeSet(AttributeKey.SecondScalar);
        return scalar;
    }

    public virtual TensorNode WithSecondScalar(AttributeSet scalar)
    {
        TensorNode result = (TensorNode)SetValue(AttributeKey.SecondScalar, scalar);
        return result;
    }

    public virtual TensorNode WithOperator(AttributeKey key)
    {
        // Hands the stored second scalar and key to ValueMerger.Merge; whatever Merge returns
        // replaces the attribute through WithSecondScalar.
        AttributeSet current = GetSecondScalar();
        TensorNode result = WithSecondScalar(ValueMerger.Merge(current, key));
        return result;
    }

    public virtual TensorNode ApplyOperand(NodeList operand)
    {
        AttributeSet current = GetSecondScalar();
        TensorNode result = WithSecondScalar(ValueMerger.Merge(current, operand));
        return result;
    }

    public virtual AttributeSet GetThirdScalar()
    {
        AttributeSet scalar = GetAttributes().GetAttributeSet(AttributeKey.ThirdScalar);
        return scalar;
    }

    public virtual TensorNode WithThirdScalar(AttributeSet scalar)
    {
        TensorNode result = (TensorNode)SetValue(AttributeKey.ThirdScalar, scalar);
        return result;
    }

    public virtual ColorValue2 GetDimensions()
    {
        // Unlike the other getters, the stored list is converted with ColorConverter.ToColor
        // rather than returned as a NodeList.
        ColorValue2 dimensions = ColorConverter.ToColor(GetAttributes().GetNodeList(AttributeKey.Dimensions));

        return dimensions;
    }

    public virtual TensorNode WithDimensions(NodeList dimensions)
    {
        TensorNode result = (TensorNode)SetValue(AttributeKey.Dimensions, dimensions);
        return result;
    }

    public virtual TensorNode WithValues(float[] values)
    {
        // Float values go through WithDimensions, so they land under the same Dimensions key.
        TensorNode result = WithDimensions(new NodeList(values));
        return result;
    }
}
