/*
 * Decodes a halftone image region from a packed stream, builds the appearance and quad points of
 * text markup annotations, and defines several small helpers: a timestamp text field, a parity
 * mark setter, a property bag that links two pages, and a three-number binary record. In the
 * halftone decoder, Initialize reads the flags and grid parameters first, then decodes Gray-coded
 * bit planes into one pattern index per grid cell, stamps the matching patterns into the region,
 * and finally either draws the region onto the page or stores it for later use. TextMarkup keeps a
 * list of rectangles and a quad buffer sized to match. UpdateQuadPoints turns them into page
 * coordinates, and Draw uses those points to size and draw the appearance stream.
 */
using System;
using System.Drawing;
using System.Text;
using System.Collections.Generic;

internal sealed class QrCodeWriter : CompressedTableBase
{
	private bool immediate;
	private kg flags = new kg();
	private dkw allocator = new dkw();

	internal QrCodeWriter(DocumentLoader2 loader, bool immediate)
		: base(loader)
	{
		this.immediate = immediate;
	}

	/// <summary>
	/// Reading order is fixed: the flag word, then four grid values (width, height, origin X,
	/// origin Y) and two step vector values, each from its own short block. Grid origin and vectors
	/// use 8 fractional bits, which is why positions are shifted right by 8 before use.
	/// </summary>
	public override void Initialize()
	{
		base.Initialize();
		ReadFlags();
		short[] buffer = new short[4];
		EntropySource.ReadShortBlock(buffer);
		int gridWidth = allocator.agdd(buffer);
		buffer = new short[4];
		EntropySource.ReadShortBlock(buffer);
		int gridHeight = allocator.agdd(buffer);
		buffer = new short[4];
		EntropySource.ReadShortBlock(buffer);
		int gridX = allocator.agdd(buffer);
		buffer = new short[4];
		EntropySource.ReadShortBlock(buffer);
		int gridY = allocator.agdd(buffer);
		buffer = new short[2];
		EntropySource.ReadShortBlock(buffer);
		int vectorX = allocator.agde(buffer);
		buffer = new short[2];
		EntropySource.ReadShortBlock(buffer);
		int vectorY = allocator.agde(buffer);
		// Widening to long rejects a grid whose cell count would overflow int before the
		// grayValues array is allocated.
		if (gridWidth < 0 || gridHeight < 0 || (long)gridWidth * gridHeight > int.MaxValue) {
			throw new InvalidOperationException("Invalid halftone grid size.");
		}

		int[] keys = ChannelInfo.aijr();
		TiledStripBuilder patterns = (TiledStripBuilder)EntropySource.FindItemByKey(keys[0]);
		int patternCount = patterns.StripCount();
		if (patternCount <= 0) {
			throw new InvalidOperationException("Halftone pattern dictionary is empty.");
		}
		// This gives the smallest bit count able to index every pattern: 5 patterns stop at count
		// 8 after 3 doublings, so 3 bits. A single pattern needs 0 bits, no planes are decoded and
		// every cell uses pattern 0.
		int bitsPerValue = 0;
		for (int count = 1; count < patterns.StripCount(); count <<= 1) {
			bitsPerValue++;
		}
		// Every pattern is assumed to share the first pattern's size. That size is only used to
		// test whether a cell falls off the region.
		BitImage firstPattern = patterns.Strips()[0];
		int patternWidth = firstPattern.GetWidth();
		int patternHeight = firstPattern.GetHeight();

		bool useMmr = flags.GetValue(StringResolver.Decode(-75612188)) != 0;
		int template = flags.GetValue(StringResolver.Decode(-75612176));
		// Without MMR the arithmetic coder has to be reset for this template before any plane is
		// decoded.
		if (!useMmr) {
			Coder.zyp(template, (Callback2)null);
			Coder.zyp();
		}
		int defaultPixel = flags.GetValue(StringResolver.Decode(-75612251));
		BitImage region = new BitImage(FirstIndex, SecondIndex, Coder, Decoder, Stream2);
		region.FillAll(defaultPixel);

		bool enableSkip = flags.GetValue(StringResolver.Decode(-75612287)) != 0;
		BitImage skip = null;
		// A cell is marked to be skipped when its pattern would lie wholly left of, right of,
		// above or below the region, checked after shifting by 8.
		if (enableSkip) {
			skip = new BitImage(gridWidth, gridHeight, Coder, Decoder, Stream2);
			skip.FillAll(0);
			for (int row = 0; row < gridHeight; row++) {
				for (int col = 0; col < gridWidth; col++) {
					int x = gridX + row * vectorY + col * vectorX;
					int y = gridY + row * vectorX - col * vectorY;
					if ((x >> 8) + patternWidth <= 0 || x >> 8 >= FirstIndex || (y >> 8) + patternHeight <= 0 || y >> 8 >= SecondIndex) {
						skip.SetPixel(col, row, 1);
					}
				}
			}
		}

		int[] grayValues = new int[gridWidth * gridHeight];
		short[] atX = new short[4];
		short[] atY = new short[4];
		// Offsets of the adaptive template pixels passed to every plane decode. Only the first X
		// offset depends on the template: it is 3 for templates 0 and 1 and 2 otherwise.
		atX[0] = (short)(template <= 1 ? 3 : 2);
		atY[0] = -1;
		atX[1] = -3;
		atY[1] = -1;
		atX[2] = 2;
		atY[2] = -2;
		atX[3] = -2;
		atY[3] = -2;

		int index;
		// Planes arrive most significant first. Each decoded bit is XORed with the low bit of the
		// value built so far, which turns the Gray-coded planes into a plain binary index. For
		// example, plane bits 1 then 1 give 1, then 1^1 = 0, so the value is binary 10 = 2.
		for (int plane = bitsPerValue - 1; plane >= 0; plane--) {
			BitImage bitPlane = new BitImage(gridWidth, gridHeight, Coder, Decoder, Stream2);
			bitPlane.DecodeBitmap(useMmr, template, false, enableSkip, skip, atX, atY, -1);
			index = 0;
			for (int row = 0; row < gridHeight; row++) {
				for (int col = 0; col < gridWidth; col++) {
					int bit = bitPlane.GetPixel(col, row) ^ grayValues[index] & 1;
					grayValues[index] = grayValues[index] << 1 | bit;
					index++;
				}
			}
		}

		int combinationOperator = flags.GetValue(StringResolver.Decode(-75612267));
		index = 0;
		for (int row = 0; row < gridHeight; row++) {
			// Each row starts at the origin plus row times the vector. Each column then steps by
			// (+vectorX, -vectorY), so the grid can be rotated.
			int x = gridX + row * vectorY;
			int y = gridY + row * vectorX;
			for (int col = 0; col < gridWidth; col++) {
				if (!enableSkip || skip.GetPixel(col, row) != 1) {
					int grayValue = grayValues[index];
					// A decoded index with no matching pattern stops decoding instead of indexing
					// past the dictionary.
					if (grayValue < 0 || grayValue >= patternCount) {
						throw new InvalidOperationException("Halftone gray value is out of range.");
					}
					BitImage pattern = patterns.Strips()[grayValue];
					region.Compose(pattern, x >> 8, y >> 8, combinationOperator);
				}
				x += vectorX;
				y -= vectorY;
				index++;
			}
		}

		// In immediate mode the region is combined straight into the page bitmap at the segment's
		// offset. Otherwise it is tagged and stored so a later segment can find it.
		if (immediate) {
			BitImage page = EntropySource.FindTypedItem(ChannelInfo.aijo()).rsc();
			int pageOperator = Config.GetValue(StringResolver.Decode(-75608833));
			page.Compose(region, ThirdIndex, FourthIndex, pageOperator);
			return;
		}
		region.Marker = ChannelInfo.aijj();
		EntropySource.AddObject(region);
	}

	/// <summary>
	/// Must run before any flags.GetValue call in Initialize, since those read the values parsed
	/// from this short.
	/// </summary>
	private void ReadFlags()
	{
		short value = EntropySource.ReadShort();
		flags.SetFlags(value);
	}
}

/// <summary>
/// Text markup annotation (highlight, underline, strike-out or squiggly). It keeps one rectangle
/// per marked span in bounds and 8 quad values per rectangle in quadBuffer.
/// </summary>
internal sealed class TextMarkup : ContentElement
{
	private MarkupKind markupStyle;
	private int[] quadBuffer = new int[8];
	private ObjectArray2 quadPoints;
	private DeviceColor color;
	private string contents;
	internal SizeF textSize;
	private PointF position;
	internal MeasuredText fontMetrics;
	private List<RectangleF> bounds = new List<RectangleF>();

	public TextMarkup()
		: base()
	{
		Bounds().Add(new RectangleF(Location(), textSize));
	}

	/// <summary>
	/// The measured size of sample becomes the first rectangle. position is shifted 25 units right
	/// and Y is flipped against 800: location (10, 100) gives position (35, 700).
	/// </summary>
	public TextMarkup(string text, string author, string sample, PointF location, MeasuredText font)
	{
		__n7baff8b3f8efde746a3d1825(author);
		contents = text;
		fontMetrics = font;
		__n7baff8b3f8efde746a3d1825(location);
		textSize = fontMetrics.MeasureText(sample);
		position = location;
		position = new PointF(position.X + 25f, 800 - position.Y);
		Bounds().Add(new RectangleF(location, textSize));
	}

	public TextMarkup(RectangleF rect)
		: base(rect)
	{
		Bounds().Add(rect);
	}

	public MarkupKind MarkupStyle()
	{
		return markupStyle;
	}
	
	public void SetMarkupStyle(MarkupKind value)
	{
		markupStyle = value;
	}
	
	public DeviceColor StrokeColor2()
	{
		return color;
	}

	public void SetStrokeColor(DeviceColor value)
	{
		color = value;
	}
	
	internal List<RectangleF> Bounds()
	{
		return bounds;
	}
	
	/// <summary>
	/// When rectangles already exist, the new ones are appended and the buffer holds one more quad
	/// than value has. With one existing rectangle and two new ones, the buffer holds 24 values,
	/// that is 3 quads. Otherwise the list is replaced and the buffer holds a single quad.
	/// </summary>
	internal void SetBounds(List<RectangleF> value)
	{
		if (bounds.Count > 0) {
			quadBuffer = new int[8 + value.Count * 8];
			for (int i = 0; i < value.Count; i++) {
				bounds.Add(value[i]);
			}
		} else {
			quadBuffer = new int[8];
			bounds = value;
		}
	}
	
	/// <summary>
	/// Created on first use and cached in handleA, so every call returns the same collection.
	/// ExitAction does the same with handleB and the false flag.
	/// </summary>
	public NodeCollection EnterAction()
	{
		if (handleA != null) {
			return handleA;
		}
		NodeCollection action = new NodeCollection(this, true);
		handleA = action;
		return action;
	}
	
	public NodeCollection ExitAction()
	{
		if (handleB != null) {
			return handleB;
		}
		NodeCollection action = new NodeCollection(this, false);
		handleB = action;
		return action;
	}
	
	protected override void __n7baff8b3f8efde746a3d1825()
	{
		base.__n7baff8b3f8efde746a3d1825();
		this.GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(this.markupStyle));
	}
	
	/// <summary>
	/// Color bytes are scaled to the 0–1 range, so 255 gives 1.0 and 128 gives about 0.502. A
	/// markup with no color throws before anything is drawn.
	/// </summary>
	protected override void Draw()
	{
		rrf();
		PdfPage3 appearance;
		ObjectArray2 colorArray = new ObjectArray2();
		if (!StrokeColor2().IsEmpty()) {
			float red = StrokeColor2().GetRedByte() / 255f;
			float green = StrokeColor2().GetGreenByte() / 255f;
			float blue = StrokeColor2().GetBlueByte() / 255f;
			colorArray.Insert(0, new NumericValue(red));
			colorArray.Insert(1, new NumericValue(green));
			colorArray.Insert(2, new NumericValue(blue));
			this.GetProperties().SetEntry(StringResolver.Decode(-75684922), colorArray);
		} else {
			throw new Exception(StringResolver.Decode(-75564736));
		}
		if (IsLocked() || IsDirty()) {
			appearance = CreateAppearance();
			// A locked annotation is drawn straight onto its parent document or layout canvas. An
			// unlocked one gets its appearance attached as a child and referenced from its
			// properties.
			if (IsLocked()) {
				if (appearance != null) {
					if (this.ParentDocument() != null) {
						DrawAppearance((DocumentCanvas)this.ParentDocument(), appearance);
					} else if (this.ParentLayout() != null) {
						DrawAppearance((DocumentCanvas)this.ParentLayout(), appearance);
					}
				}
			} else if (appearance != null) {
				this.Children().alrb(appearance);
				this.GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)this.Children()));
			}
		}
		// Base drawing and the subtype entry are written only for unlocked annotations.
		if (!IsLocked()) {
			base.Draw();
			WriteSubtype();
		}
		if (this.IsVisible()) {
			this.rre();
		}
	}
	
	private void WriteSubtype()
	{
		this.GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(this.markupStyle));
		// Contents are written only while textChanged is false.
		if (this.textChanged) {
			return;
		}
		if (this.contents != null) {
			this.GetProperties().SetText(StringResolver.Decode(-75685771), this.contents);
		}
	}
	
	/// <summary>
	/// Push and pop enclose the opacity change and the form drawing, so they do not leak into later
	/// drawing on the same canvas.
	/// </summary>
	private void DrawAppearance(DocumentCanvas canvas, PdfPage3 form)
	{
		PageCanvas renderer = this.CreateRenderer();
		canvas.GetCurrentRecord().PushState();
		RectangleF rectangleF = this.rqx(this.__ncce2382315a208291b92788f(), canvas, form, true);
		if (Opacity() < 1f) {
			canvas.GetCurrentRecord().WriteFontSize(Opacity());
		}
		if (renderer != null) {
			renderer.DrawFormCore(form, rectangleF.Location, rectangleF.Size);
		} else {
			canvas.GetCurrentRecord().DrawFormCore(form, rectangleF.Location, rectangleF.Size);
		}
		this.rqx(canvas, (ContentElement)this);
		canvas.GetCurrentRecord().PopState();
	}
	
	/// <summary>
	/// The width is rounded up to an even whole number, one point is made per 2 units, and Y
	/// alternates between ph and ph minus the amplitude round(ph / 7). For width 7.6 and height 14:
	/// width becomes 8, the amplitude is 2, and the points are (0,14), (2,12), (4,14), (6,12).
	/// </summary>
	private BezierPath CreateSquigglyPath(float pf, float ph)
	{
		if ((int)pf % 2 != 0) {
			pf = (int)pf + 1;
		}
		BezierPath path = new BezierPath();
		PointF[] array = new PointF[(int)Convert.ToInt16(pf / 2f)];
		int num = (int)Math.Round((double)(ph / 2f / 3.5f));
		int num2 = num;
		int num3 = 0;
		while ((float)num3 < pf) {
			array[num3 / 2] = new PointF((float)num3, ph - num + num2);
			if (num2 == 0) {
				num2 = num;
			} else {
				num2 = 0;
			}
			num3 += 2;
		}
		path.AddLines(array);
		return path;
	}
	
	private PdfPage3 CreateAppearance()
	{
		ObjectArray2 points = null;
		float side = 0f;
		double width = 0d;
		double height = 0d;
		if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75563757))) {
			points = this.GetProperties().GetValue(StringResolver.Decode(-75563757)) as ObjectArray2;
			if (quadBuffer != null) {
				// Each quad holds 8 values. Height is the distance from point 0 to point 2 and
				// width the distance from point 2 to point 3, after truncating to integers. For
				// the quad 10,700 110,700 10,688 110,688 the height is 12 and the width is 100.
				// With several quads, the last one sets the final size.
				for (int i = 0; i < points.GetCount() / 8; i++) {
					float num3 = ((NumericValue)points[4 + i * 8]).IntValue() - ((NumericValue)points[i * 8]).IntValue();
					float num4 = ((NumericValue)points[5 + i * 8]).IntValue() - ((NumericValue)points[1 + i * 8]).IntValue();
					side = num4;
					height = Math.Sqrt((double)(num3 * num3 + side * side));
					float num6 = ((NumericValue)points[6 + i * 8]).IntValue() - ((NumericValue)points[4 + i * 8]).IntValue();
					float num7 = ((NumericValue)points[7 + i * 8]).IntValue() - ((NumericValue)points[5 + i * 8]).IntValue();
					side = num7;
					width = Math.Sqrt((double)(num6 * num6 + side * side));
					this.__n7baff8b3f8efde746a3d1825(new RectangleF(this.__ncce2382315a208291b92788f().X, this.__ncce2382315a208291b92788f().Y, (float)width, (float)height));
				}
			}
		}
		PdfPage3 appearance = new PdfPage3(new RectangleF(0f, 0f, (float)width, (float)height));
		this.rra((PropertyBag3)appearance.aelt);
		PageCanvas canvas = appearance.GetOrCreateWriter();
		// Opacity is applied to both stroke and fill under a multiply blend, so the markup color
		// darkens the text beneath it rather than hiding it.
		canvas.WriteTextWithStyle(this.Opacity(), this.Opacity(), PdfBlendMode.Multiply);
		if (this.MarkupStyle() == MarkupKind.Highlight) {
			canvas.FillRectangleSegment(new ColorStyle(this.StrokeColor2()), 0f, 0f, (float)width, (float)height);
		} else if (this.MarkupStyle() == MarkupKind.Underline) {
			// The underline sits one sixth of the height above the bottom edge: at 10 for a height
			// of 12.
			canvas.DrawLineSegment(new Pen2(this.StrokeColor2()), 0f, (float)height - (float)height / 2f / 3f, (float)width, (float)height - (float)height / 2f / 3f);
		} else if (this.MarkupStyle() == MarkupKind.StrikeOut) {
			canvas.DrawLineSegment(new Pen2(this.StrokeColor2()), 0f, (float)height / 2f, (float)width, (float)height / 2f);
		} else if (this.MarkupStyle() == MarkupKind.Squiggly) {
			Pen2 pen = new Pen2(this.StrokeColor2());
			pen.DashScale(this.__n423304cbc5e3c86bffada9c8().aqhh());
			canvas.StrokePath(pen, this.CreateSquigglyPath((float)width, (float)height));
		}
		return appearance;
	}
	
	/// <summary>
	/// Writes the corners of each rectangle as top-left, top-right, bottom-left, bottom-right,
	/// adding margins and flipping Y against the page height. Page height 842, rectangle (50, 100,
	/// 200, 12) and zero margins give 50,742 250,742 50,730 250,730.
	/// </summary>
	internal void UpdateQuadPoints(SizeF pageSize)
	{
		float[] array = new float[this.quadBuffer.Length];
		float height = pageSize.Height;
		Margins margins = this.GetStyleSet();
		// If no text size was measured, the element's own size is used. The first rectangle is
		// always rebuilt from the current location.
		if (this.textSize == new SizeF(0f, 0f)) {
			this.textSize = this.Size();
		}
		this.bounds[0] = new RectangleF(this.Location(), this.textSize);
		int count = this.quadBuffer.Length / 8;
		for (int i = 0; i < count; i++) {
			RectangleF rectangleF = this.bounds[i];
			float x = rectangleF.X;
			float y = rectangleF.Y;
			array[i * 8] = x + margins.GetLeft();
			array[1 + i * 8] = height - y - margins.GetTop();
			array[2 + i * 8] = x + rectangleF.Width + margins.GetLeft();
			array[3 + i * 8] = height - y - margins.GetTop();
			array[4 + i * 8] = x + margins.GetLeft();
			array[5 + i * 8] = array[1 + i * 8] - rectangleF.Height;
			array[6 + i * 8] = x + rectangleF.Width + margins.GetLeft();
			array[7 + i * 8] = array[5 + i * 8];
		}
		this.quadPoints = new ObjectArray2(array);
		this.GetProperties().SetEntry(StringResolver.Decode(-75563757), this.quadPoints);
	}
}

/// <summary>
/// Text field that prints a date using formatPattern.
/// </summary>
internal sealed class TimestampText : ki
{
	private DateTime date = DateTime.Now;
	private string formatPattern = StringResolver.Decode(-75592988);

	public TimestampText()
		: base()
	{
	}

	public TimestampText(MeasuredText font)
		: base(font)
	{
	}

	public TimestampText(MeasuredText font, CloneableNode brush)
		: base(font, brush)
	{
	}

	public TimestampText(MeasuredText font, RectangleF f)
		: base(font, f)
	{
	}

	public string FormatPattern()
	{
		return formatPattern;
	}

	public void SetFormatPattern(string pattern)
	{
		formatPattern = pattern;
	}

	protected internal override string Format(PageCanvas canvas)
	{
		// The date is taken once, when the object is created, so every render prints that same
		// moment and not the time of drawing.
		return this.date.ToString(this.formatPattern);
	}
}

internal class ParityAssigner : PathBuilder2
{
	/// <summary>
	/// The mark is set only once. An odd pending count takes its value from the pending data, and
	/// an even count sets 0.
	/// </summary>
	private static void AssignParity(ContentInterpreter interpreter)
	{
		if (interpreter.Mark().HasValue) {
			return;
		}
		if (interpreter.Pending().rjh() % 2 == 1) {
			interpreter.Mark(new int?(interpreter.Pending().rjp()));
			return;
		}
		interpreter.Mark(new int?(0));
	}

	public override void Draw(ContentInterpreter interpreter)
	{
		ParityAssigner.AssignParity(interpreter);
		interpreter.Pending().rjk();
	}
	
	/// <summary>
	/// The count is halved before Draw runs, so it reflects the pending state before it is
	/// consumed. A count of 5 gives 2.
	/// </summary>
	internal void DrawAndCount(ContentInterpreter interpreter, out int count)
	{
		count = interpreter.Pending().rjh() / 2;
		this.Draw(interpreter);
	}
}

/// <summary>
/// Property bag that refers to two pages under two configurable keys.
/// </summary>
internal sealed class ReportBinding : ISource
{
	private PdfPage3 primaryTarget;
	private PdfPage3 secondaryTarget;
	private PropertyBag3 properties = new PropertyBag3();
	private string primaryKey = StringResolver.Decode(-75576584);
	private string secondaryKey = StringResolver.Decode(-75576586);

	public ReportBinding()
	{
		properties.AddChangingHandler(new FrameHandler(OnPropertiesChanging));
	}
	
	public PdfPage3 PrimaryTarget()
	{
		return primaryTarget;
	}
	
	public void SetPrimaryTarget(PdfPage3 value)
	{
		if (primaryTarget != value) {
			primaryTarget = value;
		}
	}
	
	public PdfPage3 SecondaryTarget()
	{
		return secondaryTarget;
	}
	
	public void SetSecondaryTarget(PdfPage3 value)
	{
		if (secondaryTarget != value) {
			secondaryTarget = value;
		}
	}
	
	public string PrimaryKey()
	{
		return primaryKey;
	}
	
	public void SetPrimaryKey(string value)
	{
		if (value == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75576692));
		}
		primaryKey = value;
	}
	
	public string SecondaryKey()
	{
		return secondaryKey;
	}
	
	public void SetSecondaryKey(string value)
	{
		if (value == null) {
			throw new ArgumentNullException(StringResolver.Decode(-75576688));
		}
		secondaryKey = value;
	}
	
	/// <summary>
	/// The references are written only when the bag raises its changing event. Setting a target
	/// does not write an entry until the next change.
	/// </summary>
	private void OnPropertiesChanging(object sender, ContextEventArgs2 e)
	{
		if (primaryTarget != null) {
			properties.SetEntry(primaryKey, new ValueReference((ISource)primaryTarget));
		}
		if (secondaryTarget != null) {
			properties.SetEntry(secondaryKey, new ValueReference((ISource)secondaryTarget));
		}
	}

	PdfObject2 ISource.Provide()
	{
		return properties;
	}
}

internal sealed class ChannelTriple
{
	private ushort first;
	private ushort second;
	private ushort third;

	public ushort First()
	{
		return first;
	}
	
	private void SetFirst(ushort value)
	{
		first = value;
	}
	
	public ushort Second()
	{
		return second;
	}
	
	private void SetSecond(ushort value)
	{
		second = value;
	}
	
	public ushort Third()
	{
		return third;
	}
	
	private void SetThird(ushort value)
	{
		third = value;
	}
	
	/// <summary>
	/// The sum is computed in int, so it does not wrap at 16 bits. With First 100, Third 5 and
	/// value 103 the result is 8.
	/// </summary>
	public int ComputeIndex(ushort value)
	{
		return Third() + value - First();
	}
	
	/// <summary>
	/// The three fields are read and written in the same order, First, Second, Third, so a record
	/// round-trips unchanged.
	/// </summary>
	public void ReadFrom(BinaryPacketReader reader)
	{
		SetFirst(reader.ReadUInt16());
		SetSecond(reader.ReadUInt16());
		SetThird(reader.ReadUInt16());
	}
	
	internal void WriteTo(BinarySerializer writer)
	{
		writer.WriteUInt16(this.First());
		writer.WriteUInt16(this.Second());
		writer.WriteUInt16(this.Third());
	}
}
