/*
 * Draws a measuring line between two points. The line is offset sideways, split around a centred
 * distance label, and given arrowheads and extension lines; the results go into the annotation's
 * appearance template and dictionary. LazyEntryList sizes its cache from the tag count in Apply
 * and reads each font program entry only on first index access. ChoiceControlBase gathers widget
 * items from a field's dictionary. It builds normal and pressed appearance dictionaries that hold
 * a checked and an off state, switches the check state and keeps a group's widgets and form
 * settings in step. Draw needs exactly four point values, and GetEntry needs Apply to have run
 * first.
 */
using System;
using System.Drawing;
using System.IO;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

/// <summary>
/// Annotation element whose geometry comes only from Points; every getter and setter pair is plain
/// storage except where noted, and Draw turns the stored values into PDF entries.
/// </summary>
internal sealed class ArrowConnector : ContentElement {
	#region Члены класса

	/// <summary>
	/// Flat array x1, y1, x2, y2; the drawing branch of Draw only runs when it holds exactly four
	/// values, and a null value makes Draw throw after the template is built.
	/// </summary>
	internal ObjectArray2 Points = null;

	/// <summary>
	/// Length of the extension lines drawn from each shifted endpoint along theta + 90; also
	/// written to the dictionary as a number.
	/// </summary>
	private int leadLength;

	/// <summary>
	/// The sign chooses the side: a negative value turns theta by 180 degrees, and the absolute
	/// value becomes the perpendicular offset dPos.
	/// </summary>
	private int tailLength;

	private LineStyleKind outline;

	public Anchor Caption;

	private TextFormat2 anchor;

	private MeasuredText font = null;

	private int[] coordinates = null;

	/// <summary>
	/// Set as an out value by ResolveUnit inside ComputeDistance, so every label built in Draw
	/// depends on ComputeDistance having run first.
	/// </summary>
	private string unitText;

	#endregion Члены класса

	/// <summary>
	/// Rebuilt on every Draw from the current start and end endings, then stored in the dictionary.
	/// </summary>
	internal ObjectArray2 ArrowStyles;

	/// <summary>
	/// Extra perpendicular shift added to dPos, so the extension tails stop this far short of the
	/// original points.
	/// </summary>
	private int bend;

	#region Члены класса

	private LineEndingStyle startArrow;

	private LineEndingStyle endArrow;

	private AnnotationBorder appearance = new AnnotationBorder();

	private bool isVisible = true;

	/// <summary>
	/// Конструктор класса
	/// </summary>
	public ArrowConnector(int[] points) : base() {
		// More than four values are rejected here; fewer pass, but ComputeDistance reads the
		// second point, so at least four are needed before Draw.
		if (points.Length > 4) {
			throw new FontException(StringResolver.Decode(-75578200));
		}
		Points = new ObjectArray2(points);
	}

	#endregion Члены класса

	public bool IsVisible2() {
		return isVisible;
	}

	public void IsVisible(bool value) {
		isVisible = value;
	}

	public int TailLength() {
		return tailLength;
	}

	public void TailLength(int value) {
		// The value is dropped while leadLength is zero, so LeadLength must be set before
		// TailLength.
		if (leadLength != 0) {
			tailLength = value;
		}
	}

	public int LeadLength() {
		return leadLength;
	}

	public void LeadLength(int value) {
		leadLength = value;
	}

	public AnnotationBorder Appearance() {
		return appearance;
	}

	public void Appearance(AnnotationBorder value) {
		appearance = value;
	}

	public Anchor Caption2() {
		return Caption;
	}

	public void Caption2(Anchor value) {
		Caption = value;
	}

	public LineStyleKind Outline() {
		return outline;
	}

	public void Outline(LineStyleKind value) {
		outline = value;
	}

	/// <summary>
	/// Start brush is the stroke colour; Draw uses it for the arrowhead fill style and, when not
	/// fully transparent, for the interior colour entry.
	/// </summary>
	public DeviceColor StartBrush() {
		return StrokeColor();
	}

	public void StartBrush(DeviceColor value) {
		StrokeColor(value);
	}

	/// <summary>
	/// Gets or sets the font used to write a caption.
	/// </summary>
	public MeasuredText Font() {
		// Lazily defaults to 6-point regular Helvetica, so the getter never returns null.
		if (font == null) {
			font = new StandardFontMetrics(Standard14Font.Helvetica, 6f, FontStyle2.Regular);
		}
		return font;
	}

	public void Font(MeasuredText value) {
		if (value == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75596960));
		}
		font = value;
	}

	/// <summary>
	/// End brush is the fill colour, which Draw uses for the pen, the label text and the colour
	/// entry.
	/// </summary>
	public DeviceColor EndBrush() {
		return FillColor();
	}

	public void EndBrush(DeviceColor value) {
		FillColor(value);
	}

	public int[] Coordinates() {
		return coordinates;
	}

	/// <summary>
	/// Also replaces Points, without the length check the constructor makes.
	/// </summary>
	public void Coordinates(int[] value) {
		coordinates = value;
		Points = new ObjectArray2(coordinates);
	}

	/// <summary>
	/// Gets or sets the format of distance message.
	/// </summary>
	public TextFormat2 Anchor() {
		return anchor;
	}

	public void Anchor(TextFormat2 value) {
		anchor = value;
	}

	/// <summary>
	/// Gets or sets a distance that beginning of head is shifted from the beginning of line.
	/// </summary>
	public int Bend() {
		return bend;
	}

	public void Bend(int value) {
		bend = value;
	}

	/// <summary>
	/// Gets or sets start arrow.
	/// </summary>
	public LineEndingStyle StartArrow() {
		return startArrow;
	}

	public void StartArrow(LineEndingStyle value) {
		if (startArrow != value) {
			startArrow = value;
		}
	}

	/// <summary>
	/// Gets or sets end arrow.
	/// </summary>
	public LineEndingStyle EndArrow() {
		return endArrow;
	}

	public void EndArrow(LineEndingStyle value) {
		if (endArrow != value) {
			endArrow = value;
		}
	}

	/// <summary>
	/// After the base setup, stores one fixed name entry in the annotation dictionary.
	/// </summary>
	protected override void Initialize() {
		base.Initialize();
		GetProperties().SetEntry(StringResolver.Decode(-75527467), (PdfObject2)new PdfName(StringResolver.Decode(-75575299)));
	}

	/// <summary>
	/// Vraca listu sto se tice tacaka
	/// </summary>
	private int[] GetPointValues() {
		// Copies Points into an int array through IntValue, keeping their order; returns null when
		// Points is null, and its callers index the result without checking.
		int[] res = null;
		if (Points != null) {
			res = new int[Points.GetCount()];
			int i = 0;
			foreach (NumericValue val in Points) {
				res[i] = val.IntValue();
				i++;
			}
		}
		return res;
	}

	/// <summary>
	/// Euclidean distance between the first two points, converted from points into the unit
	/// resolved from Anchor(); for example, (0,0) and (30,40) give 50 points before conversion. As
	/// a side effect it fills unitText.
	/// </summary>
	private float ComputeDistance() {
		int[] sPoints = GetPointValues();
		PointF[] PF = new PointF[sPoints.Length / 2];
		int j = 0;
		for (int i = 0; i < sPoints.Length; i += 2) {
			PF[j] = new PointF(sPoints[i], sPoints[i + 1]);
			j++;
		}
		float dis = (float)Math.Sqrt(Math.Pow(PF[1].X - PF[0].X, 2) + Math.Pow(PF[1].Y - PF[0].Y, 2));
		DpiConverter d = new DpiConverter();
		return d.Convert(dis, MeasureUnit2.Point, ResolveUnit(Anchor(), out unitText));
	}

	/// <summary>
	/// Starts from the current bounds; with four values it asks ComputeBounds for a box covering
	/// the lead, tail, bend, endings and border width, then grows it by 8 on every side, so a 100
	/// by 20 box at (10,10) becomes 116 by 36 at (2,2).
	/// </summary>
	private RectangleF ComputeBoundingBox() {
		RectangleF r = GetBounds();
		int[] PF = GetPointValues();
		if (PF != null) {
			if (PF.Length == 4) {
				BezierPath se = new BezierPath();
				ObjectArray2 p = new ObjectArray2();
				p.Insert(0, (PdfObject2)new PdfName(StartArrow()));
				p.Insert(1, (PdfObject2)new PdfName(EndArrow()));
				r = ComputeBounds(PF, leadLength, tailLength, bend, p, Appearance().GetWidth());
				r = new RectangleF(r.X - 8, r.Y - 8, r.Width + 16, r.Height + 16);
			}
		}
		return r;
	}

	/// <summary>
	/// Runs only when the dictionary lacks the entry that this method then wraps around Children(),
	/// so later calls change nothing.
	/// </summary>
	protected override void Draw() {
		if (!GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75574937)))) {
			// Must come before any label text is built, because it sets unitText.
			float d = ComputeDistance();
			int[] PF = GetPointValues();
			PointF[] PFf = new PointF[PF.Length / 2];
			int j = 0;
			for (int i = 0; i < PF.Length; i += 2) {
				PFf[j] = new PointF(PF[i], PF[i + 1]);
				j++;
			}
			// One type byte per point: type 0 starts the figure and type 1 draws a line, so two
			// points give a single segment whose bounds become the element bounds.
			byte[] t = new byte[PFf.Length];
			t[0] = (byte)0;
			t[1] = (byte)1;
			System.Drawing.Drawing2D.GraphicsPath GP = new System.Drawing.Drawing2D.GraphicsPath(PFf, t);
			SetBounds(GP.GetBounds());
			PdfPage3 template = null;
			RectangleF R1 = RectangleF.Empty;
			int dPos = 0;
			// dPos is the absolute tail length; the sign is handled through theta.
			if (TailLength() < 0) {
				dPos = -tailLength;
			} else {
				dPos = tailLength;
			}
			GetProperties().SetWrapped(StringResolver.Decode(-75574937), (ISource)Children());
			if (GetProperties().GetValue(StringResolver.Decode(-75574937)) != null) {
				// The template covers the grown bounding box, so arrowheads and labels near the
				// ends stay inside it.
				R1 = ComputeBoundingBox();
				Children().SetTemplate(new PdfPage3(R1));
				template = Children().GetTemplate();
				RenderState2 renderState = new RenderState2();
				template.autoStart = false;
				PageCanvas gr = Children().GetTemplate().GetOrCreateWriter();
				Pen2 pn = new Pen2(EndBrush(), Appearance().GetWidth());
				ColorStyle et = new ColorStyle(StartBrush());
				renderState.SetLayout(pn);
				renderState.SetPrevious(new ColorStyle(FillColor()));
				RectangleF RY = new RectangleF(R1.X, -R1.Y - R1.Height, R1.Width, R1.Height);
				int[] PF1 = GetPointValues();
				if (PF1 != null && PF1.Length == 4) {
					float ax = (float)PF1[0];
					float bx = (float)PF1[1];
					float cx = (float)PF1[2];
					float dx = (float)PF1[3];
					pn = new Pen2(FillColor(), Appearance().GetWidth());
					// Only a dashed border changes the pen; every other style draws solid.
					if (Appearance().GetStyle() == BorderStyle2.Dashed) {
						pn.DashStyle(DashKind.Dash);
					}
					ColorStyle et1 = new ColorStyle(FillColor());
					Paragraph2 form = new Paragraph2();
					form.SetAlignment(TextAlignment.Center);
					form.SetVerticalAlignment(VerticalAlignment.Middle);
					// Measures the same text that is drawn later, so the label width and the gap
					// in the line match.
					SizeF gs = Font().MeasureText(d.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75665965) + unitText);
					double rr = 0;
					// A vertical line gets 90 degrees when the second y is larger and 270
					// otherwise; every other line gets its angle from ComputeAngle.
					if (cx - ax == 0) {
						if (dx > bx) {
							rr = 90;
						} else {
							rr = 270;
						}
					} else {
						rr = ComputeAngle(ax, bx, cx, dx);
					}
					gr.PushState();
					// Only an opacity below 1 is written to the canvas state.
					if (Opacity() < 1) {
						gr.WriteFontSize(Opacity());
					}
					float[] from = new float[] { ax, bx };
					float[] to = new float[] { cx, dx };
					double theta = 0;
					// Turning theta by 180 for a negative tail moves the offset points to the
					// other side of the measured line.
					if (tailLength < 0) {
						theta = rr + 180;
					} else {
						theta = rr;
					}
					// Both endpoints shift by dPos + bend along theta + 90; with a tail of 10 and
					// a bend of 5, each end moves 15 units sideways.
					float[] p11 = OffsetPoint(from, theta + 90, dPos + bend);
					float[] p22 = OffsetPoint(to, theta + 90, dPos + bend);
					double tang = Math.Sqrt(Math.Pow((double)(p22[0] - p11[0]), 2) + Math.Pow((double)(p22[1] - p11[1]), 2));
					// Distance from each end to the label gap: half the length, minus half the
					// label width, minus the border width. For a length of 100, a label 30 wide
					// and a width of 1, this is 34, which leaves a gap of 32 around the middle.
					double ghDist = tang / 2 - ((float)gs.Width / 2 + (float)Appearance().GetWidth());
					float[] tg2 = OffsetPoint(p11, rr, ghDist);
					float[] tg1 = OffsetPoint(p22, rr + 180, ghDist);
					float[] a1;
					// Open and closed arrow endings pull the line end in by the border width, so
					// the stroke stays behind the arrow tip.
					if (StartArrow() == LineEndingStyle.OpenArrow || StartArrow() == LineEndingStyle.ClosedArrow) {
						a1 = OffsetPoint(p11, rr, Appearance().GetWidth());
					} else {
						a1 = p11;
					}
					float[] a2;
					if (EndArrow() == LineEndingStyle.OpenArrow || EndArrow() == LineEndingStyle.ClosedArrow) {
						a2 = OffsetPoint(p22, rr, -Appearance().GetWidth());
					} else {
						a2 = p22;
					}
					//Line
					string rr2 = Caption.ToString();
					// When Caption matches this fixed value, one unbroken line is drawn and the
					// label sits a full font height off it; otherwise the line is split at tg2 and
					// tg1 and the label is centred in the gap. Every canvas call negates y.
					if (rr2 == StringResolver.Decode(-75578222)) {
						gr.DrawLineSegment(pn, a1[0], -a1[1], a2[0], -a2[1]);
					} else {
						gr.DrawLineSegment(pn, a1[0], -a1[1], tg2[0], -tg2[1]);
						gr.DrawLineSegment(pn, a2[0], -a2[1], tg1[0], -tg1[1]);
					}
					ObjectArray2 sfre = new ObjectArray2();
					sfre.Insert(0, (PdfObject2)new PdfName(StartArrow()));
					sfre.Insert(1, (PdfObject2)new PdfName(EndArrow()));
					double rBi = Appearance().GetWidth();
					// Arrowheads are placed on the shifted endpoints p11 and p22, not on the
					// original points.
					DrawArrowHeads(p11, p22, gr, rr, pn, et, sfre, rBi);
					// Extension lines reach leadLength beyond the shifted endpoints along theta +
					// 90.
					float[] tmd = OffsetPoint(p11, theta + 90, leadLength);
					gr.DrawLineSegment(pn, (float)p11[0], -(float)p11[1], tmd[0], -tmd[1]);
					float[] sfr = OffsetPoint(p22, theta + 90, leadLength);
					gr.DrawLineSegment(pn, (float)p22[0], -(float)p22[1], sfr[0], -sfr[1]);
					// Tails run back dPos along theta - 90, ending at the original point moved by
					// bend; with bend 0 they touch the measured points.
					float[] sqrdHE = OffsetPoint(p11, theta - 90, dPos);
					gr.DrawLineSegment(pn, (float)p11[0], -(float)p11[1], sqrdHE[0], -sqrdHE[1]);
					float[] erwg = OffsetPoint(p22, theta - 90, dPos);
					gr.DrawLineSegment(pn, (float)p22[0], -(float)p22[1], erwg[0], -erwg[1]);
					// The label anchor is the midpoint of the shifted line, nudged sideways by the
					// font height.
					double mid = tang / 2;
					float[] lam = OffsetPoint(p11, rr, mid);
					float[] le = new float[2];
					if (rr2 == StringResolver.Decode(-75578222)) {
						le = OffsetPoint(lam, rr + 90, Font().MeasureHeight());
					} else {
						le = OffsetPoint(lam, rr + 90, Font().MeasureHeight() / 2);
					}
					gr.MoveTo(le[0], -le[1]);
					// Rotates the text to the line angle; the angle is negated to match the
					// negated y coordinates.
					gr.SetLeading(ComputeLineAngle(new PointF((float)PF1[0], (float)PF1[1]), new PointF((float)PF1[2], (float)PF1[3])));
					// Starting at minus half the measured width centres the text on the anchor.
					gr.DrawString(d.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75665965) + unitText, Font(), et1, new PointF(-gs.Width / 2, 0));
					gr.PopState();
				}
			}
			base.Draw();
			// Default appearance text built from the font name, the base size and the fill colour.
			GetProperties().SetEntry(StringResolver.Decode(-75574993), (PdfObject2)new TextValue(string.Format(StringResolver.Decode(-75575004), Font().GetText(), Font().GetBaseSize(), ColorToString((Color)FillColor()))));
			PropertyBag3 stre = CreateMeasure(unitText);
			// The measure dictionary is added only once and is never replaced on later draws.
			if (!GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75575661)))) {
				GetProperties().GetEntries().Add(new PdfName(StringResolver.Decode(-75575661)), (PdfObject2)new ValueReference((PdfObject2)stre));
			}
			ArrowStyles = new ObjectArray2();
			ArrowStyles.Insert(0, (PdfObject2)new PdfName(StartArrow()));
			ArrowStyles.Insert(1, (PdfObject2)new PdfName(EndArrow()));
			GetProperties().SetEntry(StringResolver.Decode(-75577386), (PdfObject2)ArrowStyles);
			if (Points != null) {
				GetProperties().SetEntry(StringResolver.Decode(-75685083), (PdfObject2)Points);
			} else {
				throw new FontException(StringResolver.Decode(-75578159));
			}
			GetProperties().SetWrapped(StringResolver.Decode(-75575025), (ISource)appearance);
			DeviceColor arg = StartBrush();
			// The interior colour is written only when the start brush is not fully transparent.
			if (arg.GetAlphaByte() != 0) {
				GetProperties().SetEntry(StringResolver.Decode(-75574636), (PdfObject2)StartBrush().ToRgbComponents());
			}
			GetProperties()[StringResolver.Decode(-75684922)] = (PdfObject2)FillColor().ToRgbComponents();
			// Contents text is the element text followed by the same distance and unit label that
			// is drawn.
			GetProperties().SetEntry(StringResolver.Decode(-75671123), (PdfObject2)new TextValue(Text() + StringResolver.Decode(-75673153) + d.ToString(StringResolver.Decode(-75575557)) + StringResolver.Decode(-75665965) + unitText));
			GetProperties().SetEntry(StringResolver.Decode(-75575562), (PdfObject2)new PdfName(StringResolver.Decode(-75578275)));
			GetProperties().SetEntry(StringResolver.Decode(-75578127), (PdfObject2)new NumericValue(leadLength));
			GetProperties().SetEntry(StringResolver.Decode(-75578271), (PdfObject2)new NumericValue(bend));
			GetProperties().SetEntry(StringResolver.Decode(-75748744), (PdfObject2)new NumericValue(tailLength));
			GetProperties().SetEntry(StringResolver.Decode(-75578225), (PdfObject2)new PdfName(Caption));
			GetProperties().SetEntry(StringResolver.Decode(-75578236), (PdfObject2)new AnnotationItem(IsVisible2()));
			// R1 stays empty when the wrapped entry resolved to null, so the rectangle entry is
			// then empty.
			GetProperties().SetEntry(StringResolver.Decode(-75575781), (PdfObject2)ObjectArray2.FromRectangle(R1));
			if (IsLocked()) {
				if (ParentDocument() != null) {
					PdfStream2 STV = template.content;
					ParentDocument().GetFilterManager().ApplyFilter(template.filter, ParentDocument().GetDocumentWriter());
					STV.GetEntries().Clear();
					ValueReference dN = new ValueReference((PdfObject2)STV);
					ParentDocument().GetOrCreateContainer().Add((PdfObject2)dN);
					AttachToDocument((DocumentCanvas)ParentDocument(), this);
				} else {
					PdfStream2 STV = template.content;
					ParentLayout().GetFilterManager().ApplyFilter(template.filter, ParentLayout().GetDocumentWriter());
					STV.GetEntries().Clear();
					ValueReference dN = new ValueReference((PdfObject2)STV);
					ParentLayout().GetOrCreateContainer().Add((PdfObject2)dN);
					AttachToDocument((DocumentCanvas)ParentDocument(), this);
				}
			}
		}
	}

	/// <summary>
	/// Angle of the line in degrees, with the sign flipped; for example, (0,0) to (10,10) gives
	/// -45.
	/// </summary>
	private float ComputeLineAngle(PointF begin, PointF end) {
		float deltaX = end.X - begin.X;
		float deltaY = end.Y - begin.Y;
		float angle = (float)-(Math.Atan2(deltaY, deltaX) * 180 / Math.PI);
		return angle;
	}
}

#region Члены класса

/// <summary>
/// Cache of font program entries, one slot per tag, each filled on first access.
/// </summary>
internal sealed class LazyEntryList : SequenceDecoder {
	private FontProgram[] entries;

	[IndexerName("Entry")]
	#region Члены класса
	public FontProgram this[int index] {
		get {
			return GetEntry(index);
		}
	}

	/// <summary>
	/// Saves the reader position, seeks to GetLimit() plus the offset, builds and applies the
	/// program, and restores the position, so the caller's reader is left where it was.
	/// </summary>
	private FontProgram ReadEntry(BinaryDataReader2 reader, uint offset, int length) {
		reader.PushPosition();
		long i = GetLimit() + (long)offset;
		reader.Seek(i, SeekOrigin.Begin);
		FontProgram program = new FontProgram(GetReader(), i, length);
		program.Apply(reader);
		reader.PopPosition();
		return program;
	}

	private FontProgram GetEntry(int index) {
		if (entries[index] == null) {
			// The offset comes from GetValues() and the length from ComputeDelta for the same
			// index; the read result stays cached in the slot.
			entries[index] = this.ReadEntry(Fetch(), GetValues()[index], this.ComputeDelta(index));
		}
		return entries[index];
	}
	#endregion Члены класса
	public override void Apply(BinaryDataReader2 reader) {
		base.Apply(reader);
		// A zero count leaves entries unset, so indexing needs a nonzero count from Apply.
		if (GetTagNumber() == 0L) {
			return;
		}
		entries = new FontProgram[(int)GetTagNumber()];
	}
}

/// <summary>
/// Base for button-like fields; subclasses turn each widget dictionary into an item through
/// CreateItem.
/// </summary>
internal abstract class ChoiceControlBase : PdfAnnotation {
	private ObjectList items;

	private bool updating = false;

	internal abstract ColorStyleElement CreateItem(int index, PropertyBag3 dictionary);

	internal ChoiceControlBase(PropertyBag3 dictionary, DocumentWriter2 writer, ObjectList itemList) : base(dictionary, writer) {
		if (writer == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75587717));
		}
		if (dictionary == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75587722));
		}
		if (itemList == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75587827));
		}
		// When PathPoints gives an array, each element is resolved to a dictionary and becomes an
		// item at its index.
		ObjectArray2 va = this.PathPoints();
		items = itemList;
		if (va != null) {
			for (int i = 0; i < va.GetCount(); i++) {
				PropertyBag3 d = writer.WriteObject(va[i]) as PropertyBag3;
				ColorStyleElement c1 = this.CreateItem(i, d);
				items.AddItem(c1);
			}
		} else {
			// Set once at least one item has been added from the referenced dictionary's array.
			bool zero_kids = false;
			if (dictionary.ContainsKey2(StringResolver.Decode(-75609455))) {
				PropertyBag3 d1 = (dictionary.GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3;
				// The array is used only when the referenced dictionary has it as an array and a
				// name entry equal to a fixed value.
				if (d1.ContainsKey2(StringResolver.Decode(-75619268)) && d1.GetValue(StringResolver.Decode(-75619268)) is ObjectArray2 && d1.ContainsKey2(StringResolver.Decode(-75618882)) && (d1.GetValue(StringResolver.Decode(-75618882)) as PdfName).GetName() == StringResolver.Decode(-75577211)) {
					va = this.Resolver().WriteObject(d1.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
					for (int i = 0; i < va.GetCount(); i++) {
						PropertyBag3 d = writer.WriteObject(va[i]) as PropertyBag3;
						ColorStyleElement c1 = this.CreateItem(i, d);
						items.AddItem(c1);
						zero_kids = true;
					}
				}
			}
			// If no array gave items, the field's own dictionary becomes item 0; a LocaleSelection
			// item is kept only when its locale is not empty.
			if (va == null || !zero_kids) {
				ColorStyleElement c1 = this.CreateItem(0, dictionary);
				if (c1 is LocaleSelection) {
					if ((c1 as LocaleSelection).ResolveLocale() != string.Empty) {
						items.AddItem(c1);
					}
				} else {
					items.AddItem(c1);
				}
			}
		}
	}

	public ObjectList Items() {
		return items;
	}

	internal void Items(ObjectList value) {
		items = value;
	}

	/// <summary>
	/// Gets the appearance stream for the desired state.
	/// </summary>
	/// <param name="state">The button state.</param>
	/// <param name="kid">The kid, if this widget is part of a group of buttons.</param>
	/// <returns>The appearance stream, if the parameters are set correctly, null otherwise.</returns>
	private PdfPage3 GetStateAppearance(ButtonState state, ColorStyleElement kid) {
		// get corresponding dictionary for kid
		PropertyBag3 corresponding = kid != null ? kid.GetSource() : GetProperties();
		// Only Checked looks up the group value; every other state, pressed ones included, looks
		// up the fixed off name. The result is null when the entry or the stream is missing.
		string stateName = state == ButtonState.Checked ? GetGroupValue(corresponding, Resolver()) : StringResolver.Decode(-75576586);
		PdfPage3 templateMatrix = null;
		if (corresponding.ContainsKey2(StringResolver.Decode(-75574937))) {
			PdfStream2 app = DocumentWriter2.UnwrapIndirect((DocumentWriter2.UnwrapIndirect((DocumentWriter2.UnwrapIndirect(corresponding.GetValue(StringResolver.Decode(-75574937))) as PropertyBag3).GetValue(StringResolver.Decode(-75685673))) as PropertyBag3)
					.GetValue(stateName)) as PdfStream2;
			if (app != null) {
				templateMatrix = new PdfPage3(app);
			}
		}
		return templateMatrix;
	}

	/// <summary>
	/// Checking stores the group value both as key text and as the state name; unchecking removes
	/// the key and sets the off name. Both mark the field dirty.
	/// </summary>
	protected void SetChecked(bool value) {
		if (value) {
			string stateName = GetGroupValue(GetProperties(), Resolver());
			GetProperties().SetKeyText(StringResolver.Decode(-75685825), stateName);
			GetProperties().SetEntry(StringResolver.Decode(-75564402), (PdfObject2)new PdfName(stateName));
		} else {
			GetProperties().Remove(StringResolver.Decode(-75685825));
			GetProperties().SetEntry(StringResolver.Decode(-75564402), (PdfObject2)new PdfName(StringResolver.Decode(-75576586)));
		}
		SetDirty2(true);
	}

	/// <summary>
	/// Gets the current state (value) of the field.
	/// </summary>
	/// <param name="formField">The form field.</param>
	/// <param name="writer">The document writer.</param>
	/// <returns>The current value of the field.</returns>
	internal static string GetGroupValue(PropertyBag3 formField, DocumentWriter2 writer) {
		PdfName value;
		string stateName = string.Empty;
		value = null;
		if (formField.ContainsKey2(StringResolver.Decode(-75564402))) {
			value = writer.WriteObject(formField.GetValue(StringResolver.Decode(-75564402))) as PdfName;
			if (value != (PdfName)null) {
				if (value.GetName() != StringResolver.Decode(-75576586)) {
					stateName = value.GetName();
				}
			}
		}
		if (stateName == string.Empty && formField.ContainsKey2(StringResolver.Decode(-75574937))) {
			PropertyBag3 apps = writer.WriteObject(formField.GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
			if (apps.ContainsKey2(StringResolver.Decode(-75685673))) {
				IKey ap = writer.GetReference(apps.GetValue(StringResolver.Decode(-75685673)));
				PropertyBag3 apmv = writer.WriteObject((PdfObject2)ap) as PropertyBag3;
				List<object> apmvd = new List<object>();
				foreach (PdfName k in apmv.GetKeys()) {
					apmvd.Add(k);
				}
				for (int i = 0, c1 = apmvd.Count; i < c1; i++) {
					value = apmvd[i] as PdfName;
					if (value.GetName() != StringResolver.Decode(-75576586)) {
						stateName = value.GetName();
						break;
					}
				}
			}
		}
		return stateName;
	}

	/// <summary>
	/// Sets the button field state to the desired value.
	/// </summary>
	/// <param name="kid">The kid, if this widget is part of a group of buttons.</param>
	/// <param name="state">The new state.</param>
	internal void UpdateSelection(ColorStyleElement kid, string state, bool selectSameState) {
		// The flag blocks re-entry while widgets are changed.
		if (!updating) {
			updating = true;
			// update widgets for same field
			int unseenIndex = -1;
			// Widgets other than kid are activated only when they share the state and
			// selectSameState is true. The recorded index ends as whichever came last of the kid
			// and the matches: for three items with kid at 0 and item 2 matching, it is 2.
			for (int idx = 0; idx < Items().GetCount(); idx++) {
				ColorStyleElement widget = Items()[idx];
				if (widget != kid) {
					if (GetGroupValue(widget.GetSource(), Resolver()) == state && selectSameState) {
						unseenIndex = idx;
						widget.SetActive(true);
					} else {
						widget.SetActive(false); // unset
					}
				} else {
					unseenIndex = idx;
				}
			}
			// set value in the acroform widget
			if (Parent() != null && Parent().isEnabled && (Parent() as FormDataManager).GetUseSettings()) {
				string fieldName = GetName().Replace(StringResolver.Decode(-75673235), string.Empty);
				ItemNode2 f = (Parent() as FormDataManager).FindSettingsEntry(fieldName);
				// A single button entry is just checked; a group checks only the child at the
				// recorded index and clears the rest.
				if (f != null && f is ButtonItem) {
					(f as ButtonItem).SetChecked(true);
				} else if (f != null && f is LayoutGroup) {
					LayoutGroup cbx = f as LayoutGroup;
					for (int idx1 = 0; idx1 < cbx.GetChildren().Length; idx1++) {
						CheckMarker v = cbx.GetChildren()[idx1];
						if (idx1 == unseenIndex) {
							v.SetChecked(true);
						} else {
							v.SetChecked(false);
						}
					}
				}
			}
			updating = false;
		}
	}

	/// <summary>
	/// Sets dictionary for normal state
	/// </summary>
	/// <param name="wDict">The widget dictionary.</param>
	/// <param name="kid">The widget of the group.</param>
	internal void EnsureImages(PropertyBag3 wDict, ColorStyleElement kid) {
		if (wDict != null && wDict.ContainsKey2(StringResolver.Decode(-75574937))) {
			PropertyBag3 apps = Resolver().WriteObject(wDict.GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
			if (apps != null && apps.ContainsKey2(StringResolver.Decode(-75685673))) {
				string st = string.Empty;
				if (kid == null) {
					st = GetGroupValue(GetProperties(), Resolver());
				} else {
					// A kid resolves its state through its own cached writer.
					st = GetGroupValue(kid.GetSource(), kid.GetCachedType());
				}
				RectangleF r = kid == null ? Bounds() : kid.GetBounds();
				PropertyBag3 d = DocumentWriter2.UnwrapIndirect(apps.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
				if (d == null) {
					d = new PropertyBag3();
					PdfPage3 checkedForm = new PdfPage3(r.Size);
					PdfPage3 uncheckedForm = new PdfPage3(r.Size);
					this.DrawState(checkedForm.GetOrCreateWriter(), ButtonState.Checked, kid);
					this.DrawState(uncheckedForm.GetOrCreateWriter(), ButtonState.Unchecked, kid);
					d.SetEntry(StringResolver.Decode(-75576586), (PdfObject2)new ValueReference((ISource)uncheckedForm));
					d.SetEntry(st, (PdfObject2)new ValueReference((ISource)checkedForm));
					// Appearance for normal state
					apps[StringResolver.Decode(-75685673)] = (PdfObject2)new ValueReference((PdfObject2)d);
				} else if (this.IsExpanded()) {
					d = new PropertyBag3();
					PdfPage3 checkedForm = new PdfPage3(r.Size);
					PdfPage3 uncheckedForm = new PdfPage3(r.Size);
					this.DrawState(checkedForm.GetOrCreateWriter(), ButtonState.Checked, kid);
					this.DrawState(uncheckedForm.GetOrCreateWriter(), ButtonState.Unchecked, kid);
					d.SetEntry(st, (PdfObject2)new ValueReference((ISource)checkedForm));
					d.SetEntry(StringResolver.Decode(-75576586), (PdfObject2)new ValueReference((ISource)uncheckedForm));
					apps.Remove(StringResolver.Decode(-75685673));
					// Appearance for normal state
					apps[StringResolver.Decode(-75685673)] = (PdfObject2)new ValueReference((PdfObject2)d);
				}
				PropertyBag3 d1 = DocumentWriter2.UnwrapIndirect(apps.GetValue(StringResolver.Decode(-75684883))) as PropertyBag3;
				if (d1 == null) {
					d1 = new PropertyBag3();
					PdfPage3 pressedCheckedForm = new PdfPage3(r.Size);
					PdfPage3 pressedUncheckedForm = new PdfPage3(r.Size);
					this.DrawState(pressedCheckedForm.GetOrCreateWriter(), ButtonState.PressedChecked, kid);
					this.DrawState(pressedUncheckedForm.GetOrCreateWriter(), ButtonState.PressedUnchecked, kid);
					if (d1 != null) {
						d1.SetEntry(StringResolver.Decode(-75576586), (PdfObject2)new ValueReference((ISource)pressedUncheckedForm));
						d1.SetEntry(st, (PdfObject2)new ValueReference((ISource)pressedCheckedForm));
						// Appearance for pressed state
						apps[StringResolver.Decode(-75684883)] = (PdfObject2)new ValueReference((PdfObject2)d1);
					}
				} else if (this.IsExpanded()) {
					d1 = new PropertyBag3();
					PdfPage3 pressedCheckedForm = new PdfPage3(r.Size);
					PdfPage3 pressedUncheckedForm = new PdfPage3(r.Size);
					this.DrawState(pressedCheckedForm.GetOrCreateWriter(), ButtonState.PressedChecked, kid);
					this.DrawState(pressedUncheckedForm.GetOrCreateWriter(), ButtonState.PressedUnchecked, kid);
					if (d1 != null) {
						d1.SetEntry(StringResolver.Decode(-75576586), (PdfObject2)new ValueReference((ISource)pressedUncheckedForm));
						d1.SetEntry(st, (PdfObject2)new ValueReference((ISource)pressedCheckedForm));
						// Appearance for pressed state
						apps.Remove(StringResolver.Decode(-75684883));
						apps[StringResolver.Decode(-75684883)] = (PdfObject2)new ValueReference((PdfObject2)d1);
					}
				}
			}
			// The appearance dictionary is written back even when nothing was rebuilt.
			wDict.SetEntry(StringResolver.Decode(-75574937), (PdfObject2)apps);
		} else {
			// Without an appearance entry, only an initialised script session is flagged for
			// refresh.
			if (this.GetScriptSession().GetIsInitialized()) {
				this.GetScriptSession().SetShouldRefresh(true);
			}
		}
	}

	/// <summary>
	/// Draws the widget depending on its state.
	/// </summary>
	/// <param name="cb">The content byte.</param>
	/// <param name="state">The button state.</param>
	/// <param name="kid">The kid, if this widget is part of a group of buttons.</param>
	internal void DrawState(PageCanvas cb, ButtonState state, ColorStyleElement kid) {
		PdfAnnotation.FromAnnotation wab;
		CreateSnapshot(out wab, kid as ElementProxy);
		if (!GetAllowsSave()) {
			wab.Bounds.Location = PointF.Empty;
		}
		RenderState2 wa = new RenderState2(wab.Bounds, wab.BackgroundColor, wab.ForegroundColor, wab.OutlineShape, wab.BorderStyle, wab.BorderWidth, wab.ShadowColor, wab.Rotation);
		// Expanded widgets are drawn from scratch: ListBinding draws a frame with marker and font,
		// ChoiceField draws a checkable button, and other subclasses draw nothing.
		if (IsExpanded()) {
			if (wab.Font.GetBaseSize() >= 0) {
				wab.Font = null;
			}
			if (this is ListBinding) {
				BorderPainter.DrawButtonFrame(cb, wa, MarkerName(MarkerShape()), state, wab.Font);
			}
			else if (this is ChoiceField) {
				BorderPainter.DrawCheckableButton(cb, wa, MarkerName(MarkerShape()), state);
			}
		} else {
			// Otherwise the existing stream for the state is reused and drawn at the widget
			// bounds, or nothing is drawn when there is none.
			cb.GetOutput().SetOperation(DrawOperation.Fill);
			PdfPage3 templateMatrix = GetStateAppearance(state, kid);
			if (templateMatrix != null) {
				RectangleF r = kid == null ? Bounds() : kid.GetBounds();
				cb.DrawFormCore(templateMatrix, r.Location, r.Size);
			}
		}
	}
}

#endregion Члены класса
