/*
 * Measures text by running a fresh ParagraphLayout over a font's size, style and container, paints
 * 8 x 8 hatch tiles by choosing line or fill routines from a hatch kind, strokes a Bezier through
 * four points or an arc from a rectangle and two angles, and keeps drawing resources in two
 * 256-entry slot arrays. Every public measuring overload narrows to MeasureTextInSizeFit, which
 * turns the layout result into a size plus character counts. HatchPainter paints once, in its
 * constructors, through the canvas returned by GetBuilder and a single shared pen.
 * GraphicsResourceCache owns what is stored in its slots and disposes an occupant when it is
 * replaced or released.
 */
using System;

/// <summary>
/// Represents base class for all fonts in PDF.
/// </summary>
public abstract class MeasuredText : ISource, ILink {
	/// <summary>
	/// Size given at construction; SetBaseSize changes it only together with the container's
	/// fontSize, so the two stay equal.
	/// </summary>
	private float baseSize;
	private FontStyle2 style;
	/// <summary>
	/// Supplies the font name and total height; GetText and MeasureHeight dereference it without a
	/// check, so it must be set before either is called.
	/// </summary>
	private FontProperties2 container;
	/// <summary>
	/// The PDF object this font is bound to; both ISource.Provide and ILink.Target return it, and
	/// SetLink or ILink.SetTarget replace it.
	/// </summary>
	private PdfObject2 link;
	private string name;
	private float lineSpacing;

	/// <summary>
	/// Static, so one lock object is shared by every instance of every subclass.
	/// </summary>
	protected static object syncRoot = new object();

	/// <summary>
	/// Called by ILink.Connect with the argument cast by "as", so it receives null when the other
	/// link is not a MeasuredText and must handle that case.
	/// </summary>
	protected abstract bool IsCompatible(MeasuredText other);

	protected internal abstract float MeasureChar(char c, Paragraph2 options);

	protected internal abstract float MeasureString(string text, Paragraph2 options);

	protected MeasuredText(float size) {
		baseSize = size;
	}

	protected MeasuredText(float size, FontStyle2 style) : this(size) {
		ApplyFont(style);
	}

	/// <summary>
	/// Returns font name
	/// </summary>
	/// <returns>Font name</returns>
	public string GetText() {
		return GetContainer().fontName;
	}
	
	/// <summary>
	/// Returns the font size for this font
	/// </summary>
	public float GetBaseSize() {
		return baseSize;
	}
	
	internal void SetBaseSize(float value) {
		// With no container the call does nothing at all, so baseSize is never changed on its own.
		if (GetContainer() != null) {
			GetContainer().fontSize = value;
			baseSize = value;
		}
	}
	
	/// <summary>
	/// Returns the height of the font
	/// </summary>
	/// <returns>The height of the font</returns>
	public float MeasureHeight() {
		return GetContainer().MeasureTotal(null);
	}
       
	/// <summary>
       /// Gets the font style of this font.
       /// </summary>
	public FontStyle2 GetFont() {
		return style;
	}
	
	internal void SetFont(FontStyle2 value) {
		style = value;
	}

	/// <summary>
	/// Determines whether this font is bold.
	/// </summary>
	public bool IsBold() {
		// Each style test masks a single flag, so a combined style such as Bold | Italic reports
		// true from both IsBold and IsItalic.
		return ((int)GetFont() & (int)FontStyle2.Bold) > 0;
	}
	
	/// <summary>
	/// Determines whether this font is italic.
	/// </summary>
	public bool IsItalic() {
		return ((int)GetFont() & (int)FontStyle2.Italic) > 0;
	}
	
	/// <summary>
	/// Determines whether this font is strikethroughed.
	/// </summary>
	public bool IsStrikeout() {
		return ((int)GetFont() & (int)FontStyle2.Strikeout) > 0;
	}
	
	/// <summary>
	/// Determines whether this font is underlined.
	/// </summary>
	public bool IsUnderlined() {
		return ((int)GetFont() & (int)FontStyle2.Underline) > 0;
	}
	
	internal FontProperties2 GetContainer() {
		return container;
	}

	internal void SetContainer(FontProperties2 value) {
		container = value;
	}

	internal string GetName() {
		return name;
	}

	internal void SetName(string value) {
		name = value;
	}

	internal PdfObject2 GetLink() {
		return link;
	}

	internal void SetLink(PdfObject2 value) {
		link = value;
	}

	internal float GetLineSpacing() {
		return lineSpacing;
	}
	
	internal void SetLineSpacing(float value) {
		lineSpacing = value;
	}

	/// <summary>
	/// Returns the rendered width of a string and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureText(string text) {
		// Every measuring overload funnels into MeasureTextInSizeFit: this one adds null options,
		// MeasureTextFit adds a width of 0 and MeasureTextWidthFit a height of 0, so the layout
		// receives a size of (0, 0).
		return MeasureTextWithFormat(text, null);
	}

	/// <summary>
	/// Returns the rendered width of a string and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="options">Text options</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextWithFormat(string text, Paragraph2 options) {
		int renderedChars;
		int removedSpacesChars;
		return MeasureTextFit(text, options, out renderedChars, out removedSpacesChars);
	}
	
	/// <summary>
	/// Returns the rendered width of a string and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="options">Text options</param>
	/// <param name="renderedChars">Number of rendered characters</param>
	/// <param name="removedSpacesChars">Number of removed spaces characters. A text can change if there is not enough space and it is split</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextFit(string text, Paragraph2 options, out int renderedChars, out int removedSpacesChars) {
		return MeasureTextWidthFit(text, 0f, options, out renderedChars, out removedSpacesChars);
	}

	/// <summary>
	/// Returns the rendered width of a text from a specific width and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="width">Available width to render text</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextWidth(string text, float width) {
		return MeasureTextWidthWithFormat(text, width, null);
	}

	/// <summary>
	/// Returns the rendered width of a text from a specific width and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="width">Available width to render text</param>
	/// <param name="options">Text options</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextWidthWithFormat(string text, float width, Paragraph2 options) {
		int renderedChars;
		int removedSpacesChars;
		return MeasureTextWidthFit(text, width, options, out renderedChars, out removedSpacesChars);
	}
	
	/// <summary>
	/// Returns the rendered width of a text from a specific width and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="width">Available width to render text</param>
	/// <param name="options">Text options</param>
	/// <param name="renderedChars">Number of rendered characters</param>
       /// <param name="removedSpacesChars">Number of removed spaces characters. A text can change if there is not enough space and it is split</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextWidthFit(string text, float width, Paragraph2 options, out int renderedChars, out int removedSpacesChars) {
		// Wraps the width in a size of zero height; a height bound is only possible through the
		// InSize overloads.
		return MeasureTextInSizeFit(text, new System.Drawing.SizeF(width, 0f), options, out renderedChars, out removedSpacesChars);
	}

	/// <summary>
	/// Returns the rendered width of a text from a specific size and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="size">Available size to render text</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextInSize(string text, System.Drawing.SizeF size) {
		return MeasureTextInSizeWithFormat(text, size, null);
	}

	/// <summary>
	/// Returns the rendered width of a text from a specific size and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="size">Available size to render text</param>
	/// <param name="options">Text options</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextInSizeWithFormat(string text, System.Drawing.SizeF size, Paragraph2 options) {
		int renderedChars;
		int removedSpacesChars;
		return MeasureTextInSizeFit(text, size, options, out renderedChars, out removedSpacesChars);
	}
	
	/// <summary>
	/// Returns the rendered width of a text from a specific size and the number of rendered characters without rendering
	/// </summary>
	/// <param name="text">Text</param>
	/// <param name="size">Available size to render text</param>
	/// <param name="options">Text options</param>
	/// <param name="renderedChars">Number of rendered characters</param>
       /// <param name="removedSpacesChars">Number of removed spaces characters. A text can change if there is not enough space and it is split</param>
	/// <returns>The rendered width of a string and the number of rendered characters</returns>
	public System.Drawing.SizeF MeasureTextInSizeFit(string text, System.Drawing.SizeF size, Paragraph2 options, out int renderedChars, out int removedSpacesChars) {
		// Null text is rejected before any layout is built; an empty string goes on to the layout.
		if (text == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75622896));

		// A new ParagraphLayout per call means measurements share no layout state between calls or
		// threads.
		ParagraphLayout context = new ParagraphLayout();
		TextLayout3 layout = context.LayoutTextInSize(text, this, options, size);
		// The layout keeps the text it could not place; a null remainder means everything fitted.
		// Example: 20 characters with an 8-character remainder give 12 rendered characters.
		renderedChars = layout.GetText() == null ? text.Length : text.Length - layout.GetText().Length;
		// Counts the items of the layout, and reports 0 when the layout says it is empty, without
		// looking at the items.
		removedSpacesChars = layout.IsEmpty() ? 0 : layout.GetItems().Length;
		return layout.GetSize();
	}			
	
	/// <summary>
	/// Returns the rendered size and the text layout without rendering
	/// </summary>
	internal System.Drawing.SizeF MeasureTextLayout(string text, System.Drawing.SizeF size, Paragraph2 options, out TextLayout3 layout) {
		// Same layout step as MeasureTextInSizeFit, but the layout itself goes back to the caller
		// instead of being reduced to counts.
		if (text == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75622865));
		
		ParagraphLayout context = new ParagraphLayout();
		layout = context.LayoutTextInSize(text, this, options, size);
		return layout.GetSize();
	}

	PdfObject2 ISource.Provide() {
		return link;
	}

	bool ILink.Connect(ILink obj) {
		// Compatibility is decided by the subclass's IsCompatible; a non-font argument arrives
		// there as null.
		return IsCompatible(obj as MeasuredText);
	}		

	PdfObject2 ILink.Target() {
		return link;
	}

	void ILink.SetTarget(PdfObject2 font) {
		// Unlike SetLink, which accepts null, the interface path refuses to clear the link.
		if (font == null) {
			throw new System.ArgumentNullException(StringResolver.Decode(-75622854));
		}
		
		link = font;			
	}

	/// <summary>
	/// Sets font style
	/// </summary>
	/// <param name="style">Font style</param>
	protected void ApplyFont(FontStyle2 style) {
		this.style = style;
	}

	/// <summary>
	/// Adds the character and word spacing to a calculated width
	/// </summary>
	/// <param name="text">Text</param>
       /// <param name="options">Text options</param>
	/// <param name="calculatedWidth">Calculated width</param>
	/// <returns>Width of text</returns>
	protected float MeasureSpacing(string text, Paragraph2 options, float calculatedWidth) {
		if (text == null) {
			throw new System.ArgumentNullException(StringResolver.Decode(-75622863));
		}
			
		// Adds spacing onto a width already measured by the subclass, so it must be called once
		// per measured string, not per character.
		float width = calculatedWidth;
		
		if (options != null) {
			// Spacing is added only to a positive width; a zero or negative width, or null
			// options, returns calculatedWidth unchanged.
			if (calculatedWidth > 0) {
				if (options.GetWidth() != 0) {
					// One spacing value per gap between characters. Example: "ab cd" (length 5)
					// with GetWidth 1 adds 4; a single character adds nothing.
					width += (text.Length - 1) * options.GetWidth();
				}
				
				if (options.GetHeight() != 0) {
					char[] spaces = TextScanner.WhitespaceChars;
					// Counts whitespace characters, not words, and adds GetHeight once for each.
					// Example: "ab cd" with GetHeight 2 adds 2, so a calculated 30 becomes 30 + 4
					// + 2 = 36.
					int wordsCount = TextScanner.CountChars(text, spaces);
					width += wordsCount * options.GetHeight();
				}
			}
		}
					
		return width;
	}		
}

/// <summary>
/// Paints a hatch pattern into an 8 x 8 tile
/// </summary>
internal sealed class HatchPainter : LayoutItem3 {
	/// <summary>
	/// Hatch kind chosen at construction; DrawPattern reads it once to pick the drawing routine.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private HatchKind style;
	/// <summary>
	/// Color of every line and fill drawn into the tile.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private DeviceColor foreColor = DeviceColor.GetEmpty();
	/// <summary>
	/// Stays DeviceColor.GetEmpty unless the three-argument constructor sets it; DrawPattern never
	/// paints with it, and GetBackColor hands it to callers.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private DeviceColor backColor = DeviceColor.GetEmpty();

	/// <summary>
	/// Creates a new hatch painter with a specific style and fore color
	/// </summary>
	/// <param name="style">Hatch style</param>
	/// <param name="foreColor">Fore color</param>
	public HatchPainter(HatchKind style, DeviceColor foreColor) : base(new System.Drawing.SizeF(8, 8)) {
		// The base item gets a fixed 8 x 8 size, and every drawing routine below works in that
		// tile.
		this.style = style;
		this.foreColor = foreColor;
		
		// Must run after the fields are assigned, because it reads style and foreColor; the tile
		// is painted only here.
		this.DrawPattern();
	}

	/// <summary>
	/// Creates a new hatch painter with a specific style and colors
	/// </summary>
	/// <param name="style">Hatch style</param>
	/// <param name="foreColor">Fore color</param>
	/// <param name="backColor">Back color</param>
	public HatchPainter(HatchKind style, DeviceColor foreColor, DeviceColor backColor) : base(new System.Drawing.SizeF(8, 8)) {
		this.style = style;
		this.foreColor = foreColor;
		this.backColor = backColor;			
		
		// Same painting as the two-color constructor; the back color does not change the tile
		// content.
		this.DrawPattern();
	}

	/// <summary>
	/// Returns the back color
	/// </summary>
	/// <returns>Back color</returns>
	internal DeviceColor GetBackColor() {
		return backColor;
	}

	private void DrawPattern() {
		// All routines draw through this canvas and one pen of width 1, and each case changes the
		// pen before its drawing call, so the order inside a case matters.
		PageCanvas renderer = GetBuilder();
		Pen2 pen = new Pen2(foreColor, 1);		
		System.Drawing.SizeF size = new System.Drawing.SizeF(8, 8);
		
		switch (style) {
			case HatchKind.BackwardDiagonal:
				DrawBackwardDiagonal(renderer, pen, size);
				return;
			case HatchKind.Cross:
				DrawCross(renderer, pen, size);
				return;
			case HatchKind.DarkDownwardDiagonal:
				// Dark variants use the same geometry as their light and dashed counterparts,
				// differing only by the pen's DashScale(2).
				pen.DashScale(2);
				DrawDownwardDiagonals(renderer, pen, size);
				return;
			case HatchKind.DarkHorizontal:
				pen.DashScale(2);
				DrawHorizontalLines(renderer, pen, size);
				return;
			case HatchKind.DarkUpwardDiagonal:
				pen.DashScale(2);
				DrawUpwardDiagonals(renderer, pen, size);
				return;
			case HatchKind.DarkVertical:
				pen.DashScale(2);
				DrawVerticalLines(renderer, pen, size);
				return;
			case HatchKind.ForwardDiagonal:
				DrawForwardDiagonal(renderer, pen, size);
				return;
			case HatchKind.DashedDownwardDiagonal:
				// Dashed variants set DashKind.Dash on the otherwise default pen before drawing
				// the same lines.
				pen.DashStyle(DashKind.Dash);
				DrawDownwardDiagonals(renderer, pen, size);
				return;
			case HatchKind.DashedHorizontal:
				pen.DashStyle(DashKind.Dash);
				DrawHorizontalLines(renderer, pen, size);
				return;
			case HatchKind.DashedUpwardDiagonal:
				pen.DashStyle(DashKind.Dash);
				DrawUpwardDiagonals(renderer, pen, size);
				return;
			case HatchKind.DashedVertical:
				pen.DashStyle(DashKind.Dash);
				DrawVerticalLines(renderer, pen, size);
				return;
			// Diagonal brick is the forward diagonal plus DrawBrickDiagonal's segment from the
			// tile center.
			case HatchKind.DiagonalBrick:
				DrawForwardDiagonal(renderer, pen, size);
				DrawBrickDiagonal(renderer, pen, size);
				return;
			case HatchKind.DiagonalCross:
				DrawForwardDiagonal(renderer, pen, size);
				DrawBackwardDiagonal(renderer, pen, size);
				return;
			case HatchKind.DottedDiamond:
				// Dotted diamond and dotted grid reuse the diagonal-cross and cross geometry with
				// a dotted pen.
				pen.DashStyle(DashKind.Dot);
				DrawForwardDiagonal(renderer, pen, size);
				DrawBackwardDiagonal(renderer, pen, size);
				return;
			case HatchKind.DottedGrid:
				pen.DashStyle(DashKind.Dot);
				DrawCross(renderer, pen, size);
				return;
			case HatchKind.Horizontal:
				DrawHorizontalLines(renderer, pen, size);
				return;
			case HatchKind.HorizontalBrick:
				DrawHorizontalBrick(renderer, pen, size);
				return;
			case HatchKind.LargeCheckerBoard:
				// Cells of 4 units on the 8 x 8 tile.
				DrawCheckerBoard(renderer, pen, size, 4);
				return;
			case HatchKind.LightDownwardDiagonal:
				// Light variants draw the same lines as dashed and dark ones with the plain, solid
				// pen.
				DrawDownwardDiagonals(renderer, pen, size);
				return;
			case HatchKind.LightHorizontal:
				DrawHorizontalLines(renderer, pen, size);
				return;
			case HatchKind.LightUpwardDiagonal:
				DrawUpwardDiagonals(renderer, pen, size);
				return;
			case HatchKind.LightVertical:
				DrawVerticalLines(renderer, pen, size);
				return;
			case HatchKind.Weave:
				DrawWeave(renderer, pen, size);
                   return;
			// These two kinds return before drawing anything, leaving the tile blank.
			case HatchKind.LargeConfetti:
			case HatchKind.Divot:
				return;
			default:
				break;
		}

		// Any kind not handled above falls out of the switch into a full-tile fill in the fore
		// color; the WriteFontSize(0.5f) call sits between PushState and RestoreState, so it does
		// not carry into later drawing.
		RenderContext oldState = renderer.PushState();
		renderer.WriteFontSize(0.5f);
		renderer.FillRectangle(new ColorStyle(foreColor), new System.Drawing.RectangleF(System.Drawing.PointF.Empty, size));
		renderer.RestoreState(oldState);
	}

	private static void DrawCross(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		// Lines through the tile's middle: x = 4 from top to bottom and y = 4 from left to right.
		float middleHorizontal = size.Width / 2;
		float middleVertical = size.Height / 2;
		
		renderer.DrawLineSegment(pen, middleHorizontal, 0, middleHorizontal, size.Height);
		renderer.DrawLineSegment(pen, 0, middleVertical, size.Width, middleVertical);
	}		
	
	private static void DrawBackwardDiagonal(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		// The main line runs from (8,0) to (0,8); the two short segments lie on the parallel lines
		// x + y = 0 and x + y = 16, crossing the corners (0,0) and (8,8).
		renderer.DrawLineSegment(pen, size.Width, 0, 0, size.Height);
		renderer.DrawLineSegment(pen, -1, 1, 1, -1);
		renderer.DrawLineSegment(pen, size.Width - 1, size.Height + 1, size.Width + 1, size.Height - 1);
	}
	
	private static void DrawForwardDiagonal(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		// The main line runs from (0,0) to (8,8), and the two short segments extend that same line
		// one unit past each end, to (-1,-1) and (9,9).
		renderer.DrawLineSegment(pen, 0, 0, size.Width, size.Height);
		renderer.DrawLineSegment(pen, -1, -1, 1, 1);
		renderer.DrawLineSegment(pen, size.Width - 1, size.Height - 1, size.Width + 1, size.Height + 1);
	}

	private static void DrawHorizontalLines(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		// Three lines at y = 0, 4 and 8; the first and last sit on the tile edges.
		float up = 0f;
		float middle = size.Height / 2;
		float down = size.Height;

		renderer.DrawLineSegment(pen, 0, up, size.Width, up);
		renderer.DrawLineSegment(pen, 0, middle, size.Width, middle);
		renderer.DrawLineSegment(pen, 0, down, size.Width, down);
	}

	private static void DrawVerticalLines(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		float up = 0f;
		float middle = size.Height / 2;
		float down = size.Height;

		// Three vertical lines at x = 0, 4 and 8 on the 8 x 8 tile; the positions are taken from
		// size.Height.
		renderer.DrawLineSegment(pen, up, 0, up, size.Height);
		renderer.DrawLineSegment(pen, middle, 0, middle, size.Height);
		renderer.DrawLineSegment(pen, down, 0, down, size.Height);
	}

	private static void DrawDownwardDiagonals(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		float middleHeight = size.Height / 2;
		float middleWidth = size.Width / 2;
		
		// Three parallel lines y = x, y = x + 4 and y = x - 4, giving a 4-unit spacing, plus the
		// main diagonal extended one unit past both corners.
		renderer.DrawLineSegment(pen, 0, 0, size.Width, size.Height);
		renderer.DrawLineSegment(pen, 0, middleHeight, middleWidth, size.Height);
		renderer.DrawLineSegment(pen, middleWidth, 0, size.Width, middleHeight);
		renderer.DrawLineSegment(pen, -1, -1, 1, 1);
		renderer.DrawLineSegment(pen, size.Width - 1, size.Height - 1, size.Width + 1, size.Height + 1);
	}

	private void DrawWeave(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		// Fixed coordinates for the 8 x 8 tile that ignore size; some segments reach 9 or 8.5 and
		// run past the tile edge.
		renderer.MoveTo(-0.5f, -0.5f);
		renderer.DrawLine(pen, new System.Drawing.PointF(0, 0), new System.Drawing.PointF(0.5f, 0.5f));
		renderer.DrawLine(pen, new System.Drawing.PointF(0, 1), new System.Drawing.PointF(1, 0));
		renderer.DrawLine(pen, new System.Drawing.PointF(0, 5), new System.Drawing.PointF(5, 0));
		renderer.DrawLine(pen, new System.Drawing.PointF(0, 4), new System.Drawing.PointF(5, 9));
		renderer.DrawLine(pen, new System.Drawing.PointF(2.5f, 2.5f), new System.Drawing.PointF(9, 9));
		renderer.DrawLine(pen, new System.Drawing.PointF(4, 0), new System.Drawing.PointF(6.5f, 2.5f));
		// Math.Sqrt(0.125) is about 0.354, so this start point (about 6.146, 2.854) lies on the
		// line x + y = 9, half a unit along it from (6.5, 2.5).
		renderer.DrawLine(pen, new System.Drawing.PointF((float)(6.5 - System.Math.Sqrt(0.125)), (float)(2.5 + System.Math.Sqrt(0.125))), new System.Drawing.PointF(9, 0));
		renderer.DrawLine(pen, new System.Drawing.PointF(6.5f, 6.5f), new System.Drawing.PointF(9, 4));
		renderer.DrawLine(pen, new System.Drawing.PointF(2.5f, 6.5f), new System.Drawing.PointF(0.5f, 8.5f));
	}

	private static void DrawUpwardDiagonals(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		float middleHeight = size.Height / 2;
		float middleWidth = size.Width / 2;

		// Mirror of DrawDownwardDiagonals: lines x + y = 8, x + y = 4 and x + y = 12, plus
		// segments on x + y = 0 and x + y = 16 across the corners (0,0) and (8,8).
		renderer.DrawLineSegment(pen, size.Width, 0, 0, size.Height);
		renderer.DrawLineSegment(pen, 0, middleHeight, middleWidth, 0);
		renderer.DrawLineSegment(pen, middleWidth, size.Height, size.Width, middleHeight);
		renderer.DrawLineSegment(pen, -1, 1, 1, -1);
		renderer.DrawLineSegment(pen, size.Width - 1, size.Height + 1, size.Width + 1, size.Height - 1);
	}
	
	private static void DrawBrickDiagonal(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {			
		float center = size.Width / 2;
		float middleHeight = size.Height / 2;
		
		// A single segment from the tile center (4,4) to the corner (8,8).
		renderer.DrawLineSegment(pen, center, middleHeight, size.Width, size.Height);			
	}		
	
	private static void DrawHorizontalBrick(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size) {
		float center = size.Width / 2;
		float middleHeight = size.Height / 2;
		
		// Horizontal lines at y = 0, 4 and 8; the vertical joint sits at x = 4 in the top half but
		// at the side edges x = 0 and x = 8 in the bottom half, so the rows of bricks are offset
		// by half a tile.
		renderer.DrawLineSegment(pen, 0, 0, size.Width, 0);
		renderer.DrawLineSegment(pen, 0, size.Height, size.Width, size.Height);
		renderer.DrawLineSegment(pen, 0, middleHeight, size.Width, middleHeight);
		renderer.DrawLineSegment(pen, center, 0, center, middleHeight);
		renderer.DrawLineSegment(pen, 0, middleHeight, 0, size.Height);
		renderer.DrawLineSegment(pen, size.Width, middleHeight, size.Width, size.Height);
	}
	
	private static void DrawCheckerBoard(PageCanvas renderer, Pen2 pen, System.Drawing.SizeF size, int cellSize) {
		// Counts are truncated, so a strip left over when the size is not a multiple of cellSize
		// stays unfilled. With cellSize 4 on 8 x 8: 2 columns and 2 rows, cells at x and y in {0,
		// 4}.
		int columns = (int)(size.Width / cellSize);
		int rows = (int)(size.Height / cellSize);
		// Cells are filled with a brush of the pen's color, not stroked.
		ColorStyle brush = new ColorStyle(pen.Color());
		
		for (int y = 0; y < rows; y++) {				
			float yCell = y * cellSize;
			for (int x = 0; x < columns; x++) {
				float xCell = x * cellSize;
				if ((x + y) % 2 == 0) renderer.FillRectangleSegment(brush, xCell, yCell, cellSize, cellSize);
			}
		}
	}
}

/// <summary>
/// Shape drawn as a bezier curve through four points
/// </summary>
internal sealed class QuadrilateralShape : StrokedShape {
	/// <summary>
	/// All four points start at (0,0); the protected constructor leaves them there until the
	/// setters run.
	/// </summary>
	private System.Drawing.PointF point1 = System.Drawing.PointF.Empty;
	private System.Drawing.PointF point2 = System.Drawing.PointF.Empty;
	private System.Drawing.PointF point3 = System.Drawing.PointF.Empty;
	private System.Drawing.PointF point4 = System.Drawing.PointF.Empty;

	/// <summary>
	/// Creates a new shape from four points
	/// </summary>
	public QuadrilateralShape(System.Drawing.PointF point1, System.Drawing.PointF point2, System.Drawing.PointF point3, System.Drawing.PointF point4) {
		this.point1 = point1;
		this.point2 = point2;
		this.point3 = point3;
		this.point4 = point4;
	}
	
	/// <summary>
	/// Creates a new shape from four points given by their coordinates
	/// </summary>
	public QuadrilateralShape(float point1X, float point1Y, float point2X, float point2Y, float point3X, float point3Y, float point4X, float point4Y) {
		// The points are struct fields, so assigning X and Y writes straight into this instance's
		// fields.
		point1.X = point1X;
		point1.Y = point1Y;				
		point2.X = point2X;
		point2.Y = point2Y;
		point3.X = point3X;
		point3.Y = point3Y;
		point4.X = point4X;
		point4.Y = point4Y;
	}

	/// <summary>
	/// Creates a new shape from four points, drawn with a specific pen
	/// </summary>
	public QuadrilateralShape(Pen2 pen, System.Drawing.PointF point1, System.Drawing.PointF point2, System.Drawing.PointF point3, System.Drawing.PointF point4) : base(pen) {
		this.point1 = point1;
		this.point2 = point2;
		this.point3 = point3;
		this.point4 = point4;
	}

	/// <summary>
	/// Creates a new shape from four points given by their coordinates, drawn with a specific pen
	/// </summary>
	public QuadrilateralShape(Pen2 pen, float point1X, float point1Y, float point2X, float point2Y, float point3X, float point3Y, float point4X, float point4Y) : base(pen) {
		point1.X = point1X;
		point1.Y = point1Y;				
		point2.X = point2X;
		point2.Y = point2Y;
		point3.X = point3X;
		point3.Y = point3Y;
		point4.X = point4X;
		point4.Y = point4Y;
	}

	/// <summary>
	/// Creates a new shape
	/// </summary>
	protected QuadrilateralShape() {			
	}

	/// <summary>
	/// Returns point 1
	/// </summary>
	public System.Drawing.PointF GetPoint1() {
		return point1;
	}

	/// <summary>
	/// Sets point 1
	/// </summary>
	public void SetPoint1(System.Drawing.PointF value) {
		point1 = value;
	}

	/// <summary>
	/// Returns point 2
	/// </summary>
	public System.Drawing.PointF GetPoint2() {
		return point2;
	}

	/// <summary>
	/// Sets point 2
	/// </summary>
	public void SetPoint2(System.Drawing.PointF value) {
		point2 = value;
	}

	/// <summary>
	/// Returns point 3
	/// </summary>
	public System.Drawing.PointF GetPoint3() {
		return point3;
	}

	/// <summary>
	/// Sets point 3
	/// </summary>
	public void SetPoint3(System.Drawing.PointF value) {
		point3 = value;
	}

	/// <summary>
	/// Returns point 4
	/// </summary>
	public System.Drawing.PointF GetPoint4() {
		return point4;
	}

	/// <summary>
	/// Sets point 4
	/// </summary>
	public void SetPoint4(System.Drawing.PointF value) {
		point4 = value;
	}

	/// <summary>
	/// Draws the shape
	/// </summary>
	/// <param name="renderer">Renderer</param>
	protected override void Paint(PageCanvas renderer) {			
		if (renderer == null) {
			throw new System.ArgumentNullException(StringResolver.Decode(-75621644));
		}			
		
		// Transparency is applied before stroking, so the stroke is drawn under it.
		if (GetTransparency() != null) {
			renderer.ApplySetOperation(GetTransparency());
		}			
		
		// The four points are passed to StrokeBezier in order through the getters.
		renderer.StrokeBezier(ResolveTarget(), GetPoint1(), GetPoint2(), GetPoint3(), GetPoint4());
	}
}
   
/// <summary>
/// Cache of GDI+ objects
/// </summary>
internal sealed class GraphicsResourceCache {
	/// <summary>
	/// Two separate 256-entry tables; every index is masked with 255 before use, so an index always
	/// lands in 0..255.
	/// </summary>
	private object[] slots;
	private object[] altSlots;
	private System.Drawing.Graphics graphics;
	private System.Drawing.Image image;

	/// <summary>
	/// Creates a new cache
	/// </summary>
	public GraphicsResourceCache() {
		// A 1 x 1 bitmap exists only to obtain a Graphics object; the cache keeps both alive for
		// its whole lifetime.
		image = new System.Drawing.Bitmap(1, 1);
		graphics = System.Drawing.Graphics.FromImage(image);
			
		slots = new object[256];
		altSlots = new object[256];
	}

	/// <summary>
	/// Returns Graphics object
	/// </summary>
	/// <returns>Graphics object</returns>
	public System.Drawing.Graphics GetGraphics() {
		return graphics;
	}

	/// <summary>
	/// Releases all cache
	/// </summary>
	public void ClearAll() {			
		// Releases the main slots, the disposable occupants of altSlots, the Graphics object and
		// the bitmap.
		ReleaseSlots(slots);
		// After this the main table is gone, so any later GetSlot, SetSlot, GetFont, GetBrush or
		// GetPen call dereferences a null array; ClearAll must be the last call that touches the
		// main slots.
		slots = null;
		ReleaseSlots(altSlots);
		if (graphics != null) {
			graphics.Dispose();
			graphics = null;
		}
		if (image != null) {
			image.Dispose();
			image = null;
		}
	}
	
	/// <summary>
	/// Returns a font from cache
	/// </summary>
	/// <param name="index">Index of font</param>
	/// <returns>Returns a Font instance from cache</returns>
	public System.Drawing.Font GetFont(int index) {
		// Masking wraps any integer into range. Example: 256 maps to 0, 300 to 44 and -1 to 255.
		index &= 255;
		
		// Fonts, brushes and pens share one index space; the "as" cast returns null when the slot
		// is empty or holds another type.
		return GetSlot(index) as System.Drawing.Font;
	}
	
	/// <summary>
	/// Returns a brush from cache
	/// </summary>
	/// <param name="index">Index of the brush</param>
	/// <returns>Returns a Brush instance from cache</returns>
	public System.Drawing.Brush GetBrush(int index) {
		index &= 255;
		
		return GetSlot(index) as System.Drawing.Brush;
	}
	
	/// <summary>
	/// Returns a pen from cache
	/// </summary>
	/// <param name="index">Index of the pen</param>
	/// <returns>Returns a Pen instance from cache</returns>
	public System.Drawing.Pen GetPen(int index) {
		index &= 255;
		
		return GetSlot(index) as System.Drawing.Pen;
	}		
	
	/// <summary>
	/// Sets a pen in cache
	/// </summary>
	/// <param name="index">Index of pen</param>
	/// <param name="pen">Pen</param>
	public void SetPen(int index, System.Drawing.Pen pen) {
		index &= 255;
		
		SetSlot(index, pen);
	}
	
	/// <summary>
	/// Returns an object from cache
	/// </summary>
	/// <param name="index">Index of item</param>
	/// <returns>Returns the cached item</returns>
	public object GetSlot(int index) {
		object item = null;
		index &= 255;
		
		// The masked index is always within the array, so this read always runs.
		if (index >= 0 || index < slots.Length) {
			item = slots[index];
		}
		
		return item;
	}

	/// <summary>
	/// Sets an item in cache
	/// </summary>
	/// <param name="index">Index of item</param>
	/// <param name="item">Item</param>
	public void SetSlot(int index, object item) {			
		index &= 255;

		if (index >= 0) {
			// A null item is ignored and the slot keeps its current occupant, so this method
			// cannot clear a slot.
			if (index < slots.Length && item != null) {
				// The cache owns what it holds: the previous occupant is disposed before being
				// replaced, so a caller must not keep using an object it stored earlier at the
				// same index.
				System.IDisposable disposable = slots[index] as System.IDisposable;
				if (disposable != null) {
					disposable.Dispose();
				}
				
				slots[index] = item;
			}
		}
	}

	/// <summary>
	/// Returns an object from cache
	/// </summary>
	/// <param name="index">Index of object</param>
	/// <returns>Returns an object from cache</returns>
	public object GetAltSlot(int index) {
		object item = null;
		index &= 255;
		
		if (index >= 0 || index < altSlots.Length) {
			item = altSlots[index];
		}
		
		return item;
	}

	/// <summary>
	/// Sets an object in cache
	/// </summary>
	/// <param name="index">Index of object</param>
	/// <param name="item">Object</param>
	public void SetAltSlot(int index, object item) {
		// Same masking, null rule and disposal of the replaced occupant as SetSlot, applied to the
		// separate altSlots table.
		index &= 255;

		if (index >= 0) {
			if (index < altSlots.Length && item != null) {
				System.IDisposable disposable = altSlots[index] as System.IDisposable;
				if (disposable != null) {
					disposable.Dispose();
				}
				
				altSlots[index] = item;
			}
		}
	}
	
	/// <summary>
	/// Disposes each disposable occupant and clears its entry; entries that are not disposable are
	/// left in place until the array itself is dropped.
	/// </summary>
	private static void ReleaseSlots(object[] table) {
		System.IDisposable disposable;
		if (table != null) {
			for (int i = 0, n = table.Length; i < n; i++) {
				disposable = table[i] as System.IDisposable;
				if (disposable != null) {
					disposable.Dispose();
					table[i] = null;
				}
			}
		}
	}
}

/// <summary>
/// Shape drawn from a rectangle and two angles
/// </summary>
internal sealed partial class RectangleShape : PaddedBox {
	/// <summary>
	/// Each overload first runs the matching geometry constructor, then stores the brush through
	/// Owner(brush); the pen overloads also set the pen before that.
	/// </summary>
	public RectangleShape(CloneableNode brush, float x, float y, float width, float height, float startAngle, float sweepAngle) : this(x, y, width, height, startAngle, sweepAngle) {
		Owner(brush);
	}

	public RectangleShape(CloneableNode brush, System.Drawing.RectangleF rectangle, float startAngle, float sweepAngle) : this(rectangle, startAngle, sweepAngle) {
		Owner(brush);
	}

	public RectangleShape(Pen2 pen, CloneableNode brush, float x, float y, float width, float height, float startAngle, float sweepAngle) : this(x, y, width, height, startAngle, sweepAngle) {
		SetPen(pen);
		Owner(brush);
	}

	public RectangleShape(Pen2 pen, CloneableNode brush, System.Drawing.RectangleF rectangle, float startAngle, float sweepAngle) : this(rectangle, startAngle, sweepAngle) {
		SetPen(pen);
		Owner(brush);
	}

	/// <summary>
	/// Draws the shape
	/// </summary>
	/// <param name="renderer">Renderer</param>
	protected override void Paint(PageCanvas renderer) {
		if (renderer == null) {
			throw new System.ArgumentNullException(StringResolver.Decode(-75625450));
		}

		// Transparency is applied before PaintArc, so the arc is drawn under it.
		if (GetTransparency() != null) {
			renderer.ApplySetOperation(GetTransparency());
		}

		// Passes the pen from ResolveTarget, the brush stored through Owner, the bounds and the
		// two offsets to the canvas in a single call.
		renderer.PaintArc(ResolveTarget(), Owner(), Bounds(), GetOffsetX(), GetOffsetY());
	}
}

/// <summary>
/// Describes a text element
/// </summary>
internal sealed class ElementDescriptor {
	/// <summary>
	/// Plain data holder; the fields are internal, so code inside the assembly can write them
	/// directly as well as through the internal setters, while the getters are public.
	/// </summary>
	internal string Label;
	internal float Scale;
	internal LineBreakFlags Anchor;
	internal GlyphRun Glyphs;

	public LineBreakFlags GetAnchor() {
		return Anchor;
	}

	internal void SetAnchor(LineBreakFlags value) {
		Anchor = value;
	}

	public string GetLabel() {
		return Label;
	}

	internal void SetLabel(string value) {
		Label = value;
	}

	public float GetScale() {
		return Scale;
	}

	internal void SetScale(float value) {
		Scale = value;
	}
}
