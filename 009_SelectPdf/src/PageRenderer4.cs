/*
 * Holds the per-page painting state: a stack of DrawingStyle layers whose top entry carries the
 * current transforms, brushes, text and sizes, plus page-level fields for the cursor, clip path,
 * bounds and page box. Brush and text getters read the top layer first and then walk down the
 * stack, so a setting made in a lower layer applies until a higher layer overrides it. The matrix
 * builders combine AffineTransform values taken from the top layer's width, font size, layer
 * index, pivot and anchor. BuildMatrix converts the result into a System.Drawing Matrix. At least
 * one layer must be pushed before any top-layer accessor runs, because Peek and ToArray()[0] fail
 * on an empty stack.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;

internal sealed partial class PageRenderer4
{
	private bool hasNegativeCoordinates;

	internal List<TextPlacement> TextRuns;

	private Dictionary<string, bool> featureFlags;

	private bool isMeasured;

	private int lineCount;

	internal bool IsNested;

	internal bool HasClipPath;

	private string[] fontFamilies;

	private bool isFlipped;

	private bool isClipped;

	public bool strokeUsesOpacity;

	public bool fillUsesOpacity;

	public bool isHidden;

	public GraphicsPath outlinePath;

	internal Matrix baseMatrix;

	internal PointF TextOrigin;

	private char[] splitChars;

	private char[] delimiterChars;

	private char[] trimChars;

	private PropertyBag resources;

	private ChildList2 cache;

	private PointF cursorPosition;

	private bool PendingNewLine;

	private Graphics graphics;

	private GraphicsPath clipPath;

	private List<GraphicsPath> pendingPaths;

	private List<GraphicsPath> completedPaths;

	private RectangleF bounds;

	private float lineSpacing;

	internal Stack<GraphicsState> savedStates;

	/// <summary>
	/// The top of this stack is the current layer. Every GetTop and SetTop accessor reads or writes
	/// only that entry.
	/// </summary>
	internal Stack<DrawingStyle> GraphicsStack;

	private float indentWidth;

	private bool isWrapping;

	private float charSpacing;

	private string[] FontArgs;

	private string FontName;

	private PointF CurrentPoint;

	private bool hasCursorPosition;

	internal bool IsFilled;

	internal bool isHyphenated;

	internal bool IsStroked;

	private Brush currentFillBrush;

	private Brush currentStrokeBrush;

	private ColorParser currentElement;

	private TextBuilderHolder colorScheme;

	private NoOpHelper hyphenator;

	private string[] pendingDashPattern;

	private bool hasDashPattern;

	private string currentLine;

	private float wordSpacing;

	private int charIndex;

	private float leading;

	private List<RectangleF> textBounds;

	private bool trackBounds;

	private List<ModelData> modelData;

	private Matrix pageMatrix;

	public char lastChar;

	private bool isVertical;

	private float Origin;

	public bool renderAsPath;

	private Dictionary<FontKey, FontFile> fontFiles;

	private PropertyBag3 fontResources;

	internal Dictionary<string, string> FontAliases;

	private List<string> usedFonts;

	internal List<TextElement4> TextElements;

	internal List<ImageDrawer> ImageDrawers;

	internal float PageWidth;

	internal float PageHeight;

	private bool isInitialized;

	private bool isTransformed;

	private int depth;

	private AffineTransform lineMatrix;

	private AffineTransform SpaceMatrix;

	private Point2D3 anchorPoint;

	private AffineTransform ClipMatrix;

	private float baseFontSize;

	private ChildList2 children;

	private bool adjustTextScale;

	private TransformStack transformStack;

	private EmbeddedFont2 currentFont;

	private float textRise;

	private string currentText;

	private float horizontalScaling;

	private Dictionary<string, List<List<int>>> glyphMap;

	private bool hasStream;

	private MemoryStream contentStream;

	internal ShapeCollection3 Shapes;

	private ShapeCollection3 clipShapes;

	private RenderState pageBox;

	private bool isRotated;

	internal int PageIndex;

	internal bool UseAlphaBrush;

	private string[] operands;

	private bool isClosed;

	internal float OffsetX;

	internal float OffsetY;

	internal bool IsInverted;

	private float lineWidth;

	internal float Scale;

	internal bool IsRendered;

	/// <summary>
	/// This field is static, so every PageRenderer4 instance shares the same list.
	/// </summary>
	internal static List<TextRun> Commands = new List<TextRun>();

	public Graphics GetGraphics()
	{
		return graphics;
	}

	internal Dictionary<string, bool> GetFeatureFlags()
	{
		return featureFlags;
	}

	internal void SetFeatureFlags(Dictionary<string, bool> value)
	{
		featureFlags = value;
	}

	private PointF GetCursorPosition()
	{
		return cursorPosition;
	}

	private void SetCursorPosition(PointF value)
	{
		cursorPosition = value;
		// The flag lets callers tell a cursor that was really set apart from the default (0,0)
		// PointF.
		hasCursorPosition = true;
	}

	private Brush GetFillBrush()
	{
		// The top layer is checked first, then the stack is walked from top to bottom, so the
		// nearest layer with a brush wins. The method returns null when no layer has one.
		if (GetTopLayer().ShadowBrush() != null)
		{
			return GetTopLayer().ShadowBrush();
		}
		foreach (DrawingStyle style in GraphicsStack)
		{
			if (style.ShadowBrush() != null)
			{
				return style.ShadowBrush();
			}
		}
		return null;
	}

	private Brush GetStrokeBrush()
	{
		// This uses the same nearest-layer lookup as GetFillBrush, but reads HighlightBrush
		// instead.
		if (GetTopLayer().HighlightBrush() != null)
		{
			return GetTopLayer().HighlightBrush();
		}
		foreach (DrawingStyle style in GraphicsStack)
		{
			if (style.HighlightBrush() != null)
			{
				return style.HighlightBrush();
			}
		}
		return null;
	}

	internal float GetLayerLineSpacing()
	{
		return GetTopLayer().Brightness;
	}

	internal void SetLayerLineSpacing(float value)
	{
		GetTopLayer().Brightness = value;
	}

	internal float GetLayerLeading()
	{
		return GetTopLayer().Contrast;
	}

	internal void SetLayerLeading(float value)
	{
		GetTopLayer().Contrast = value;
	}

	private RectangleF GetBounds()
	{
		return bounds;
	}

	private void SetBounds(RectangleF value)
	{
		bounds = value;
	}

	private float GetTopLayerAscent()
	{
		// Stack.ToArray lists items in pop order, so index 0 is the same layer Peek returns. The
		// call copies the whole stack each time.
		return GraphicsStack.ToArray()[0].Opacity;
	}

	private void SetTopLayerAscent(float value)
	{
		GraphicsStack.ToArray()[0].Opacity = value;
	}

	private float GetIndentWidth()
	{
		return indentWidth;
	}

	private void SetIndentWidth(float value)
	{
		indentWidth = value;
	}

	private GraphicsPath GetClipPath()
	{
		return clipPath;
	}

	private void SetClipPath(GraphicsPath value)
	{
		clipPath = value;
	}

	private DrawingStyle GetTopLayer()
	{
		return GraphicsStack.Peek();
	}

	private string GetTopLayerText()
	{
		// When no layer carries text, the method returns an empty string rather than null.
		if (GetTopLayer().Text() != null)
		{
			return GetTopLayer().Text();
		}
		string result = string.Empty;
		foreach (DrawingStyle style in GraphicsStack)
		{
			if (style.Text() != null)
			{
				result = style.Text();
				break;
			}
		}
		return result;
	}

	private void SetTopLayerText(string value)
	{
		GetTopLayer().OutlineStyle(value);
	}

	private float GetTopLayerWidth()
	{
		// The fallback searches for the first layer whose Text() is non-null and takes that
		// layer's Width(). A layer with a width but no text is skipped. The result is 0 when no
		// layer has text.
		if (GetTopLayer().Text() != null)
		{
			return GetTopLayer().Width();
		}
		float result = 0f;
		foreach (DrawingStyle style in GraphicsStack)
		{
			if (style.Text() != null)
			{
				result = style.Width();
				break;
			}
		}
		return result;
	}

	private void SetTopLayerOffset(float value)
	{
		GetTopLayer().OutlineStyle(value);
	}

	private float GetTopLayerExtent()
	{
		// This uses the same text-keyed lookup as GetTopLayerWidth, but returns Height().
		if (GetTopLayer().Text() != null)
		{
			return GetTopLayer().Height();
		}
		float result = 0f;
		foreach (DrawingStyle style in GraphicsStack)
		{
			if (style.Text() != null)
			{
				result = style.Height();
				break;
			}
		}
		return result;
	}

	private void SetTopLayerExtent(float value)
	{
		GetTopLayer().FillStyle(value);
	}

	private RenderState GetPageBox()
	{
		return pageBox;
	}

	private void SetPageBox(RenderState value)
	{
		pageBox = value;
	}

	private AffineTransform GetTopTransform()
	{
		return GetTopLayer().Anchor;
	}

	private void SetTopTransform(AffineTransform value)
	{
		GetTopLayer().Anchor = value;
	}

	private AffineTransform GetTopPivot()
	{
		return GetTopLayer().Pivot;
	}

	private void SetTopPivot(AffineTransform value)
	{
		GetTopLayer().Pivot = value;
	}

	private AffineTransform GetTopScale()
	{
		return GetTopLayer().Origin;
	}

	private void SetTopScale(AffineTransform value)
	{
		GetTopLayer().Origin = value;
	}

	private AffineTransform GetTopOffset()
	{
		return GetTopLayer().Handle;
	}

	private void SetTopOffset(AffineTransform value)
	{
		GetTopLayer().Handle = value;
	}

	private AffineTransform GetTopRotation()
	{
		return GetTopLayer().Guide;
	}

	private void SetTopRotation(AffineTransform value)
	{
		GetTopLayer().Guide = value;
	}

	private Matrix GetTopMatrix()
	{
		return GetTopLayer().Transform;
	}

	private void SetTopMatrix(Matrix value)
	{
		GetTopLayer().Transform = value;
	}

	private float GetTopFontSize()
	{
		return GetTopLayer().Zoom;
	}

	private void SetTopFontSize(float value)
	{
		GetTopLayer().Zoom = value;
	}

	private int GetTopLayerIndex()
	{
		return GetTopLayer().Layer;
	}

	private void SetTopLayerIndex(int value)
	{
		GetTopLayer().Layer = value;
	}

	private AffineTransform GetTopBase()
	{
		return GetTopLayer().Marker;
	}

	private void SetTopBase(AffineTransform value)
	{
		GetTopLayer().Marker = value;
	}

	private Matrix BuildMatrix(double m11, double m12, double m21, double m22, double offsetX, double offsetY)
	{
		if ((adjustTextScale && isFlipped) || (isTransformed && adjustTextScale))
		{
			// An offsetX outside (0, 1], or any positive SpaceMatrix.M32, is replaced by the
			// rounded ratio M31/M11. For example, M31 = 20 and M11 = 10 give 2. If M11 is zero the
			// ratio is infinite, so the inverse ratio is used instead.
			if (offsetX <= 0.0 || offsetX > 1.0 || SpaceMatrix.M32() > 0.0)
			{
				offsetX = System.Math.Round(SpaceMatrix.M31() / SpaceMatrix.M11());
				if (double.IsInfinity(offsetX))
				{
					offsetX = System.Math.Round(SpaceMatrix.M11() / SpaceMatrix.M31());
				}
			}
			// A positive M32 divides offsetY, so 30 over 15 gives 2. A negative M32 changes
			// offsetY only when it divides evenly, and then the sign is flipped: 30 with -10 gives
			// 3.
			if (SpaceMatrix.M32() > 0.0)
			{
				offsetY /= SpaceMatrix.M32();
			}
			else if (SpaceMatrix.M32() < 0.0 && offsetY % SpaceMatrix.M32() == 0.0)
			{
				offsetY = -(offsetY / SpaceMatrix.M32());
			}
		}
		// The new transform is multiplied by the top layer's current Anchor, and the product
		// replaces that Anchor. Repeated calls therefore compound.
		SetTopTransform(new AffineTransform(m11, m12, m21, m22, offsetX, offsetY) * GraphicsStack.ToArray()[0].Anchor);
		// The six double components are narrowed to float for System.Drawing, which can lose
		// precision.
		return new Matrix((float)GetTopTransform().M11(), (float)GetTopTransform().M12(), (float)GetTopTransform().M21(), (float)GetTopTransform().M22(), (float)GetTopTransform().M31(), (float)GetTopTransform().M32());
	}

	private void ApplyTransformParts(double m11, double m12, double m21, double m22, double offsetX, double offsetY)
	{
		// The same six values are stored as both the top layer's Origin and its Pivot.
		AffineTransform transform = new AffineTransform();
		transform.SetM11(m11);
		transform.SetM12(m12);
		transform.SetM21(m21);
		transform.SetM22(m22);
		transform.SetM31(offsetX);
		transform.SetM32(offsetY);
		SetTopScale(transform);
		SetTopPivot(transform);
	}

	private void ResetTransform()
	{
		// This translates by (0, extent), where extent is the Height() of the nearest layer that
		// carries text.
		ApplyTranslation(0.0, (double)GetTopLayerExtent());
	}

	private AffineTransform BuildLineTransform(bool keepOrientation)
	{
		AffineTransform transform = new AffineTransform();
		// Zoom acts as a percentage of the width. A width of 12 with Zoom 100 gives 12, and with
		// Zoom 50 gives 6.
		transform.SetM11((double)(GetTopLayerWidth() * (GetTopFontSize() / 100f)));
		// Without keepOrientation the vertical axis is flipped and shifted by the width. With
		// width 12 and layer index 3, the result is M22 = -12 and M32 = 15, instead of 12 and 3.
		transform.SetM22(keepOrientation ? (double)GetTopLayerWidth() : -(double)GetTopLayerWidth());
		transform.SetM32(keepOrientation ? (double)GetTopLayerIndex() : (double)(GetTopLayerWidth() + (float)GetTopLayerIndex()));
		// The line transform is applied first, then the pivot, then the top transform.
		return transform * GetTopPivot() * GetTopTransform();
	}

	private AffineTransform BuildBaseTransform()
	{
		// This matches the flipped branch of BuildLineTransform but leaves out the pivot, so only
		// the top transform is composed.
		AffineTransform transform = new AffineTransform();
		transform.SetM11((double)(GetTopLayerWidth() * (GetTopFontSize() / 100f)));
		transform.SetM22((double)(-(double)GetTopLayerWidth()));
		transform.SetM32((double)(GetTopLayerWidth() + (float)GetTopLayerIndex()));
		return transform * GetTopTransform();
	}

	private void ApplyTranslation(double x, double y)
	{
		// This builds a pure translation matrix with an identity linear part.
		AffineTransform transform = new AffineTransform();
		transform.SetM11(1.0);
		transform.SetM12(0.0);
		transform.SetM31(x);
		transform.SetM21(0.0);
		transform.SetM22(1.0);
		transform.SetM32(y);
		AffineTransform translation = transform;
		// The translation is combined with the current pivot, and the product becomes both the new
		// Origin and the new Pivot. Successive calls therefore accumulate on top of each other.
		SetTopScale(transform = translation * GetTopPivot());
		SetTopPivot(transform);
	}

	private float ParseNumber(string text)
	{
		// InvariantCulture makes "1.5" parse the same on every system locale. Malformed text
		// throws a FormatException, and null throws an ArgumentNullException.
		return float.Parse(text, CultureInfo.InvariantCulture.NumberFormat);
	}
}
