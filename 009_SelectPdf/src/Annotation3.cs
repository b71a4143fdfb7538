/*
 * Wraps an annotation's property dictionary: getters mostly re-read entries on each call, and
 * setters write entries and set flags or the dirty mark, with some values kept in fields.
 * Rectangles are stored with Y counted from the bottom and are flipped against the height of the
 * owner's size on every read and write, so the owner must be set before any bounds are changed.
 * DrawContent paints a popup header and a body, taking text runs from ParseRuns when the XML entry
 * it reads is present. BuildOutline turns a polygon into a ring of overlapping arcs that it fills
 * and strokes. AttachToPage links the annotation's node to its page.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Xml;

/// <summary>
/// Most members read or write entries of the bag given to the constructor; that bag is reached
/// through GetProperties(), except in ReadFloat.
/// </summary>
internal class Annotation3 : SerializableNode
{
	private WaveSource source;

	private PropertyBag3 properties;

	private DocumentWriter2 writer;

	private DeviceColor fillColor;

	private string text;

	/// <summary>
	/// The empty string means "not loaded yet", so GetCachedText reads the dictionary until a
	/// non-empty value is found.
	/// </summary>
	private string cachedText = string.Empty;

	private string label;

	private string footnote;

	private DateTime modified;

	private DateTime endDate;

	private DeviceColor strokeColor;

	/// <summary>
	/// Starts at 1 so ReadOpacity returns fully opaque when the dictionary has no opacity entry.
	/// </summary>
	private float opacity = 1f;

	/// <summary>
	/// Set by every SetBounds call, including calls made through SetLocation and SetSize.
	/// </summary>
	internal bool boundsChanged;

	private ColorSource2 border;

	/// <summary>
	/// Once true, GetEndDate returns the field even if the entry was missing, so a missing end date
	/// is read only once.
	/// </summary>
	private bool endDateLoaded;

	internal bool opacityChanged;

	/// <summary>
	/// Stays true once either border key has been seen; IsFlagged never sets it back to false.
	/// </summary>
	private bool flagged;

	internal SelectionSet selection;

	internal SelectionSet secondarySelection;

	/// <summary>
	/// Keeps its own reference to the bag, which ReadFloat uses instead of GetProperties().
	/// </summary>
	internal Annotation3(PropertyBag3 a, DocumentWriter2 c)
		: base(a, c)
	{
		properties = a;
		writer = c;
	}

	public override DeviceColor FillColor()
	{
		// The fillColor field written by SetFillColor is not consulted here; the value always
		// comes from the dictionary.
		return ReadFillColor();
	}

	public override void SetFillColor(DeviceColor a)
	{
		base.SetFillColor(a);
		fillColor = a;
	}

	public override float Opacity()
	{
		return ReadOpacity();
	}

	public override void SetOpacity(float a)
	{
		// Accepts 0 to 1 inclusive; for example 1.2 throws before the field or the dictionary is
		// touched.
		if (a < 0f || a > 1f)
		{
			throw new ArgumentException(StringResolver.Decode(-75575786));
		}
		opacity = a;
		GetProperties().SetFloat(StringResolver.Decode(-75519493), opacity);
		opacityChanged = true;
	}

	public override DeviceColor StrokeColor()
	{
		return ReadStrokeColor();
	}

	public override void SetStrokeColor(DeviceColor a)
	{
		strokeColor = a;
		// A fully transparent colour removes the entry instead of writing one, so ReadStrokeColor
		// then returns DeviceColor.GetEmpty().
		if (strokeColor.GetAlphaByte() != 0)
		{
			GetProperties().SetEntry(StringResolver.Decode(-75574636), strokeColor.ToRgbComponents());
		}
		else if (GetProperties().ContainsKey2(StringResolver.Decode(-75574636)))
		{
			GetProperties().Remove(StringResolver.Decode(-75574636));
		}
	}

	public override string Text()
	{
		// A null or empty cached value makes every call go back to ReadText, which caches any text
		// it finds.
		if (string.IsNullOrEmpty(text))
		{
			return ReadText();
		}
		return text;
	}

	public override void SetText(string a)
	{
		base.SetText(a);
		text = a;
	}

	public override string Label()
	{
		// Re-reads on every call and overwrites the field, so a label set earlier is replaced by
		// what the dictionary holds.
		return label = ReadLabel();
	}

	public override void SetLabel(string a)
	{
		label = a;
		GetProperties().SetText(StringResolver.Decode(-75685771), label);
	}

	public override string Footnote()
	{
		return footnote = ReadFootnote();
	}

	public override void SetFootnote(string a)
	{
		footnote = a;
		GetProperties().SetText(StringResolver.Decode(-75575612), footnote);
	}

	public override DateTime Modified()
	{
		return ReadModified();
	}

	public override void SetModified(DateTime a)
	{
		modified = a;
		GetProperties().SetDate(StringResolver.Decode(-75685696), modified);
	}

	public DateTime GetEndDate()
	{
		// After the first read, the field is returned even when it still holds the DateTime
		// default.
		if (endDateLoaded)
		{
			return endDate;
		}
		return ReadEndDate();
	}

	public string GetCachedText()
	{
		// Throws if the entry exists but is not a TextValue; when the entry is missing, the empty
		// sentinel is returned and the next call checks again.
		if (cachedText == string.Empty && GetProperties().ContainsKey2(StringResolver.Decode(-75578705)))
		{
			TextValue textValue = GetProperties().GetValue(StringResolver.Decode(-75578705)) as TextValue;
			cachedText = textValue.acky();
		}
		return cachedText;
	}

	public void SetCachedText(string a)
	{
		// Callers can't store the empty sentinel, which keeps "not loaded" distinct from a real
		// value.
		if (a == null || a == string.Empty)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75563990));
		}
		// Writes only on change, so setting the same text twice leaves the dictionary entry
		// untouched.
		if (cachedText != a)
		{
			cachedText = a;
			GetProperties()[StringResolver.Decode(-75578705)] = new TextValue(cachedText);
		}
	}

	public override RectangleF Bounds()
	{
		RectangleF rectangleF = ReadBounds(GetProperties(), GetResolver());
		if (GetOwner() != null)
		{
			// A rectangle with both Y and Height at zero is left at Y = 0 rather than flipped to
			// the top of the page.
			if (rectangleF.Y == 0f && rectangleF.Height == 0f)
			{
				rectangleF.Y += rectangleF.Height;
			}
			else
			{
				// Converts the bottom-up Y to a top-down one: with a height of 792, stored Y 700
				// and height 50 give 792 - 750 = 42.
				SizeF pageSize = GetOwner().__n2233a72ebfd72adeb1235ea9();
				rectangleF.Y = pageSize.Height - (rectangleF.Y + rectangleF.Height);
			}
		}
		else
		{
			// Without an owner no page height is known, so the rectangle is only shifted down by
			// its own height.
			rectangleF.Y -= rectangleF.Height;
		}
		return rectangleF;
	}

	public override void SetBounds(RectangleF a)
	{
		// The flag is raised before the empty check, so it stays set even when the call throws.
		boundsChanged = true;
		if (a == RectangleF.Empty)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75563581));
		}
		// Inverse of Bounds: X 10, Y 42, W 100, H 50 on a height of 792 give the array [10, 700,
		// 110, 750].
		float pageHeight = GetOwner().__n2233a72ebfd72adeb1235ea9().Height;
		NumericValue[] vals = new NumericValue[4];
		vals[0] = new NumericValue(a.X);
		vals[1] = new NumericValue(pageHeight - (a.Y + a.Height));
		vals[2] = new NumericValue(a.X + a.Width);
		vals[3] = new NumericValue(pageHeight - a.Y);
		PropertyBag3 propertyBag = GetProperties();
		// When this node has no rectangle entry, or has the parent key that ReadBounds checks
		// first, the write goes to the scope found by FindParentScope.
		if (!propertyBag.ContainsKey2(StringResolver.Decode(-75575781)) || propertyBag.ContainsKey2(StringResolver.Decode(-75619268)))
		{
			propertyBag = FindParentScope(GetProperties(), GetResolver());
		}
		propertyBag.SetArray(StringResolver.Decode(-75575781), vals);
		SetDirty(true);
	}

	public override ColorSource2 Border()
	{
		// Loaded once and written back under the key ReadBorder checks first, so after the first
		// call IsFlagged returns true.
		if (border == null)
		{
			border = ReadBorder();
			GetProperties().SetWrapped(StringResolver.Decode(-75574190), border);
		}
		return border;
	}

	public override void SetBorder(ColorSource2 a)
	{
		base.SetBorder(a);
		SetDirty(true);
	}

	public override PointF Location()
	{
		// Goes through Bounds, so the location is in top-down coordinates.
		return Bounds().Location;
	}

	public override void SetLocation(PointF a)
	{
		// Keeps the current size and moves only the origin; the round trip through Bounds and
		// SetBounds applies both Y flips.
		RectangleF rectangleF = Bounds();
		SetBounds(new RectangleF(a, rectangleF.Size));
	}

	public override SizeF Size()
	{
		return Bounds().Size;
	}

	public override void SetSize(SizeF a)
	{
		// Keeps the current top-down location and replaces only the size.
		RectangleF rectangleF = Bounds();
		SetBounds(new RectangleF(rectangleF.Location, a));
	}

	public override AnnotationFlags Alignment()
	{
		return ReadAlignment();
	}

	public override void SetAlignment(AnnotationFlags a)
	{
		base.SetAlignment(a);
		SetDirty(true);
	}

	internal bool IsFlagged()
	{
		// Either border key counts; the result is cached in the flagged field.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75574190)) || GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
		{
			flagged = true;
		}
		return flagged;
	}

	internal DataStamp ReadStatus()
	{
		// None is returned when the key is absent or its value is not text; any text that matches
		// none of the listed values gives Unknown.
		DataStamp result = DataStamp.None;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75579202)))
		{
			TextValue textValue = GetProperties().GetValue(StringResolver.Decode(-75579202)) as TextValue;
			if (textValue != null)
			{
				string state = textValue.acky();
				if (state == StringResolver.Decode(-75522985))
				{
					result = DataStamp.None;
				}
				else if (state == StringResolver.Decode(-75563635))
				{
					result = DataStamp.Marked;
				}
				else if (state == StringResolver.Decode(-75681311))
				{
					result = DataStamp.Accepted;
				}
				else if (state == StringResolver.Decode(-75563565))
				{
					result = DataStamp.Rejected;
				}
				else if (state == StringResolver.Decode(-75563550))
				{
					result = DataStamp.Unmarked;
				}
				else if (state == StringResolver.Decode(-75563523))
				{
					result = DataStamp.Cancelled;
				}
				else if (state == StringResolver.Decode(-75668980))
				{
					result = DataStamp.Completed;
				}
				else
				{
					result = DataStamp.Unknown;
				}
			}
		}
		return result;
	}

	internal Bounds2 ReadReviewState()
	{
		// Unlike ReadStatus, text that matches no listed value leaves the result at None.
		Bounds2 result = Bounds2.None;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75579318)))
		{
			TextValue textValue = GetProperties().GetValue(StringResolver.Decode(-75579318)) as TextValue;
			if (textValue != null)
			{
				string state = textValue.acky();
				if (state == StringResolver.Decode(-75563618))
				{
					result = Bounds2.Review;
				}
				else if (state == StringResolver.Decode(-75563635))
				{
					result = Bounds2.Marked;
				}
			}
		}
		return result;
	}

	private string ReadText()
	{
		// Callout annotations take their text from GetContents instead of the dictionary.
		if (this is CalloutAnnotation)
		{
			text = (this as CalloutAnnotation).GetContents();
			return text;
		}
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75671123)))
		{
			// The value may be stored indirectly, so it is unwrapped before the TextValue cast.
			TextValue textValue = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75671123))) as TextValue;
			if (textValue != null)
			{
				text = textValue.acky().ToString();
			}
			return text;
		}
		return string.Empty;
	}

	private string ReadLabel()
	{
		string result = null;
		// The first key takes priority, so a value stored there hides one written by SetLabel
		// under the second key.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75526426)))
		{
			result = (GetProperties().GetValue(StringResolver.Decode(-75526426)) as TextValue).acky();
		}
		else if (GetProperties().ContainsKey2(StringResolver.Decode(-75685771)))
		{
			result = (GetProperties().GetValue(StringResolver.Decode(-75685771)) as TextValue).acky();
		}
		return result;
	}

	private string ReadFootnote()
	{
		string result = null;
		// Same priority order as ReadLabel: the key SetFootnote writes is only the fallback.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75526513)))
		{
			result = (GetProperties().GetValue(StringResolver.Decode(-75526513)) as TextValue).acky();
		}
		else if (GetProperties().ContainsKey2(StringResolver.Decode(-75575612)))
		{
			result = (GetProperties().GetValue(StringResolver.Decode(-75575612)) as TextValue).acky();
		}
		return result;
	}

	private DateTime ReadModified()
	{
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75526568)) || GetProperties().ContainsKey2(StringResolver.Decode(-75685696)))
		{
			// The first key wins; the key SetModified writes is read only when the first cast
			// gives null.
			TextValue textValue = GetProperties().GetValue(StringResolver.Decode(-75526568)) as TextValue;
			if (textValue == null)
			{
				textValue = GetProperties().GetValue(StringResolver.Decode(-75685696)) as TextValue;
			}
			modified = GetProperties().arpp(textValue);
		}
		// With neither key present, this returns the last value set or the DateTime default.
		return modified;
	}

	private DateTime ReadEndDate()
	{
		// Marked as loaded before reading, so a missing entry is not looked up again.
		endDateLoaded = true;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75526475)))
		{
			TextValue textValue = GetProperties().GetValue(StringResolver.Decode(-75526475)) as TextValue;
			endDate = GetProperties().arpp(textValue);
		}
		return endDate;
	}

	private RectangleF ReadBounds(PropertyBag3 a, DocumentWriter2 c)
	{
		ObjectArray2 rectangle = null;
		// When this key is present, the rectangle is taken from the scope FindParentScope returns,
		// not from this node.
		if (a.ContainsKey2(StringResolver.Decode(-75619268)))
		{
			PropertyBag3 parent = FindParentScope(a, c);
			if (parent.ContainsKey2(StringResolver.Decode(-75575781)))
			{
				rectangle = c.WriteObject(parent.GetValue(StringResolver.Decode(-75575781))) as ObjectArray2;
			}
		}
		else if (a.ContainsKey2(StringResolver.Decode(-75575781)))
		{
			rectangle = c.WriteObject(a.GetValue(StringResolver.Decode(-75575781))) as ObjectArray2;
		}
		// Throws a NullReferenceException when no rectangle entry was found.
		return rectangle.GetBounds();
	}

	private ColorSource2 ReadBorder()
	{
		// A three-number array sets the three components directly from its items.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75574190)))
		{
			ObjectArray2 values = GetProperties().GetValue(StringResolver.Decode(-75574190)) as ObjectArray2;
			float first = (values[0] as NumericValue).FloatValue();
			float second = (values[1] as NumericValue).FloatValue();
			float third = (values[2] as NumericValue).FloatValue();
			border = new ColorSource2(first, second, third);
			border.SetBlue(third);
			border.SetRed(first);
			border.SetGreen(second);
		}
		else if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
		{
			// A style dictionary, whether reached through a reference or stored inline, gives a
			// single width that is copied into all three components.
			if (GetProperties().GetValue(StringResolver.Decode(-75575025)) as ValueReference != null)
			{
				ValueReference reference = GetProperties().GetValue(StringResolver.Decode(-75575025)) as ValueReference;
				PropertyBag3 style = reference.GetValue() as PropertyBag3;
				if (style.ContainsKey2(StringResolver.Decode(-75685414)))
				{
					float width = (style.GetValue(StringResolver.Decode(-75685414)) as NumericValue).FloatValue();
					border = new ColorSource2();
					border.SetBlue(width);
					border.SetRed(width);
					border.SetGreen(width);
				}
			}
			else if (GetProperties().GetValue(StringResolver.Decode(-75575025)) is PropertyBag3)
			{
				PropertyBag3 style = GetProperties().GetValue(StringResolver.Decode(-75575025)) as PropertyBag3;
				if (style != null && style.ContainsKey2(StringResolver.Decode(-75685414)))
				{
					// The inline branch reads the width with FloatValue, like the reference branch.
					float width = (style.GetValue(StringResolver.Decode(-75685414)) as NumericValue).FloatValue();
					border = new ColorSource2();
					border.SetBlue(width);
					border.SetRed(width);
					border.SetGreen(width);
				}
			}
		}
		else
		{
			border = new ColorSource2();
		}
		// When a style dictionary exists but has no width entry, this still yields a default
		// border.
		if (border == null)
		{
			border = new ColorSource2();
		}
		return border;
	}

	private DeviceColor ReadFillColor()
	{
		DeviceColor result = new DeviceColor(Color.Empty);
		ObjectArray2 components = null;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75684922)))
		{
			components = GetProperties().GetValue(StringResolver.Decode(-75684922)) as ObjectArray2;
		}
		// Each component in 0–1 is scaled to 0–255 and rounded; 0.5 gives 127.5, which Math.Round
		// takes to the even value 128.
		if (components != null && components.GetChildren().Count > 0)
		{
			byte red = (byte)Math.Round((double)((components[0] as NumericValue).FloatValue() * 255f));
			byte green = (byte)Math.Round((double)((components[1] as NumericValue).FloatValue() * 255f));
			byte blue = (byte)Math.Round((double)((components[2] as NumericValue).FloatValue() * 255f));
			result = new DeviceColor(red, green, blue);
		}
		return result;
	}

	private float ReadOpacity()
	{
		// When the entry is absent, the last stored value is returned, which starts at 1.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75519493)))
		{
			opacity = ReadFloat(StringResolver.Decode(-75519493));
		}
		return opacity;
	}

	private float ReadFloat(string a)
	{
		float result = 0f;
		// A missing or non-numeric entry gives 0.
		NumericValue numericValue = properties.GetValue(a) as NumericValue;
		if (numericValue != null)
		{
			result = numericValue.FloatValue();
		}
		return result;
	}

	private DeviceColor ReadStrokeColor()
	{
		DeviceColor result = DeviceColor.GetEmpty();
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75574636)))
		{
			ObjectArray2 components = GetProperties().GetValue(StringResolver.Decode(-75574636)) as ObjectArray2;
			byte red = (byte)Math.Round((double)((components[0] as NumericValue).FloatValue() * 255f));
			byte green = (byte)Math.Round((double)((components[1] as NumericValue).FloatValue() * 255f));
			byte blue = (byte)Math.Round((double)((components[2] as NumericValue).FloatValue() * 255f));
			result = new DeviceColor(red, green, blue);
		}
		return result;
	}

	private AnnotationFlags ReadAlignment()
	{
		AnnotationFlags result = AnnotationFlags.Default;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75684969)))
		{
			// The stored number is cast straight to AnnotationFlags, so any bits are kept as they
			// are.
			result = (AnnotationFlags)(SerializableNode.ResolveValue(GetProperties(), writer, StringResolver.Decode(-75684969), false) as NumericValue).IntValue();
		}
		return result;
	}

	/// <summary>
	/// Sums (x2 - x1)(y2 + y1) over all edges, wrapping from the last point to the first. For
	/// (0,0),(1,0),(1,1),(0,1) the sum is -2, so this returns false.
	/// </summary>
	private bool IsClockwise(PointF[] a)
	{
		double sum = 0.0;
		int index = 0;
		while (index < a.Length)
		{
			PointF current = a[index];
			PointF next = a[(index + 1) % a.Length];
			sum += (next.X - current.X) * (next.Y + current.Y);
			index++;
		}
		return sum > 0.0;
	}

	private PointF ComputeArcAngles(PointF a, PointF c, float e)
	{
		float dx = c.X - a.X;
		float dy = c.Y - a.Y;
		float distance = (float)Math.Sqrt((double)(dx * dx + dy * dy));
		// Half the distance between the centres divided by the radius is the cosine of the angle
		// where the two circles cross; it is clamped because Acos needs a value in [-1, 1].
		float ratio = (float)(0.5 * distance / e);
		if (ratio < -1f)
		{
			ratio = -1f;
		}
		if (ratio > 1f)
		{
			ratio = 1f;
		}
		float direction = (float)Math.Atan2((double)dy, (double)dx);
		float spread = (float)Math.Acos((double)ratio);
		// Converts radians to degrees. For a=(0,0), c=(10,0), e=10: direction 0, spread 60°, so
		// the result is (-60, 240).
		return new PointF((float)((direction - spread) * 57.29577951308232), (float)((3.141592653589793 + direction + spread) * 57.29577951308232));
	}

	internal void BuildOutline(PageCanvas canvas, CloneableNode fill, Pen2 pen, float radius, float intensity, PointF[] points, bool flipY)
	{
		// Points are reversed into the other winding so that the arcs bulge outward in a
		// consistent direction.
		if (IsClockwise(points))
		{
			PointF[] reversed = new PointF[points.Length];
			int source = points.Length - 1;
			int target = 0;
			while (source >= 0)
			{
				reversed[target] = points[source];
				source--;
				target++;
			}
			points = reversed;
		}
		List<CursorState> arcs = new List<CursorState>();
		// Arc centres are spaced 2·radius·intensity apart; an intensity below 1 makes neighbouring
		// circles overlap.
		float step = 2f * radius * intensity;
		// Starts at the last point, so the closing edge back to the first point is handled first.
		PointF previous = points[points.Length - 1];
		for (int n = 0; n < points.Length; n++)
		{
			PointF current = points[n];
			float dx = current.X - previous.X;
			float dy = current.Y - previous.Y;
			float length = (float)Math.Sqrt((double)(dx * dx + dy * dy));
			dx = dx / length;
			dy = dy / length;
			// A centre closer than a tenth of a step to the next vertex is dropped. For an edge of
			// 25 with a step of 10, centres go at 0, 10 and 20. A zero-length edge gets no
			// centres.
			for (float spacing = step, offset = 0f; offset + 0.1 * spacing < length; offset += spacing)
			{
				CursorState arc = new CursorState();
				arc.Position = new PointF(previous.X + offset * dx, previous.Y + offset * dy);
				arcs.Add(arc);
			}
			previous = current;
		}
		// Starting from the last centre wraps the pairing, so each arc gets a start angle from its
		// predecessor and an end angle from its successor.
		CursorState last = arcs[arcs.Count - 1];
		for (int n = 0; n < arcs.Count; n++)
		{
			CursorState arc = arcs[n];
			PointF angles = ComputeArcAngles(last.Position, arc.Position, radius);
			// Rotation holds the end angle for now; the sweep loop below replaces it with the
			// sweep.
			last.Rotation = angles.X;
			arc.Scale = angles.Y;
			last = arc;
		}
		GraphicsPath graphicsPath = new GraphicsPath();
		for (int n = 0; n < arcs.Count; n++)
		{
			CursorState arc = arcs[n];
			float startAngle = arc.Scale % 360f;
			float endAngle = arc.Rotation % 360f;
			float sweep = 0f;
			// The sweep from start to end depends on the signs of the angles. For start 240 and
			// end -60, the sum is (180 - 240) + (180 - 60) = 60.
			if (startAngle > 0f && endAngle < 0f)
			{
				sweep = 180f - startAngle + (180f - ((endAngle < 0f) ? (-endAngle) : endAngle));
			}
			else if (startAngle < 0f && endAngle > 0f)
			{
				sweep = -startAngle + endAngle;
			}
			else if (startAngle > 0f && endAngle > 0f)
			{
				float difference = 0f;
				if (startAngle > endAngle)
				{
					difference = startAngle - endAngle;
					sweep = 360f - difference;
				}
				else
				{
					sweep = endAngle - startAngle;
				}
			}
			else if (startAngle < 0f && endAngle < 0f)
			{
				float difference = 0f;
				if (startAngle > endAngle)
				{
					difference = startAngle - endAngle;
					sweep = 360f - difference;
				}
				else
				{
					sweep = -(startAngle + -endAngle);
				}
			}
			if (sweep < 0f)
			{
				sweep = -sweep;
			}
			// The stroke pass below reuses this sweep, so the two loops must run in this order.
			arc.Rotation = sweep;
			graphicsPath.AddArc(new RectangleF(arc.Position.X - radius, arc.Position.Y - radius, 2f * radius, 2f * radius), startAngle, sweep);
		}
		graphicsPath.CloseFigure();
		PointF[] flipped = new PointF[graphicsPath.PathPoints.Length];
		// flipY negates every Y, mirroring the path about the X axis.
		if (flipY)
		{
			for (int k = 0; k < graphicsPath.PathPoints.Length; k++)
			{
				flipped[k] = new PointF(graphicsPath.PathPoints[k].X, -graphicsPath.PathPoints[k].Y);
			}
		}
		BezierPath path = null;
		if (flipY)
		{
			path = new BezierPath(flipped, graphicsPath.PathTypes);
		}
		else
		{
			path = new BezierPath(graphicsPath.PathPoints, graphicsPath.PathTypes);
		}
		if (fill != null)
		{
			canvas.FillPath(fill, path);
		}
		// The stroked arcs are drawn with this much extra sweep beyond the fill arcs.
		float overlap = 19.098593f;
		graphicsPath.Dispose();
		graphicsPath = new GraphicsPath();
		for (int n = 0; n < arcs.Count; n++)
		{
			CursorState arc = arcs[n];
			graphicsPath.AddArc(new RectangleF(arc.Position.X - radius, arc.Position.Y - radius, 2f * radius, 2f * radius), arc.Scale, arc.Rotation + overlap);
		}
		graphicsPath.CloseFigure();
		flipped = new PointF[graphicsPath.PathPoints.Length];
		if (flipY)
		{
			for (int m = 0; m < graphicsPath.PathPoints.Length; m++)
			{
				flipped[m] = new PointF(graphicsPath.PathPoints[m].X, -graphicsPath.PathPoints[m].Y);
			}
		}
		if (flipY)
		{
			path = new BezierPath(flipped, graphicsPath.PathTypes);
		}
		else
		{
			path = new BezierPath(graphicsPath.PathPoints, graphicsPath.PathTypes);
		}
		// The fill runs before the stroke, so the outline is painted on top.
		canvas.StrokePath(pen, path);
		graphicsPath.Dispose();
	}

	protected void ClampToPage()
	{
		DocumentCanvas canvas = GetOwner();
		// Both conditions must hold before rwg is called with the value rwh returned.
		if (GetOwner().GetRenderer().GetCount() > 0 && canvas.GetSelectionModel().rwh())
		{
			GetOwner().GetRenderer().rwg(canvas.GetSelectionModel().rwh());
		}
	}

	protected void DrawSelf(PdfPage3 a, bool c)
	{
		PageCanvas pageCanvas = GetBinding();
		// Everything drawn from here on runs inside a pushed state, which RestoreState undoes
		// before the final rqx call.
		RenderContext renderContext = GetOwner().GetCurrentRecord().PushState();
		// When c is false, the page object is set locked and hidden before it is drawn.
		if (!c)
		{
			a.SetLocked(true);
			a.SetHidden(true);
		}
		// The state change is written only for partial opacity, so fully opaque notes add nothing.
		if (Opacity() < 1f)
		{
			GetOwner().GetCurrentRecord().WriteFontSize(Opacity());
		}
		RectangleF rectangleF = rqx(Bounds(), (DocumentCanvas)GetOwner(), a, c);
		// The bound element's canvas takes precedence; the owner's current record is only the
		// fallback.
		if (pageCanvas != null)
		{
			pageCanvas.DrawFormCore(a, rectangleF.Location, rectangleF.Size);
		}
		else
		{
			GetOwner().GetCurrentRecord().DrawFormCore(a, rectangleF.Location, rectangleF.Size);
		}
		GetOwner().GetCurrentRecord().RestoreState(renderContext);
		rqx((DocumentCanvas)GetOwner(), (ContentElement)this);
	}

	internal PageCanvas GetBinding()
	{
		PageCanvas result = null;
		if (Binding() != null)
		{
			PrintableElement binding = Binding();
			// An element without a path gets a fixed prefix plus a new Guid, so every unnamed
			// binding receives a distinct name.
			if (binding.Path() == null)
			{
				binding.Path(StringResolver.Decode(-75576306) + Guid.NewGuid().ToString());
			}
			result = binding.RenderNode((DocumentCanvas)GetOwner());
		}
		return result;
	}

	internal void DrawContent()
	{
		string contents = string.Empty;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75671123)))
		{
			contents = (GetProperties().GetValue(StringResolver.Decode(-75671123)) as TextValue).acky();
		}
		string title = ReadLabel();
		string subject = ReadFootnote();
		// Without the popup entry the whole drawing is handed to an rqx overload, the annotation
		// is attached to its page, and the method returns.
		if (!GetProperties().ContainsKey2(StringResolver.Decode(-75575358)))
		{
			rqx((DocumentCanvas)GetOwner(), FillColor(), Bounds(), Border(), title, subject, contents);
			AttachToPage((DocumentCanvas)GetOwner(), (ContentElement)this);
			return;
		}
		RectangleF popup = ReadPopupBounds();
		CloneableNode headerBrush = new ColorStyle(FillColor());
		// Blue() is used as the border width: each side is inset by half of it, and the total
		// width shrinks by the full value.
		float halfBorder = Border().Blue() / 2f;
		float headerHeight = 0f;
		CloneableNode titleBrush = new ColorStyle(rre(FillColor()));
		// A title lets rqx draw the header and report its height; with only a subject, a 40-unit
		// header is drawn; with neither, a 20-unit bar is drawn.
		if (title != null && title != string.Empty)
		{
			rqx(title, subject, popup, headerBrush, titleBrush, (DocumentCanvas)GetOwner(), out headerHeight, Border());
		}
		else if (subject != null && subject != string.Empty)
		{
			RectangleF header = new RectangleF(popup.X + halfBorder, popup.Y + halfBorder, popup.Width - Border().Blue(), 40f);
			rqx((DocumentCanvas)GetOwner(), PdfBlendMode.HardLight);
			GetOwner().GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), headerBrush, header);
			GetOwner().GetCurrentRecord().PopState();
			// The subject box starts 11 units to the right and is moved to the lower half: Y =
			// header.Y + 20 - 2, with a height of 20.
			RectangleF subjectBounds = new RectangleF(header.X + 11f, header.Y, header.Width, header.Height / 2f);
			subjectBounds = new RectangleF(subjectBounds.X, subjectBounds.Y + subjectBounds.Height - 2f, subjectBounds.Width, header.Height / 2f);
			rqx((DocumentCanvas)GetOwner(), PdfBlendMode.Normal);
			rqx(subject, subjectBounds, (DocumentCanvas)GetOwner());
			headerHeight = 40f;
			GetOwner().GetCurrentRecord().PopState();
		}
		else
		{
			rqx((DocumentCanvas)GetOwner(), PdfBlendMode.HardLight);
			RectangleF header = new RectangleF(popup.X + halfBorder, popup.Y + halfBorder, popup.Width - Border().Blue(), 20f);
			GetOwner().GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), headerBrush, header);
			headerHeight = 20f;
			GetOwner().GetCurrentRecord().PopState();
		}
		rqx((DocumentCanvas)GetOwner(), PdfBlendMode.HardLight);
		// The body sits below the header. For a popup 200 wide with Blue() = 2, it starts at X + 1
		// and is 198 wide; after the padding below it is 176 wide.
		RectangleF body = new RectangleF(popup.X + halfBorder, popup.Y + halfBorder + headerHeight, popup.Width - Border().Blue(), popup.Height - (headerHeight + Border().Blue()));
		GetOwner().GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), ColorBrushCache.GetWhite(), body);
		// The padding is 11 on the left and right and 5 at the top; the height is not reduced.
		body.X += 11f;
		body.Y += 5f;
		body.Width -= 22f;
		GetOwner().GetCurrentRecord().PopState();
		rqx((DocumentCanvas)GetOwner(), PdfBlendMode.Normal);
		List<object> runs = null;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75578373)))
		{
			runs = ParseRuns();
		}
		if (runs != null)
		{
			float offset = 0f;
			// ParseRuns returns groups of four: font, alignment, brush and text, in that order.
			for (int n = 0; n < runs.Count; n += 4)
			{
				MeasuredText font = runs[n] as MeasuredText;
				string runText = runs[n + 3] as string;
				CloneableNode brush = runs[n + 2] as CloneableNode;
				if (brush == null)
				{
					brush = ColorBrushCache.GetBlack();
				}
				Paragraph2 format = new Paragraph2((TextAlignment)runs[n + 1]);
				SizeF size = font.MeasureTextWidth(runText, body.Width);
				// One extra line height is added for each match of the pattern in the run's text.
				int lineBreaks = Regex.Matches(runText, StringResolver.Decode(-75563605)).Count;
				float height = size.Height;
				if (lineBreaks > 0)
				{
					height += font.MeasureHeight() * lineBreaks;
				}
				if (body.Height < height)
				{
					height = body.Height;
				}
				// The height is clipped to the space left. With a body of 100, an offset of 80 and
				// a run of 30, the run gets 20, and every later run gets 0.
				if (offset + height > body.Height)
				{
					float overflow = offset + height - body.Height;
					height -= overflow;
				}
				GetOwner().GetCurrentRecord().aonl(runText, font, brush, new RectangleF(body.X, body.Y + offset, size.Width, height), format);
				offset += height;
			}
		}
		else
		{
			// Without parsed runs, the plain contents are drawn in 10.5-point Helvetica in black.
			GetOwner().GetCurrentRecord().aonl(contents, (MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, 10.5f), ColorBrushCache.GetBlack(), body);
		}
		GetOwner().GetCurrentRecord().PopState();
		AttachToPage((DocumentCanvas)GetOwner(), (ContentElement)this);
	}

	internal List<object> ParseRuns()
	{
		new StandardFontMetrics(Standard14Font.Helvetica, 10.5f, FontStyle2.Regular);
		XmlDocument xmlDocument = new XmlDocument();
		// A null resolver stops XmlDocument from resolving external resources while loading.
		xmlDocument.XmlResolver = null;
		xmlDocument.LoadXml((GetProperties().GetValue(StringResolver.Decode(-75578373)) as TextValue).acky());
		XmlNodeList elementsByTagName = xmlDocument.GetElementsByTagName(StringResolver.Decode(-75563616));
		// With no matching elements, null is returned and DrawContent falls back to plain
		// contents.
		if (elementsByTagName.Count > 0)
		{
			List<object> list = new List<object>();
			foreach (XmlNode xmlNode in elementsByTagName)
			{
				// Defaults for each run: 10.5 points, the default alignment and style, and a null
				// brush that DrawContent replaces with black.
				float fontSize = 10.5f;
				TextAlignment alignment = default(TextAlignment);
				FontStyle2 fontStyle = default(FontStyle2);
				CloneableNode brush = null;
				if (xmlNode.Attributes[StringResolver.Decode(-75563585)] != null)
				{
					string[] declarations = xmlNode.Attributes[StringResolver.Decode(-75563585)].Value.Split(new char[]
					{
						';'
					});
					if (declarations.Length == 0 && xmlNode.OwnerDocument.OuterXml != null)
					{
						declarations = xmlNode.OwnerDocument.OuterXml.Split(new char[]
						{
							';'
						});
					}
					foreach (string declaration in declarations)
					{
						string[] parts = declaration.Split(new char[]
						{
							':'
						});
						string name = parts[0];
						if (name == StringResolver.Decode(-75578490))
						{
							float parsedSize;
							// Trailing 'p' and 't' characters and leading '-' characters are
							// trimmed, and the number is parsed with the invariant culture: "12pt"
							// gives 12. If parsing fails, 10.5 is kept.
							if (float.TryParse(parts[1].TrimEnd(new char[]
							{
								'p',
								't'
							}).TrimStart(new char[]
							{
								'-'
							}), NumberStyles.Float, CultureInfo.InvariantCulture, out parsedSize))
							{
								fontSize = parsedSize;
							}
						}
						else if (name == StringResolver.Decode(-75563701))
						{
							if (parts[1].Contains(StringResolver.Decode(-75603733)))
							{
								fontStyle |= FontStyle2.Bold;
							}
						}
						else if (name == StringResolver.Decode(-75578474))
						{
							// Several style flags can be combined from one value, since each
							// substring is tested on its own.
							if (parts[1].Contains(StringResolver.Decode(-75620864)))
							{
								fontStyle |= FontStyle2.Underline;
							}
							if (parts[1].Contains(StringResolver.Decode(-75563653)))
							{
								fontStyle |= FontStyle2.Strikeout;
							}
							if (parts[1].Contains(StringResolver.Decode(-75563765)))
							{
								fontStyle |= FontStyle2.Italic;
							}
							if (parts[1].Contains(StringResolver.Decode(-75603733)))
							{
								fontStyle |= FontStyle2.Bold;
							}
						}
						else if (name == StringResolver.Decode(-75563687))
						{
							string value = parts[1];
							if (value == StringResolver.Decode(-75621011))
							{
								alignment = TextAlignment.Left;
							}
							else if (value == StringResolver.Decode(-75621039))
							{
								alignment = TextAlignment.Right;
							}
							else if (value == StringResolver.Decode(-75621000))
							{
								alignment = TextAlignment.Center;
							}
							else if (value == StringResolver.Decode(-75621003))
							{
								alignment = TextAlignment.Justify;
							}
						}
						else if (name == StringResolver.Decode(-75626721))
						{
							brush = new ColorStyle(new DeviceColor(ParseColor(parts[1])));
						}
					}
				}
				list.Add(new StandardFontMetrics(Standard14Font.Helvetica, fontSize, fontStyle));
				list.Add(alignment);
				list.Add(brush);
				// The text is the value of the element's first child, or empty when there is no
				// child.
				list.Add((xmlNode.FirstChild != null) ? xmlNode.FirstChild.Value : string.Empty);
			}
			return list;
		}
		return null;
	}

	internal Color ParseColor(string a)
	{
		// ColorTranslator.FromHtml accepts forms such as "#RRGGBB" or a colour name, and throws on
		// text it can't parse.
		return ColorTranslator.FromHtml(a);
	}

	private RectangleF ReadPopupBounds()
	{
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75575358)))
		{
			// Follows the popup reference to its dictionary and reads that dictionary's rectangle.
			ObjectArray2 rectangle = ((GetProperties().GetValue(StringResolver.Decode(-75575358)) as ValueReference).GetValue() as PropertyBag3).GetValue(StringResolver.Decode(-75575781)) as ObjectArray2;
			if (rectangle != null)
			{
				RectangleF result = rectangle.GetBounds();
				new DpiConverter();
				if (GetOwner() != null)
				{
					// Same flip as Bounds: a rectangle with zero Y and zero height stays at zero,
					// otherwise Y is measured from the top of the owner's height.
					if (result.Y != 0f || result.Height != 0f)
					{
						result.Y = GetOwner().__n2233a72ebfd72adeb1235ea9().Height - (result.Y + result.Height);
					}
					else
					{
						result.Y += result.Height;
					}
				}
				else
				{
					result.Y -= result.Height;
				}
				return result;
			}
			return RectangleF.Empty;
		}
		return RectangleF.Empty;
	}

	private void AttachToPage(DocumentCanvas a, ContentElement c)
	{
		// A PdfPage4 keeps its own annotation list, so the element is handed to it and the array
		// handling below is skipped.
		PdfPage4 page = a as PdfPage4;
		if (page != null)
		{
			page.EnsureAnnotations().aesl(c);
			return;
		}
		PageElement pageElement = a as PageElement;
		PropertyBag3 pageNode = pageElement.GetDocumentNode();
		ObjectArray2 annotations = null;
		if (pageNode.ContainsKey2(StringResolver.Decode(-75575491)))
		{
			// Uses the page's existing array when there is one; otherwise a new array is started.
			annotations = pageElement.GetDocument().WriteObject(pageNode.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
		}
		if (annotations == null)
		{
			annotations = new ObjectArray2();
		}
		// Stores a reference to the page in the annotation's own dictionary before the array is
		// changed.
		c.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference((ISource)pageElement));
		int index = -1;
		for (int i = 0; i < annotations.GetCount(); i++)
		{
			// Looks for the array item whose key matches the popup reference's key; only the first
			// match is removed.
			if (c.GetProperties().ContainsKey2(StringResolver.Decode(-75575358)) && (annotations[i] as ValueReference).GetKey() == (c.GetProperties().GetValue(StringResolver.Decode(-75575358)) as ValueReference).GetKey())
			{
				index = i;
				break;
			}
		}
		if (index != -1)
		{
			annotations.RemoveAt(index);
		}
		annotations.Remove(new ValueReference((ISource)c));
		// The page node gets the resulting array back, even when it was newly created.
		a.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), annotations);
	}
}
