/// <summary>
/// Typed accessors over the node's attribute set, each reading or writing one AttributeKey entry.
/// Getters for numbers and the visibility flag fall back to 0 or false when the attribute is
/// absent, so an unset value cannot be told apart from an explicit zero or false. Setters return
/// the result of SetValue cast to SceneNode, so calls can be chained. Array overloads wrap the
/// floats in a NodeList before storing them.
/// </summary>
internal sealed class SceneNode : ElementBuilder
{
	public override AttributeKey GetKind4()
	{
		// Reports the Node key as this builder's kind.
		return AttributeKey.Node;
	}

	public NodeList GetPosition()
	{
		return GetAttributes().GetList(AttributeKey.Position);
	}

	public AttributeSet GetRotation()
	{
		return GetAttributes().GetAttributeSet(AttributeKey.Rotation);
	}

	public SceneNode SetRotation(AttributeSet rotation)
	{
		return (SceneNode)SetValue(AttributeKey.Rotation, rotation);
	}

	public SceneNode SetKind2(AttributeKey kind)
	{
		return SetRotation(ValueMerger.Merge(GetRotation(), kind));
	}

	public SceneNode SetPosition2(NodeList values)
	{
		return SetRotation(ValueMerger.Merge(GetRotation(), values));
	}

	public NodeList GetScale()
	{
		return GetAttributes().GetList(AttributeKey.Scale);
	}

	public SceneNode SetPosition(NodeList values)
	{
		return (SceneNode)SetValue(AttributeKey.Scale, values);
	}

	public ColorValue2 GetColor()
	{
		// The stored list is converted by ColorConverter rather than returned as a raw list.
		return ColorConverter.FromList(GetAttributes().GetList(AttributeKey.Color));
	}

	public SceneNode SetScale(NodeList values)
	{
		return (SceneNode)SetValue(AttributeKey.Color, values);
	}

	public SceneNode SetPositionValues(float[] values)
	{
		return SetScale(new NodeList(values));
	}

	public float GetOpacity()
	{
		NumberValue number = GetAttributes().GetNumber(AttributeKey.Opacity);
		if (number != null)
		{
			return number.ToFloat();
		}
		return 0f;
	}

	public SceneNode SetOpacity(float opacity)
	{
		// The float is wrapped in a NumberValue, which GetOpacity reads back with ToFloat.
		return (SceneNode)SetValue(AttributeKey.Opacity, new NumberValue(opacity));
	}

	public float GetWidth()
	{
		NumberValue number = GetAttributes().GetNumber(AttributeKey.Width);
		if (number != null)
		{
			return number.ToFloat();
		}
		return 0f;
	}

	public SceneNode SetWidth(float width)
	{
		return (SceneNode)SetValue(AttributeKey.Width, new NumberValue(width));
	}

	public float GetHeight()
	{
		NumberValue number = GetAttributes().GetNumber(AttributeKey.Height);
		if (number != null)
		{
			return number.ToFloat();
		}
		return 0f;
	}

	public SceneNode SetHeight(float height)
	{
		return (SceneNode)SetValue(AttributeKey.Height, new NumberValue(height));
	}

	public bool IsVisible()
	{
		BooleanValue flag = GetAttributes().GetBoolean(AttributeKey.Visible);
		if (flag == null)
		{
			return false;
		}
		return flag.GetValue();
	}

	public SceneNode SetVisible(bool visible)
	{
		// The flag is wrapped by BooleanValue.FromBool and read back in IsVisible through
		// GetValue.
		return (SceneNode)SetValue(AttributeKey.Visible, BooleanValue.FromBool(visible));
	}

	public AttributeKey GetKind2()
	{
		return GetAttributes().GetKey(AttributeKey.Kind);
	}

	public SceneNode SetKind3(AttributeKey kind)
	{
		return (SceneNode)SetValue(AttributeKey.Kind, kind);
	}

	public AttributeSet GetDirection()
	{
		return GetAttributes().GetAttributeSet(AttributeKey.Direction);
	}

	public SceneNode SetDirection(AttributeSet direction)
	{
		return (SceneNode)SetValue(AttributeKey.Direction, direction);
	}

	public NodeList GetOrigin()
	{
		return GetAttributes().GetList(AttributeKey.Origin);
	}

	public SceneNode SetOrigin(NodeList values)
	{
		return (SceneNode)SetValue(AttributeKey.Origin, values);
	}

	public SceneNode SetOriginValues(float[] values)
	{
		// Goes through SetOrigin, so it stores the same Origin attribute as the list overload.
		return SetOrigin(new NodeList(values));
	}
}
