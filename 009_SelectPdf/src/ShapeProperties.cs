/*
 * Holds shape settings in fields and turns them into a property dictionary. A changing handler
 * attached in the constructor calls WriteValues whenever the dictionary raises its changing event,
 * so field values reach the dictionary at that point, not when each setter runs. WriteValues adds
 * entries only for fields that are set, non-empty or positive, plus either a name-based pair of
 * entries or the dash pattern array. The dictionary is handed out through Values and
 * ISource.Provide.
 */
using System;

internal sealed class ShapeProperties : ISource
{
	private AnnotationStyle hyperlink;
	private ElementList quadPoints;
	private float[] border;
	private ActionBinding borderStyle;
	private NodeList color;
	private DimensionStyle action;
	private ShadowStyle destination;
	private bool noView;
	private float flags;
	private string highlighting;
	private string name;
	private string uri;

	/// <summary>
	/// Created by the field initializer so that InitializeHandlers, called from the constructor,
	/// can attach its handler to it.
	/// </summary>
	private PropertyBag3 value = new PropertyBag3();

	public ShapeProperties()
	{
		InitializeHandlers();
		color = new NodeList();
		quadPoints = new ElementList();
	}

	public AnnotationStyle Fill()
	{
		return hyperlink;
	}

	public void Fill(AnnotationStyle value)
	{
		hyperlink = value;
	}

	public float[] DashPattern()
	{
		return border;
	}

	/// <summary>
	/// Null is accepted; a non-null array must hold at least 12 values, and the check runs before
	/// the field is assigned.
	/// </summary>
	public void DashPattern(float[] value)
	{
		if (value != null)
		{
			if (value.Length < 12)
			{
				throw new ArgumentOutOfRangeException(StringResolver.Decode(-75574411),
					StringResolver.Decode(-75574486));
			}
		}
		border = value;
	}

	public float Opacity()
	{
		return flags;
	}

	public void Opacity(float value)
	{
		flags = value;
	}

	public ElementList Strokes()
	{
		return quadPoints;
	}

	public string Name()
	{
		return highlighting;
	}

	public void Name(string value)
	{
		highlighting = value;
	}

	public string Text()
	{
		return name;
	}

	public void Text(string value)
	{
		name = value;
	}

	public ActionBinding Clip()
	{
		return borderStyle;
	}

	public void Clip(ActionBinding value)
	{
		borderStyle = value;
	}

	public NodeList Markers()
	{
		return color;
	}

	public DimensionStyle Shadow()
	{
		return action;
	}

	public void Shadow(DimensionStyle value)
	{
		action = value;
	}

	public ShadowStyle Gradient()
	{
		return destination;
	}

	public void Gradient(ShadowStyle value)
	{
		destination = value;
	}

	public bool IsLocked()
	{
		return noView;
	}

	public void IsLocked(bool value)
	{
		noView = value;
	}

	public string Kind()
	{
		return uri;
	}

	public void Kind(string value)
	{
		uri = value;
	}

	internal PropertyBag3 Values()
	{
		return value;
	}

	protected void InitializeHandlers()
	{
		value.AddChangingHandler(new FrameHandler(Prepare));
		Values()[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75575062));
	}

	private void Prepare(object sender, ContextEventArgs2 args)
	{
		WriteValues();
	}

	/// <summary>
	/// Each text entry is written only for a string that is non-null and non-empty.
	/// </summary>
	protected void WriteValues()
	{
		if (highlighting != null && highlighting.Length > 0)
		{
			Values()[StringResolver.Decode(-75575065)] = new TextValue(highlighting);
		}

		if (name != null && name.Length > 0)
		{
			Values()[StringResolver.Decode(-75575044)] = new TextValue(name);
		}

		// A non-empty Kind selects the name-based branch; otherwise a dash pattern is required and
		// copied value by value into a number array, so the call throws when neither is set.
		if (uri != null && uri.Length > 0)
		{
			Values()[StringResolver.Decode(-75575051)] = new PdfName(StringResolver.Decode(-75575166));
			Values()[StringResolver.Decode(-75575144)] = new PdfName(uri);
		}
		else
		{
			if (border == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75575126),
                    StringResolver.Decode(-75575120));
			}
			Values()[StringResolver.Decode(-75575051)] = new PdfName(StringResolver.Decode(-75685696));

			ObjectArray2 arr = new ObjectArray2();
			for (int i = 0; i < border.Length; i++)
			{
				arr.Insert(i, new NumericValue(border[i]));
			}

			Values().SetEntry(StringResolver.Decode(-75575293), new ObjectArray2(arr));
		}

		// Zero or negative opacity writes no entry.
		if (flags > 0)
		{
			Values().SetEntry(StringResolver.Decode(-75575271), new NumericValue(flags));
		}

		if (action != null)
		{
			Values()[StringResolver.Decode(-75685735)] = new ValueReference(action);
		}

		if (hyperlink != null)
		{
			Values()[StringResolver.Decode(-75575274)] = new ValueReference(hyperlink);
		}

		if (destination != null)
		{
			Values()[StringResolver.Decode(-75575249)] = new ValueReference(destination);
		}

		if (borderStyle != null)
		{
			Values()[StringResolver.Decode(-75575260)] = new ValueReference(borderStyle);
		}

		// Each list item is wrapped as a reference, keeping the list order.
		if (quadPoints != null && quadPoints.Count > 0)
		{
			ObjectArray2 arr = new ObjectArray2();
			for (int i = 0; i < quadPoints.Count; i++)
			{
				arr.Insert(i, new ValueReference(quadPoints[i]));
			}

			Values().SetEntry(StringResolver.Decode(-75575235), new ObjectArray2(arr));
		}

		if (color != null && color.Count > 0)
		{
			ObjectArray2 arr = new ObjectArray2();
			for (int i = 0; i < color.Count; i++)
			{
				arr.Insert(i, new ValueReference(color[i]));
			}
			Values().SetEntry(StringResolver.Decode(-75574838), new ObjectArray2(arr));
		}

		// Written on every call, whatever the locked flag holds.
		Values().SetEntry(StringResolver.Decode(-75574845), new AnnotationItem(noView));
	}

	PdfObject2 ISource.Provide()
	{
		return value;
	}
}
