/*
 * Builds the array that ChartPlot connects to itself: a leading decoded name, then the title or a
 * default name, then an entry chosen by the type of source, and, when axis is set, a reference to
 * the axis curve after its dictionary is filled with fixed entries, or else to the stream. The
 * constructor and every setter call ApplyParameters, which holds a shared lock while it reuses a
 * cached link target or builds a new array and connects it. Separately, the stream replaces its
 * content with BuildPayload's bytes whenever it raises a change.
 */
using System;

internal sealed class ChartPlot : DevToolsSessionBase, ISource
{
	#region Fields (4)

	private string title;
	private PropertyHolderBase axis;
	/// <summary>
	/// Receives BuildPayload's bytes on every change event. When no axis is set, CreateRaDictionary
	/// also writes entries straight into it.
	/// </summary>
	private PdfStream2 stream = new PdfStream2();
	/// <summary>
	/// A new ChartPlot starts with this ContextBinding2 source, so the first build takes the
	/// ContextBinding2 branch for its CMYK target.
	/// </summary>
	private DevToolsSessionBase source = new ContextBinding2(ColorSpace3.CMYK);
	#endregion Fields

	#region Constructors (1)

	public ChartPlot()
	{
		stream.SetNew(true);
		stream.SetEntry(StringResolver.Decode(-75501114), new PdfName(StringResolver.Decode(-75501101)));
		// Registers OnChange, so any change the stream reports leads to FlushOutput rewriting its
		// content.
		stream.AddChangingHandler(new FrameHandler(OnChange));
		// Runs after the stream is set up, so the first array is built from the default source
		// with no title and no axis.
		ApplyParameters();
	}

	#endregion Constructors

	#region Methods (11)

	// Public Methods (7) 

	#region Source

	public DevToolsSessionBase GetSource()
	{
		return source;
	}

	public void SetSource(DevToolsSessionBase value)
	{
		source = value;
		ApplyParameters();
	}
	#endregion Source

	#region Title
	public string GetTitle()
	{
		return title;
	}

	public void SetTitle(string value)
	{
		title = value;
		ApplyParameters();
	}
	#endregion Title

	#region Axis
	public PropertyHolderBase GetAxis()
	{
		return axis;
	}

	public void SetAxis(PropertyHolderBase value)
	{
		axis = value;
		ApplyParameters();
	}

	#endregion Axis

	/// <summary>
	/// Always returns an empty array, so FlushOutput leaves the stream with no content.
	/// </summary>
	public byte[] BuildPayload()
	{ 
		return new byte[0];
	}

	protected void FlushOutput()
	{
		byte[] b = null;
		b = BuildPayload();

		// Content is cleared before writing, so the stream holds only the latest payload instead
		// of appending it to earlier output.
		stream.ClearContent();
		stream.GetStream().Write(b, 0, b.Length);
	}
	// Private Methods (3) 

	private void ApplyParameters()
	{
		// Locking the shared DevToolsSessionBase.amnd object serialises the cache lookup and
		// Connect across all instances.
		lock (DevToolsSessionBase.amnd)
		{
			ILink link = PdfDocument2.GetThreadCache().akbm((ILink)this);
			// A link that akbm returns for this object is reused as it is. Only when akbm returns
			// null is a new array built from the current title, source and axis.
			PdfObject2 rs = link == null ? CreateRaDictionary() : link.Target();
			((ILink)this).Connect(rs);
		}
	}

	private ObjectArray2 CreateRaDictionary()
	{
		ObjectArray2 clz = new ObjectArray2();
		if (clz != null)
		{
			PdfName type = new PdfName(StringResolver.Decode(-75501999));
			clz.Add(type);

			PdfName name = title == null ? new PdfName(StringResolver.Decode(-75501978)) : new PdfName(title);
			clz.Add(name);

			// Without a source, a decoded name is added instead of a reference. The same name is
			// also used for one of the ContextBinding2 targets.
			if (source == null)
			{
				PdfName cs = new PdfName(StringResolver.Decode(-75501238));
				clz.Add(cs);
			}
			else
			{
				// Transform, Transform3 and ShapeGeometry sources are wrapped in a ValueReference,
				// so the array points to the source object itself.
				if (source is Transform)
				{
					PdfName cs = new PdfName(StringResolver.Decode(-75500659));
					ValueReference reference = new ValueReference((ISource)source);
					clz.Add(reference);
				}
				else if (source is Transform3)
				{
					PdfName cs = new PdfName(StringResolver.Decode(-75501439));
					ValueReference reference = new ValueReference((ISource)source);
					clz.Add(reference);
				}
				else if (source is ShapeGeometry)
				{
					PdfName cs = new PdfName(StringResolver.Decode(-75501989));
					ValueReference reference = new ValueReference((ISource)source);
					clz.Add(reference);
				}
				else if (source is ContextBinding2)
				{
					// The string form of the target is compared with three decoded names. A target
					// that matches none of them adds nothing at this position.
					string space = (source as ContextBinding2).GetTarget().ToString();
					if (space == StringResolver.Decode(-75501184))
					{
						PdfName cs = new PdfName(StringResolver.Decode(-75501072));
						clz.Add(cs);
					}
					else if (space == StringResolver.Decode(-75501121))
					{
						PdfName cs = new PdfName(StringResolver.Decode(-75501238));
						clz.Add(cs);
					}
					else if (space == StringResolver.Decode(-75501154))
					{
						PdfName cs = new PdfName(StringResolver.Decode(-75501138));
						clz.Add(cs);
					}
				}
			}

			// Each axis branch casts axis to InterpolatingCurve, writes entries to its dictionary
			// and requires End() to have the branch's length (1, 3 or 4). Any other length throws
			// ArgumentOutOfRangeException before a reference to the curve is added.
			if (axis != null)
			{
				if (source is Transform)
				{
					InterpolatingCurve curve = axis as InterpolatingCurve;
					curve.Bag().SetEntry(StringResolver.Decode(-75501956), new NumericValue(2));
					curve.Bag().SetEntry(StringResolver.Decode(-75502077), new ObjectArray2(new double[] { 0, 1 }));
					curve.Bag().SetEntry(StringResolver.Decode(-75501205), new ObjectArray2(new double[] { 0, 1 }));
					// new double[1] is a single zero, which pairs with the rule below that End()
					// holds exactly one value.
					curve.Bag().SetEntry(StringResolver.Decode(-75502052), new ObjectArray2(new double[1]));
					if (curve.End().Length == 1)
					{
						curve.Bag().SetEntry(StringResolver.Decode(-75502059), new ObjectArray2(curve.End()));
					}
					else
					{
						throw new ArgumentOutOfRangeException();
					}
					curve.Bag().SetEntry(StringResolver.Decode(-75685673), new NumericValue(1));
					ValueReference reference = new ValueReference((ISource)curve);
					clz.Add(reference);
				}
				else if (source is Transform3)
				{
					InterpolatingCurve curve = axis as InterpolatingCurve;
					curve.Bag().SetEntry(StringResolver.Decode(-75501956), new NumericValue(2));
					curve.Bag().SetEntry(StringResolver.Decode(-75502077), new ObjectArray2(new double[] { 0, 1 }));
					// Three 0-to-1 pairs, one for each of the three values End() must hold.
					curve.Bag().SetEntry(StringResolver.Decode(-75501205), new ObjectArray2(new double[] { 0, 1, 0, 1, 0, 1 }));
					curve.Bag().SetEntry(StringResolver.Decode(-75502052), new ObjectArray2(new double[3]));
					if (curve.End().Length == 3)
					{
						curve.Bag().SetEntry(StringResolver.Decode(-75502059), new ObjectArray2(curve.End()));
					}
					else
					{
						throw new ArgumentOutOfRangeException();
					}
					curve.Bag().SetEntry(StringResolver.Decode(-75685673), new NumericValue(1));
					ValueReference reference = new ValueReference((ISource)curve);
					clz.Add(reference);
				}
				else if (source is ShapeGeometry)
				{
					InterpolatingCurve curve = axis as InterpolatingCurve;
					curve.Bag().SetEntry(StringResolver.Decode(-75501956), new NumericValue(2));
					curve.Bag().SetEntry(StringResolver.Decode(-75502077), new ObjectArray2(new double[] { 0, 1 }));
					// Three pairs spanning 0 to 100 instead of 0 to 1; this is the only branch
					// using that scale.
					curve.Bag().SetEntry(StringResolver.Decode(-75501205), new ObjectArray2(new double[] { 0, 100, 0, 100, 0, 100 }));
					curve.Bag().SetEntry(StringResolver.Decode(-75502052), new ObjectArray2(new double[3]));
					if (curve.End().Length == 3)
					{
						curve.Bag().SetEntry(StringResolver.Decode(-75502059), new ObjectArray2(curve.End()));
					}
					else
					{
						throw new ArgumentOutOfRangeException();
					}
					curve.Bag().SetEntry(StringResolver.Decode(-75685673), new NumericValue(1));
					ValueReference reference = new ValueReference((ISource)curve);
					clz.Add(reference);
				}
				else if (source is ContextBinding2)
				{
					string space = (source as ContextBinding2).GetTarget().ToString();
					if (space == StringResolver.Decode(-75501184))
					{
						InterpolatingCurve curve = axis as InterpolatingCurve;
						curve.Bag().SetEntry(StringResolver.Decode(-75501956), new NumericValue(2));
						curve.Bag().SetEntry(StringResolver.Decode(-75502077), new ObjectArray2(new double[] { 0, 1 }));
						curve.Bag().SetEntry(StringResolver.Decode(-75501205), new ObjectArray2(new double[] { 0, 1, 0, 1, 0, 1 }));
						curve.Bag().SetEntry(StringResolver.Decode(-75502052), new ObjectArray2(new double[3]));
						if (curve.End().Length == 3)
						{
							curve.Bag().SetEntry(StringResolver.Decode(-75502059), new ObjectArray2(curve.End()));
						}
						else
						{
							throw new ArgumentOutOfRangeException();
						}
						curve.Bag().SetEntry(StringResolver.Decode(-75685673), new NumericValue(1));
						ValueReference reference = new ValueReference((ISource)curve);
						clz.Add(reference);
					}
					else if (space == StringResolver.Decode(-75501121))
					{
						InterpolatingCurve curve = axis as InterpolatingCurve;
						curve.Bag().SetEntry(StringResolver.Decode(-75501956), new NumericValue(2));
						curve.Bag().SetEntry(StringResolver.Decode(-75502077), new ObjectArray2(new double[] { 0, 1 }));
						// Unlike the other branches, this one copies Start() into the entry, skips
						// the range array entry and requires four values in Start() and End().
						if (curve.Start().Length == 4)
						{
							curve.Bag().SetEntry(StringResolver.Decode(-75502052), new ObjectArray2(curve.Start()));
						}
						else
						{
							throw new ArgumentOutOfRangeException();
						}
						if (curve.End().Length == 4)
						{
							curve.Bag().SetEntry(StringResolver.Decode(-75502059), new ObjectArray2(curve.End()));
						}
						else
						{
							throw new ArgumentOutOfRangeException();
						}
						curve.Bag().SetEntry(StringResolver.Decode(-75685673), new NumericValue(1));
						ValueReference reference = new ValueReference((ISource)curve);
						clz.Add(reference);
					}
					else if (space == StringResolver.Decode(-75501154))
					{
						InterpolatingCurve curve = axis as InterpolatingCurve;
						curve.Bag().SetEntry(StringResolver.Decode(-75501956), new NumericValue(2));
						curve.Bag().SetEntry(StringResolver.Decode(-75502077), new ObjectArray2(new double[] { 0, 1 }));
						curve.Bag().SetEntry(StringResolver.Decode(-75501205), new ObjectArray2(new double[] { 0, 1 }));
						curve.Bag().SetEntry(StringResolver.Decode(-75502052), new ObjectArray2(new double[1]));
						if (curve.End().Length == 1)
						{
							curve.Bag().SetEntry(StringResolver.Decode(-75502059), new ObjectArray2(curve.End()));
						}
						else
						{
							throw new ArgumentOutOfRangeException();
						}
						curve.Bag().SetEntry(StringResolver.Decode(-75685673), new NumericValue(1));
						ValueReference reference = new ValueReference((ISource)curve);
						clz.Add(reference);
					}
				}
			}
			else
			{
				// Without an axis, the stream takes the curve's place: it gets the numeric 4 entry,
				// a {0, 1} array and four 0-to-1 pairs, and a reference to it ends the array.
				float[] dec1 = new float[] { 0f, 1f };
				float[] dec4 = new float[] { 0f, 1f, 0f, 1f, 0f, 1f, 0f, 1f };
				stream.SetEntry(StringResolver.Decode(-75501956), new NumericValue(4));
				stream.SetEntry(StringResolver.Decode(-75502077), new ObjectArray2(dec1));
				stream.SetEntry(StringResolver.Decode(-75501205), new ObjectArray2(dec4));
				clz.Add(new ValueReference(stream));
			}
		}
		return clz;
	}

	/// <summary>
	/// Ignores the sender and the event data and always rewrites the stream content.
	/// </summary>
	private void OnChange(object sender, ContextEventArgs2 e)
	{
		FlushOutput();
	}
	#endregion Methods
}
