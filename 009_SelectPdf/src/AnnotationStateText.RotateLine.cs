/*
 * Stores a line annotation's settings as entries in its property dictionary and builds its drawn
 * appearance from those entries. Each public getter and setter pair round-trips one entry: setters
 * turn enums and colours into names, integers or 0–1 component arrays, and the private Read and
 * Parse helpers turn them back, using defaults when an entry is absent. Draw clamps the annotation
 * to the page and, when it is dirty, locked or the owner's settings ask for regeneration, calls
 * CreateAppearance. CreateAppearance reads the four-value array as two endpoints and draws the
 * offset line, its ends, the leader lines and a centred, rotated label. ComputeBounds sizes both
 * the appearance box and the stored rectangle.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed class ArrowAnnotation : Annotation3
{
	private DocumentWriter2 writer;

	private DeviceColor color;

	private AnnotationBorder border;

	private ObjectArray2 dashArrayObject;

	private int[] dashArray;

	/// <summary>
	/// The text check runs before any property is set, so a null text leaves the dictionary
	/// untouched.
	/// </summary>
	internal ArrowAnnotation(PropertyBag3 a, DocumentWriter2 c, System.Drawing.RectangleF e, string i) : base(a, c)
	{
		if (i == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75579253));
		}
		SetProperties(a);
		writer = c;
		SetText(i);
	}

	/// <summary>
	/// The selection is created on the first call and cached, so later calls return the same
	/// object.
	/// </summary>
	public SelectionSet StrokePen()
	{
		if (strokeSelection == null)
		{
			strokeSelection = new SelectionSet(GetOwner(), GetProperties(), true);
		}
		return strokeSelection;
	}

	public SelectionSet FillPen()
	{
		if (fillSelection == null)
		{
			fillSelection = new SelectionSet(GetOwner(), GetProperties(), false);
		}
		return fillSelection;
	}

	public DeviceColor LineColor()
	{
		return ReadLineColor();
	}

	/// <summary>
	/// Each byte is divided by 255, giving components from 0 to 1; for example, 128 is stored as
	/// about 0.502, and ReadLineColor rounds 0.502 × 255 back to 128.
	/// </summary>
	public void LineColor(DeviceColor a)
	{
		ObjectArray2 components = new ObjectArray2();
		color = a;
		components.Insert(0, new NumericValue((float)color.GetRedByte() / 255f));
		components.Insert(1, new NumericValue((float)color.GetGreenByte() / 255f));
		components.Insert(2, new NumericValue((float)color.GetBlueByte() / 255f));
		GetProperties().SetEntry(StringResolver.Decode(-75684922), components);
	}

	public LineEndingStyle StartArrow()
	{
		return ReadLineEnding(0);
	}

	/// <summary>
	/// Index 0 of the two-name array is the start end. With no array, Square is added first and the
	/// new name is inserted before it, giving [new, Square]. Otherwise the old name is removed and
	/// the new one is put in its place, keeping the end name intact.
	/// </summary>
	public void StartArrow(LineEndingStyle a)
	{
		ObjectArray2 lineEndings = GetLineEndings();
		if (lineEndings == null)
		{
			lineEndings = new ObjectArray2();
			lineEndings.Add(new PdfName(LineEndingStyle.Square));
		}
		else
		{
			lineEndings.RemoveAt(0);
		}
		lineEndings.Insert(0, new PdfName(ParseLineEnding(a.ToString())));
		GetProperties().SetEntry(StringResolver.Decode(-75577386), lineEndings);
	}

	public Anchor LabelPosition()
	{
		return ReadLabelPosition();
	}

	public void LabelPosition(Anchor a)
	{
		GetProperties().SetEntry(StringResolver.Decode(-75578225), new PdfName(ParseLabelPosition(a.ToString())));
	}

	public LineEndingStyle EndArrow()
	{
		return ReadLineEnding(1);
	}

	/// <summary>
	/// Mirror of StartArrow for index 1: a new array becomes [Square, new], and an existing array
	/// keeps its start name.
	/// </summary>
	public void EndArrow(LineEndingStyle a)
	{
		ObjectArray2 lineEndings = GetLineEndings();
		if (lineEndings == null)
		{
			lineEndings = new ObjectArray2();
			lineEndings.Add(new PdfName(LineEndingStyle.Square));
		}
		else
		{
			lineEndings.RemoveAt(1);
		}
		lineEndings.Insert(1, new PdfName(ParseLineEnding(a.ToString())));
		GetProperties().SetEntry(StringResolver.Decode(-75577386), lineEndings);
	}

	public DeviceColor FillColor2()
	{
		return ReadFillColor();
	}

	/// <summary>
	/// A zero alpha byte means no fill, so the entry is removed instead of being written.
	/// ReadFillColor returns a zero-alpha colour when the entry is absent, which keeps this round
	/// trip consistent.
	/// </summary>
	public void FillColor(DeviceColor a)
	{
		color = a;
		if (a.GetAlphaByte() != 0)
		{
			GetProperties().SetEntry(StringResolver.Decode(-75574636), a.ToRgbComponents());
		}
		else if (GetProperties().ContainsKey2(StringResolver.Decode(-75574636)))
		{
			GetProperties().Remove(StringResolver.Decode(-75574636));
		}
	}

	public int LineWidth()
	{
		return ReadLineWidth();
	}

	public void LineWidth(int a)
	{
		GetProperties().SetInt(StringResolver.Decode(-75748744), a);
	}

	public int TipOffset()
	{
		return ReadTipOffset();
	}

	public void TipOffset(int a)
	{
		GetProperties().SetInt(StringResolver.Decode(-75578127), a);
	}

	public int GapLength()
	{
		return ReadGapLength();
	}

	public void GapLength(int a)
	{
		GetProperties().SetInt(StringResolver.Decode(-75578271), a);
	}

	public AnnotationBorder LineStyle()
	{
		return ReadBorder();
	}

	public void LineStyle(AnnotationBorder a)
	{
		border = a;
		GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);
	}

	public int[] DashArray()
	{
		dashArray = ReadDashArray();
		return dashArray;
	}

	/// <summary>
	/// Replaces the whole stored array. CreateAppearance and ComputeBounds only draw when it holds
	/// exactly four values, read as x1, y1, x2, y2.
	/// </summary>
	public void DashArray(int[] a)
	{
		dashArray = a;
		dashArrayObject = new ObjectArray2(dashArray);
		GetProperties().SetEntry(StringResolver.Decode(-75685083), dashArrayObject);
	}

	public bool ShowLabel()
	{
		return ReadShowLabel();
	}

	public void ShowLabel(bool a)
	{
		GetProperties().SetBool(StringResolver.Decode(-75578236), a);
	}

	public LineStyleKind AnnotationKind()
	{
		return ReadAnnotationKind();
	}

	public void AnnotationKind(LineStyleKind a)
	{
		GetProperties().SetKeyText(StringResolver.Decode(-75575562), a.ToString());
	}

	/// <summary>
	/// Returns LineArrow when the entry is missing; a present entry is resolved through the writer
	/// first, so indirect references are followed.
	/// </summary>
	private LineStyleKind ReadAnnotationKind()
	{
		PdfName name = null;
		LineStyleKind result = LineStyleKind.LineArrow;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75575562)))
		{
			name = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75575562))) as PdfName;
			result = ParseAnnotationKind(name.GetName().ToString());
		}
		return result;
	}

	private ObjectArray2 GetLineEndings()
	{
		ObjectArray2 result = null;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75577386)))
		{
			ObjectArray2 lineEndings = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75577386))) as ObjectArray2;
			result = lineEndings;
		}
		return result;
	}

	/// <summary>
	/// Index 0 reads the start end and index 1 the end end; with no array, both read as None.
	/// </summary>
	private LineEndingStyle ReadLineEnding(int a)
	{
		PdfName name = null;
		LineEndingStyle result = LineEndingStyle.None;
		ObjectArray2 lineEndings = GetLineEndings();
		if (lineEndings != null)
		{
			name = (lineEndings[a] as PdfName);
			result = ParseLineEnding(name.GetName());
		}
		return result;
	}

	/// <summary>
	/// Switches on the length and then on the first character, so only one full string comparison
	/// runs per call; any name that matches nothing returns None.
	/// </summary>
	private LineEndingStyle ParseLineEnding(string a)
	{
		LineEndingStyle result = LineEndingStyle.None;
		string text = a;
		if (text != null)
		{
			switch (text.Length)
			{
			case 6:
				switch (text[0])
				{
				case 'C':
					if (!(text == StringResolver.Decode(-75575328)))
					{
						break;
					}
					result = LineEndingStyle.Circle;
					break;
				case 'S':
					if (!(text == StringResolver.Decode(-75575337)))
					{
						break;
					}
					result = LineEndingStyle.Square;
					break;
				}
				break;
			case 4:
				switch (text[0])
				{
				case 'N':
					if (!(text == StringResolver.Decode(-75522985)))
					{
						break;
					}
					result = LineEndingStyle.None;
					break;
				case 'B':
					if (!(text == StringResolver.Decode(-75576205)))
					{
						break;
					}
					result = LineEndingStyle.Butt;
					break;
				}
				break;
			case 7:
				if (text == StringResolver.Decode(-75576145))
				{
					result = LineEndingStyle.Diamond;
				}
				break;
			case 9:
				if (text == StringResolver.Decode(-75576135))
				{
					result = LineEndingStyle.OpenArrow;
				}
				break;
			case 11:
				if (text == StringResolver.Decode(-75576247))
				{
					result = LineEndingStyle.ClosedArrow;
				}
				break;
			case 10:
				if (text == StringResolver.Decode(-75576225))
				{
					result = LineEndingStyle.ROpenArrow;
				}
				break;
			case 12:
				if (text == StringResolver.Decode(-75576212))
				{
					result = LineEndingStyle.RClosedArrow;
				}
				break;
			case 5:
				if (text == StringResolver.Decode(-75637022))
				{
					result = LineEndingStyle.Slash;
				}
				break;
			}
		}
		return result;
	}

	/// <summary>
	/// With no fill entry, the empty colour's RGB components are used and the result gets alpha 0,
	/// so FillColor2 reports "no fill" instead of a black fill.
	/// </summary>
	private DeviceColor ReadFillColor()
	{
		ColorSpace3 objectSpace = ColorSpace3.RGB;
		DeviceColor empty = DeviceColor.GetEmpty();
		ObjectArray2 components = null;
		bool flag = false;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75574636)))
		{
			components = (GetProperties().GetValue(StringResolver.Decode(-75574636)) as ObjectArray2);
			flag = true;
		}
		else
		{
			components = empty.ToComponents(objectSpace);
		}
		byte red = (byte)System.Math.Round((double)(((NumericValue)components[0]).FloatValue() * 255f));
		byte green = (byte)System.Math.Round((double)(((NumericValue)components[1]).FloatValue() * 255f));
		byte blue = (byte)System.Math.Round((double)(((NumericValue)components[2]).FloatValue() * 255f));
		if (flag)
		{
			return new DeviceColor(red, green, blue);
		}
		return new DeviceColor(0, red, green, blue);
	}

	private DeviceColor ReadLineColor()
	{
		ColorSpace3 objectSpace = ColorSpace3.RGB;
		DeviceColor empty = DeviceColor.GetEmpty();
		ObjectArray2 components = (GetProperties().ContainsKey2(StringResolver.Decode(-75684922)) ? (GetProperties().GetValue(StringResolver.Decode(-75684922)) as ObjectArray2) : empty.ToComponents(objectSpace));
		byte r = (byte)System.Math.Round((double)(((NumericValue)components[0]).FloatValue() * 255f));
		byte g = (byte)System.Math.Round((double)(((NumericValue)components[1]).FloatValue() * 255f));
		byte b = (byte)System.Math.Round((double)(((NumericValue)components[2]).FloatValue() * 255f));
		return new DeviceColor(r, g, b);
	}

	private Anchor ReadLabelPosition()
	{
		PdfName name = null;
		Anchor result = Anchor.Inline;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75578225)))
		{
			name = (GetProperties().GetValue(StringResolver.Decode(-75578225)) as PdfName);
			result = ParseLabelPosition(name.GetName().ToString());
		}
		return result;
	}

	/// <summary>
	/// Only one name maps to Inline; every other string, including an unknown one, gives Top.
	/// </summary>
	private Anchor ParseLabelPosition(string a)
	{
		Anchor result = Anchor.Inline;
		if (a == StringResolver.Decode(-75579258))
		{
			result = Anchor.Inline;
		}
		else
		{
			result = Anchor.Top;
		}
		return result;
	}

	private bool ReadShowLabel()
	{
		bool result = false;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75578236)))
		{
			result = ((AnnotationItem)GetProperties().GetValue(StringResolver.Decode(-75578236))).IsHidden();
		}
		return result;
	}

	private int ReadLineWidth()
	{
		int result = 0;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75748744)))
		{
			result = ((NumericValue)GetProperties().GetValue(StringResolver.Decode(-75748744))).IntValue();
		}
		return result;
	}

	private int ReadTipOffset()
	{
		int result = 0;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75578127)))
		{
			result = ((NumericValue)GetProperties().GetValue(StringResolver.Decode(-75578127))).IntValue();
		}
		return result;
	}

	private int ReadGapLength()
	{
		int result = 0;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75578271)))
		{
			result = ((NumericValue)GetProperties().GetValue(StringResolver.Decode(-75578271))).IntValue();
		}
		return result;
	}

	/// <summary>
	/// Each missing sub-entry leaves the default of the new AnnotationBorder. A dash array is
	/// rewritten in place to two copies of its first value; for example, [3, 5, 2] becomes [3, 3]
	/// with a dash length of 3. This changes the stored dictionary even though the method only
	/// reads.
	/// </summary>
	private AnnotationBorder ReadBorder()
	{
		PropertyBag3 dictionary = null;
		PdfName name = null;
		ObjectArray2 dash;
		AnnotationBorder result = new AnnotationBorder();
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
		{
			dictionary = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
			if (dictionary.ContainsKey2(StringResolver.Decode(-75685414)))
			{
				result.SetWidth(((NumericValue)dictionary.GetValue(StringResolver.Decode(-75685414))).IntValue());
			}
			if (dictionary.ContainsKey2(StringResolver.Decode(-75685778)))
			{
				name = (dictionary.GetValue(StringResolver.Decode(-75685778)) as PdfName);
				result.SetStyle(ParseBorderStyle(name.GetName().ToString()));
			}
			if (dictionary.ContainsKey2(StringResolver.Decode(-75684883)))
			{
				dash = (dictionary.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2);
				if (dash != null && dash.GetCount() > 0)
				{
					int num = ((NumericValue)dash[0]).IntValue();
					dash.Clear();
					dash.Insert(0, new NumericValue(num));
					dash.Insert(1, new NumericValue(num));
					result.SetDashLength(num);
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Returns null when the entry is missing or is not an array. Otherwise each element is cast to
	/// NumericValue and truncated to an int.
	/// </summary>
	private int[] ReadDashArray()
	{
		int[] result = null;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75685083)))
		{
			dashArrayObject = GetProperties().GetValue(StringResolver.Decode(-75685083)) as ObjectArray2;
			if (dashArrayObject != null)
			{
				result = new int[dashArrayObject.GetCount()];
				int num = 0;
				foreach (NumericValue item in dashArrayObject)
				{
					result[num] = item.IntValue();
					num++;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Any unrecognised name falls back to Solid.
	/// </summary>
	private BorderStyle2 ParseBorderStyle(string a)
	{
		BorderStyle2 result = BorderStyle2.Solid;
		if (a == StringResolver.Decode(-75685778))
		{
			result = BorderStyle2.Solid;
		}
		else if (a == StringResolver.Decode(-75684883))
		{
			result = BorderStyle2.Dashed;
		}
		else if (a == StringResolver.Decode(-75685317))
		{
			result = BorderStyle2.Beveled;
		}
		else if (a == StringResolver.Decode(-75685020))
		{
			result = BorderStyle2.Inset;
		}
		else if (a == StringResolver.Decode(-75685872))
		{
			result = BorderStyle2.Underline;
		}
		return result;
	}

	/// <summary>
	/// Null and unrecognised names both give LineArrow, so only the second name selects
	/// LineDimension.
	/// </summary>
	private LineStyleKind ParseAnnotationKind(string a)
	{
		LineStyleKind result = LineStyleKind.LineArrow;
		if (a != null)
		{
			if (!(a == StringResolver.Decode(-75579245)))
			{
				if (a == StringResolver.Decode(-75578275))
				{
					result = LineStyleKind.LineDimension;
					return result;
				}
				return result;
			}
			result = LineStyleKind.LineArrow;
		}
		return result;
	}

	/// <summary>
	/// CreateAppearance returns null unless the annotation is dirty. On the locked or regenerate
	/// path, RefreshAppearance copes with a null appearance. On the plain dirty path, a null result
	/// leaves the existing appearance alone.
	/// </summary>
	protected override void Draw()
	{
		ClampToPage();
		if (IsLocked() || GetOwner().GetSettings().RegenerateAppearances() || IsDirty())
		{
			PdfPage3 appearance = CreateAppearance();
			if (IsLocked() || GetOwner().GetSettings().RegenerateAppearances())
			{
				RefreshAppearance((DocumentCanvas)GetOwner(), appearance);
			}
			else if (appearance != null)
			{
				Children().SetNormalAppearance(appearance);
				GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference(Children()));
			}
		}
		if (IsVisible())
		{
			DrawContent();
		}
	}

	/// <summary>
	/// Chooses a drawing target from two facts: whether the dictionary already has an appearance
	/// entry and whether a fresh appearance was passed in. Only when the entry exists and nothing
	/// was passed is the stored stream reused. Otherwise, with nothing passed, the appearance is
	/// rebuilt after UpdateAppearance(true). When an appearance is passed, it is drawn directly.
	/// </summary>
	private void RefreshAppearance(DocumentCanvas a, PdfPage3 c)
	{
		PropertyBag3 dictionary;
		PdfStream2 stream;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c == null)
		{
			dictionary = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
			if (dictionary != null)
			{
				// A normal-appearance value that is not a stream is skipped without drawing
				// anything; when the lookup itself finds nothing, the else branch rebuilds the
				// appearance.
				dictionary = (DocumentWriter2.UnwrapIndirect(dictionary.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3);
				if (dictionary != null)
				{
					stream = dictionary as PdfStream2;
					if (stream != null)
					{
						c = new PdfPage3(stream);
						bool flag = UpdateAppearance(dictionary);
						DrawSelf(c, flag);
					}
				}
				else
				{
					UpdateAppearance(true);
					c = CreateAppearance();
					if (c != null)
					{
						bool flag2 = UpdateAppearance((PropertyBag3)c.dictionary);
						DrawSelf(c, flag2);
					}
				}
			}
		}
		else if (!GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c == null)
		{
			UpdateAppearance(true);
			c = CreateAppearance();
			if (c != null)
			{
				bool flag3 = UpdateAppearance((PropertyBag3)c.dictionary);
				DrawSelf(c, flag3);
			}
		}
		else
		{
			if (!GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c != null)
			{
				bool flag4 = UpdateAppearance((PropertyBag3)c.dictionary);
				DrawSelf(c, flag4);
				return;
			}
			if (GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && c != null)
			{
				bool flag5 = UpdateAppearance((PropertyBag3)c.dictionary);
				DrawSelf(c, flag5);
			}
		}
	}

	/// <summary>
	/// Calling DashArray() also refreshes the dashArray field, which the inner check reads. Only a
	/// four-value array changes the result. The measured line box is then widened by 8 on each
	/// side, so a 100 × 40 box becomes 116 × 56.
	/// </summary>
	private RectangleF ComputeBounds()
	{
		RectangleF rectangleF = base.GetBounds();
		if (DashArray() != null)
		{
			if (dashArray != null)
			{
				int[] array = ReadDashArray();
				if (array != null)
				{
					if (array.Length == 4)
					{
						ObjectArray2 lineEndings = new ObjectArray2();
						lineEndings.Insert(0, new PdfName(StartArrow()));
						lineEndings.Insert(1, new PdfName(EndArrow()));
						rectangleF = MeasureLineBounds(array, TipOffset(), LineWidth(), GapLength(), lineEndings, LineStyle().GetWidth());
						rectangleF = new System.Drawing.RectangleF(rectangleF.X - 8f, rectangleF.Y - 8f, rectangleF.Width + 16f, rectangleF.Height + 16f);
					}
				}
			}
		}
		return rectangleF;
	}

	/// <summary>
	/// Without the dirty flag nothing is built and null is returned. The label is measured in
	/// 10-point Helvetica before drawing, because its width sets the gap left in the dimension
	/// line.
	/// </summary>
	private PdfPage3 CreateAppearance()
	{
		if (IsDirty())
		{
			PdfPage3 appearance = new PdfPage3(ComputeBounds());
			PrepareAppearance((PropertyBag3)appearance.dictionary);
			RenderState2 state = new RenderState2();
			appearance.autoStart = false;
			PageCanvas canvas = appearance.GetOrCreateWriter();
			Pen2 lineStyle = new Pen2(LineColor(), LineStyle().GetWidth());
			ColorStyle brush = new ColorStyle(FillColor2());
			state.SetLayout(lineStyle);
			state.SetPrevious(new ColorStyle(FillColor()));
			StandardFontMetrics font = new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular);
			Paragraph2 paragraph = new Paragraph2();
			paragraph.SetAlignment(TextAlignment.Center);
			paragraph.SetLineAlignment(VerticalAlignment.Middle);
			float width = font.MeasureTextWithFormat(Text(), paragraph).Width;
			ColorStyle brush2 = new ColorStyle(FillColor());
			int[] array = ReadDashArray();
			if (array != null)
			{
				if (array.Length == 4)
				{
					float num = array[0];
					float num2 = array[1];
					float num3 = array[2];
					float num4 = array[3];
					double num5 = 0.0;
					// A vertical line is handled here without calling ComputeAngle: it gets 90
					// when y rises and 270 when y falls, for example (10, 0) to (10, 100) gives
					// 90.
					if (num3 - num == 0f)
					{
						if (num4 > num2)
						{
							num5 = 90.0;
						}
						else
						{
							num5 = 270.0;
						}
					}
					else
					{
						num5 = ComputeAngle(num, num2, num3, num4);
					}
					int num6 = 0;
					double num7 = 0.0;
					// A negative line width puts the offset on the other side: its magnitude is
					// used as the distance and the direction is turned by 180 degrees, so -20
					// gives a distance of 20 at angle + 180.
					if (LineWidth() < 0)
					{
						num6 = -LineWidth();
						num7 = num5 + 180.0;
					}
					else
					{
						num6 = LineWidth();
						num7 = num5;
					}
					// Both endpoints move by the same amount, perpendicular to the line, by width
					// plus gap, so the offset line keeps the original length. For example, a width
					// of 20 and a gap of 5 move each end by 25.
					float[] array2 = MovePoint(new float[]
					{
						num,
						num2
					}, num7 + 90.0, (double)(num6 + GapLength()));
					float[] array3 = MovePoint(new float[]
					{
						num3,
						num4
					}, num7 + 90.0, (double)(num6 + GapLength()));
					double lineLength = System.Math.Sqrt(System.Math.Pow((double)(array3[0] - array2[0]), 2.0) + System.Math.Pow((double)(array3[1] - array2[1]), 2.0));
					// Each half stops short of the middle by half the label width plus the border
					// width. For a length of 100, a label width of 30 and a border of 1, each half
					// runs 50 − 16 = 34, leaving a 32-unit gap for the text.
					double num8 = lineLength / 2.0 - (width / 2f + LineStyle().GetWidth());
					float[] array4 = MovePoint(array2, num5, num8);
					float[] array5 = MovePoint(array3, num5 + 180.0, num8);
					float[] array6;
					// Open and closed arrow ends pull the segment start in by the border width
					// along the line; the end uses a negative distance along the same angle, so it
					// moves back toward the start.
					if (StartArrow() == LineEndingStyle.OpenArrow || StartArrow() == LineEndingStyle.ClosedArrow)
					{
						array6 = MovePoint(array2, num5, (double)LineStyle().GetWidth());
					}
					else
					{
						array6 = array2;
					}
					float[] array7;
					if (EndArrow() == LineEndingStyle.OpenArrow || EndArrow() == LineEndingStyle.ClosedArrow)
					{
						array7 = MovePoint(array3, num5, (double)(-LineStyle().GetWidth()));
					}
					else
					{
						array7 = array3;
					}
					string position = LabelPosition().ToString();
					if (Opacity() < 1f)
					{
						RenderContext savedState = canvas.PushState();
						canvas.WriteFontSize(Opacity());
						// With no text, or with the matching label position, one unbroken segment
						// is drawn; otherwise two segments leave the middle gap. The y values are
						// negated for the canvas in every call.
						if (string.IsNullOrEmpty(Text()) || position == StringResolver.Decode(-75578222))
						{
							canvas.DrawLineSegment(lineStyle, array6[0], -array6[1], array7[0], -array7[1]);
						}
						else
						{
							canvas.DrawLineSegment(lineStyle, array6[0], -array6[1], array4[0], -array4[1]);
							canvas.DrawLineSegment(lineStyle, array7[0], -array7[1], array5[0], -array5[1]);
						}
						canvas.RestoreState(savedState);
					}
					else if (string.IsNullOrEmpty(Text()) || position == StringResolver.Decode(-75578222))
					{
						canvas.DrawLineSegment(lineStyle, array6[0], -array6[1], array7[0], -array7[1]);
					}
					else
					{
						canvas.DrawLineSegment(lineStyle, array6[0], -array6[1], array4[0], -array4[1]);
						canvas.DrawLineSegment(lineStyle, array7[0], -array7[1], array5[0], -array5[1]);
					}
					ObjectArray2 pathEnding = new ObjectArray2();
					pathEnding.Insert(0, new PdfName(StartArrow()));
					pathEnding.Insert(1, new PdfName(EndArrow()));
					double lineWidth = LineStyle().GetWidth();
					// The arrow ends are drawn at the offset endpoints, not at the shortened
					// segment ends, using the line angle and the border width.
					DrawLineEndings(array2, array3, canvas, num5, lineStyle, brush, pathEnding, lineWidth);
					// The first two leaders run past the offset line by TipOffset. The next two go
					// back the other way by the offset distance, toward the original endpoints.
					float[] array8 = MovePoint(array2, num7 + 90.0, (double)TipOffset());
					canvas.DrawLineSegment(lineStyle, array2[0], -array2[1], array8[0], -array8[1]);
					array8 = MovePoint(array3, num7 + 90.0, (double)TipOffset());
					canvas.DrawLineSegment(lineStyle, array3[0], -array3[1], array8[0], -array8[1]);
					array8 = MovePoint(array2, num7 - 90.0, (double)num6);
					canvas.DrawLineSegment(lineStyle, array2[0], -array2[1], array8[0], -array8[1]);
					array8 = MovePoint(array3, num7 - 90.0, (double)num6);
					canvas.DrawLineSegment(lineStyle, array3[0], -array3[1], array8[0], -array8[1]);
					double halfLength = lineLength / 2.0;
					// The label anchor is the midpoint of the offset line, reached by moving half
					// its length from the start.
					float[] array9 = MovePoint(array2, num5, halfLength);
					float[] squiggleText = new float[2];
					// The label moves off the line by a multiple of the font height h. For the
					// matching position it moves by h, or 2h when the checked entry exists.
					// Otherwise it moves by h/2, or 1.5h when the entry exists.
					if (position == StringResolver.Decode(-75578222))
					{
						if (GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75575661))))
						{
							squiggleText = MovePoint(array9, num5 + 90.0, (double)(2f * font.MeasureHeight()));
						}
						else
						{
							squiggleText = MovePoint(array9, num5 + 90.0, (double)font.MeasureHeight());
						}
					}
					else if (GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75575661))))
					{
						squiggleText = MovePoint(array9, num5 + 90.0, (double)(3f * (font.MeasureHeight() / 2f)));
					}
					else
					{
						squiggleText = MovePoint(array9, num5 + 90.0, (double)(font.MeasureHeight() / 2f));
					}
					canvas.MoveTo(squiggleText[0], -squiggleText[1]);
					// The text is rotated by the negated line angle and drawn at minus half its
					// width from the anchor, which centres it on the midpoint.
					canvas.SetLeading((float)(-num5));
					canvas.DrawString(Text(), font, brush2, new PointF(-width / 2f, 0f));
					canvas.PopState();
				}
			}
			// The stored rectangle is recomputed from ComputeBounds, so it matches the bounds
			// given to the appearance box.
			GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(ComputeBounds()));
			return appearance;
		}
		return null;
	}
}
