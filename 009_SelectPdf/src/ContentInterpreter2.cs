/*
 * Interprets a parsed list of content-stream operators (a ChildList2) against a resource bag. As
 * it goes it draws onto a GDI+ Graphics and writes a rewritten copy of the operators into a fresh
 * PdfStream2. RenderContent walks the operators and updates the DrawingStyle stack and the paired
 * Graphics save stack. Text-showing operators render through ImageDrawer into TextElement4
 * records, and FilterClippedText checks those records against ClipRects to build a replacement
 * operand that ProcessOperator writes in place of the original. Nested content resources run in a
 * second ContentInterpreter2 that shares the Graphics, the ClipRects and the style stack, and
 * their rewritten bytes replace the resource's stream. Glyph procedures from a font's CharProcs
 * re-enter RenderContent with inGlyph set, and image masks are decoded into ARGB bitmaps before
 * drawing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

internal sealed partial class ContentInterpreter2
{
	/// <summary>
	/// Page whose size and rotation RotateToPage uses to map text bounds into page space; a nested
	/// interpreter gets the same instance.
	/// </summary>
	internal PageElement Page;

	/// <summary>
	/// Receives one TextPlacement whenever the decoded text of a show operator matches one of the
	/// patterns tested at the end of ShowText, ShowTextOnNextLine or ShowTextArray.
	/// </summary>
	internal List<TextPlacement> textPlacements;

	/// <summary>
	/// Set by the graphics-state branch of RenderContent. Inside a glyph it makes ConcatenateMatrix
	/// rewrite the translation, and it stops RecolorMask and DecodeStencilMask from calling
	/// CacheImage.
	/// </summary>
	private bool hasSoftMask;

	/// <summary>
	/// Turned on once a graphics-state dictionary carries a particular key, and copied to the
	/// decoder's invertBits before each image in DrawXObject; this class never clears it.
	/// </summary>
	private bool invertImageMasks;

	/// <summary>
	/// Set only when the state mode read from a graphics-state dictionary is 1 and its blend-like
	/// name matches one resolved value.
	/// </summary>
	internal bool overprintEnabled;

	/// <summary>
	/// Raised when a graphics-state dictionary supplies either alpha value, and cleared by the
	/// pop-state operator and after a nested run.
	/// </summary>
	internal bool hasTransparency;

	internal GraphicsPath currentPath;

	internal Matrix textMatrix;

	internal PointF textOrigin;

	/// <summary>
	/// Characters removed from every operator name before dispatch in RenderContent and before the
	/// inline-image scan in the glyph loops.
	/// </summary>
	private char[] operatorTrimChars;

	private char[] delimiterChars;

	private char[] whitespaceChars;

	private PropertyBag resources;

	/// <summary>
	/// Main operator list; RenderContent reads it unless inGlyph selects glyphOperators instead.
	/// </summary>
	private ChildList2 operators;

	/// <summary>
	/// Text and path position in unscaled content units; its Y grows downward, because the
	/// line-move branches subtract the Y operand.
	/// </summary>
	private PointF currentPoint;

	private bool textBlockStarted;

	private Graphics graphics;

	private GraphicsPath clipPath;

	private List<GraphicsPath> pathList;

	private List<GraphicsPath> clipPaths;

	private RectangleF clipBounds;

	private float baseScale;

	/// <summary>
	/// GraphicsState tokens from graphics.Save, pushed by the push-state, text-matrix and
	/// horizontal-scale steps. They must be popped in reverse order of pushing, or Restore brings
	/// back the wrong transform.
	/// </summary>
	private Stack<GraphicsState> graphicsStates;

	/// <summary>
	/// Style stack whose top is the current style. Stack&lt;T&gt;.ToArray lists items from the top,
	/// so ToArray()[0] is the same object as Peek(). A nested interpreter is handed this same stack
	/// object.
	/// </summary>
	internal Stack<DrawingStyle> stateStack;

	/// <summary>
	/// Horizontal text scale as a percentage, where 100 means no scaling. The pop-state operator
	/// does not restore it, although it does restore the style's Zoom.
	/// </summary>
	private float horizontalScaling;

	/// <summary>
	/// True while a Save pushed by the text-matrix branch is still on graphicsStates. The next text
	/// matrix or the end-text branch restores it first, so at most one is outstanding.
	/// </summary>
	private bool textMatrixApplied;

	/// <summary>
	/// Width returned by the last ImageDrawer.Render call. The next show operator starts this far
	/// to the right unless a position change has raised newLinePending.
	/// </summary>
	private float lastTextWidth;

	/// <summary>
	/// Color operands and operator name that ParseColor re-reads when an alpha change has to
	/// rebuild the highlight or shadow brush.
	/// </summary>
	private string[] colorOperands;

	private string colorOperator;

	private PointF textPosition;

	/// <summary>
	/// Raised by every SetCurrentPoint and by AdvanceLine. The next show operator then starts from
	/// currentPoint and clears it; otherwise it continues after lastTextWidth.
	/// </summary>
	private bool newLinePending;

	internal bool ForceSmallCaps;

	private Brush savedHighlightBrush;

	private Brush savedShadowBrush;

	private TextBuilderHolder textBuilder;

	private NoOpHelper helper;

	private string[] markedContent;

	private bool skipRendering;

	private string clipOperator;

	private float lineCap;

	/// <summary>
	/// Render mode given to each ImageDrawer. Mode 3 gives a transparent fill brush, and the
	/// end-text branch resets every other mode to 0.
	/// </summary>
	private int renderMode;

	/// <summary>
	/// Alpha from 0 to 1 that ParseColor puts into RGB and gray colors. It is set from Brightness
	/// for the highlight brush or from Contrast for the shadow brush just before ParseColor runs.
	/// </summary>
	private float colorAlpha;

	private List<RectangleF> rectangles;

	private bool clipText;

	/// <summary>
	/// Distinct drawer.Model values collected from fonts with UseSymbolEncoding; Contains keeps
	/// each one listed once.
	/// </summary>
	private List<ModelData> models;

	/// <summary>
	/// The raw six operands of the last matrix-concatenation operator, kept without concatenation.
	/// FillGlyphOutline reads its OffsetY.
	/// </summary>
	private Matrix ctmMatrix;

	internal char SpaceChar;

	private bool scaleStatePushed;

	/// <summary>
	/// Page height in base units. The show methods convert it to points with DpiConverter and use
	/// it as the downward offset of placement origins.
	/// </summary>
	private float pageHeight;

	internal bool SuppressText;

	private Dictionary<FontKey, FontFile> fontFiles;

	private PropertyBag3 pageDictionary;

	private List<string> names;

	/// <summary>
	/// Text elements rendered by the current show operator, cleared before each one so
	/// FilterClippedText sees only its glyphs. Elements from nested runs and DrawXObject are
	/// appended as well.
	/// </summary>
	internal List<TextElement4> textElements;

	internal float ScaleX;

	internal float ScaleY;

	/// <summary>
	/// Set by the rectangle branch when the following operator has one particular name.
	/// AddRectangle reads it once and clears it.
	/// </summary>
	private bool nextIsLeading;

	/// <summary>
	/// Set by ShowTextArray when the font's raw name matches. Inside a glyph it makes
	/// ConcatenateMatrix rewrite the translation just as hasSoftMask does.
	/// </summary>
	private bool utf16Font;

	private int counter;

	internal List<int[]> DashPatterns;

	/// <summary>
	/// Rectangles in page space. IsInClipRects keeps a text element active only when its rotated
	/// bounds fall inside one of them, so an empty list marks every element inactive.
	/// </summary>
	internal List<RectangleF> ClipRects;

	/// <summary>
	/// One decoded string per Render call of the current show operator. FilterClippedText swaps
	/// these in for literal operands when their count matches the operand split.
	/// </summary>
	private List<string> renderedTexts;

	private EmbeddedFont2 currentFont;

	internal bool IsVertical;

	internal Dictionary<string, string> Annotations;

	private double unitScale;

	private double ascent;

	private double descent;

	private double capHeight;

	private double italicAngle;

	private AffineTransform fontMatrix;

	/// <summary>
	/// Six numbers read by the glyph-box operator inside a glyph procedure. They supply the advance
	/// width for glyphs without a procedure and the divisors used by ConcatenateMatrix.
	/// </summary>
	private AffineTransform glyphBox;

	/// <summary>
	/// Advance pair read by the glyph-width operator; RenderType3Text uses its X only for one
	/// particular glyph key.
	/// </summary>
	private Point2D3 glyphWidth;

	/// <summary>
	/// Pivot saved by DrawGlyphImage after an image glyph has advanced it, and restored after a
	/// glyph procedure that draws an inline image.
	/// </summary>
	private AffineTransform savedTextMatrix;

	/// <summary>
	/// M11 of font matrix times pivot times anchor. It scales glyph advances, and FillGlyphOutline
	/// uses it to pick between its two transform setups.
	/// </summary>
	private float glyphScale;

	/// <summary>
	/// Operators of the glyph procedure being run; RenderContent reads them while inGlyph is true.
	/// </summary>
	private ChildList2 glyphOperators;

	/// <summary>
	/// Makes RenderContent read glyphOperators, ignore clip operators and draw images through
	/// DrawGlyphImage. RenderContent clears it when it finishes.
	/// </summary>
	private bool inGlyph;

	private ProductStack transformStack;

	private EmbeddedFont2 glyphFont;

	/// <summary>
	/// Sum of the offsets applied by AdjustTextPosition since the last glyph run started.
	/// FillGlyphOutline adds it, scaled by ScaleY, to the pivot X.
	/// </summary>
	private float verticalAdvance;

	private string lastText;

	/// <summary>
	/// Word spacing added to a glyph advance only while the current character is a space; 0 for
	/// every other character.
	/// </summary>
	private float wordSpacingExtra;

	private Dictionary<string, List<List<int>>> glyphOutlines;

	private bool glyphUsesMatrix;

	private MemoryStream imageStream;

	/// <summary>
	/// Figures built by MoveTo, LineTo and ClosePath. The clip branches turn them into a clip path,
	/// and the end-path branch moves them to previousShapes.
	/// </summary>
	private ShapeCollection3 currentShapes;

	private ShapeCollection3 previousShapes;

	private RenderState currentFigure;

	private bool figureClosed;

	/// <summary>
	/// Number of push-state operators seen while IsNested is true. The interpreter that started a
	/// nested run pops this many extra styles afterwards to undo pushes that were never popped.
	/// </summary>
	internal int Depth;

	internal bool IsNested;

	/// <summary>
	/// Rewritten content for the current RenderContent call, replaced at the start of each call.
	/// </summary>
	private PdfStream2 output;

	/// <summary>
	/// Operator count of the list being run. ProcessOperator uses it to write no separator after
	/// the last operator.
	/// </summary>
	private int operatorCount;

	private string[] pendingRect;

	private bool hasPendingRect;

	/// <summary>
	/// Copy of the character spacing set by SetCharSpacing.
	/// </summary>
	internal float AdvanceX;

	/// <summary>
	/// When true, AddRectangle records a clip rectangle instead of a path figure, and DrawXObject
	/// marks nested resources transparent and passes AdvanceY as their opacity.
	/// </summary>
	internal bool IsRaster;

	private float extraSpacing;

	internal float AdvanceY;

	internal bool IsRotated;

	private PointF GetCurrentPoint()
	{
		return currentPoint;
	}

	/// <summary>
	/// Every position change raises newLinePending, so the next show operator starts here instead
	/// of after the previous run.
	/// </summary>
	private void SetCurrentPoint(PointF point)
	{
		currentPoint = point;
		newLinePending = true;
	}

	/// <summary>
	/// Checks the current style first, then walks the stack from the top, because Stack&lt;T&gt;
	/// enumerates top first. The nearest pushed state that set a brush wins, and the result is null
	/// when none did.
	/// </summary>
	private Brush GetShadowBrush()
	{
		if (CurrentStyle().ShadowBrush() != null)
		{
			return CurrentStyle().ShadowBrush();
		}
		foreach (DrawingStyle style in stateStack)
		{
			if (style.ShadowBrush() != null)
			{
				return style.ShadowBrush();
			}
		}
		return null;
	}

	/// <summary>
	/// Same lookup as GetShadowBrush for the highlight brush, which the show methods use as the
	/// fill brush.
	/// </summary>
	private Brush GetHighlightBrush()
	{
		if (CurrentStyle().HighlightBrush() != null)
		{
			return CurrentStyle().HighlightBrush();
		}
		foreach (DrawingStyle style in stateStack)
		{
			if (style.HighlightBrush() != null)
			{
				return style.HighlightBrush();
			}
		}
		return null;
	}

	private RectangleF GetClipBounds()
	{
		return clipBounds;
	}

	private void SetClipBounds(RectangleF bounds)
	{
		clipBounds = bounds;
	}

	/// <summary>
	/// Reads the top style, since ToArray()[0] is the top; an empty stack throws
	/// IndexOutOfRangeException.
	/// </summary>
	private float GetOpacity()
	{
		return stateStack.ToArray()[0].Opacity;
	}

	private void SetOpacity(float value)
	{
		stateStack.ToArray()[0].Opacity = value;
	}

	private float GetHorizontalScaling()
	{
		return horizontalScaling;
	}

	private void SetHorizontalScaling(float value)
	{
		horizontalScaling = value;
	}

	private GraphicsPath GetClipPath()
	{
		return clipPath;
	}

	private void SetClipPath(GraphicsPath path)
	{
		clipPath = path;
	}

	private DrawingStyle CurrentStyle()
	{
		return stateStack.Peek();
	}

	/// <summary>
	/// The push-state branch does not copy the font name into new styles, so the lookup walks down
	/// to the nearest style that has one. The result is an empty string when no style does.
	/// </summary>
	private string GetFontName()
	{
		if (CurrentStyle().Text() != null)
		{
			return CurrentStyle().Text();
		}
		string result = string.Empty;
		foreach (DrawingStyle style in stateStack)
		{
			if (style.Text() != null)
			{
				result = style.Text();
				break;
			}
		}
		return result;
	}

	private void SetFontName(string name)
	{
		CurrentStyle().SetText(name);
	}

	/// <summary>
	/// Size comes from the same style that carries the font name, not from the nearest style with a
	/// size. With no font name anywhere the result is 0.
	/// </summary>
	private float GetFontSize()
	{
		if (CurrentStyle().Text() != null)
		{
			return CurrentStyle().Width();
		}
		float result = 0f;
		foreach (DrawingStyle style in stateStack)
		{
			if (style.Text() != null)
			{
				result = style.Width();
				break;
			}
		}
		return result;
	}

	private void SetFontSize(float size)
	{
		CurrentStyle().SetWidth(size);
	}

	/// <summary>
	/// Leading also comes from the style that carries the font name. It is stored negated, so a
	/// leading operand of 12 is read back here as -12.
	/// </summary>
	private float GetLeading()
	{
		if (CurrentStyle().Text() != null)
		{
			return CurrentStyle().Height();
		}
		float result = 0f;
		foreach (DrawingStyle style in stateStack)
		{
			if (style.Text() != null)
			{
				result = style.Height();
				break;
			}
		}
		return result;
	}

	private void SetLeading(float value)
	{
		CurrentStyle().SetHeight(value);
	}

	private RenderState GetCurrentFigure()
	{
		return currentFigure;
	}

	private void SetCurrentFigure(RenderState figure)
	{
		currentFigure = figure;
	}

	/// <summary>
	/// Anchor, Pivot, Origin, Handle, Guide, Transform, Zoom, Layer and Marker live on the top
	/// style. The push-state branch copies them into a new style, and the pop-state branch discards
	/// any change made since.
	/// </summary>
	private AffineTransform GetAnchor()
	{
		return CurrentStyle().Anchor;
	}

	private void SetAnchor(AffineTransform value)
	{
		CurrentStyle().Anchor = value;
	}

	private AffineTransform GetPivot()
	{
		return CurrentStyle().Pivot;
	}

	private void SetPivot(AffineTransform value)
	{
		CurrentStyle().Pivot = value;
	}

	private AffineTransform GetOrigin()
	{
		return CurrentStyle().Origin;
	}

	private void SetOrigin(AffineTransform value)
	{
		CurrentStyle().Origin = value;
	}

	private AffineTransform GetHandle()
	{
		return CurrentStyle().Handle;
	}

	private void SetHandle(AffineTransform value)
	{
		CurrentStyle().Handle = value;
	}

	private AffineTransform GetGuide()
	{
		return CurrentStyle().Guide;
	}

	private void SetGuide(AffineTransform value)
	{
		CurrentStyle().Guide = value;
	}

	private Matrix GetTransform()
	{
		return CurrentStyle().Transform;
	}

	private void SetTransform(Matrix value)
	{
		CurrentStyle().Transform = value;
	}

	private float GetZoom()
	{
		return CurrentStyle().Zoom;
	}

	private void SetZoom(float value)
	{
		CurrentStyle().Zoom = value;
	}

	private int GetLayer()
	{
		return CurrentStyle().Layer;
	}

	private void SetLayer(int value)
	{
		CurrentStyle().Layer = value;
	}

	private AffineTransform GetMarker()
	{
		return CurrentStyle().Marker;
	}

	private void SetMarker(AffineTransform value)
	{
		CurrentStyle().Marker = value;
	}

	/// <summary>
	/// Premultiplies the six operands onto the top style's Anchor, stores the product as the new
	/// Anchor and returns it as a GDI+ Matrix. Inside a glyph with a soft mask or UTF-16 font, the
	/// translation is first rebuilt from glyphBox.
	/// </summary>
	private Matrix ConcatenateMatrix(double a, double c, double e, double i, double p, double s)
	{
		if ((inGlyph && hasSoftMask) || (utf16Font && inGlyph))
		{
			// Example: with glyphBox M31 = 2000 and M11 = 1000, p becomes 2. When M11 is 0 the
			// ratio is infinite, so the inverse ratio is used instead, which gives 0.
			if (p <= 0.0 || p > 1.0 || glyphBox.M32() > 0.0)
			{
				p = System.Math.Round(glyphBox.M31() / glyphBox.M11());
				if (double.IsInfinity(p))
				{
					p = System.Math.Round(glyphBox.M11() / glyphBox.M31());
				}
			}
			// A positive glyphBox M32 divides s, so s = 10 with M32 = 2 gives 5. A negative M32
			// that divides s evenly gives the negated quotient, so s = 6 with M32 = -2 gives 3.
			if (glyphBox.M32() > 0.0)
			{
				s /= glyphBox.M32();
			}
			else if (glyphBox.M32() < 0.0 && s % glyphBox.M32() == 0.0)
			{
				s = 0.0 - (s / glyphBox.M32());
			}
		}
		SetAnchor(new AffineTransform(a, c, e, i, p, s) * stateStack.ToArray()[0].Anchor);
		return new Matrix((float)GetAnchor().M11(), (float)GetAnchor().M12(), (float)GetAnchor().M21(), (float)GetAnchor().M22(), (float)GetAnchor().M31(), (float)GetAnchor().M32());
	}

	/// <summary>
	/// Builds the matrix from the six operands and stores the same values as both Origin and Pivot.
	/// A text-matrix operator therefore replaces the line start and the current glyph position
	/// together.
	/// </summary>
	private void SetTextMatrix(double a, double c, double e, double i, double p, double s)
	{
		AffineTransform matrix = default(AffineTransform);
		matrix.SetM11(a);
		matrix.SetM12(c);
		matrix.SetM21(e);
		matrix.SetM22(i);
		matrix.SetM31(p);
		matrix.SetM32(s);
		SetOrigin(matrix);
		SetPivot(matrix);
	}

	/// <summary>
	/// Moves down by one line using the stored, negated leading: after a leading operand of 14 the
	/// translation is (0, -14).
	/// </summary>
	private void MoveToNextLine()
	{
		TranslateTextLine(0.0, GetLeading());
	}

	/// <summary>
	/// Builds [size*zoom/100, 0; 0, ±size; 0, rise] and multiplies it by Pivot and then Anchor.
	/// Example: size 10, zoom 100, rise 2, forward false gives M11 10, M22 -10, M32 12, which flips
	/// Y and moves the baseline down by one size.
	/// </summary>
	private AffineTransform GetTextRenderingMatrix(bool forward)
	{
		AffineTransform matrix = default(AffineTransform);
		matrix.SetM11(GetFontSize() * (GetZoom() / 100f));
		double size = (forward ? GetFontSize() : (0f - GetFontSize()));
		matrix.SetM22(size);
		float rise = (forward ? GetLayer() : (GetFontSize() + GetLayer()));
		matrix.SetM32(rise);
		return matrix * GetPivot() * GetAnchor();
	}

	/// <summary>
	/// The same matrix as GetTextRenderingMatrix(false), but without Pivot; FillGlyphOutline uses
	/// it as an element scale.
	/// </summary>
	private AffineTransform GetGlyphMatrix()
	{
		AffineTransform matrix = default(AffineTransform);
		matrix.SetM11(GetFontSize() * (GetZoom() / 100f));
		matrix.SetM22(0f - GetFontSize());
		matrix.SetM32(GetFontSize() + GetLayer());
		return matrix * GetAnchor();
	}

	/// <summary>
	/// Premultiplies a pure translation onto Pivot and stores the result as both Origin and Pivot.
	/// Example: a pivot at (100, 700) moved by (0, -12) ends at (100, 688) when its linear part is
	/// the identity.
	/// </summary>
	private void TranslateTextLine(double a, double c)
	{
		AffineTransform matrix = default(AffineTransform);
		matrix.SetM11(1.0);
		matrix.SetM12(0.0);
		matrix.SetM31(a);
		matrix.SetM21(0.0);
		matrix.SetM22(1.0);
		matrix.SetM32(c);
		AffineTransform moved;
		SetOrigin(moved = matrix * GetPivot());
		SetPivot(moved);
	}

	/// <summary>
	/// Runs every operator of the selected list, updating drawing state and Graphics, and passes
	/// each one to ProcessOperator for the rewritten stream. It returns a new MemoryStream holding
	/// that stream, which the caller owns and must dispose.
	/// </summary>
	internal MemoryStream RenderContent()
	{
		output = new PdfStream2();
		ChildList2 list = null;
		if (inGlyph)
		{
			list = glyphOperators;
		}
		else
		{
			list = operators;
		}
		if (list != null)
		{
			operatorCount = list.GetChildren().Count;
			for (int index = 0; index < list.GetChildren().Count; index++)
			{
				string name = list.GetChildren()[index].GetName();
				string[] operands = list.GetChildren()[index].GetValues();
				string replacement = null;
				bool skipOperator = false;
				bool hasReplacement = false;
				// Trim characters are removed from name itself, so clipOperator and the glyph
				// checks see the cleaned name. op is that name with surrounding whitespace
				// trimmed.
				foreach (char trimChar in operatorTrimChars)
				{
					if (name.Contains(trimChar.ToString()))
					{
						name = name.Replace(trimChar.ToString(), string.Empty);
					}
				}
				string op = name.Trim();
				// One-character operators are chosen by that character alone. Two-character
				// operators are chosen by their second character and then matched by full name
				// against a resolved string.
				switch (op.Length)
				{
				case 1:
					switch (op[0])
					{
					// Push-state copies the top style's transforms, opacity, spacing offsets,
					// Contrast and Brightness. Brushes, font name, size and leading are not
					// copied; the getters reach them by walking the stack. The Graphics state is
					// saved alongside so the pop-state branch can undo both.
					case 'q':
					{
						DrawingStyle style = new DrawingStyle();
						if (stateStack.Count > 0)
						{
							DrawingStyle top = stateStack.ToArray()[0];
							style.Anchor = top.Anchor;
							style.Opacity = top.Opacity;
							style.Pivot = top.Pivot;
							style.Handle = top.Handle;
							style.Guide = top.Guide;
							style.Transform = top.Transform;
							style.Zoom = top.Zoom;
							style.Layer = top.Layer;
							style.Marker = top.Marker;
							style.SetOffsetX(top.OffsetX());
							style.SetOffsetY(top.OffsetY());
							style.Contrast = top.Contrast;
							style.Brightness = top.Brightness;
						}
						// Depth counts pushes made inside a nested run so the interpreter that
						// started it can unwind any the nested content leaves unpopped.
						if (IsNested)
						{
							Depth++;
						}
						stateStack.Push(style);
						GraphicsState state = graphics.Save();
						graphicsStates.Push(state);
						break;
					}
					// Pops the style, which throws on an empty stack, and restores a Graphics
					// state only when one is saved. The path, transparency and text-clip flags are
					// then cleared.
					case 'Q':
						if (IsNested)
						{
							Depth--;
						}
						stateStack.Pop();
						if (graphicsStates.Count > 0)
						{
							graphics.Restore(graphicsStates.Pop());
						}
						currentPath = null;
						hasTransparency = false;
						clipText = false;
						break;
					// Moves to the next line before drawing and records the non-forward rendering
					// matrix as Guide. Any exception in rendering or filtering is swallowed, so
					// replacement stays unset and the operator is written unchanged.
					case '\'':
						try
						{
							renderedTexts = new List<string>();
							MoveToNextLine();
							AffineTransform lineMatrix = GetTextRenderingMatrix(false);
							SetGuide(lineMatrix);
							// With horizontal scaling other than 100 the Graphics is scaled in X
							// under a pushed Save, and the current X is divided by the factor so
							// it lands where it was. Example: at 50% the factor is 0.5, X 100
							// becomes 200, and the scale brings it back to 100 on the device.
							if (GetHorizontalScaling() != 100f)
							{
								GraphicsState scaleState = graphics.Save();
								graphicsStates.Push(scaleState);
								graphics.ScaleTransform(GetHorizontalScaling() / 100f, 1f);
								scaleStatePushed = true;
								PointF location = GetCurrentPoint();
								float x = location.X / (GetHorizontalScaling() / 100f);
								location = GetCurrentPoint();
								SetCurrentPoint(new PointF(x, location.Y));
							}
							textElements.Clear();
							ShowTextOnNextLine(operands, name);
							replacement = FilterClippedText(string.Join(string.Empty, operands), textElements, out skipOperator, out hasReplacement);
						}
						catch (Exception)
						{
						}
						break;
					// Operand parsed with float.Parse, which follows the current culture's decimal
					// separator.
					case 'J':
						lineCap = float.Parse(operands[0]);
						break;
					// Clip operators are ignored inside glyph procedures. Outside one, the figures
					// are mapped by Transform times Handle into device coordinates. The Graphics
					// is therefore switched to pixels and an identity transform, and stays that
					// way until a later Restore.
					case 'W':
					{
						if (inGlyph)
						{
							break;
						}
						clipOperator = name;
						AffineTransform handle = GetHandle();
						AffineTransform clipMatrix = new AffineTransform(GetTransform().Elements[0], GetTransform().Elements[1], GetTransform().Elements[2], GetTransform().Elements[3], GetTransform().OffsetX, GetTransform().OffsetY) * handle;
						graphics.PageUnit = GraphicsUnit.Pixel;
						graphics.Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
						// Every figure is marked closed and locked so BuildPath closes it. The
						// clip uses nonzero filling and is intersected with the current clip; an
						// empty path is skipped, which leaves the clip as it was.
						foreach (RenderState figure in currentShapes.Shapes())
						{
							figure.SetIsEnabled(true);
							figure.SetIsLocked(true);
						}
						currentShapes.Style(FillRule.Nonzero);
						GraphicsPath path = BuildPath(currentShapes, clipMatrix);
						if (path.PointCount != 0)
						{
							graphics.SetClip(path, CombineMode.Intersect);
						}
						break;
					}
					// Operands are kept as markedContent unless the first one equals one resolved
					// value or contains another.
					case 'd':
						if (operands[0] != StringResolver.Decode(-75654288) && !operands[0].Contains(StringResolver.Decode(-75673153)))
						{
							markedContent = operands;
						}
						break;
					// Ends the path without drawing. The shapes move to previousShapes and a new
					// empty collection starts, so a later clip sees only figures built after this
					// point.
					case 'n':
						previousShapes = currentShapes;
						currentShapes = new ShapeCollection3();
						currentFigure = null;
						break;
					// The first operand is parsed and stored as the top style's Opacity, which
					// GetOpacity hands to every ImageDrawer.
					case 'w':
						SetOpacity(float.Parse(operands[0]));
						break;
					}
					break;
				case 2:
					switch (op[1])
					{
					case 'm':
						// Text-matrix branch. Any earlier text-matrix Save is restored first, then
						// the Graphics is multiplied by the matrix with b, c and f negated to flip
						// Y. Example: operands 1 0 0 1 72 700 translate the Graphics by (72,
						// -700), and the current point restarts at the origin.
						if (op == StringResolver.Decode(-75525735))
						{
							float m11 = float.Parse(operands[0]);
							float m12 = float.Parse(operands[1]);
							float m21 = float.Parse(operands[2]);
							float m22 = float.Parse(operands[3]);
							float dx = float.Parse(operands[4]);
							float dy = float.Parse(operands[5]);
							SetTextMatrix(m11, m12, m21, m22, dx, dy);
							if (textMatrixApplied)
							{
								graphics.Restore(graphicsStates.Pop());
							}
							GraphicsState textState = graphics.Save();
							graphicsStates.Push(textState);
							graphics.MultiplyTransform(new Matrix(m11, 0f - m12, 0f - m21, m22, dx, 0f - dy));
							SetCurrentPoint(new Point(0, 0));
							textMatrixApplied = true;
						}
						else if (op == StringResolver.Decode(-75668017))
						{
							float m11 = float.Parse(operands[0]);
							float m12 = float.Parse(operands[1]);
							float m21 = float.Parse(operands[2]);
							float m22 = float.Parse(operands[3]);
							float dx = float.Parse(operands[4]);
							float dy = float.Parse(operands[5]);
							SetTransform(ConcatenateMatrix(m11, m12, m21, m22, dx, dy));
							ctmMatrix = new Matrix(m11, m12, m21, m22, dx, dy);
						}
						break;
					case 'T':
						// Begin-text branch: Origin and Pivot become the identity and the current
						// point returns to the origin.
						if (op == StringResolver.Decode(-75525901))
						{
							AffineTransform identity;
							SetOrigin(identity = AffineTransform.Identity());
							SetPivot(identity);
							textBlockStarted = true;
							SetCurrentPoint(PointF.Empty);
						}
						else if (op == StringResolver.Decode(-75526050))
						{
							SetCurrentPoint(PointF.Empty);
							if (scaleStatePushed)
							{
								scaleStatePushed = false;
								graphics.Restore(graphicsStates.Pop());
							}
							if (textMatrixApplied)
							{
								graphics.Restore(graphicsStates.Pop());
								textMatrixApplied = false;
							}
							if (renderMode != 3)
							{
								renderMode = 0;
							}
						}
						break;
					case '*':
						// Moves to the next line in the text matrix and also moves currentPoint
						// down by the leading.
						if (op == StringResolver.Decode(-75525800))
						{
							MoveToNextLine();
							AdvanceLine();
						}
						else if (op == StringResolver.Decode(-75525814))
						{
							clipOperator = name;
							AffineTransform handle = GetHandle();
							AffineTransform clipMatrix = new AffineTransform(GetTransform().Elements[0], GetTransform().Elements[1], GetTransform().Elements[2], GetTransform().Elements[3], GetTransform().OffsetX, GetTransform().OffsetY) * handle;
							graphics.PageUnit = GraphicsUnit.Pixel;
							graphics.Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
							foreach (RenderState figure in currentShapes.Shapes())
							{
								figure.SetIsEnabled(true);
								figure.SetIsLocked(true);
							}
							currentShapes.Style(FillRule.EvenOdd);
							GraphicsPath path = BuildPath(currentShapes, clipMatrix);
							if (path.PointCount != 0)
							{
								graphics.SetClip(path, CombineMode.Intersect);
							}
						}
						break;
					// Array show: renders each part, then FilterClippedText decides whether a
					// clipped replacement operand is written; exceptions leave the operator
					// unchanged.
					case 'J':
						if (op == StringResolver.Decode(-75525317))
						{
							try
							{
								renderedTexts = new List<string>();
								textElements.Clear();
								ShowTextArray(operands, name);
								replacement = FilterClippedText(string.Join(string.Empty, operands), textElements, out skipOperator, out hasReplacement);
							}
							catch (Exception)
							{
							}
						}
						break;
					// Simple show with the same render, filter and swallow pattern as the array
					// show.
					case 'j':
						if (op == StringResolver.Decode(-75525342))
						{
							try
							{
								renderedTexts = new List<string>();
								textElements.Clear();
								ShowText(operands, name);
								replacement = FilterClippedText(string.Join(string.Empty, operands), textElements, out skipOperator, out hasReplacement);
							}
							catch (Exception)
							{
							}
						}
						break;
					case 'f':
						if (op == StringResolver.Decode(-75525749))
						{
							SetFontFromOperands(operands);
						}
						break;
					// Line move that also sets leading. currentPoint moves by (x, -y) because its
					// Y grows downward, while the text matrix moves by (x, y) and the leading is
					// set to y.
					case 'D':
						if (op == StringResolver.Decode(-75759538))
						{
							PointF location = GetCurrentPoint();
							float x = location.X + float.Parse(operands[0]);
							location = GetCurrentPoint();
							SetCurrentPoint(new PointF(x, location.Y - float.Parse(operands[1])));
							MoveTextAndSetLeading(operands);
						}
						break;
					// Line move without leading: the same currentPoint update, then Origin and
					// Pivot are translated by the raw operands.
					case 'd':
						if (op == StringResolver.Decode(-75525646))
						{
							PointF location = GetCurrentPoint();
							float x = location.X + float.Parse(operands[0]);
							location = GetCurrentPoint();
							SetCurrentPoint(new PointF(x, location.Y - float.Parse(operands[1])));
							TranslateTextLine(float.Parse(operands[0]), float.Parse(operands[1]));
						}
						break;
					case 'L':
						if (op == StringResolver.Decode(-75525760))
						{
							SetTextLeading(float.Parse(operands[0]));
						}
						break;
					case 'w':
						if (op == StringResolver.Decode(-75525724))
						{
							SetWordSpacing(operands);
						}
						break;
					case 'c':
						if (op == StringResolver.Decode(-75525659))
						{
							SetCharSpacing(operands);
						}
						break;
					case 'z':
						if (op == StringResolver.Decode(-75525699))
						{
							SetHorizontalScale(operands);
						}
						break;
					// Draws a named resource. Inside a glyph it becomes an image glyph, and
					// unknown names are skipped. Resources that are not GraphicsRenderer go to
					// DrawXObject; a GraphicsRenderer is interpreted here only when its content
					// type matches one resolved value.
					case 'o':
					{
						if (!(op == StringResolver.Decode(-75525979)))
						{
							break;
						}
						if (inGlyph)
						{
							DrawGlyphImage(operands);
							break;
						}
						if (!resources.Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
						{
							break;
						}
						if (!(resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is GraphicsRenderer))
						{
							DrawXObject(operands);
							break;
						}
						string clipName = string.Empty;
						GraphicsRenderer form = resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as GraphicsRenderer;
						if (!(form.ContentType() == StringResolver.Decode(-75759573)))
						{
							break;
						}
						PdfStream2 formStream = form.Content() as PdfStream2;
						// The resource stream is decoded and parsed into operators. Its resource
						// dictionary, held directly or through a reference, is gathered by six
						// collectors into formBag, which becomes the nested interpreter's
						// resources.
						formStream.ApplyFilterChain();
						ChildList2 formOperators = new ContentParser(formStream.GetStream().ToArray()).Parse();
						PageMetadataReader reader = new PageMetadataReader();
						PropertyBag3 formResources = new PropertyBag3();
						PropertyBag3 formDictionary = form.Content();
						PropertyBag formBag = new PropertyBag();
						if (formDictionary.ContainsKey2(StringResolver.Decode(-75517609)))
						{
							if (formDictionary.GetValue(StringResolver.Decode(-75517609)) is IKey)
							{
								formResources = (formDictionary.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
							}
							else if (formDictionary.GetValue(StringResolver.Decode(-75517609)) is ValueReference)
							{
								formResources = (formDictionary.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
							}
							else
							{
								formResources = formDictionary.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
							}
							Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();
							formBag = reader.MergeEntries(formBag, reader.CollectFontResources(formResources, null, ref fonts));
							formBag = reader.MergeEntries(formBag, reader.CollectWrappedEntries(formResources));
							formBag = reader.MergeEntries(formBag, reader.CollectDirectEntries(formResources));
							formBag = reader.MergeEntries(formBag, reader.CollectArrayEntries(formResources));
							formBag = reader.MergeEntries(formBag, reader.CollectLinkedEntries(formResources));
							formBag = reader.MergeEntries(formBag, reader.CollectMixedEntries(formResources));
						}
						AffineTransform formMatrix = AffineTransform.Identity();
						if (formDictionary.ContainsKey2(StringResolver.Decode(-75501347)) && formDictionary.GetValue(StringResolver.Decode(-75501347)) is ObjectArray2)
						{
							ObjectArray2 values = formDictionary.GetValue(StringResolver.Decode(-75501347)) as ObjectArray2;
							if (values != null)
							{
								float num = (values[0] as NumericValue).FloatValue();
								float num2 = (values[1] as NumericValue).FloatValue();
								float num3 = (values[2] as NumericValue).FloatValue();
								float num4 = (values[3] as NumericValue).FloatValue();
								float num5 = (values[4] as NumericValue).FloatValue();
								float num6 = (values[5] as NumericValue).FloatValue();
								formMatrix = new AffineTransform(num, num2, num3, num4, num5, num6);
								// The resource's matrix is applied to the Graphics piece by piece:
								// translation with Y negated, scale only when a or d is nonzero,
								// then rotation from the angles of acos(a) and asin(b) in degrees.
								if (num5 != 0f || num6 != 0f)
								{
									graphics.TranslateTransform(num5, 0f - num6);
								}
								if (num != 0f || num4 != 0f)
								{
									graphics.ScaleTransform(num, num4);
								}
								double num7 = Math.Acos(num);
								double num8 = Math.Round(57.29577951308232 * num7);
								double num9 = Math.Asin(num2);
								double num10 = Math.Round(57.29577951308232 * num9);
								// Example: a = 0, b = 1 gives 90 from both, so the rotation is
								// -90. With a = 2 the acos is NaN and b = 0 gives 0, so 0 is used.
								// With a = -1, b = 0 the angles 180 and 0 differ and the asin
								// angle 0 is used.
								if (num8 == num10)
								{
									graphics.RotateTransform(0f - (float)num8);
								}
								else if (!double.IsNaN(num10))
								{
									graphics.RotateTransform(0f - (float)num10);
								}
								else if (!double.IsNaN(num8))
								{
									graphics.RotateTransform(0f - (float)num8);
								}
							}
						}
						// With no resources the nested run is skipped, but the transforms applied
						// above stay on the Graphics.
						if (formResources == null)
						{
							break;
						}
						NoOpHelper noOp = new NoOpHelper();
						// The nested interpreter shares the Graphics, ClipRects, Page and this
						// style stack. It gets a fresh style copied from the top, as a push-state
						// would, and a Graphics save on its own state stack.
						ContentInterpreter2 nested = new ContentInterpreter2(formOperators, formBag, graphics, false, noOp, pageHeight);
						nested.ClipRects = ClipRects;
						nested.Page = Page;
						nested.stateStack = stateStack;
						DrawingStyle nestedStyle = new DrawingStyle();
						if (nested.stateStack.Count > 0)
						{
							DrawingStyle top = nested.stateStack.ToArray()[0];
							nestedStyle.Anchor = top.Anchor;
							nestedStyle.Opacity = top.Opacity;
							nestedStyle.Pivot = top.Pivot;
							nestedStyle.Handle = top.Handle;
							nestedStyle.Guide = top.Guide;
							nestedStyle.Transform = top.Transform;
							nestedStyle.Zoom = top.Zoom;
							nestedStyle.Layer = top.Layer;
							nestedStyle.Marker = top.Marker;
							nestedStyle.SetOffsetX(top.OffsetX());
							nestedStyle.SetOffsetY(top.OffsetY());
							nestedStyle.Contrast = top.Contrast;
							nestedStyle.Brightness = top.Brightness;
						}
						nested.stateStack.Push(nestedStyle);
						GraphicsState nestedState = graphics.Save();
						nested.graphicsStates.Push(nestedState);
						// After that push the top is the nested style, so savedAnchor is the
						// anchor copied from this interpreter's style. Writing it back after the
						// run leaves this interpreter's anchor as it was before the resource.
						AffineTransform savedAnchor = stateStack.ToArray()[0].Anchor;
						AffineTransform combined = formMatrix * savedAnchor;
						stateStack.ToArray()[0].Transform = new Matrix((float)combined.M11(), (float)combined.M12(), (float)combined.M21(), (float)combined.M22(), (float)combined.M31(), (float)combined.M32());
						stateStack.ToArray()[0].Anchor = combined;
						// A four-number array from the resource dictionary is read as left,
						// bottom, right and top and turned into a rectangle. Example: [0 0 100 50]
						// gives (0, 0, 100, 50). That rectangle is intersected into the clip under
						// formMatrix × anchor × Handle in pixel units.
						if (clipName != form.Name() && formDictionary.ContainsKey2(StringResolver.Decode(-75622485)) && formDictionary.GetValue(StringResolver.Decode(-75622485)) is ObjectArray2)
						{
							ObjectArray2 box = formDictionary.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
							float left = (box[0] as NumericValue).FloatValue();
							float bottom = (box[1] as NumericValue).FloatValue();
							float width = (box[2] as NumericValue).FloatValue() - left;
							float height = (box[3] as NumericValue).FloatValue() - bottom;
							RectangleF rect = new RectangleF(left, bottom, width, height);
							AffineTransform handle = stateStack.ToArray()[0].Handle;
							AffineTransform clipTransform = formMatrix * savedAnchor * handle;
							graphics.PageUnit = GraphicsUnit.Pixel;
							graphics.Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
							graphics.Transform = new Matrix((float)clipTransform.M11(), (float)clipTransform.M12(), (float)clipTransform.M21(), (float)clipTransform.M22(), (float)clipTransform.M31(), (float)clipTransform.M32());
							graphics.SetClip(rect, CombineMode.Intersect);
						}
						nested.IsRaster = IsRotated;
						nested.AdvanceY = AdvanceY;
						nested.IsNested = true;
						nested.Annotations = Annotations;
						nested.ScaleY = ScaleY;
						// After the nested run, the style and Graphics state pushed above are
						// popped. Then the nested interpreter's Depth extra styles are popped from
						// the shared stack, which undoes pushes the nested content left open.
						MemoryStream ms = nested.RenderContent();
						nested.stateStack.Pop();
						if (nested.graphicsStates.Count > 0)
						{
							graphics.Restore(nested.graphicsStates.Pop());
						}
						nested.currentPath = null;
						nested.hasTransparency = false;
						nested.IsNested = false;
						while (nested.Depth > 0)
						{
							stateStack.Pop();
							nested.Depth--;
						}
						textElements.AddRange(nested.textElements);
						stateStack.ToArray()[0].Anchor = savedAnchor;
						// The rewritten bytes replace the resource's stream content. One
						// dictionary entry is removed first, and the stream is flagged new and
						// dirty so it is written again.
						PdfStream2 rebuilt = new PdfStream2();
						rebuilt.SetBytes(ms.ToArray());
						rebuilt.SetNew(true);
						ms.Dispose();
						formStream.ClearContent();
						formStream.GetEntries().Remove(new PdfName(StringResolver.Decode(-75624396)));
						formStream.SetBytes(rebuilt.GetBytes());
						formStream.SetNew(true);
						formStream.MarkDirty();
						break;
					}
					case 'e':
						// Rectangle branch. In render mode 3 the saved fill and stroke brushes are
						// put back first, and nextIsLeading is raised when the following operator
						// has one particular name, which lets AddRectangle drop oversized
						// rectangles.
						if (op == StringResolver.Decode(-75526144))
						{
							if (renderMode == 3 && savedHighlightBrush != null && savedShadowBrush != null)
							{
								CurrentStyle().SetShadowBrush(savedShadowBrush);
								CurrentStyle().SetHighlightBrush(savedHighlightBrush);
							}
							if (index + 1 < list.GetChildren().Count && list.GetChildren()[index + 1].GetName() == StringResolver.Decode(-75684961))
							{
								nextIsLeading = true;
							}
							AddRectangle(operands);
						}
						break;
					// Inside glyph procedures, these two branches record the glyph advance pair
					// and the six-number glyph box.
					case '0':
						if (op == StringResolver.Decode(-75525993))
						{
							glyphWidth = new Point2D3(float.Parse(operands[0]), float.Parse(operands[1]));
						}
						break;
					case '1':
						if (op == StringResolver.Decode(-75525972))
						{
							glyphBox = new AffineTransform(float.Parse(operands[0]), float.Parse(operands[1]), float.Parse(operands[2]), float.Parse(operands[3]), float.Parse(operands[4]), float.Parse(operands[5]));
						}
						break;
					// Applies a named graphics-state dictionary, looked up by the operand without
					// its first character, and clears the text-clip flag. When the blend-like key
					// is present the alpha keys are not read, because the branches form an else-if
					// chain.
					case 's':
					{
						if (!(op == StringResolver.Decode(-75526043)))
						{
							break;
						}
						clipText = false;
						if (!resources.Contains(operands[0].Substring(1)))
						{
							break;
						}
						int stateMode = 0;
						string modeName = null;
						bool isVisible = true;
						PropertyBag3 state = (resources[operands[0].Substring(1)] as GraphicsRenderer).Content();
						if (state.ContainsKey2(StringResolver.Decode(-75586036)))
						{
							stateMode = (state.GetValue(StringResolver.Decode(-75586036)) as NumericValue).IntValue();
						}
						if (state.ContainsKey2(StringResolver.Decode(-75601721)))
						{
							invertImageMasks = true;
						}
						if (state.ContainsKey2(StringResolver.Decode(-75574262)))
						{
							// isVisible takes the value of the item's IsHidden call as it stands.
							// Brightness is then taken when isVisible is true, or when this
							// interpreter is not nested.
							isVisible = (state.GetValue(StringResolver.Decode(-75574262)) as AnnotationItem).IsHidden();
						}
						bool applyAlpha = false;
						if (CurrentStyle().Contrast == 0f || CurrentStyle().Brightness == 0f)
						{
							applyAlpha = true;
						}
						if (state.ContainsKey2(StringResolver.Decode(-75586022)))
						{
							PdfName mode = state.GetValue(StringResolver.Decode(-75586022)) as PdfName;
							if (mode != (PdfName)null)
							{
								modeName = mode.GetName();
							}
							else
							{
								mode = (state.GetValue(StringResolver.Decode(-75586022)) as ValueReference).GetValue() as PdfName;
								if (mode != (PdfName)null)
								{
									modeName = mode.GetName();
								}
							}
						}
						else if (state.ContainsKey2(StringResolver.Decode(-75519493)) || state.ContainsKey2(StringResolver.Decode(-75626377)))
						{
							if (state.ContainsKey2(StringResolver.Decode(-75519493)))
							{
								CurrentStyle().Contrast = (state.GetValue(StringResolver.Decode(-75519493)) as NumericValue).FloatValue();
							}
							if (state.ContainsKey2(StringResolver.Decode(-75626377)))
							{
								if (isVisible)
								{
									CurrentStyle().Brightness = (state.GetValue(StringResolver.Decode(-75626377)) as NumericValue).FloatValue();
								}
								else if (!IsNested)
								{
									CurrentStyle().Brightness = (state.GetValue(StringResolver.Decode(-75626377)) as NumericValue).FloatValue();
								}
							}
							if (CurrentStyle().Contrast == 0f || CurrentStyle().Brightness == 0f)
							{
								applyAlpha = true;
							}
							// Brightness becomes the alpha of the highlight (fill) brush and
							// Contrast the alpha of the shadow (stroke) brush, each rebuilt from
							// the last color operands through ParseColor. This happens only when
							// either value is 0.
							if (applyAlpha)
							{
								if (GetHighlightBrush() != null && colorOperands != null && colorOperator != null)
								{
									colorAlpha = CurrentStyle().Brightness;
									SetHighlightColor(ParseColor(colorOperands, StringResolver.Decode(-75586029), colorOperator));
								}
								if (GetShadowBrush() != null && colorOperands != null && colorOperator != null)
								{
									colorAlpha = CurrentStyle().Contrast;
									SetShadowColor(ParseColor(colorOperands, StringResolver.Decode(-75586014), colorOperator));
								}
							}
							hasTransparency = true;
						}
						else if (state.ContainsKey2(StringResolver.Decode(-75759432)))
						{
							if (state.GetValue(StringResolver.Decode(-75759432)).ToString().Replace(StringResolver.Decode(-75671065), string.Empty) == StringResolver.Decode(-75517994) && stateMode == 1)
							{
								hasSoftMask = true;
							}
						}
						else if (!state.ContainsKey2(StringResolver.Decode(-75759432)) && stateMode == 1 && state.ContainsKey2(StringResolver.Decode(-75527449)) && state.GetValue(StringResolver.Decode(-75527449)).ToString().Replace(StringResolver.Decode(-75671065), string.Empty) == StringResolver.Decode(-75622588) && stateMode == 1)
						{
							hasSoftMask = true;
						}
						if (stateMode == 1 && modeName == StringResolver.Decode(-75687442))
						{
							overprintEnabled = true;
						}
						break;
					}
					}
					break;
				}
				// A replacement is used only when FilterClippedText reported one.
				// FilterClippedText sets skipOperator to false on every path, so each operator is
				// written.
				if (!hasReplacement)
				{
					replacement = null;
				}
				if (!skipOperator)
				{
					ProcessOperator(list, index, replacement);
				}
			}
			// A closing separator follows the last operator, and inGlyph is cleared so the next
			// call reads the main operator list again.
			output.AppendString(StringResolver.Decode(-75751888));
			inGlyph = false;
		}
		// Copies output from position 0 into a fresh MemoryStream in 4096-byte chunks, then
		// disposes and detaches output's stream.
		MemoryStream result = new MemoryStream();
		byte[] buffer = new byte[4096];
		output.GetStream().Position = 0L;
		int read;
		while ((read = output.GetStream().Read(buffer, 0, buffer.Length)) > 0)
		{
			result.Write(buffer, 0, read);
		}
		output.ClearContent();
		output.GetStream().Dispose();
		output.GetStream().Close();
		output.SetStream(null);
		return result;
	}

	/// <summary>
	/// Writes one operator to output: its operand values, then its name, then a separator that
	/// depends on the name and on the next operator. The replacement, when given, takes the place
	/// of a text-showing operator's operands.
	/// </summary>
	internal void ProcessOperator(ChildList2 list, int index, string replacement)
	{
		NamedValue item = list.GetChildren()[index];
		if (item.GetValues() != null && item.GetValues().Length >= 1)
		{
			// For this operator name the values are written in pairs whenever a value contains the
			// marker string. A marked value and the value after it are joined by a space, and each
			// single value or pair is followed by a separator. The text is encoded with
			// Encoding.Default, the system ANSI code page.
			if (item.GetName() == StringResolver.Decode(-75526030))
			{
				StringBuilder stringBuilder = new StringBuilder();
				for (int i = 0; i < item.GetValues().Length; i++)
				{
					if (i + 1 < item.GetValues().Length && item.GetValues()[i].Contains(StringResolver.Decode(-75671065)) && item.GetValues()[i + 1].Contains(StringResolver.Decode(-75671065)))
					{
						stringBuilder.Append(item.GetValues()[i]);
						stringBuilder.Append(' ');
						stringBuilder.Append(item.GetValues()[i + 1]);
						stringBuilder.Append(StringResolver.Decode(-75751888));
						i++;
					}
					else if (i + 1 < item.GetValues().Length && item.GetValues()[i].Contains(StringResolver.Decode(-75671065)))
					{
						stringBuilder.Append(item.GetValues()[i]);
						stringBuilder.Append(' ');
						stringBuilder.Append(item.GetValues()[i + 1]);
						stringBuilder.Append(StringResolver.Decode(-75751888));
						i++;
					}
					else
					{
						stringBuilder.Append(item.GetValues()[i]);
						stringBuilder.Append(StringResolver.Decode(-75751888));
					}
				}
				string s = stringBuilder.ToString();
				byte[] bytes = Encoding.Default.GetBytes(s);
				output.AppendBytes(bytes);
			}
			else
			{
				for (int j = 0; j < item.GetValues().Length; j++)
				{
					string text = item.GetValues()[j];
					if (item.GetName() == StringResolver.Decode(-75525342) || item.GetName() == StringResolver.Decode(-75668445) || item.GetName() == StringResolver.Decode(-75673161) || item.GetName() == StringResolver.Decode(-75525317))
					{
						// When a replacement exists, one of these operators first gets the name
						// RenderContent treats as next-line move written ahead of it. Each of them
						// is then renamed to the array-show name, so the stream carries a line
						// move followed by an array show. The rename changes the shared list item.
						if (replacement != null)
						{
							text = replacement;
							if (item.GetName() == StringResolver.Decode(-75668445))
							{
								output.AppendString(StringResolver.Decode(-75525800));
								output.AppendString(StringResolver.Decode(-75665965));
							}
							item.SetName(StringResolver.Decode(-75525317));
						}
					}
					TextValue textValue = new TextValue(text);
					output.AppendBytes(textValue.GetBytes());
					// Text-showing operators get no separator between their values; every other
					// operator gets one after each value.
					if (item.GetName() != StringResolver.Decode(-75525342) && item.GetName() != StringResolver.Decode(-75668445) && item.GetName() != StringResolver.Decode(-75673161) && item.GetName() != StringResolver.Decode(-75525317))
					{
						output.AppendString(StringResolver.Decode(-75665965));
					}
				}
			}
		}
		else if (item.GetValues() == null && item.GetData() != null)
		{
			// Raw operand data is written through ISO-8859-1, which maps each byte to one
			// character and back, so the bytes pass through unchanged.
			string @string = Encoding.GetEncoding(28591).GetString(item.GetData());
			byte[] bytes2 = Encoding.GetEncoding(28591).GetBytes(@string);
			output.AppendBytes(bytes2);
			output.AppendString(StringResolver.Decode(-75665965));
		}
		output.AppendString(item.GetName());
		// No separator after the last operator. Otherwise the choice depends on this operator's
		// name and, for two clip-related names, on whether the next operator has one particular
		// name.
		if (index + 1 >= operatorCount)
		{
			return;
		}
		if (item.GetName() == StringResolver.Decode(-75526030))
		{
			output.AppendString(StringResolver.Decode(-75673153));
			return;
		}
		if ((item.GetName() == StringResolver.Decode(-75685414) || item.GetName() == StringResolver.Decode(-75525814)) && list.GetChildren()[index + 1].GetName() == StringResolver.Decode(-75682949))
		{
			output.AppendString(StringResolver.Decode(-75665965));
			return;
		}
		if (item.GetName() == StringResolver.Decode(-75685438) || item.GetName() == StringResolver.Decode(-75526069))
		{
			output.AppendString(StringResolver.Decode(-75665965));
			return;
		}
		output.AppendString(StringResolver.Decode(-75751888));
	}

	/// <summary>
	/// Splits the rendered elements into one TextRunFormatter per operand part. A part that does
	/// not start with '(' keeps only its text and takes no elements. A literal part takes as many
	/// consecutive elements as its inner text has characters.
	/// </summary>
	private List<TextRunFormatter> BuildRuns(string[] parts, List<TextElement4> elements, EmbeddedFont2 font)
	{
		int num = 0;
		List<TextRunFormatter> list = new List<TextRunFormatter>();
		TextElement4[] array = elements.ToArray();
		for (int i = 0; i < parts.Length; i++)
		{
			if (parts[i][0] != '(')
			{
				TextRunFormatter run = new TextRunFormatter();
				run.fontName = parts[i];
				list.Add(run);
				continue;
			}
			// For fonts with one particular base name, or with no base name and a code-to-name
			// map, inner text found as a value in that map counts as a single element. Such text
			// is one mapped name, not one glyph per character.
			if (font.GetBaseFontName() == StringResolver.Decode(-75528296) || (font.GetBaseFontName() == string.Empty && font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0))
			{
				TextRunFormatter run2 = new TextRunFormatter();
				run2.fontName = parts[i];
				string text = parts[i];
				text = text.Substring(1, text.Length - 2);
				int num2 = text.Length;
				if (num2 != 1 && font.GetCodeToNameMap().ContainsValue(text))
				{
					num2 = 1;
				}
				run2.runs = new TextElement4[num2];
				// Example: parts ["(ab)", "-250", "(c)"] with three elements give elements 0 and
				// 1, then none, then element 2. Too few elements make Array.Copy throw, which
				// FilterClippedText catches.
				Array.Copy(array, num, run2.runs, 0, num2);
				num += num2;
				list.Add(run2);
				continue;
			}
			TextRunFormatter run3 = new TextRunFormatter();
			run3.fontName = parts[i];
			string text2 = parts[i];
			text2 = text2.Substring(1, text2.Length - 2);
			int num3 = text2.Length;
			run3.runs = new TextElement4[num3];
			Array.Copy(array, num, run3.runs, 0, num3);
			num += num3;
			list.Add(run3);
		}
		return list;
	}

	/// <summary>
	/// Marks each rendered element active or inactive against ClipRects. It then rebuilds the
	/// operand as runs formatted by TextRunFormatter.FormatText and wrapped in the array
	/// delimiters. hasReplacement is set only when that rebuild succeeds and at least one element
	/// lies inside.
	/// </summary>
	private string FilterClippedText(string text, List<TextElement4> elements, out bool skipOperator, out bool hasReplacement)
	{
		if (elements.Count == 0)
		{
			skipOperator = false;
			hasReplacement = false;
			return text;
		}
		bool anyInside = false;
		bool anyOutside = false;
		skipOperator = false;
		hasReplacement = false;
		// Before testing clips, the operand is converted into the font's own text form.
		// Width-stream dirtiness, CID mode and font size are also synchronized with the current
		// state, as the show methods do.
		if (resources.Contains(GetFontName()))
		{
			EmbeddedFont2 font = resources[GetFontName()] as EmbeddedFont2;
			if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
			{
				PdfObject2 widths = font.GetFontDictionary().GetValue(StringResolver.Decode(-75528085));
				PdfStream2 widthStream;
				if (widths is ValueReference)
				{
					widthStream = (widths as ValueReference).GetValue() as PdfStream2;
				}
				else
				{
					widthStream = widths as PdfStream2;
				}
				widthStream.IsDirty = false;
			}
			font.SetCidMode(resources.AllSameKind());
			if (font.GetFontSize() != GetFontSize())
			{
				font.SetFontSize(GetFontSize());
			}
			// A null glyph index map still allows conversion; only an empty map skips it.
			if (font.GetGlyphIndexMap() == null || font.GetGlyphIndexMap().Count != 0)
			{
				if (font.GetBaseFontName() == StringResolver.Decode(-75517411) && text.Length != elements.Count)
				{
					if (text[0] == '(' || text[0] == '<')
					{
						text = StringResolver.Decode(-75670664) + font.ParseTextOperand(text, true) + StringResolver.Decode(-75670783);
					}
					else if (text[0] == '[')
					{
						string converted = string.Empty;
						SplitIdentityText(font, text, true, out converted);
						text = converted;
					}
				}
				else if (font.GetBaseFontName() == StringResolver.Decode(-75528296) && font.GetCodeToNameMap().Count > 0)
				{
					if (text[0] == '(')
					{
						text = StringResolver.Decode(-75670664) + font.MapGlyphOperand(text, true) + StringResolver.Decode(-75670783);
					}
					else if (text[0] == '[')
					{
						List<string> parts = font.SplitOperandParts(text, true);
						List<string> escaped = EscapeLiterals(parts);
						string joined = StringResolver.Decode(-75684667);
						for (int i = 0; i < escaped.Count; i++)
						{
							// Parts ending in 's' are literal text: the trailing character is
							// dropped and the rest is wrapped in the literal delimiters. Other
							// parts, such as numeric adjustments, are copied as they are.
							if (escaped[i].Length != 0 && escaped[i][escaped[i].Length - 1] == 's')
							{
								joined = joined + StringResolver.Decode(-75670664) + escaped[i].Substring(0, escaped[i].Length - 1) + StringResolver.Decode(-75670783);
							}
							else
							{
								joined += escaped[i];
							}
						}
						joined += StringResolver.Decode(-75684651);
						text = joined;
					}
				}
				else if (text[0] == '(' || text[0] == '<')
				{
					text = StringResolver.Decode(-75670664) + font.MapGlyphOperand(text, true) + StringResolver.Decode(-75670783);
				}
				else if (text[0] == '[')
				{
					List<string> parts2 = font.SplitOperandParts(text, true);
					string joined2 = StringResolver.Decode(-75684667);
					for (int j = 0; j < parts2.Count; j++)
					{
						if (parts2[j].Length != 0 && parts2[j][parts2[j].Length - 1] == 's')
						{
							joined2 = joined2 + StringResolver.Decode(-75670664) + parts2[j].Substring(0, parts2[j].Length - 1) + StringResolver.Decode(-75670783);
						}
						else
						{
							joined2 += parts2[j];
						}
					}
					joined2 += StringResolver.Decode(-75684651);
					text = joined2;
				}
			}
		}
		foreach (TextElement4 item in elements)
		{
			if (IsInClipRects((RectangleF)item.GetSegment()))
			{
				anyInside = true;
				item.SetIsActive(true);
			}
			else
			{
				anyOutside = true;
				item.SetIsActive(false);
			}
		}
		// When no element is inside and at least one is outside, the operator is written
		// unchanged.
		if (!anyInside & anyOutside)
		{
			hasReplacement = false;
			return text;
		}
		// The operand is split into literal, hex and numeric pieces by its first character. For
		// one font name without SkipTransliteration, literal and hex pieces are re-parsed through
		// ParseTextOperand first.
		string[] array = null;
		currentFont = resources[GetFontName()] as EmbeddedFont2;
		if (text[0] == '(')
		{
			if (currentFont.GetFontName() == StringResolver.Decode(-75518326) && !currentFont.SkipTransliteration)
			{
				array = SplitOperands(StringResolver.Decode(-75670664) + currentFont.ParseTextOperand(text, true) + StringResolver.Decode(-75670783));
			}
			else
			{
				array = new string[1] { text };
			}
		}
		else if (text[0] == '[')
		{
			text = text.TrimStart('[');
			text = text.TrimEnd(']');
			array = SplitOperands(text);
			if (currentFont.GetFontName() == StringResolver.Decode(-75518326) && !currentFont.SkipTransliteration)
			{
				for (int k = 0; k < array.Length; k++)
				{
					if (array[k].StartsWith(StringResolver.Decode(-75670664)) || array[k].StartsWith(StringResolver.Decode(-75684075)))
					{
						array[k] = StringResolver.Decode(-75670664) + currentFont.ParseTextOperand(array[k], true) + StringResolver.Decode(-75670783);
					}
				}
			}
		}
		else if (text[0] == '<')
		{
			array = new string[1] { StringResolver.Decode(-75670664) + currentFont.ParseTextOperand(text, true) + StringResolver.Decode(-75670783) };
		}
		// For three base font names, when the split has as many pieces as there were Render calls,
		// each literal piece is replaced by the text that call rendered. Example: two pieces and
		// two rendered strings swap one for one.
		if (currentFont.GetBaseFontName() == StringResolver.Decode(-75528296) || currentFont.GetBaseFontName() == StringResolver.Decode(-75528045) || currentFont.GetBaseFontName() == StringResolver.Decode(-75517404))
		{
			if (array.Length == renderedTexts.Count)
			{
				for (int m = 0; m < array.Length; m++)
				{
					if (array[m][0] == '(')
					{
						array[m] = StringResolver.Decode(-75670664) + renderedTexts[m] + StringResolver.Decode(-75670783);
					}
				}
			}
		}
		List<TextRunFormatter> list = null;
		try
		{
			list = BuildRuns(array, elements, currentFont);
		}
		catch (Exception)
		{
			hasReplacement = false;
			return text;
		}
		hasReplacement = true;
		string result = string.Empty;
		foreach (TextRunFormatter run in list)
		{
			result += run.FormatText(currentFont);
		}
		result = result.Insert(0, StringResolver.Decode(-75684667));
		return result.Insert(result.Length, StringResolver.Decode(-75684651));
	}

	/// <summary>
	/// Decodes a literal, array or hex operand for the font. It returns the array pieces, each
	/// literal ending in the suffix character, and gives converted the operand re-encoded with
	/// decoded text.
	/// </summary>
	private List<string> SplitIdentityText(EmbeddedFont2 font, string text, bool cidMode, out string converted)
	{
		converted = string.Empty;
		string part;
		string decoded = string.Empty;
		string rest = text;
		font.SetCidMode(cidMode);
		List<string> list = new List<string>();
		font.SetFlagBitOne(false);
		switch (rest[0])
		{
		case '(':
			if (rest.Contains(StringResolver.Decode(-75517680)))
			{
				StringBuilder stringBuilder = new StringBuilder(rest);
				stringBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);
				rest = stringBuilder.ToString();
			}
			rest = rest.Substring(1, rest.Length - 2);
			decoded = font.DecodeLiteralText(rest);
			decoded = font.UnescapeSequences(decoded);
			// When the font dictionary names one particular encoding, each decoded character is
			// taken as a byte and the bytes are decoded as big-endian UTF-16. Example: characters
			// 0x00 and 0x41 become "A".
			if (font.GetFontDictionary().ContainsKey2(StringResolver.Decode(-75528045)) && font.GetFontDictionary().GetValue(StringResolver.Decode(-75528045)) is PdfName && (font.GetFontDictionary().GetValue(StringResolver.Decode(-75528045)) as PdfName).GetName() == StringResolver.Decode(-75528296))
			{
				List<byte> list2 = new List<byte>();
				string source = decoded;
				foreach (char ch in source)
				{
					list2.Add((byte)ch);
				}
				decoded = Encoding.BigEndianUnicode.GetString(list2.ToArray());
			}
			if (font.GetFontName() == StringResolver.Decode(-75518326) && !font.SkipTransliteration)
			{
				converted = StringResolver.Decode(-75670664) + font.Transliterate(decoded) + StringResolver.Decode(-75670783);
			}
			break;
		case '[':
		{
			if (rest.Contains(StringResolver.Decode(-75517680)))
			{
				StringBuilder stringBuilder2 = new StringBuilder(rest);
				stringBuilder2.Replace(StringResolver.Decode(-75517680), string.Empty);
				rest = stringBuilder2.ToString();
			}
			rest = rest.Substring(1, rest.Length - 2);
			converted += StringResolver.Decode(-75684667);
			int close = 0;
			// Consumes rest one delimited piece at a time and advances past each closing
			// delimiter.
			for (; rest.Length > 0; rest = rest.Substring(close + 1, rest.Length - close - 1))
			{
				bool isHex = false;
				int open = rest.IndexOf('(');
				close = rest.IndexOf(')');
				// A ')' that appears before the next '(' moves close forward to it. Example:
				// "(a)b)(c)" first yields the inner text "a)b".
				for (int k = close + 1; k < rest.Length; k++)
				{
					if (rest[k] == '(')
					{
						break;
					}
					if (rest[k] == ')')
					{
						close = k;
						break;
					}
				}
				int hexOpen = rest.IndexOf('<');
				int hexClose = rest.IndexOf('>');
				// A '<' before the first '(' makes this piece hex. With neither delimiter present,
				// the remainder is kept as plain text and the loop ends; with an opener but no
				// closer, the remainder is likewise kept.
				if (hexOpen < open && hexOpen > -1)
				{
					open = hexOpen;
					close = hexClose;
					isHex = true;
				}
				if (open < 0)
				{
					open = rest.IndexOf('<');
					close = rest.IndexOf('>');
					if (open >= 0)
					{
						isHex = true;
					}
					else
					{
						part = rest;
						converted += part;
						list.Add(part);
						break;
					}
				}
				if (close < 0 && rest.Length > 0)
				{
					part = rest;
					converted += part;
					list.Add(part);
					break;
				}
				if (close > 0)
				{
					// A ')' preceded by a backslash is treated as escaped, and close moves to the
					// next ')'. It stops when the backslash is itself escaped or no later ')'
					// exists.
					while (rest[close - 1] == '\\')
					{
						if ((close - 1 > 0 && rest[close - 2] == '\\') || rest.IndexOf(')', close + 1) < 0)
						{
							break;
						}
						close = rest.IndexOf(')', close + 1);
					}
				}
				// Text before the opener, such as a numeric adjustment, becomes its own piece.
				if (open != 0)
				{
					part = rest.Substring(0, open);
					converted += part;
					list.Add(part);
				}
				string inner = rest.Substring(open + 1, close - open - 1);
				if (isHex)
				{
					part = font.DecodeHexText(inner);
					if (part.Contains(StringResolver.Decode(-75673235)))
					{
						part = part.Replace(StringResolver.Decode(-75673235), StringResolver.Decode(-75673243));
					}
					if (font.GetFontName() == StringResolver.Decode(-75518326) && !font.SkipTransliteration)
					{
						part = font.Transliterate(part);
					}
					converted = converted + StringResolver.Decode(-75670664) + part + StringResolver.Decode(-75670783);
					decoded += part;
				}
				else
				{
					part = font.DecodeLiteralText(inner);
					if (font.GetFontName() == StringResolver.Decode(-75518326) && !font.SkipTransliteration)
					{
						part = font.Transliterate(part);
					}
					converted = converted + StringResolver.Decode(-75670664) + part + StringResolver.Decode(-75670783);
					decoded += part;
				}
				if (part.Contains(StringResolver.Decode(-75528258)))
				{
					part = part.Replace(StringResolver.Decode(-75528258), string.Empty);
				}
				if (part.Contains(StringResolver.Decode(-75685263)) && (!font.GetCodeToNameMap().ContainsKey(0.0) || font.GetCodeToNameMap().ContainsValue(StringResolver.Decode(-75685263))) && (font.GetCodeToNameMap().Count > 0 || (font.IsCompositeFont() && !font.GetFontDictionary().ContainsKey2(StringResolver.Decode(-75528085)))))
				{
					part = part.Replace(StringResolver.Decode(-75685263), string.Empty);
				}
				if (!font.UseUnicodeEncoding())
				{
					part = font.UnescapeSequences(part);
				}
				if (font.GetAltCodeToNameMap() != null)
				{
					part = font.EncodeWithMap(part);
				}
				if (part.Length > 0)
				{
					// A piece starting with a Thai-block character (U+0E00 to U+0E7F), directly or
					// after a space or slash, is joined onto the first list entry. That entry
					// loses its last character and gets the suffix again. Every other piece gets
					// the suffix and is appended.
					if (part[0] >= '\u0e00' && part[0] <= '\u0e7f' && list.Count > 0)
					{
						string first = list[0];
						part = first.Remove(first.Length - 1) + part;
						list[0] = part + StringResolver.Decode(-75685802);
					}
					else if ((part[0] == ' ' || part[0] == '/') && part.Length > 1 && part[1] >= '\u0e00' && part[1] <= '\u0e7f' && list.Count > 0)
					{
						string first2 = list[0];
						part = first2.Remove(first2.Length - 1) + part;
						list[0] = part + StringResolver.Decode(-75685802);
					}
					else
					{
						part += StringResolver.Decode(-75685802);
						list.Add(part);
					}
				}
				else
				{
					part += StringResolver.Decode(-75685802);
					list.Add(part);
				}
			}
			converted += StringResolver.Decode(-75684651);
			break;
		}
		case '<':
		{
			string hex = rest.Substring(1, rest.Length - 2);
			decoded = font.DecodeHexText(hex);
			part = decoded;
			if (font.GetFontName() == StringResolver.Decode(-75518326) && !font.SkipTransliteration)
			{
				part = font.Transliterate(decoded);
			}
			converted = converted + StringResolver.Decode(-75670664) + part + StringResolver.Decode(-75670783);
			break;
		}
		}
		decoded = font.UnescapeSequences(decoded);
		return list;
	}

	/// <summary>
	/// Escapes parts ending in 's' byte by byte. Carriage return (13) becomes bytes 92 and 112,
	/// while '(', ')' and '\' get a backslash prefix. Each character is cast to a byte, so only its
	/// low 8 bits survive. The result is decoded with Encoding.Default, and the trailing 's' stays
	/// for the caller to strip.
	/// </summary>
	private List<string> EscapeLiterals(List<string> parts)
	{
		List<string> list = new List<string>();
		foreach (string item in parts)
		{
			string text = item;
			if (text.Length > 0 && text[text.Length - 1] == 's')
			{
				MemoryStream memoryStream = new MemoryStream();
				for (int num = 0; num < text.Length; num++)
				{
					char c = text[num];
					byte code = (byte)c;
					if (code == 13)
					{
						memoryStream.WriteByte(92);
						memoryStream.WriteByte(112);
					}
					else if (code == 40 || code == 41 || code == 92)
					{
						memoryStream.WriteByte(92);
						memoryStream.WriteByte((byte)c);
					}
					else
					{
						memoryStream.WriteByte((byte)c);
					}
				}
				if (memoryStream.Length > 0)
				{
					list.Add(Encoding.Default.GetString(memoryStream.ToArray()));
				}
			}
			else
			{
				list.Add(text);
			}
		}
		return list;
	}

	/// <summary>
	/// Splits into delimited tokens and the text between them. Every backslash is dropped, and a
	/// delimiter right after a backslash is kept as a plain character. Example: "(ab)-120(c)" gives
	/// "(ab)", "-120" and "(c)".
	/// </summary>
	private string[] SplitOperands(string text)
	{
		List<string> list = new List<string>();
		string current = string.Empty;
		for (int i = 0; i < text.Length; i++)
		{
			char c = text[i];
			if (c == '\\')
			{
				continue;
			}
			if ((c == '(' || c == '<') && i - 1 >= 0 && text[i - 1] != '\\')
			{
				if (current != string.Empty)
				{
					list.Add(current);
				}
				current = c.ToString();
			}
			else if ((c == ')' || c == '>') && i - 1 >= 0 && text[i - 1] != '\\')
			{
				if (current != string.Empty)
				{
					current += c.ToString();
					list.Add(current);
					current = string.Empty;
				}
			}
			else
			{
				current += c.ToString();
			}
		}
		if (current != string.Empty)
		{
			list.Add(current);
		}
		return list.ToArray();
	}

	/// <summary>
	/// Bounds are first rotated into page space. An element counts as inside only when its center
	/// lies in some clip rectangle and one of the overlap tests also holds; an empty ClipRects list
	/// gives false.
	/// </summary>
	private bool IsInClipRects(RectangleF bounds)
	{
		bool result = false;
		bounds = RotateToPage(bounds);
		foreach (RectangleF clipRect in ClipRects)
		{
			PointF pt = new PointF(bounds.X, bounds.Y);
			PointF point = new PointF(bounds.X + bounds.Width, bounds.Y);
			PointF point2 = new PointF(bounds.X, bounds.Y + bounds.Height);
			PointF point3 = new PointF(bounds.X + bounds.Width, bounds.Y + bounds.Height);
			PointF pt2 = new PointF(bounds.X + bounds.Width / 2f, bounds.Y + bounds.Height / 2f);
			if (clipRect.Contains(pt2) && (clipRect.Contains(bounds) || clipRect.IntersectsWith(bounds) || clipRect.Contains(pt) || clipRect.Contains(point) || clipRect.Contains(point2) || clipRect.Contains(point3)))
			{
				result = true;
				break;
			}
		}
		return result;
	}

	/// <summary>
	/// Maps a box through the page rotation. Example: at 90 degrees on a 612 by 792 page, (100,
	/// 200, 50, 10) becomes (582, 100, 10, 50), since X = 792 - (200 + 10) and the width and height
	/// swap.
	/// </summary>
	private RectangleF RotateToPage(RectangleF bounds)
	{
		SizeF sizeF = Page.GetPageSize();
		RectangleF result = bounds;
		if (Page.GetRotation() == RotationAngle.RotateAngle90)
		{
			result.X = sizeF.Height - (bounds.Y + bounds.Height);
			result.Y = bounds.X;
			result.Width = bounds.Height;
			result.Height = bounds.Width;
		}
		else if (Page.GetRotation() == RotationAngle.RotateAngle270)
		{
			result.Y = sizeF.Width - (bounds.X + bounds.Width);
			result.X = bounds.Y;
			result.Width = bounds.Height;
			result.Height = bounds.Width;
		}
		else if (Page.GetRotation() == RotationAngle.RotateAngle180)
		{
			result.X = sizeF.Width - (bounds.X + bounds.Width);
			result.Y = sizeF.Height - (bounds.Y + bounds.Height);
		}
		return result;
	}

	/// <summary>
	/// The brush is taken from a Pen built on the color; for a solid pen that is a SolidBrush of
	/// the same color.
	/// </summary>
	private void SetHighlightColor(Color color)
	{
		CurrentStyle().SetHighlightBrush(new Pen(color).Brush);
	}

	private void SetShadowColor(Color color)
	{
		CurrentStyle().SetShadowBrush(new Pen(color).Brush);
	}

	/// <summary>
	/// Sets leading to the Y operand, since SetTextLeading negates it and SetLeading stores the
	/// negation again. Example: Y = -14 stores -14, and later line moves go 14 units down.
	/// </summary>
	private void MoveTextAndSetLeading(string[] operands)
	{
		SetTextLeading(0f - float.Parse(operands[1]));
		TranslateTextLine(float.Parse(operands[0]), float.Parse(operands[1]));
	}

	/// <summary>
	/// Stores the negated operand, so an operand of 12 is kept as -12. GetLeading returns that
	/// stored value.
	/// </summary>
	private void SetTextLeading(float value)
	{
		SetLeading(0f - value);
	}

	/// <summary>
	/// The first operand containing the marker gives the font resource name, with the marker
	/// removed. The operand after it is parsed as the size.
	/// </summary>
	private void SetFontFromOperands(string[] operands)
	{
		int index = 0;
		for (; index < operands.Length; index++)
		{
			if (operands[index].Contains(StringResolver.Decode(-75671065)))
			{
				SetFontName(operands[index].Replace(StringResolver.Decode(-75671065), string.Empty));
				break;
			}
		}
		SetFontSize(float.Parse(operands[index + 1]));
	}

	/// <summary>
	/// Renders a simple show at the current text position and appends the drawn elements to
	/// textElements and their text to renderedTexts. Decoded text matching the placement patterns
	/// is also recorded as a TextPlacement.
	/// </summary>
	private void ShowText(string[] operands, string operatorName)
	{
		string text = string.Join(string.Empty, operands);
		if (!resources.Contains(GetFontName()))
		{
			return;
		}
		(resources[GetFontName()] as EmbeddedFont2).SetCidMode(resources.AllSameKind());
		if ((resources[GetFontName()] as EmbeddedFont2).GetFontSize() != GetFontSize())
		{
			(resources[GetFontName()] as EmbeddedFont2).SetFontSize(GetFontSize());
		}
		EmbeddedFont2 font = resources[GetFontName()] as EmbeddedFont2;
		// CharCodes maps each position to the low byte of the UTF-16 code unit from the raw parse.
		// Example: "AB" gives bytes 41 00 42 00, so the map is {0: 65, 1: 66}.
		byte[] bytes = Encoding.Unicode.GetBytes(font.ParseTextOperandRaw(text, resources.AllSameKind()));
		Dictionary<int, int> dictionary = new Dictionary<int, int>();
		int num = 0;
		for (int i = 0; i < bytes.Length; i += 2)
		{
			dictionary.Add(num, bytes[i]);
			num++;
		}
		text = font.ParseTextOperand(text, resources.AllSameKind());
		ImageDrawer drawer = new ImageDrawer(text, GetHandle());
		drawer.CharCodes = dictionary;
		drawer.SetFontName(font.GetFontName());
		drawer.SetFontStyle(font.GetFontStyle());
		drawer.SetFont(font.GetFont());
		drawer.SetFontSize(GetFontSize());
		drawer.SetHorizontalScaling(horizontalScaling);
		drawer.SetBaseFontName(font.GetBaseFontName());
		drawer.GlyphIndexMap = font.GetGlyphIndexMap();
		drawer.ScaleFactor = font.ScaleFactor;
		drawer.SkipRendering = skipRendering;
		drawer.SharedCharNames = font.GetSharedCharNames();
		drawer.ForceSmallCaps = ForceSmallCaps;
		Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
		drawer.UseSymbolEncoding = font.UseSymbolEncoding;
		drawer.IsEmbedded = font.IsEmbedded;
		drawer.IsCompositeFont = font.IsCompositeFont();
		drawer.CodeToNameMap = font.GetCodeToNameMap();
		drawer.GidToCodeMap = font.GetGidToCodeMap();
		drawer.NameToCodeMap = font.GetNameToCodeMap();
		drawer.GlyphEncoding = font.GetGlyphEncoding();
		drawer.Font = font;
		drawer.SkipTransliteration = font.SkipTransliteration;
		drawer.Anchor = GetAnchor();
		drawer.Origin = GetOrigin();
		drawer.Rise = GetLayer();
		drawer.Handle = GetHandle();
		drawer.BaseHandle = GetHandle();
		drawer.ResourceName = GetFontName();
		drawer.CodeToGidMap = font.GetCodeToGidMap();
		drawer.Zoom = GetZoom();
		drawer.SetEncodingName(font.GetEncodingName());
		drawer.Opacity = GetOpacity();
		drawer.SetRenderMode(renderMode);
		drawer.FontFiles = fontFiles;
		drawer.ScaleX = ScaleX;
		drawer.ScaleY = ScaleY;
		drawer.Annotations = Annotations;
		if (font.GetFontInfo() != null)
		{
			drawer.FontFlags = font.GetFontInfo().IntValue();
		}
		if (font.UseSymbolEncoding)
		{
			drawer.UseSymbolEncoding = true;
			drawer.SymbolTable = font.SymbolTable;
			drawer.StringMap = font.GetStringMap();
			drawer.Model = font.Model;
			drawer.CodeToGidMap = font.GetCodeToGidMap();
			if (!models.Contains(drawer.Model))
			{
				models.Add(drawer.Model);
			}
		}
		// Fill comes from the highlight brush, or is transparent in render mode 3, and defaults to
		// black. Stroke comes from the shadow brush or black. Word spacing is read from OffsetY
		// and character spacing from OffsetX.
		if (GetHighlightBrush() != null)
		{
			if (drawer.GetRenderMode() == 3)
			{
				drawer.SetBrush(new SolidBrush(Color.Transparent));
			}
			else
			{
				drawer.SetBrush(GetHighlightBrush());
			}
		}
		else
		{
			drawer.SetBrush(new SolidBrush(Color.Black));
		}
		if (GetShadowBrush() != null)
		{
			drawer.SetStrokeBrush(GetShadowBrush());
		}
		else
		{
			drawer.SetStrokeBrush(new SolidBrush(Color.Black));
		}
		drawer.SetWordSpacing(CurrentStyle().OffsetY());
		drawer.SetCharSpacing(CurrentStyle().OffsetX());
		if (textBlockStarted)
		{
			textBlockStarted = false;
		}
		AffineTransform glyphMatrix = default(AffineTransform);
		if (font.Config.GetName() != StringResolver.Decode(-75517621))
		{
			// Right after a position change the run starts at currentPoint; otherwise it starts
			// lastTextWidth past the previous run. Y is lifted by one font size in both cases.
			if (newLinePending)
			{
				newLinePending = false;
				textPosition = GetCurrentPoint();
				if (drawer.Font.UseCodeMap && drawer.Font.GetBaseFontName() == StringResolver.Decode(-75528296) && drawer.Font.GetCodeToNameMap().Count > 0)
				{
					drawer.Font.UseCodeMap = false;
				}
				lastTextWidth = drawer.Render(graphics, new PointF(textPosition.X, textPosition.Y - GetFontSize()), horizontalScaling, glyphIndexMap, font.GetHeightScale(), font.SymbolTable, font.GetStringMap(), font.GlyphWidths, out glyphMatrix);
				renderedTexts.Add(CollectTitles(drawer.Elements, 0));
				textElements.AddRange(drawer.Elements);
				drawer.Elements.Clear();
			}
			else
			{
				textPosition = new PointF(textPosition.X + lastTextWidth, textPosition.Y);
				lastTextWidth = drawer.Render(graphics, new PointF(textPosition.X, textPosition.Y - GetFontSize()), horizontalScaling, glyphIndexMap, font.GetHeightScale(), font.SymbolTable, font.GetStringMap(), font.GlyphWidths, out glyphMatrix);
				renderedTexts.Add(CollectTitles(drawer.Elements, 0));
				textElements.AddRange(drawer.Elements);
				drawer.Elements.Clear();
			}
		}
		else
		{
			// Fonts whose config has one particular name are drawn through their glyph procedures.
			// The Graphics gets Handle moved down by Pivot's Y, and Pivot is restored after the
			// glyphs have advanced it.
			AffineTransform savedPivot = GetPivot();
			graphics.Transform = new Matrix((float)GetHandle().M11(), (float)GetHandle().M12(), (float)GetHandle().M21(), (float)GetHandle().M22(), (float)GetHandle().M31(), (float)GetHandle().M32());
			graphics.TranslateTransform(0f, (float)GetPivot().M32());
			verticalAdvance = 0f;
			RenderType3Text(font, text);
			SetPivot(savedPivot);
			glyphMatrix = AffineTransform.Identity();
		}
		SetOrigin(glyphMatrix);
		string rendered = drawer.RenderedText;
		// The drawer's text is decoded through the code-to-name map or else the string map, unless
		// the font uses its code map.
		if (!font.UseCodeMap)
		{
			if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
			{
				rendered = font.DecodeWithMap(rendered);
			}
			else if (font.GetStringMap() != null && font.GetStringMap().Count > 0)
			{
				rendered = font.ResolveEscapes(rendered);
			}
		}
		DpiConverter converter = new DpiConverter();
		float offset = converter.FromBase(pageHeight, MeasureUnit2.Point);
		// The placement height is the absolute horizontal or shear scale of the rendering matrix,
		// and it is used to measure the text with GDI+. The origin is the rendering translation
		// moved down by the page height in points, or the swapped pivot translation for rotated
		// text.
		if (rendered.Contains(StringResolver.Decode(-75586000)) || rendered.Contains(StringResolver.Decode(-75666535)) || IsFontReference(rendered) || rendered.Contains(StringResolver.Decode(-75585586)))
		{
			float height = 0f;
			AffineTransform matrix = default(AffineTransform);
			matrix.SetM11(GetFontSize() * (GetZoom() / 100f));
			matrix.SetM22(0f - GetFontSize());
			matrix.SetM32(GetFontSize() + GetLayer());
			AffineTransform rendering = matrix * GetPivot() * GetAnchor();
			if (rendering.M11() != 0.0 && rendering.M22() != 0.0)
			{
				height = (float)rendering.M11();
				height = Math.Abs(height);
			}
			else if (rendering.M12() != 0.0 && rendering.M21() != 0.0)
			{
				height = (float)rendering.M12();
				height = Math.Abs(height);
			}
			Font measureFont = new Font(GetFontName(), height);
			SizeF sizeF = graphics.MeasureString(rendered, measureFont);
			measureFont.Dispose();
			AffineTransform position = GetAnchor() * GetPivot();
			if (GetPivot().M12() != 0.0 && GetPivot().M21() != 0.0)
			{
				position.SetM31(GetPivot().M32());
				position.SetM32(0.0 - GetPivot().M31());
			}
			else
			{
				position.SetM31(rendering.M31());
				position.SetM32(rendering.M32());
				position *= new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0f - offset);
			}
			textOrigin = new PointF((float)position.M31(), 0f - (float)position.M32());
			Regex regex = new Regex(StringResolver.Decode(-75585595), RegexOptions.IgnoreCase | RegexOptions.Compiled);
			string placementText = string.Empty;
			// The last regex match becomes the placement text. Font-reference text and one other
			// pattern instead use a fixed prefix followed by the whole decoded string.
			foreach (Match item in regex.Matches(rendered))
			{
				placementText = item.Value;
			}
			if (IsFontReference(drawer.RenderedText) || rendered.Contains(StringResolver.Decode(-75664277)))
			{
				placementText = StringResolver.Decode(-75585539) + rendered;
			}
			TextPlacement placement = new TextPlacement(textMatrix, placementText, new PointF(textOrigin.X, textOrigin.Y), sizeF.Width, sizeF.Height);
			textPlacements.Add(placement);
		}
	}

	/// <summary>
	/// Moves Pivot by an array adjustment given in thousandths of text space. Example: 250 at size
	/// 12 and zoom 100 gives -3. X changes when the move is horizontal in page space, otherwise Y,
	/// which covers rotated text. verticalAdvance also receives the offset.
	/// </summary>
	private void AdjustTextPosition(double amount)
	{
		double num = 0.0 - (amount * 0.001 * GetFontSize() * GetZoom() / 100.0);
		PointD start = CurrentStyle().Pivot.TransformPoint(new PointD(0.0, 0.0));
		PointD end = CurrentStyle().Pivot.TransformPoint(new PointD(num, 0.0));
		if (start.GetX() != end.GetX())
		{
			CurrentStyle().Pivot.SetM31(end.GetX());
		}
		else
		{
			CurrentStyle().Pivot.SetM32(end.GetY());
		}
		verticalAdvance += (float)num;
	}

	/// <summary>
	/// Joins the titles of elements from index start onward; the array-show loop passes start to
	/// skip pieces rendered earlier.
	/// </summary>
	private string CollectTitles(List<TextElement4> elements, int start)
	{
		string text = string.Empty;
		for (int i = start; i < elements.Count; i++)
		{
			text += elements[i].GetTitle();
		}
		return text;
	}

	/// <summary>
	/// Runs glyph procedures for each array piece. Numeric pieces shift Pivot through
	/// AdjustTextPosition. Text pieces lose their suffix character, and each character is mapped to
	/// a glyph name and its procedure run through RenderContent under the font's resources.
	/// </summary>
	private void RenderType3Runs(EmbeddedFont2 font, List<string> parts)
	{
		for (int index = 0; index < parts.Count; index++)
		{
			string item = parts[index];
			double result;
			if (double.TryParse(item, System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out result))
			{
				AdjustTextPosition(result);
				SetOrigin(GetPivot());
				continue;
			}
			item = item.Remove(item.Length - 1, 1);
			for (int num = 0; num < item.Length; num++)
			{
				// Only a space with positive word spacing adds the extra advance; every other
				// character resets it to 0.
				if (item[num] == ' ' && CurrentStyle().OffsetY() > 0f)
				{
					wordSpacingExtra = CurrentStyle().OffsetY();
				}
				else
				{
					wordSpacingExtra = 0f;
				}
				char c = item[num];
				string key = font.MapGlyphText(c.ToString());
				if (!font.CharProcs.ContainsKey(key))
				{
					key = EmbeddedFont2.GetGlyphName(key);
				}
				if (font.CharProcs != null && font.CharProcs.ContainsKey(key))
				{
					lastText = key + font.GetEncodingHint();
					MemoryStream memoryStream = new MemoryStream();
					PdfStream2 glyphStream = font.CharProcs[key];
					byte[] bytes = TextValue.ToBytes(StringResolver.Decode(-75751888));
					glyphStream.ApplyFilterChain();
					glyphStream.GetStream().WriteTo(memoryStream);
					memoryStream.Write(bytes, 0, bytes.Length);
					// Before the glyph runs, the anchor, transform and stack reference are saved
					// and restored after it. The procedure is scanned for two image operator
					// names, and when one is found Anchor and Transform become the glyph transform
					// before running.
					bool hasInlineImage = false;
					AffineTransform savedAnchor = GetAnchor();
					Matrix savedTransform = GetTransform();
					AffineTransform glyphTransform = GetPivot() * GetAnchor();
					Stack<DrawingStyle> savedStack = stateStack;
					// The font's matrix array, when present, is premultiplied onto Pivot × Anchor,
					// and its M11 becomes glyphScale for later advances.
					if (font.GetFontDictionary().ContainsKey2(StringResolver.Decode(-75590643)))
					{
						ObjectArray2 values = font.GetFontDictionary().GetValue(StringResolver.Decode(-75590643)) as ObjectArray2;
						fontMatrix = new AffineTransform((values[0] as NumericValue).FloatValue(), (values[1] as NumericValue).FloatValue(), (values[2] as NumericValue).FloatValue(), (values[3] as NumericValue).FloatValue(), (values[4] as NumericValue).FloatValue(), (values[5] as NumericValue).FloatValue());
						glyphTransform = fontMatrix * glyphTransform;
						glyphScale = (float)glyphTransform.M11();
					}
					if (memoryStream != null)
					{
						ContentParser parser = new ContentParser(memoryStream.ToArray());
						glyphOperators = parser.Parse();
						for (int i = 0; i < glyphOperators.GetChildren().Count; i++)
						{
							string text = glyphOperators.GetChildren()[i].GetName();
							if (text == StringResolver.Decode(-75668017))
							{
								glyphUsesMatrix = true;
							}
							foreach (char trimChar in operatorTrimChars)
							{
								if (text.Contains(trimChar.ToString()))
								{
									text = text.Replace(trimChar.ToString(), string.Empty);
								}
							}
							if (text.Trim() == StringResolver.Decode(-75525908) || text.Trim() == StringResolver.Decode(-75525979))
							{
								hasInlineImage = true;
							}
						}
						PropertyBag savedResources = resources;
						resources = font.Resources;
						transformStack = new ProductStack(GetHandle());
						glyphFont = font;
						inGlyph = true;
						if (hasInlineImage)
						{
							SetAnchor(new AffineTransform((float)glyphTransform.M11(), (float)glyphTransform.M12(), (float)glyphTransform.M21(), (float)glyphTransform.M22(), (float)glyphTransform.M31(), (float)glyphTransform.M32()));
							SetTransform(new Matrix((float)glyphTransform.M11(), (float)glyphTransform.M12(), (float)glyphTransform.M21(), (float)glyphTransform.M22(), (float)glyphTransform.M31(), (float)glyphTransform.M32()));
						}
						RenderContent();
						resources = savedResources;
						if (hasInlineImage)
						{
							SetPivot(savedTextMatrix);
						}
					}
					SetAnchor(savedAnchor);
					SetTransform(savedTransform);
					stateStack = savedStack;
				}
				else
				{
					// A glyph without a procedure advances by the glyph box width times
					// glyphScale. That width is M11, or the absolute difference of M21 and M31
					// when M11 is 0.
					float width;
					if (glyphBox.M11() == 0.0)
					{
						width = (float)(glyphBox.M21() - glyphBox.M31());
						if (width < 0f)
						{
							width = 0f - width;
						}
					}
					else
					{
						width = (float)glyphBox.M11();
					}
					SetPivot(AdvanceMatrix(GetPivot(), width * glyphScale, true));
				}
			}
		}
	}

	/// <summary>
	/// Runs one glyph procedure per character of already decoded text. Characters with no procedure
	/// are skipped and advance nothing, and only one particular glyph key advances by glyphWidth
	/// afterwards.
	/// </summary>
	private void RenderType3Text(EmbeddedFont2 font, string text)
	{
		for (int index = 0; index < text.Length; index++)
		{
			char c = text[index];
			string key = font.MapGlyphText(c.ToString());
			if (font.CharProcs != null && !font.CharProcs.ContainsKey(key))
			{
				key = EmbeddedFont2.GetGlyphName(key);
			}
			if (font.CharProcs == null || !font.CharProcs.ContainsKey(key))
			{
				continue;
			}
			lastText = key + font.GetEncodingHint();
			MemoryStream memoryStream = new MemoryStream();
			PdfStream2 glyphStream = font.CharProcs[key];
			byte[] bytes = TextValue.ToBytes(StringResolver.Decode(-75751888));
			glyphStream.ApplyFilterChain();
			glyphStream.GetStream().WriteTo(memoryStream);
			memoryStream.Write(bytes, 0, bytes.Length);
			bool hasInlineImage = false;
			AffineTransform savedAnchor = GetAnchor();
			Matrix savedTransform = GetTransform();
			AffineTransform glyphTransform = GetPivot() * GetAnchor();
			Stack<DrawingStyle> savedStack = stateStack;
			if (font.GetFontDictionary().ContainsKey2(StringResolver.Decode(-75590643)))
			{
				ObjectArray2 values = font.GetFontDictionary().GetValue(StringResolver.Decode(-75590643)) as ObjectArray2;
				fontMatrix = new AffineTransform((values[0] as NumericValue).FloatValue(), (values[1] as NumericValue).FloatValue(), (values[2] as NumericValue).FloatValue(), (values[3] as NumericValue).FloatValue(), (values[4] as NumericValue).FloatValue(), (values[5] as NumericValue).FloatValue());
				glyphTransform = fontMatrix * glyphTransform;
				glyphScale = (float)glyphTransform.M11();
			}
			if (memoryStream != null)
			{
				ContentParser parser = new ContentParser(memoryStream.ToArray());
				glyphOperators = parser.Parse();
				for (int j = 0; j < glyphOperators.GetChildren().Count; j++)
				{
					string name = glyphOperators.GetChildren()[j].GetName();
					if (name == StringResolver.Decode(-75668017))
					{
						glyphUsesMatrix = true;
					}
					foreach (char trimChar in operatorTrimChars)
					{
						if (name.Contains(trimChar.ToString()))
						{
							name = name.Replace(trimChar.ToString(), string.Empty);
						}
					}
					if (name.Trim() == StringResolver.Decode(-75525908) || name.Trim() == StringResolver.Decode(-75525979))
					{
						hasInlineImage = true;
					}
				}
				PropertyBag savedResources = resources;
				resources = font.Resources;
				transformStack = new ProductStack(GetHandle());
				glyphFont = font;
				inGlyph = true;
				if (hasInlineImage)
				{
					SetAnchor(new AffineTransform((float)glyphTransform.M11(), (float)glyphTransform.M12(), (float)glyphTransform.M21(), (float)glyphTransform.M22(), (float)glyphTransform.M31(), (float)glyphTransform.M32()));
					SetTransform(new Matrix((float)glyphTransform.M11(), (float)glyphTransform.M12(), (float)glyphTransform.M21(), (float)glyphTransform.M22(), (float)glyphTransform.M31(), (float)glyphTransform.M32()));
				}
				RenderContent();
				resources = savedResources;
				if (hasInlineImage)
				{
					SetPivot(savedTextMatrix);
				}
			}
			if (key == StringResolver.Decode(-75561101))
			{
				float width = (float)glyphWidth.GetX();
				SetPivot(AdvanceMatrix(GetPivot(), width * glyphScale, true));
			}
			SetAnchor(savedAnchor);
			SetTransform(savedTransform);
			stateStack = savedStack;
		}
	}

	/// <summary>
	/// Renders the show that follows a line move. It differs from ShowText in a few ways: the
	/// baseline is offset by a quarter of the negated leading, Brightness re-applies to the fill,
	/// horizontal scaling goes to TextScale, and AdvanceLine runs after rendering.
	/// </summary>
	private void ShowTextOnNextLine(string[] operands, string operatorName)
	{
		string text = string.Join(string.Empty, operands);
		if (!resources.Contains(GetFontName()))
		{
			return;
		}
		(resources[GetFontName()] as EmbeddedFont2).SetCidMode(resources.AllSameKind());
		if ((resources[GetFontName()] as EmbeddedFont2).GetFontSize() != GetFontSize())
		{
			(resources[GetFontName()] as EmbeddedFont2).SetFontSize(GetFontSize());
		}
		EmbeddedFont2 font = resources[GetFontName()] as EmbeddedFont2;
		text = font.ParseTextOperand(text, resources.AllSameKind());
		ImageDrawer drawer = new ImageDrawer(text, GetHandle());
		drawer.SetFontName(font.GetFontName());
		drawer.SetFontStyle(font.GetFontStyle());
		drawer.SetFont(font.GetFont());
		drawer.SetFontSize(GetFontSize());
		drawer.SetHorizontalScaling(horizontalScaling);
		drawer.SetBaseFontName(font.GetBaseFontName());
		drawer.GlyphIndexMap = font.GetGlyphIndexMap();
		drawer.ScaleFactor = font.ScaleFactor;
		drawer.SetText(text);
		drawer.ForceSmallCaps = ForceSmallCaps;
		drawer.ClipText = clipText;
		drawer.SharedCharNames = font.GetSharedCharNames();
		Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
		drawer.UseSymbolEncoding = font.UseSymbolEncoding;
		drawer.IsEmbedded = font.IsEmbedded;
		drawer.IsCompositeFont = font.IsCompositeFont();
		drawer.CodeToNameMap = font.GetCodeToNameMap();
		drawer.NameToCodeMap = font.GetNameToCodeMap();
		drawer.GlyphEncoding = font.GetGlyphEncoding();
		drawer.Font = font;
		drawer.SkipTransliteration = font.SkipTransliteration;
		drawer.Anchor = GetAnchor();
		drawer.Origin = GetOrigin();
		drawer.Rise = GetLayer();
		drawer.Handle = GetHandle();
		drawer.BaseHandle = GetHandle();
		drawer.ResourceName = GetFontName();
		drawer.CodeToGidMap = font.GetCodeToGidMap();
		drawer.Zoom = GetZoom();
		drawer.SetEncodingName(font.GetEncodingName());
		drawer.Opacity = GetOpacity();
		drawer.SetRenderMode(renderMode);
		drawer.FontFiles = fontFiles;
		drawer.ScaleX = ScaleX;
		drawer.ScaleY = ScaleY;
		drawer.Annotations = Annotations;
		if (font.GetFontInfo() != null)
		{
			drawer.FontFlags = font.GetFontInfo().IntValue();
		}
		if (font.UseSymbolEncoding)
		{
			drawer.UseSymbolEncoding = true;
			drawer.SymbolTable = font.SymbolTable;
			drawer.StringMap = font.GetStringMap();
			drawer.Model = font.Model;
			if (!models.Contains(drawer.Model))
			{
				models.Add(drawer.Model);
			}
		}
		if (GetHighlightBrush() != null)
		{
			// A Brightness other than 1 rebuilds the fill brush with that alpha from the last
			// color operands before it is handed to the drawer.
			if (CurrentStyle().Brightness != 1f)
			{
				colorAlpha = CurrentStyle().Brightness;
				SetHighlightColor(ParseColor(colorOperands, StringResolver.Decode(-75586029), colorOperator));
				drawer.SetBrush(GetHighlightBrush());
			}
			else
			{
				drawer.SetBrush(GetHighlightBrush());
			}
		}
		else
		{
			drawer.SetBrush(new SolidBrush(Color.Black));
		}
		if (GetShadowBrush() != null)
		{
			drawer.SetStrokeBrush(GetShadowBrush());
		}
		drawer.SetWordSpacing(CurrentStyle().OffsetY());
		drawer.SetCharSpacing(CurrentStyle().OffsetX());
		if (GetHorizontalScaling() != 100f)
		{
			drawer.TextScale = GetHorizontalScaling() / 100f;
		}
		if (textBlockStarted)
		{
			textBlockStarted = false;
		}
		AffineTransform glyphMatrix = default(AffineTransform);
		if (font.Config.GetName() != StringResolver.Decode(-75517621))
		{
			if (newLinePending)
			{
				newLinePending = false;
				textPosition = GetCurrentPoint();
				if (drawer.Font.UseCodeMap && drawer.Font.GetBaseFontName() == StringResolver.Decode(-75528296) && drawer.Font.GetCodeToNameMap().Count > 0)
				{
					drawer.Font.UseCodeMap = false;
				}
				// Example: a leading of -14 places the run 3.5 units below the tracked position,
				// since (0 - (-14)) / 4 = 3.5.
				lastTextWidth = drawer.Render(graphics, new PointF(textPosition.X, textPosition.Y + (0f - GetLeading()) / 4f), horizontalScaling, glyphIndexMap, font.GetHeightScale(), font.SymbolTable, font.GetStringMap(), font.GlyphWidths, out glyphMatrix);
				renderedTexts.Add(CollectTitles(drawer.Elements, 0));
				textElements.AddRange(drawer.Elements);
				drawer.Elements.Clear();
			}
			else
			{
				textPosition = new PointF(textPosition.X + lastTextWidth, textPosition.Y);
				lastTextWidth = drawer.Render(graphics, new PointF(textPosition.X, textPosition.Y + (0f - GetLeading()) / 4f), horizontalScaling, glyphIndexMap, font.GetHeightScale(), font.SymbolTable, font.GetStringMap(), font.GlyphWidths, out glyphMatrix);
				renderedTexts.Add(CollectTitles(drawer.Elements, 0));
				textElements.AddRange(drawer.Elements);
				drawer.Elements.Clear();
			}
		}
		else
		{
			AffineTransform savedPivot = GetPivot();
			graphics.Transform = new Matrix((float)GetHandle().M11(), (float)GetHandle().M12(), (float)GetHandle().M21(), (float)GetHandle().M22(), (float)GetHandle().M31(), (float)GetHandle().M32());
			graphics.TranslateTransform(0f, (float)GetPivot().M32());
			verticalAdvance = 0f;
			RenderType3Text(font, text);
			SetPivot(savedPivot);
		}
		SetOrigin(glyphMatrix);
		string rendered = drawer.RenderedText;
		if (!font.UseCodeMap)
		{
			if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
			{
				rendered = font.DecodeWithMap(rendered);
			}
			else if (font.GetStringMap() != null && font.GetStringMap().Count > 0)
			{
				rendered = font.ResolveEscapes(rendered);
			}
		}
		DpiConverter converter = new DpiConverter();
		float offset = converter.FromBase(pageHeight, MeasureUnit2.Point);
		AdvanceLine();
		if (rendered.Contains(StringResolver.Decode(-75586000)) || rendered.Contains(StringResolver.Decode(-75666535)) || IsFontReference(rendered) || rendered.Contains(StringResolver.Decode(-75585586)))
		{
			// Height is Pivot's M11 times the font size. The origin Y is lifted by that height
			// after the page-height offset.
			float height = (float)GetPivot().M11() * GetFontSize();
			Font measureFont = new Font(GetFontName(), height);
			SizeF sizeF = graphics.MeasureString(rendered, measureFont);
			measureFont.Dispose();
			AffineTransform position = GetAnchor() * GetPivot();
			position *= new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0f - offset);
			textOrigin = new PointF((float)position.M31(), 0f - ((float)position.M32() + height));
			Regex regex = new Regex(StringResolver.Decode(-75585595), RegexOptions.IgnoreCase | RegexOptions.Compiled);
			string placementText = string.Empty;
			foreach (Match item in regex.Matches(rendered))
			{
				placementText = item.Value;
			}
			if (IsFontReference(drawer.RenderedText) || rendered.Contains(StringResolver.Decode(-75664277)))
			{
				placementText = StringResolver.Decode(-75585539) + rendered;
			}
			TextPlacement placement = new TextPlacement(textMatrix, placementText, new PointF(textOrigin.X, textOrigin.Y), sizeF.Width, sizeF.Height);
			textPlacements.Add(placement);
		}
	}

	/// <summary>
	/// Splits an array operand into pieces and renders them one by one, adding up their widths in
	/// lastTextWidth. Each piece's decoded text goes to renderedTexts, so FilterClippedText can
	/// line the pieces up with its own split.
	/// </summary>
	private void ShowTextArray(string[] operands, string operatorName)
	{
		List<string> list = new List<string>();
		string text = string.Join(string.Empty, operands);
		if (!resources.Contains(GetFontName()))
		{
			return;
		}
		(resources[GetFontName()] as EmbeddedFont2).SetCidMode(resources.AllSameKind());
		if ((resources[GetFontName()] as EmbeddedFont2).GetFontSize() != GetFontSize())
		{
			(resources[GetFontName()] as EmbeddedFont2).SetFontSize(GetFontSize());
		}
		EmbeddedFont2 font = resources[GetFontName()] as EmbeddedFont2;
		string converted = null;
		List<float> widths = null;
		// Three routes: SplitIdentityText for one font name; decoding literal pieces through the
		// code-to-name or string map for one base name; otherwise a plain split with the operand
		// kept as it is.
		if (font.GetFontName() == StringResolver.Decode(-75518326) && !font.SkipTransliteration)
		{
			list = SplitIdentityText(font, text, resources.AllSameKind(), out converted);
		}
		else if (font.GetBaseFontName() == StringResolver.Decode(-75528296))
		{
			font.UseCodeMap = false;
			list = font.SplitLiteralParts(text, resources.AllSameKind());
			converted = StringResolver.Decode(-75684667);
			for (int i = 0; i < list.Count; i++)
			{
				if (list[i].Length != 0 && list[i][list[i].Length - 1] == 's')
				{
					string part = string.Empty;
					if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
					{
						part = font.DecodeWithMap(list[i].Substring(0, list[i].Length - 1));
					}
					else if (font.GetStringMap() != null && font.GetStringMap().Count > 0)
					{
						part = font.ResolveEscapes(list[i].Substring(0, list[i].Length - 1));
					}
					else
					{
						part = list[i].Substring(0, list[i].Length - 1);
					}
					if (font.GetAltCodeToNameMap() != null)
					{
						part = font.EncodeWithMap(part);
					}
					converted = converted + StringResolver.Decode(-75670664) + part + StringResolver.Decode(-75670783);
				}
				else
				{
					converted += list[i];
				}
			}
			converted += StringResolver.Decode(-75684651);
		}
		else
		{
			list = font.SplitLiteralParts(text, resources.AllSameKind());
			converted = text;
		}
		ImageDrawer drawer = new ImageDrawer(converted, GetHandle());
		drawer.SetFontName(font.GetFontName());
		drawer.SetFontStyle(font.GetFontStyle());
		drawer.SetFont(font.GetFont());
		drawer.SetFontSize(GetFontSize());
		drawer.SetHorizontalScaling(horizontalScaling);
		drawer.SetBaseFontName(font.GetBaseFontName());
		drawer.GlyphIndexMap = font.GetGlyphIndexMap();
		drawer.ScaleFactor = font.ScaleFactor;
		drawer.SetRenderMode(renderMode);
		drawer.ForceSmallCaps = ForceSmallCaps;
		drawer.SharedCharNames = font.GetSharedCharNames();
		Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
		drawer.GidToCodeMap = font.GetGidToCodeMap();
		drawer.UseSymbolEncoding = font.UseSymbolEncoding;
		drawer.IsEmbedded = font.IsEmbedded;
		drawer.IsCompositeFont = font.IsCompositeFont();
		drawer.CodeToNameMap = font.GetCodeToNameMap();
		drawer.NameToCodeMap = font.GetNameToCodeMap();
		drawer.FontMetrics = font.FontMetrics;
		drawer.GlyphEncoding = font.GetGlyphEncoding();
		drawer.Font = font;
		drawer.SkipTransliteration = font.SkipTransliteration;
		drawer.Anchor = GetAnchor();
		drawer.Origin = GetOrigin();
		drawer.Rise = GetLayer();
		drawer.Handle = GetHandle();
		drawer.BaseHandle = GetHandle();
		drawer.ResourceName = GetFontName();
		drawer.CodeToGidMap = font.GetCodeToGidMap();
		drawer.Zoom = GetZoom();
		drawer.SetEncodingName(font.GetEncodingName());
		drawer.Opacity = GetOpacity();
		drawer.SetRenderMode(renderMode);
		drawer.FontFiles = fontFiles;
		drawer.ScaleX = ScaleX;
		drawer.ScaleY = ScaleY;
		drawer.Annotations = Annotations;
		if (font.GetRawFontName() == StringResolver.Decode(-75517404))
		{
			utf16Font = true;
		}
		if (font.GetFontInfo() != null)
		{
			drawer.FontFlags = font.GetFontInfo().IntValue();
		}
		if (font.UseSymbolEncoding)
		{
			drawer.UseSymbolEncoding = true;
			drawer.SymbolTable = font.SymbolTable;
			drawer.StringMap = font.GetStringMap();
			drawer.Model = font.Model;
			if (!models.Contains(drawer.Model))
			{
				models.Add(drawer.Model);
			}
		}
		if (GetHighlightBrush() != null)
		{
			if (drawer.GetRenderMode() == 3)
			{
				drawer.SetBrush(new SolidBrush(Color.Transparent));
			}
			else
			{
				drawer.SetBrush(GetHighlightBrush());
				// Nested runs apply Brightness, clamped to 0 to 1, as the fill alpha. Example: 0.5
				// gives floor(127.5) = 127, and 1 gives 255.
				if (IsNested)
				{
					Color color = ((SolidBrush)GetHighlightBrush()).Color;
					float alpha = Math.Max(0f, Math.Min(1f, CurrentStyle().Brightness));
					int alphaValue = (int)Math.Floor((alpha == 1f) ? 255f : (alpha * 255f));
					((SolidBrush)drawer.GetBrush()).Color = Color.FromArgb(alphaValue, color.R, color.G, color.B);
				}
			}
		}
		else
		{
			drawer.SetBrush(new SolidBrush(Color.Black));
		}
		if (GetShadowBrush() != null)
		{
			drawer.SetStrokeBrush(GetShadowBrush());
		}
		drawer.SetWordSpacing(CurrentStyle().OffsetY());
		drawer.SetCharSpacing(CurrentStyle().OffsetX());
		if (textBlockStarted)
		{
			textBlockStarted = false;
		}
		AffineTransform glyphMatrix = default(AffineTransform);
		if (font.Config.GetName() != StringResolver.Decode(-75517621))
		{
			if (newLinePending)
			{
				newLinePending = false;
				textPosition = GetCurrentPoint();
				lastTextWidth = 0f;
				// start marks how many drawer elements earlier pieces produced, so each
				// renderedTexts entry holds only the titles of its own piece.
				int start = 0;
				string drawerFontName = drawer.GetFontName();
				foreach (string item in list)
				{
					List<string> single = new List<string>();
					single.Add(item);
					if (drawerFontName == StringResolver.Decode(-75585649) && !currentFont.SkipTransliteration)
					{
						drawer.SetFontName(drawerFontName);
					}
					lastTextWidth += drawer.Render(graphics, new PointF(textPosition.X, textPosition.Y - GetFontSize()), single, widths, horizontalScaling, glyphIndexMap, font.GetHeightScale(), font.SymbolTable, font.GetStringMap(), font.GlyphWidths, out glyphMatrix);
					renderedTexts.Add(CollectTitles(drawer.Elements, start));
					start = drawer.Elements.Count;
				}
				textElements.AddRange(drawer.Elements);
				drawer.Elements.Clear();
			}
			else
			{
				textPosition = new PointF(textPosition.X + lastTextWidth, textPosition.Y);
				lastTextWidth = 0f;
				int start2 = 0;
				foreach (string item2 in list)
				{
					List<string> single2 = new List<string>();
					single2.Add(item2);
					lastTextWidth += drawer.Render(graphics, new PointF(textPosition.X, textPosition.Y - GetFontSize()), single2, widths, horizontalScaling, glyphIndexMap, font.GetHeightScale(), font.SymbolTable, font.GetStringMap(), font.GlyphWidths, out glyphMatrix);
					renderedTexts.Add(CollectTitles(drawer.Elements, start2));
					start2 = drawer.Elements.Count;
				}
				textElements.AddRange(drawer.Elements);
				drawer.Elements.Clear();
			}
		}
		else
		{
			AffineTransform savedPivot = GetPivot();
			graphics.Transform = new Matrix((float)GetHandle().M11(), (float)GetHandle().M12(), (float)GetHandle().M21(), (float)GetHandle().M22(), (float)GetHandle().M31(), (float)GetHandle().M32());
			graphics.TranslateTransform(0f, (float)GetPivot().M32());
			verticalAdvance = 0f;
			RenderType3Runs(font, list);
			SetPivot(savedPivot);
		}
		SetOrigin(glyphMatrix);
		string rendered = drawer.RenderedText;
		if (!font.UseCodeMap)
		{
			if (font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0)
			{
				rendered = font.DecodeWithMap(rendered);
			}
			else if (font.GetStringMap() != null && font.GetStringMap().Count > 0)
			{
				rendered = font.ResolveEscapes(rendered);
			}
		}
		DpiConverter converter = new DpiConverter();
		float offset = converter.FromBase(pageHeight, MeasureUnit2.Point);
		if (!rendered.Contains(StringResolver.Decode(-75586000)) && !rendered.Contains(StringResolver.Decode(-75666535)) && !IsFontReference(rendered) && !rendered.Contains(StringResolver.Decode(-75585586)))
		{
			return;
		}
		float height = 0f;
		// Height is the scale or shear entry of Pivot times the font size. A non-positive entry
		// falls back to the plain font size.
		if (GetPivot().M11() != 0.0 && GetPivot().M22() != 0.0)
		{
			height = (float)GetPivot().M11() * GetFontSize();
			if (GetPivot().M11() <= 0.0)
			{
				height = GetFontSize();
			}
		}
		else if (GetPivot().M12() != 0.0 && GetPivot().M21() != 0.0)
		{
			height = (float)GetPivot().M12() * GetFontSize();
			if (GetPivot().M12() <= 0.0)
			{
				height = GetFontSize();
			}
		}
		Font measureFont = new Font(GetFontName(), height);
		SizeF sizeF = graphics.MeasureString(rendered, measureFont);
		measureFont.Dispose();
		AffineTransform position = GetAnchor() * GetPivot();
		if (GetPivot().M12() != 0.0 && GetPivot().M21() != 0.0)
		{
			position.SetM31(GetPivot().M32());
			position.SetM32(0.0 - GetPivot().M31());
		}
		else
		{
			position.SetM31(GetPivot().M31());
			position.SetM32(GetPivot().M32());
			position *= new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0f - offset);
		}
		textOrigin = new PointF((float)position.M31(), 0f - ((float)position.M32() + height));
		Regex regex = new Regex(StringResolver.Decode(-75585595), RegexOptions.IgnoreCase | RegexOptions.Compiled);
		string placementText = string.Empty;
		foreach (Match match in regex.Matches(rendered))
		{
			placementText = match.Value;
		}
		if (IsFontReference(drawer.RenderedText) || rendered.Contains(StringResolver.Decode(-75664277)))
		{
			placementText = StringResolver.Decode(-75585539) + rendered;
		}
		// When the tracked Y plus the negated leading minus the size is exactly 0, the placement
		// uses the tracked position, lastTextWidth and the font size. Otherwise it uses the
		// transformed origin and the measured size.
		TextPlacement placement = ((textPosition.Y + (0f - GetLeading() - GetFontSize()) != 0f) ? new TextPlacement(textMatrix, placementText, new PointF(textOrigin.X, textOrigin.Y), sizeF.Width, sizeF.Height) : new TextPlacement(textMatrix, placementText, new PointF(textPosition.X, textPosition.Y), lastTextWidth, GetFontSize()));
		textPlacements.Add(placement);
	}

	/// <summary>
	/// Tests the text against a pattern; null or empty text gives false.
	/// </summary>
	private bool IsFontReference(string text)
	{
		Regex regex = new Regex(StringResolver.Decode(-75585635), RegexOptions.IgnorePatternWhitespace);
		bool result = false;
		if (string.IsNullOrEmpty(text))
		{
			result = false;
		}
		else
		{
			result = regex.IsMatch(text);
		}
		return result;
	}

	/// <summary>
	/// Builds a color from the last color operator. Three operands give RGB and one gives gray,
	/// both with colorAlpha as alpha; four give CMYK through CmykToRgb at full alpha. Anything else
	/// gives opaque black. Example: RGB 1, 0.5, 0 with alpha 0.5 yields ARGB (127, 255, 127, 0).
	/// </summary>
	private Color ParseColor(string[] operands, string kind, string colorOp)
	{
		float num = 0f;
		float num2 = 0f;
		float num3 = 0f;
		float num4 = 1f;
		if (colorOp == StringResolver.Decode(-75501184))
		{
			if (operands.Length == 3)
			{
				num = float.Parse(operands[0]);
				num2 = float.Parse(operands[1]);
				num3 = float.Parse(operands[2]);
				num4 = colorAlpha;
			}
		}
		else if (colorOp == StringResolver.Decode(-75500866) && operands.Length == 1)
		{
			// A gray operand containing the marker, or any gray while SuppressText is set, becomes
			// 0.
			num3 = (num2 = (num = (operands[0].Contains(StringResolver.Decode(-75671065)) ? 0f : (SuppressText ? 0f : float.Parse(operands[0])))));
			num4 = colorAlpha;
		}
		else if (colorOp == StringResolver.Decode(-75501238) && operands.Length == 4)
		{
			float cyan;
			float.TryParse(operands[0], out cyan);
			float magenta;
			float.TryParse(operands[1], out magenta);
			float yellow;
			float.TryParse(operands[2], out yellow);
			float black;
			float.TryParse(operands[3], out black);
			return CmykToRgb(cyan, magenta, yellow, black);
		}
		return Color.FromArgb((byte)(num4 * 255f), (byte)(num * 255f), (byte)(num2 * 255f), (byte)(num3 * 255f));
	}

	/// <summary>
	/// Converts CMYK to opaque RGB with each channel 255 × (1 - ink) × (1 - black), clamped to 0 to
	/// 255. Example: c 0, m 1, y 0, k 0.5 gives (127, 0, 127). An operand that fails TryParse
	/// counts as 0.
	/// </summary>
	private Color CmykToRgb(float cyan, float magenta, float yellow, float black)
	{
		float num = 255f * (1f - cyan) * (1f - black);
		float num2 = 255f * (1f - magenta) * (1f - black);
		float num3 = 255f * (1f - yellow) * (1f - black);
		return Color.FromArgb(255, (int)((num <= 255f) ? ((num < 0f) ? 0f : num) : 255f), (int)((num2 <= 255f) ? ((num2 < 0f) ? 0f : num2) : 255f), (int)((num3 <= 255f) ? ((num3 < 0f) ? 0f : num3) : 255f));
	}

	/// <summary>
	/// Moves currentPoint down by the absolute leading, whichever sign it has, or by one font size
	/// when the leading is 0. It raises newLinePending directly, and the current font must be in
	/// resources.
	/// </summary>
	private void AdvanceLine()
	{
		newLinePending = true;
		EmbeddedFont2 font = resources[GetFontName()] as EmbeddedFont2;
		Font measureFont = new Font(ImageDrawer.ResolveFontFamily(font.GetFontName()), GetFontSize(), font.GetFontStyle());
		if (0f - GetLeading() != 0f)
		{
			currentPoint.Y = ((0f - GetLeading() < 0f) ? (currentPoint.Y - (0f - GetLeading())) : (currentPoint.Y + (0f - GetLeading())));
		}
		else
		{
			currentPoint.Y += measureFont.Size;
		}
		measureFont.Dispose();
	}

	/// <summary>
	/// Outside raster mode, adds a closed four-line figure from x, y, width and height. Rectangles
	/// with negative x and height at least a page tall are collapsed to zero when nextIsLeading was
	/// raised.
	/// </summary>
	private void AddRectangle(string[] operands)
	{
		if (!IsRaster)
		{
			float num = float.Parse(operands[0]);
			float num2 = float.Parse(operands[1]);
			float val = float.Parse(operands[2]);
			float num3 = float.Parse(operands[3]);
			if (num < 0f && num3 < 0f && nextIsLeading && 0f - num3 >= pageHeight)
			{
				num = 0f;
				num3 = 0f;
			}
			nextIsLeading = false;
			MoveTo(num, num2);
			LineTo(num + val, num2);
			LineTo(num + val, num2 + num3);
			LineTo(num, num2 + num3);
			ClosePath();
			return;
		}
		// Raster mode turns the rectangle into a clip. Y and height are negated for Y-down space.
		// The drawn rectangle is normalized only when both width and height were negative, while
		// clipBounds always gets the normalized box.
		pendingRect = operands;
		hasPendingRect = true;
		float num4 = float.Parse(operands[0]);
		float num5 = 0f - float.Parse(operands[1]);
		float num6 = float.Parse(operands[2]);
		float num7 = 0f - float.Parse(operands[3]);
		RectangleF rectangleF = new RectangleF(num4, num5, num6, num7);
		bool flag = false;
		bool flag2 = false;
		// Example: operands 10 20 100 50 give y -20 and height -50, normalized to y -70 and height
		// 50. The width stays positive, so rectangleF remains (10, -20, 100, -50) while an empty
		// clipBounds becomes (10, -70, 100, 50).
		if (num7 < 0f)
		{
			num7 = 0f - num7;
			num5 -= num7;
			flag = true;
		}
		if (num6 < 0f)
		{
			num6 = 0f - num6;
			num4 -= num6;
			flag2 = true;
		}
		if (flag && flag2)
		{
			rectangleF = new RectangleF(num4, num5, num6, num7);
		}
		if (GetClipBounds() != RectangleF.Empty)
		{
			clipBounds.Intersect(rectangleF);
		}
		else
		{
			clipBounds = new RectangleF(num4, num5, num6, num7);
		}
		SetClipPath(new GraphicsPath());
		GraphicsPath graphicsPath = new GraphicsPath();
		graphicsPath.AddRectangle(rectangleF);
		clipPaths.Add(graphicsPath);
	}

	/// <summary>
	/// Word spacing is stored in the style's OffsetY and character spacing in its OffsetX, so both
	/// follow push and pop of state.
	/// </summary>
	private void SetWordSpacing(string[] operands)
	{
		CurrentStyle().SetOffsetY(float.Parse(operands[0]));
	}

	private void SetCharSpacing(string[] operands)
	{
		CurrentStyle().SetOffsetX(float.Parse(operands[0]));
		AdvanceX = CurrentStyle().OffsetX();
	}

	/// <summary>
	/// The same percentage goes to the horizontalScaling field and to the style's Zoom, which feeds
	/// rendering matrices and advances.
	/// </summary>
	private void SetHorizontalScale(string[] operands)
	{
		horizontalScaling = float.Parse(operands[0]);
		SetZoom(float.Parse(operands[0]));
	}

	private void WritePoint(PdfStream2 stream, PointF point)
	{
		stream.AppendString(NumericValue.FormatFloat(point.X));
		stream.AppendString(StringResolver.Decode(-75665965));
		stream.AppendString(NumericValue.FormatFloat(point.Y));
		stream.AppendString(StringResolver.Decode(-75665965));
	}

	/// <summary>
	/// Premultiplies a horizontal translation onto the matrix. When absolute is false the value is
	/// in thousandths of the font size; example: 500 at size 10 gives 5.
	/// </summary>
	private AffineTransform OffsetMatrix(AffineTransform matrix, float value, bool absolute)
	{
		double num = (absolute ? ((double)value) : (value * GetFontSize() * 0.001));
		return new AffineTransform(1.0, 0.0, 0.0, 1.0, num, 0.0) * matrix;
	}

	private Matrix ToGdiMatrix(AffineTransform matrix)
	{
		return new Matrix((float)matrix.M11(), (float)matrix.M12(), (float)matrix.M21(), (float)matrix.M22(), (float)matrix.M31(), (float)matrix.M32());
	}

	/// <summary>
	/// A previous figure with no segments is removed first, so repeated moves leave no empty
	/// figures. A new figure then starts at the point.
	/// </summary>
	private void MoveTo(float x, float y)
	{
		SetCurrentPoint(new PointF(x, y));
		if (currentFigure != null && currentFigure.GetItems().Count == 0)
		{
			currentShapes.Shapes().Remove(GetCurrentFigure());
		}
		currentFigure = new RenderState();
		currentFigure.SetStyle((PointD)GetCurrentPoint());
		currentShapes.Shapes().Add(currentFigure);
	}

	/// <summary>
	/// Marks the current figure closed, which makes BuildPath call CloseFigure for it.
	/// </summary>
	private void ClosePath()
	{
		if (currentFigure != null)
		{
			currentFigure.SetIsEnabled(true);
		}
	}

	/// <summary>
	/// Appends a line segment to the current figure, so a MoveTo must come first to create one.
	/// </summary>
	private void LineTo(float x, float y)
	{
		SetCurrentPoint(new PointF(x, y));
		List<ExpressionNode> items = currentFigure.GetItems();
		LineSegment segment = new LineSegment();
		segment.SetState((PointD)GetCurrentPoint());
		items.Add(segment);
	}

	/// <summary>
	/// Turns each figure into its own GDI+ figure, with its start and segment points mapped through
	/// the transform. Lines and cubic curves are added in order and closed figures are closed; the
	/// caller receives a clone.
	/// </summary>
	private GraphicsPath BuildPath(ShapeCollection3 shapes, AffineTransform transform)
	{
		Matrix matrix = PathCache.ToMatrix(transform);
		GraphicsPath graphicsPath = new GraphicsPath();
		foreach (RenderState item in shapes.Shapes())
		{
			graphicsPath.StartFigure();
			PointF pointF = new PointF((float)item.GetStyle().GetX(), (float)item.GetStyle().GetY());
			foreach (ExpressionNode node in item.GetItems())
			{
				if (node is LineSegment)
				{
					LineSegment segment = node as LineSegment;
					PointF[] array = new PointF[2]
					{
						pointF,
						new PointF((float)segment.GetState().GetX(), (float)segment.GetState().GetY())
					};
					matrix.TransformPoints(array);
					graphicsPath.AddLine(array[0], array[1]);
					pointF = new PointF((float)segment.GetState().GetX(), (float)segment.GetState().GetY());
				}
				else if (node is BorderStyles)
				{
					BorderStyles curve = node as BorderStyles;
					PointF[] array2 = new PointF[4]
					{
						pointF,
						new PointF((float)curve.Primary().GetX(), (float)curve.Primary().GetY()),
						new PointF((float)curve.Secondary().GetX(), (float)curve.Secondary().GetY()),
						new PointF((float)curve.Tertiary().GetX(), (float)curve.Tertiary().GetY())
					};
					matrix.TransformPoints(array2);
					graphicsPath.AddBezier(array2[0], array2[1], array2[2], array2[3]);
					pointF = new PointF((float)curve.Tertiary().GetX(), (float)curve.Tertiary().GetY());
				}
			}
			if (item.GetIsEnabled())
			{
				graphicsPath.CloseFigure();
			}
		}
		return (GraphicsPath)graphicsPath.Clone();
	}

	/// <summary>
	/// Draws a named resource. A GraphicsRenderer renders itself and hands back the Graphics state
	/// stack and its text elements. An image is decoded, recolored when needed and drawn into the
	/// unit square placed by the current transform and Handle.
	/// </summary>
	private void DrawXObject(string[] operands)
	{
		if (!resources.Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
		{
			return;
		}
		if (resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is GraphicsRenderer)
		{
			if (IsRaster)
			{
				(resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as GraphicsRenderer).IsTransparent = IsRaster;
				(resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as GraphicsRenderer).Opacity = AdvanceY;
			}
			List<TextElement4> elements;
			graphicsStates = (resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as GraphicsRenderer).RenderPage(graphics, resources, graphicsStates, stateStack, out elements, ScaleY, IsVertical, Annotations);
			textElements.AddRange(elements);
			elements.Clear();
		}
		else
		{
			if (!(resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder))
			{
				return;
			}
			FaxImageDecoder decoder = resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as FaxImageDecoder;
			decoder.invertBits = invertImageMasks;
			Image image = decoder.LoadDecodedImage();
			Matrix transform = graphics.Transform;
			GraphicsUnit pageUnit = graphics.PageUnit;
			// The Graphics is switched to pixel units and the identity transform before the image
			// transform is set, and both are restored after drawing.
			graphics.PageUnit = GraphicsUnit.Pixel;
			graphics.Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			AffineTransform imageMatrix = new AffineTransform(GetTransform().Elements[0], GetTransform().Elements[1], GetTransform().Elements[2], GetTransform().Elements[3], GetTransform().OffsetX, GetTransform().OffsetY);
			imageMatrix.ScaleAndTranslate(1.0, -1.0, 0.0, 1.0);
			AffineTransform placed = imageMatrix * GetHandle();
			graphics.Transform = new Matrix((float)placed.M11(), (float)placed.M12(), (float)placed.M21(), (float)placed.M22(), (float)placed.M31(), (float)Math.Round((float)placed.M32(), 5));
			// Fully opaque masks with no decoded image are built by DecodeImageMask. Otherwise
			// black pixels are recolored, except when the decoder needs a photometric fix or its
			// first owner name matches a resolved value.
			if (decoder.GetIsFullyOpaque())
			{
				if (image == null)
				{
					image = DecodeImageMask(decoder);
				}
				else if (!decoder.needsPhotometricFix && decoder.GetOwnerNames()[0] != StringResolver.Decode(-75601014))
				{
					image = RecolorImage(image);
				}
			}
			if (image != null)
			{
				InterpolationMode interpolationMode = graphics.InterpolationMode;
				PixelOffsetMode pixelOffsetMode = graphics.PixelOffsetMode;
				graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
				graphics.PixelOffsetMode = PixelOffsetMode.None;
				ImageAttributes imageAttributes = new ImageAttributes();
				try
				{
					// When one image tag matches, a ColorMatrix scales alpha (Matrix33) by
					// Brightness. TileFlipXY keeps interpolation at the unit-square edges from
					// sampling transparent pixels outside the image.
					if (decoder.GetPageTags() != null && decoder.GetPageTags().ContainsKey2(StringResolver.Decode(-75573587)) && (decoder.GetPageTags().GetValue(StringResolver.Decode(-75573587)) as PdfName).GetName() == StringResolver.Decode(-75585753))
					{
						ColorMatrix colorMatrix = new ColorMatrix();
						colorMatrix.Matrix33 = CurrentStyle().Brightness;
						imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
					}
					imageAttributes.SetWrapMode(WrapMode.TileFlipXY);
					graphics.DrawImage(image, new Rectangle(0, 0, 1, 1), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, imageAttributes);
				}
				finally
				{
					imageAttributes.Dispose();
				}
				graphics.PixelOffsetMode = pixelOffsetMode;
				graphics.InterpolationMode = interpolationMode;
			}
			graphics.Transform = transform;
			graphics.PageUnit = pageUnit;
		}
	}

	/// <summary>
	/// Inside a glyph procedure, draws an image resource as the glyph with the glyph font's
	/// settings and an identity Origin. Pivot then advances by the glyph box width, and the result
	/// is saved in savedTextMatrix.
	/// </summary>
	private void DrawGlyphImage(string[] operands)
	{
		if (!resources.Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)) || !(resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder))
		{
			return;
		}
		FaxImageDecoder decoder = resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as FaxImageDecoder;
		Image image = decoder.LoadDecodedImage();
		if (decoder.GetIsFullyOpaque())
		{
			if (image == null)
			{
				image = DecodeStencilMask(decoder);
			}
			else
			{
				image = RecolorMask(image, decoder);
			}
		}
		EmbeddedFont2 font = glyphFont;
		ImageDrawer drawer = new ImageDrawer(image, GetHandle());
		drawer.GlyphImage = image;
		drawer.SetFontSize(GetFontSize());
		drawer.SetHorizontalScaling(horizontalScaling);
		drawer.SetFont(font.GetFont());
		drawer.SkipRendering = skipRendering;
		drawer.SharedCharNames = font.GetSharedCharNames();
		Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
		drawer.Font = font;
		drawer.Anchor = GetAnchor();
		drawer.Origin = new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0);
		drawer.Rise = GetLayer();
		drawer.BaseHandle = GetHandle();
		drawer.ResourceName = GetFontName();
		drawer.CodeToGidMap = font.GetCodeToGidMap();
		drawer.Zoom = GetZoom();
		drawer.SetEncodingName(font.GetEncodingName());
		drawer.Opacity = GetOpacity();
		drawer.SetRenderMode(renderMode);
		drawer.FontFiles = fontFiles;
		if (GetHighlightBrush() != null)
		{
			drawer.SetBrush(GetHighlightBrush());
		}
		else
		{
			drawer.SetBrush(new SolidBrush(Color.Black));
		}
		drawer.SetWordSpacing(CurrentStyle().OffsetY());
		drawer.SetCharSpacing(CurrentStyle().OffsetX());
		AffineTransform glyphMatrix = default(AffineTransform);
		drawer.Render(graphics, new PointF(textPosition.X, textPosition.Y - GetFontSize()), horizontalScaling, glyphIndexMap, font.GetHeightScale(), font.SymbolTable, font.GetStringMap(), font.GlyphWidths, out glyphMatrix);
		SetPivot(OffsetMatrix(GetPivot(), (float)glyphBox.M11(), true));
		savedTextMatrix = GetPivot();
	}

	/// <summary>
	/// Advance = (width × size + character spacing + word-spacing extra) × zoom / 100. Example:
	/// width 0.5, size 12, spacing 1, no extra and zoom 100 gives 7. That advance is premultiplied
	/// onto the matrix as an X translation.
	/// </summary>
	private AffineTransform AdvanceMatrix(AffineTransform matrix, float width, bool absolute)
	{
		double num = ((double)width * (double)GetFontSize() + CurrentStyle().OffsetX() + wordSpacingExtra) * (GetZoom() / 100f);
		return new AffineTransform(1.0, 0.0, 0.0, 1.0, num, 0.0) * matrix;
	}

	/// <summary>
	/// Replaces each exactly opaque black pixel with the highlight color, or the shadow color when
	/// there is no highlight. The bitmap is saved as PNG into the decoder's stream, which is cached
	/// unless a soft mask is active.
	/// </summary>
	private Image RecolorMask(Image image, FaxImageDecoder decoder)
	{
		Bitmap bitmap = image as Bitmap;
		if (GetHighlightBrush() != null || GetShadowBrush() != null)
		{
			for (int i = 0; i < bitmap.Height; i++)
			{
				for (int j = 0; j < bitmap.Width; j++)
				{
					Color pixel = bitmap.GetPixel(j, i);
					if (pixel.ToArgb() != Color.Black.ToArgb())
					{
						continue;
					}
					if (GetHighlightBrush() != null)
					{
						bitmap.SetPixel(j, i, new Pen(GetHighlightBrush()).Color);
					}
					else if (GetShadowBrush() != null)
					{
						bitmap.SetPixel(j, i, new Pen(GetShadowBrush()).Color);
					}
				}
			}
		}
		MemoryStream memoryStream = new MemoryStream();
		bitmap.Save(memoryStream, ImageFormat.Png);
		decoder.currentStream = memoryStream;
		if (!hasSoftMask)
		{
			CacheImage(decoder);
		}
		return bitmap;
	}

	/// <summary>
	/// Expands a 1-bit mask with YResolution samples per row and XResolution rows into an ARGB
	/// bitmap. Sample 0 becomes the fill color, or fully transparent in the inverted case; there
	/// sample 1 becomes opaque black (-16777216, 0xFF000000). Data too short for the size throws
	/// InvalidDataException.
	/// </summary>
	private Image DecodeStencilMask(FaxImageDecoder decoder)
	{
		byte[] array = decoder.currentStream.ToArray();
		if (!MaskFitsData((int)decoder.GetYResolution(), (int)decoder.GetXResolution(), array.Length))
		{
			throw new InvalidDataException();
		}
		Color color = ((GetHighlightBrush() == null) ? Color.Black : new Pen(GetHighlightBrush()).Color);
		ObjectArray2 colorSpace = null;
		if (decoder.GetPageTags().ContainsKey2(StringResolver.Decode(-75621460)))
		{
			colorSpace = decoder.GetPageTags().GetValue(StringResolver.Decode(-75621460)) as ObjectArray2;
		}
		bool flag = false;
		// The inverted case needs the first element of one tag array to be 1 and the decoder's
		// first owner name to match a resolved value.
		if (colorSpace != null && colorSpace[0] is NumericValue && (colorSpace[0] as NumericValue).IntValue() == 1 && decoder.GetOwnerNames()[0] == StringResolver.Decode(-75501101))
		{
			flag = true;
		}
		int num = color.A << 24 | color.R << 16 | color.G << 8 | color.B;
		int num2 = 1;
		int num3 = 0;
		int num4 = 0;
		int num5 = (1 << num2) - 1;
		int num6 = num2;
		int num7 = 0;
		int num8 = 0;
		List<int> list = new List<int>();
		for (int k = 0; k < (int)decoder.GetXResolution(); k++)
		{
			for (int l = 0; l < (int)decoder.GetYResolution(); l++)
			{
				if (num6 == 8)
				{
					num7 = array[num3++];
				}
				if (num6 != 16)
				{
					int sample = (array[num3] >> (8 - num4 - num2)) & num5;
					num4 += num2;
					if (num4 == 8)
					{
						num3++;
						num4 = 0;
					}
					num7 = sample;
				}
				else
				{
					num7 = (array[num3++] << 8) | array[num3++];
				}
				if (num8 == num7)
				{
					if (flag)
					{
						list.Add(0);
					}
					else
					{
						list.Add(num);
					}
				}
				else if (flag && num7 == 1)
				{
					list.Add(-16777216);
				}
				else
				{
					list.Add(num7);
				}
			}
			// Rows start on a byte boundary. Example: 10 samples per row use 2 bytes, so after the
			// 10th bit the index moves on to byte 2.
			if (num4 != 0)
			{
				num3++;
				num4 = 0;
			}
		}
		int[] array2 = list.ToArray();
		Bitmap bitmap = new Bitmap((int)decoder.GetYResolution(), (int)decoder.GetXResolution(), PixelFormat.Format32bppArgb);
		BitmapData bitmapData = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
		// Pixels are written as B, G, R, A into a stride-sized buffer and copied in one
		// Marshal.Copy. The PNG round trip returns an Image from a MemoryStream, which GDI+ needs
		// kept open for the image's lifetime.
		byte[] array3 = new byte[bitmapData.Stride * bitmap.Height];
		for (int m = 0; m < array2.Length; m++)
		{
			Color color2 = Color.FromArgb(array2[m]);
			int num9 = m % (int)decoder.GetYResolution();
			int num10 = m / (int)decoder.GetYResolution();
			array3[bitmapData.Stride * num10 + 4 * num9] = color2.B;
			array3[bitmapData.Stride * num10 + 4 * num9 + 1] = color2.G;
			array3[bitmapData.Stride * num10 + 4 * num9 + 2] = color2.R;
			array3[bitmapData.Stride * num10 + 4 * num9 + 3] = color2.A;
		}
		Marshal.Copy(array3, 0, bitmapData.Scan0, array3.Length);
		bitmap.UnlockBits(bitmapData);
		MemoryStream memoryStream = new MemoryStream();
		bitmap.Save(memoryStream, ImageFormat.Png);
		Image result = Image.FromStream(memoryStream);
		if (!hasSoftMask)
		{
			CacheImage(decoder);
		}
		return result;
	}

	/// <summary>
	/// Fills integer contours on the target with the highlight brush or black. Each contour is a
	/// flat x, y list whose points become one closed figure, and an empty contour list throws at
	/// contours[0].
	/// </summary>
	private void FillGlyphOutline(Graphics target, List<List<int>> contours, float unitsX, float unitsY)
	{
		Pen pen;
		if (GetHighlightBrush() != null)
		{
			pen = new Pen(GetHighlightBrush());
		}
		else
		{
			pen = new Pen(Color.Black);
		}
		// With glyphScale other than 1, the transform is rebuilt in pixels from Handle and the
		// glyph matrix and scaled by 1 / units. Otherwise it follows Pivot X plus verticalAdvance,
		// scales by the anchor and size, and flips Y inside the units box.
		if (glyphScale != 1f)
		{
			target.PageUnit = GraphicsUnit.Pixel;
			target.Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			TextElement4 element = new TextElement4();
			element.SetWidth(GetFontSize());
			if (GetHighlightBrush() != null)
			{
				element.SetStrokeBrush(GetHighlightBrush());
			}
			else
			{
				element.SetStrokeBrush(new SolidBrush(Color.Black));
			}
			element.SetScale(GetGlyphMatrix());
			element.SetSpacing(GetHorizontalScaling());
			element.SetX(CurrentStyle().OffsetX());
			AffineTransform identity = AffineTransform.Identity();
			transformStack = new ProductStack(GetHandle());
			transformStack.Push(identity * element.GetScale2());
			Matrix matrix = target.Transform.Clone();
			matrix.Multiply(ToGdiMatrix(transformStack.GetProduct()));
			target.Transform = matrix;
			target.SmoothingMode = SmoothingMode.AntiAlias;
			target.ScaleTransform(1f / unitsX, 1f / unitsY);
		}
		else
		{
			double anchorY = GetAnchor().M32();
			AffineTransform pivot = GetPivot();
			if (anchorY == pivot.M32())
			{
				target.TranslateTransform((float)pivot.M31() + verticalAdvance * ScaleY, 0f);
			}
			else
			{
				target.TranslateTransform((float)pivot.M31() + verticalAdvance * ScaleY, ctmMatrix.OffsetY * GetFontSize());
			}
			AffineTransform anchor = GetAnchor();
			if (anchor.M11() == 0.0 && anchor.M22() == 0.0)
			{
				target.ScaleTransform((float)(anchor.M12() * GetFontSize()), (float)(anchor.M21() * GetFontSize()));
			}
			else
			{
				target.ScaleTransform((float)(anchor.M11() * GetFontSize()), (float)(anchor.M22() * GetFontSize()));
			}
			target.ScaleTransform(1f / unitsX, -1f / unitsY);
			target.TranslateTransform(0f, 0f - unitsY);
		}
		List<int> first = contours[0];
		List<GraphicsPath> paths = new List<GraphicsPath>();
		int count = contours.Count;
		// Each contour replaces currentShapes, so any pending path figures are discarded. The
		// figures are combined into one path filled with GraphicsPath's default alternate rule,
		// which leaves nested contours as holes.
		for (int index = 0; index < count; index++)
		{
			MoveTo(contours[index][0], contours[index][1]);
			List<int> contour = contours[index];
			LineTo(contour[0], contour[1]);
			for (int j = 2; j < contour.Count; j += 2)
			{
				LineTo(contour[j], contour[j + 1]);
			}
			ClosePath();
			paths.Add(BuildPath(currentShapes, new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0)));
			currentShapes = new ShapeCollection3();
		}
		GraphicsPath graphicsPath = new GraphicsPath();
		for (int k = 0; k < paths.Count; k++)
		{
			graphicsPath.AddPath(paths[k], connect: false);
		}
		target.FillPath(pen.Brush, graphicsPath);
	}

	/// <summary>
	/// Same bit expansion as DecodeStencilMask. Samples equal to the first decode value take the
	/// fill color and the rest keep their raw value. It returns null on undersized data or any
	/// exception, and imageStream keeps the PNG stream alive for the returned image.
	/// </summary>
	private Image DecodeImageMask(FaxImageDecoder decoder)
	{
		try
		{
			byte[] array = decoder.currentStream.ToArray();
			if (!MaskFitsData((int)decoder.GetYResolution(), (int)decoder.GetXResolution(), array.Length))
			{
				return null;
			}
			Color color = ((GetHighlightBrush() == null) ? new Pen(Brushes.Black).Color : new Pen(GetHighlightBrush()).Color);
			int fillColor = color.A << 24 | color.R << 16 | color.G << 8 | color.B;
			int bitsPerComponent = 1;
			int byteIndex = 0;
			int bitOffset = 0;
			int mask = (1 << bitsPerComponent) - 1;
			int bits = bitsPerComponent;
			int value = 0;
			int maskValue = 0;
			ObjectArray2 decode = decoder.GetValueArray();
			if (decode != null)
			{
				maskValue = (decode[0] as NumericValue).IntValue();
			}
			List<int> list = new List<int>();
			for (int i = 0; i < (int)decoder.GetXResolution(); i++)
			{
				for (int j = 0; j < (int)decoder.GetYResolution(); j++)
				{
					if (bits == 8)
					{
						value = array[byteIndex++];
					}
					if (bits != 16)
					{
						int sample = (array[byteIndex] >> (8 - bitOffset - bitsPerComponent)) & mask;
						bitOffset += bitsPerComponent;
						if (bitOffset == 8)
						{
							byteIndex++;
							bitOffset = 0;
						}
						value = sample;
					}
					else
					{
						value = (array[byteIndex++] << 8) | array[byteIndex++];
					}
					if (maskValue == value)
					{
						list.Add(fillColor);
					}
					else
					{
						list.Add(value);
					}
				}
				if (bitOffset != 0)
				{
					byteIndex++;
					bitOffset = 0;
				}
			}
			int[] array2 = list.ToArray();
			Bitmap bitmap = new Bitmap((int)decoder.GetYResolution(), (int)decoder.GetXResolution(), PixelFormat.Format32bppArgb);
			BitmapData bitmapData = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
			byte[] array3 = new byte[bitmapData.Stride * bitmap.Height];
			for (int k = 0; k < array2.Length; k++)
			{
				Color color2 = Color.FromArgb(array2[k]);
				int num9 = k % (int)decoder.GetYResolution();
				int num10 = k / (int)decoder.GetYResolution();
				array3[bitmapData.Stride * num10 + 4 * num9] = color2.B;
				array3[bitmapData.Stride * num10 + 4 * num9 + 1] = color2.G;
				array3[bitmapData.Stride * num10 + 4 * num9 + 2] = color2.R;
				array3[bitmapData.Stride * num10 + 4 * num9 + 3] = color2.A;
			}
			Marshal.Copy(array3, 0, bitmapData.Scan0, array3.Length);
			bitmap.UnlockBits(bitmapData);
			imageStream = new MemoryStream();
			bitmap.Save(imageStream, ImageFormat.Png);
			return Image.FromStream(imageStream);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Each row needs ceil(width / 8) bytes. Example: width 10 and height 3 need 6 bytes. The long
	/// arithmetic avoids int overflow for large sizes.
	/// </summary>
	private static bool MaskFitsData(int width, int height, int length)
	{
		return width > 0 && height > 0 && (((long)width + 7L) / 8L) * height <= length;
	}

	/// <summary>
	/// Recolors exactly opaque black pixels in place with the highlight color, or with the shadow
	/// color when there is no highlight. Without either brush the bitmap is returned untouched.
	/// </summary>
	private Image RecolorImage(Image image)
	{
		Bitmap bitmap = image as Bitmap;
		if (GetHighlightBrush() != null || GetShadowBrush() != null)
		{
			int height = bitmap.Height;
			int width = bitmap.Width;
			Color color = default(Color);
			Color color2 = default(Color);
			if (GetHighlightBrush() != null)
			{
				color = new Pen(GetHighlightBrush()).Color;
			}
			else if (GetShadowBrush() != null)
			{
				color2 = new Pen(GetShadowBrush()).Color;
			}
			for (int i = 0; i < height; i++)
			{
				for (int j = 0; j < width; j++)
				{
					Color pixel = bitmap.GetPixel(j, i);
					if (pixel.ToArgb() != Color.Black.ToArgb())
					{
						continue;
					}
					if (GetHighlightBrush() != null)
					{
						bitmap.SetPixel(j, i, color);
					}
					else if (GetShadowBrush() != null)
					{
						bitmap.SetPixel(j, i, color2);
					}
				}
			}
		}
		return bitmap;
	}
}
