/*
 * Gives fluent access to an ElementScope's content map: each getter reads one AttributeKey entry,
 * and each setter stores it through SetEntry and returns this instance for chaining. Root and
 * Reference are kept exclusive, so setting one clears the other and logs a debug message. Edge
 * values grow by merging rather than by replacement.
 */
using System;

public sealed class ExpressionBuilder2
	: ElementScope
{
	private static readonly ILogWriter logger = LogFactory.GetLogger(typeof(ExpressionBuilder2));

	/// <summary>
	/// Static aliases for the four AttributeKey ordinal values, exposed on this type.
	/// </summary>
	public static readonly AttributeKey
		PrimaryKind = AttributeKey.Primary,
		SecondaryKind = AttributeKey.Secondary,
		TertiaryKind = AttributeKey.Tertiary,
		QuaternaryKind = AttributeKey.Quaternary;

    public override AttributeKey GetKind() { return AttributeKey.Expression; }

	public Value GetRootNode()
	{
		return GetContent().Get(AttributeKey.Root);
	}

	public ExpressionBuilder2 SetRootNode(Value value)
	{
		// A Reference entry is removed before Root is stored, so the two are never both present
		// after this call.
		if (GetContent().Contains(AttributeKey.Reference))
		{
			GetContent().Remove(AttributeKey.Reference);
			logger.Debug(StringTable.GetString(-1702976836));
		}

		// A list whose first element is marked is only logged; the value is still stored.
		if (value.IsList() && ((NodeList)value).Get(0).IsMarked())
		{
			LogFactory.GetLogger(typeof(ExpressionBuilder2)).Debug(StringTable.GetString(-1702969622));
		}

		return (ExpressionBuilder2)SetEntry(AttributeKey.Root, value);
	}

    public ExpressionBuilder2 SetRootNode(NodeRef node) { return SetRootNode(node.GetContent()); }

    /// <summary>
    /// Despite its name, this removes the Root entry and returns this builder;
    /// SetAttribute(NodeHolder) uses it to clear Root.
    /// </summary>
    public ExpressionBuilder2 GetParentNode()
	{
		GetContent().Remove(AttributeKey.Root);
		return this;
	}

    public AttributeSet GetAttribute()
	{
		return GetContent().GetAttributeSet(AttributeKey.Reference);
	}

	/// <summary>
	/// Unlike the NodeHolder overload, this one leaves any Root entry in place.
	/// </summary>
	public ExpressionBuilder2 SetAttribute(AttributeSet attributes)
	{
        return (ExpressionBuilder2)SetEntry(AttributeKey.Reference, attributes);
	}

    public ExpressionBuilder2 SetAttribute(NodeHolder holder)
    {
		if (GetRootNode() != null)
		{
			GetParentNode();
			logger.Debug(StringTable.GetString(-1702976985));
		}

		return (ExpressionBuilder2)SetEntry(AttributeKey.Reference, holder.GetContent());
    }

    /// <summary>
    /// Removes the Reference entry, the counterpart of GetParentNode for Root.
    /// </summary>
    public ExpressionBuilder2 GetFirstChild()
    {
		GetContent().Remove(AttributeKey.Reference);
		return this;
    }

	public AttributeKey GetKindValue()
	{
		return GetContent().GetKey(AttributeKey.KindValue);
	}

	public ExpressionBuilder2 SetKindValue(AttributeKey kind)
	{
		return (ExpressionBuilder2)SetEntry(AttributeKey.KindValue, kind);
	}

    public AttributeSet GetTargetAttribute()
    {
		return GetContent().GetAttributeSet(AttributeKey.Target);
    }

    public ExpressionBuilder2 SetTargetAttribute(AttributeSet attributes)
	{
		return (ExpressionBuilder2)SetEntry(AttributeKey.Target, attributes);
	}

    public ExpressionBuilder2 SetTargetAttribute(NodeHolder holder)
	{
		return (ExpressionBuilder2)SetEntry(AttributeKey.Target, holder.GetContent());
	}

	public NodeList GetListNode()
	{
		return GetContent().GetList(AttributeKey.List);
	}

    public ExpressionBuilder2 SetListNode(NodeList list)
	{
		return (ExpressionBuilder2)SetEntry(AttributeKey.List, list);
	}

    public AttributeSet GetEdge()
	{
		return GetContent().GetAttributeSet(AttributeKey.Edge);
	}

    public ExpressionBuilder2 SetEdge(AttributeSet attributes)
	{
		return (ExpressionBuilder2)SetEntry(AttributeKey.Edge, attributes);
	}

	/// <summary>
	/// Reads the current Edge set, merges in the key with ValueMerger and stores the result, so
	/// repeated calls accumulate.
	/// </summary>
	public ExpressionBuilder2 AddEdge(AttributeKey key)
	{
		return SetEdge(ValueMerger.Merge(GetEdge(), key));
	}

	public ExpressionBuilder2 AddEdge(NodeList list)
	{
		return SetEdge(ValueMerger.Merge(GetEdge(), list));
	}
}
