/*
 * Builds a two-colour radial gradient shading resource. The private constructor makes a colour
 * ramp with two stops at weights 0 and 1 and writes the shading entries. The public constructor
 * then checks and stores the circle centres and radii and writes them as a coordinate array. The
 * ramp comes from one of three sources: the two nodes alone, the nodes expanded by GradientStops,
 * or a ramp set directly. Every setter ends by rebuilding the page tree from the current ramp
 * through UpdateColorSpace.
 */
using System;
using System.Diagnostics;
using System.Drawing;

internal sealed class PathShape : ColorSpaceResource
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PointF startPoint;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private float startRadius;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PointF endPoint;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private float endRadius;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DeviceColor[] nodes;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ColorRamp colorRamp;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private GradientStops gradientStops;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private RectangleF bounds;

	public PathShape(PointF startPoint, float startRadius, PointF endPoint, float endRadius, DeviceColor startColor, DeviceColor endColor)
		: this(startColor, endColor)
	{
		if (startRadius < 0f)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75624991), StringResolver.Decode(-75624964));
		}
		if (endRadius < 0f)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75625046), StringResolver.Decode(-75624964));
		}
		this.endPoint = endPoint;
		this.startPoint = startPoint;
		this.startRadius = startRadius;
		this.endRadius = endRadius;
		WriteCoordinates(this.startPoint, this.endPoint, this.startRadius, this.endRadius);
	}

	private PathShape(DeviceColor startColor, DeviceColor endColor)
		: base(new PropertyBag3())
	{
		nodes = new DeviceColor[2] { startColor, endColor };
		colorRamp = new ColorRamp(2);
		colorRamp.SetWeights(new float[2] { 0f, 1f });
		colorRamp.SetStops(nodes);
		InitializeShading();
	}

	public GradientStops GetPathBuilder()
	{
		return gradientStops;
	}

	/// <summary>
	/// Needs the two nodes. After SetGeometry has cleared them, this throws NotSupportedException
	/// until SetNodes is called again; otherwise the given stops rebuild the ramp from the nodes.
	/// </summary>
	public void SetPathBuilder(GradientStops value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75624748));
		}
		if (nodes == null)
		{
			throw new NotSupportedException(StringResolver.Decode(-75624736));
		}
		gradientStops = value;
		colorRamp = gradientStops.CreateGradient(nodes, GetColorSpace());
		UpdateColorSpace();
	}

	public ColorRamp GetGeometry()
	{
		return colorRamp;
	}

	/// <summary>
	/// Takes the ramp as given and drops the stops and nodes. A later SetNodes then builds a plain
	/// two-stop ramp, and SetPathBuilder throws until nodes are set again.
	/// </summary>
	public void SetGeometry(ColorRamp value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75624791));
		}
		gradientStops = null;
		nodes = null;
		colorRamp = value;
		UpdateColorSpace();
	}

	public DeviceColor[] GetNodes()
	{
		return nodes;
	}

	/// <summary>
	/// Only the first two colours are used and extra entries are ignored; an existing nodes array
	/// is overwritten in place instead of replaced.
	/// </summary>
	public void SetNodes(DeviceColor[] value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75624777));
		}
		if (value.Length < 2)
		{
			throw new ArgumentException(StringResolver.Decode(-75624870), StringResolver.Decode(-75624777));
		}
		if (nodes == null)
		{
			nodes = new DeviceColor[2] { value[0], value[1] };
		}
		else
		{
			nodes[0] = value[0];
			nodes[1] = value[1];
		}
		if (gradientStops == null)
		{
			colorRamp = new ColorRamp(2);
			colorRamp.SetStops(nodes);
			colorRamp.SetWeights(new float[2] { 0f, 1f });
		}
		else
		{
			colorRamp = gradientStops.CreateGradient(nodes, GetColorSpace());
		}
		UpdateColorSpace();
	}

	public RectangleF GetBounds()
	{
		return bounds;
	}

	/// <summary>
	/// Besides storing the rectangle, writes it into the resource as a component array.
	/// </summary>
	public void SetBounds(RectangleF value)
	{
		bounds = value;
		SetComponentArray(ObjectArray2.FromRectangle(value));
	}

	/// <summary>
	/// Reads the two-item array that SetEndpointFlags writes: a hidden first item sets Start and a
	/// hidden second item sets End. With no array the result is None.
	/// </summary>
	public AnchorFlags GetEndpointFlags()
	{
		AnchorFlags flags = AnchorFlags.None;
		ObjectArray2 extend = GetColorDictionary().GetValue(StringResolver.Decode(-75624857)) as ObjectArray2;
		if (extend != null)
		{
			AnnotationItem first = extend[0] as AnnotationItem;
			AnnotationItem last = extend[1] as AnnotationItem;
			if (first.IsHidden())
			{
				flags |= AnchorFlags.Start;
			}
			if (last.IsHidden())
			{
				flags |= AnchorFlags.End;
			}
		}
		return flags;
	}

	/// <summary>
	/// Creates the array with two items that are not hidden on first use. Bit 1 of flags hides the
	/// first item and bit 2 the second; for example, value 3 hides both.
	/// </summary>
	public void SetEndpointFlags(AnchorFlags flags)
	{
		ObjectArray2 extend = GetColorDictionary().GetValue(StringResolver.Decode(-75624857)) as ObjectArray2;
		AnnotationItem first;
		AnnotationItem last;
		if (extend == null)
		{
			first = new AnnotationItem(false);
			last = new AnnotationItem(false);
			extend = new ObjectArray2();
			extend.Add(first);
			extend.Add(last);
			GetColorDictionary()[StringResolver.Decode(-75624857)] = extend;
		}
		else
		{
			first = extend[0] as AnnotationItem;
			last = extend[1] as AnnotationItem;
		}
		first.SetHidden(((int)flags & 1) > 0);
		last.SetHidden(((int)flags & 2) > 0);
	}

	/// <summary>
	/// Writes six numbers into the colour dictionary in the order start x, start y, start radius,
	/// end x, end y, then the value picked by the branch below; both y values pass through
	/// PageCanvas.NegateY first.
	/// </summary>
	private void WriteCoordinates(PointF start, PointF end, float fromRadius, float toRadius)
	{
		ObjectArray2 coordinates = new ObjectArray2();
		coordinates.Add(new NumericValue(start.X));
		coordinates.Add(new NumericValue(PageCanvas.NegateY(start.Y)));
		coordinates.Add(new NumericValue(fromRadius));
		coordinates.Add(new NumericValue(end.X));
		coordinates.Add(new NumericValue(PageCanvas.NegateY(end.Y)));
		if (fromRadius != toRadius)
		{
			coordinates.Add(new NumericValue(toRadius));
		}
		else
		{
			coordinates.Add(new NumericValue(0));
		}
		GetColorDictionary()[StringResolver.Decode(-75624848)] = coordinates;
	}

	private void InitializeShading()
	{
		SetColorSpace(GetColorSpace());
		SetPageTree(colorRamp.CreateColorSpace(GetColorSpace()));
		GetColorDictionary()[StringResolver.Decode(-75624947)] = new NumericValue(3);
	}

	public override CloneableNode CloneNode()
	{
		// MemberwiseClone shares every reference with this object, so the clone gets a copied
		// resource dictionary and an empty colour dictionary, which InitializeShading and
		// WriteCoordinates then refill.
		PathShape clone = MemberwiseClone() as PathShape;
		clone.SetResourceDictionary(new PropertyBag3(EnsureResourceDictionary()));
		clone.SetColorDictionary(new PropertyBag3());
		clone.InitializeShading();
		clone.WriteCoordinates(startPoint, endPoint, startRadius, endRadius);
		if (GetPageTree() != null)
		{
			clone.SetPageTree(GetPageTree().hdd());
		}
		// Nodes are cloned before the stops are copied because SetPathBuilder needs them; when
		// only a ramp is set, SetGeometry clears the clone's nodes again.
		if (nodes != null)
		{
			PathShape target = clone;
			DeviceColor[] array = nodes.Clone() as DeviceColor[];
			target.nodes = array;
		}
		if (GetPathBuilder() != null)
		{
			clone.SetPathBuilder(GetPathBuilder().Copy());
		}
		else if (GetGeometry() != null)
		{
			clone.SetGeometry(GetGeometry().Clone3());
		}
		// The extend flags were in the old colour dictionary, so they are written again into the
		// new one.
		clone.SetEndpointFlags(GetEndpointFlags());
		ApplyRenderingIntentTo(clone);
		CopyBooleanFlagTo(clone);
		return clone;
	}

	internal override void UpdateColorSpace()
	{
		SetPageTree(colorRamp.CreateColorSpace(GetColorSpace()));
	}
}
