/*
 * Draws the elements of one fixed page onto a PDF page canvas. RenderCanvas walks canvases
 * recursively and hands each path to RenderPath and each glyph run to RenderGlyphs, and visual
 * brushes loop back into the same three methods. Path strings become BezierPath objects through
 * ParsePathData, with arcs turned into bezier runs by GetArc. SetMergeTransfrom resolves brush,
 * geometry and transform references in the current canvas, then its ancestors, then the page
 * resources. Drawing calls bracket their work with PushState and RestoreState on the shared
 * canvas, and several instance fields carry results from one call into the next, so call order
 * matters.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.IO;

/// <summary>
/// One instance renders into a single page; every rendering method shares the canvas taken from
/// that page in the constructor, and because fields carry state between calls, rendering calls must
/// not interleave.
/// </summary>
internal sealed class FixedPageRenderer : IDisposable
{
	#region Declaration

	/// <summary>
	/// Canvas of _page, fetched once in the constructor; every draw, clip, transform and state push
	/// goes through it.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private PageCanvas _graphics;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private PdfPage4 _page;
	/// <summary>
	/// Converter created with 96 dpi; ConvertAsSizeF and TransformPoint send every coordinate, size
	/// and thickness through it.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private DpiConverter _unitConvertor;
	/// <summary>
	/// Source package: page parts, resource dictionaries, images, font bytes and the font cache.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private PackageReader _package;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool _isPolyline;
	/// <summary>
	/// Last matrix applied by SetRenderTransform; RenderPath scales hyperlink rectangles by its
	/// elements 0 and 3 and creates no link while it is null.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private MatrixTransform3 _nextMatrix;
	/// <summary>
	/// Canvas currently being rendered; RenderCanvas sets it and restores its parent afterwards,
	/// and SetMergeTransfrom starts resource lookups here.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private CanvasElement _canvas;
	/// <summary>
	/// Converted y of the last glyph origin; RenderGlyphs compares it with the page height to
	/// choose between placed text items and plain DrawString calls.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private float _textY;
	/// <summary>
	/// Reset at every ParsePathData call and set when the parsed data held an L or l command;
	/// RenderGlyphs reads it right after parsing a clip.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool _inPdfPageTemplate;
	/// <summary>
	/// Supplied through SetFontContext; SetFont calls IsVisible on it for every font, so it must be
	/// set before any glyphs are rendered.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private FlagHolder _fontContext;
	/// <summary>
	/// Incremented each time RenderPath handles an image brush fill; once nonzero, RenderGlyphs
	/// folds the render transform's scale into the glyph origin and size instead of applying the
	/// transform.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private int _isKey;
	/// <summary>
	/// Comma splitter for six-number matrix strings.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private char[] _seperator = new char[] { ',' };
	/// <summary>
	/// Opacities of the enclosing canvases during RenderCanvas recursion; their product scales the
	/// opacity of each child path or glyph run.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private System.Collections.Generic.List<float> _opacityList = new System.Collections.Generic.List<float>();
	#endregion

	#region Public Methods

	/// <summary>
	/// Initializes a new instance of the <see cref="FixedPageRenderer"></see> class.
	/// </summary>
	/// <param name="pdfSvg">The page that receives the rendered content.</param>
	/// <param name="package">The package that holds the page parts and resources.</param>
	internal FixedPageRenderer(PdfPage4 pdfSvg, PackageReader package)
	{
		// Only the page is checked; a null package fails later, at the first resource, image or
		// font lookup that uses it.
		if (pdfSvg == null)
		{
			throw new ArgumentNullException("pdfSvg");
		}

		this._page = pdfSvg;
		// All later drawing, clipping and transforms target this one canvas of the given page.
		this._graphics = pdfSvg.GetCanvas();
		this._unitConvertor = new DpiConverter(96f);
		this._package = package;
	}

	#endregion

	#region Internal Accessors
	internal PageCanvas GetGraphics()
	{
		return this._graphics;
	}

	/// <summary>
	/// The collection comes from PdfDocument2 and is not owned by this renderer; GetFontFamilyIndex
	/// scans it.
	/// </summary>
	internal PrivateFontCollection GetPrivateFonts()
	{
		return PdfDocument2.GetPrivateFonts();
	}

	internal FlagHolder GetFontContext()
	{
		return this._fontContext;
	}

	internal void SetFontContext(FlagHolder context)
	{
		this._fontContext = context;
	}

	#endregion

	#region Internal Methods

	/// <summary>
	/// Draws the glyphs element to the page graphics.
	/// </summary>
	/// <param name="canvas">The glyphs element to draw.</param>
	internal void RenderGlyphs(GlyphsElement canvas)
	{
		// This state is restored on every exit path below, including the early return after
		// per-character drawing.
		RenderContext state = this._graphics.PushState();

		// Render Opacity
		if (canvas.Opacity < 1)
		{
			// Opacity values reach the canvas through WriteFontSize; RenderCanvas and RenderPath
			// pass their opacities the same way.
			this.GetGraphics().WriteFontSize((float)canvas.Opacity);
		}

		// Render Transform 
		if (canvas.RenderTransform != null)
		{
			string transform = canvas.RenderTransform;
			// The transform is applied to the canvas when no image fill has been rendered yet
			// (_isKey is 0) or when the origin is 0,0; otherwise only its scale is folded into the
			// glyph values.
			if (this._isKey == 0 || canvas.OriginX == 0 && canvas.OriginY == 0)
			{
				this.SetRenderTransform(transform);
			}
			else
			{
				// Example: matrix 2,0,0,2,10,10 with origin 5,3 and em size 12 gives origin 10,6
				// and em size 24; the translation and skew parts are dropped.
				float[] matrix = this.SetRenderTransformValue(transform).Elements;

				canvas.OriginX = canvas.OriginX * matrix[0];
				canvas.OriginY = canvas.OriginY * matrix[3];
				canvas.FontRenderingEmSize = canvas.FontRenderingEmSize * matrix[0];
			}
		}

		// Render GlyphsTransform
		RenderContext glyphState = null;
		if (canvas.GlyphsRenderTransform != null)
		{
			// A second state is pushed for the glyph-specific transform; it is restored before
			// the outer state.
			glyphState = this._graphics.PushState();
			this.SetRenderTransform(canvas.GlyphsRenderTransform.MatrixTransform.Matrix);
		}

		this._graphics.UseAutoSize = false;

		if (canvas.UnicodeString != null)
		{
			// A zero or negative em size draws nothing, but the states pushed above are still
			// restored.
			if (canvas.FontRenderingEmSize > 0)
			{
				PointF p = new PointF(this.ConvertAsSizeF(canvas.OriginX),
					this.ConvertAsSizeF(canvas.OriginY));
				// Kept in a field so the Indices branch below can compare the converted origin
				// with the page height.
				this._textY = p.Y;

				MeasuredText font = this.SetFont(canvas);
				Paragraph2 metrics = new Paragraph2();
				float ascent = font.GetContainer().GetAscent(metrics);
				float descent = font.GetContainer().GetDescent(metrics);

				// Sideways text keeps its origin; other text is moved up by the font's ascent plus
				// descent before drawing.
				if (!canvas.IsSideways)
					p.Y -= (ascent + descent);
				RenderContext state1 = null;

				// Render Simulations
				if (canvas.StyleSimulations == FontStyleSimulation.ItalicSimulation ||
					canvas.StyleSimulations == FontStyleSimulation.BoldItalicSimulation)
				{
					// Italic and bold simulation are both skipped for fonts whose container name
					// contains Arabic.
					if (!(font.GetContainer().Name.Contains("Arabic")))
					{
						state1 = this._graphics.PushState();
						// The origin becomes the canvas position and the draw point is reset to
						// 0,0, so later draws are relative to it, with SetTextOffset(0, -10)
						// applied inside this extra state.
						this._graphics.MoveTo(p.X, p.Y);
						this._graphics.SetTextOffset(0, -10);
						p = PointF.Empty;
					}
				}
				// Brush from the Fill string, either a colour or a resource key; null when the
				// glyphs have no Fill attribute.
				CloneableNode imageBrush = SetBrush(canvas.Fill);
				if (canvas.Fill != null && !canvas.Fill.Contains(StringResolver.Decode(-76001193)))
				{
					DeviceColor color = new DeviceColor(ColorTranslator.FromHtml(canvas.Fill));
					// An alpha below 255 becomes a 0..1 opacity; for example alpha 128 gives
					// 128/255, about 0.502.
					if (color.GetAlphaByte() != 255)
					{
						float opacity = color.GetAlphaByte() / 255f;
						this.GetGraphics().WriteFontSize(opacity);
					}
				}
				Pen2 pen = null;
				bool isStroke = false;

				// The nested GlyphsFill is consulted only when no Fill string exists; image or
				// visual brushes there leave imageBrush null.
				if (canvas.Fill == null && canvas.GlyphsFill != null)
				{
					if (canvas.GlyphsFill.Item is SolidColorBrushElement)
					{
						imageBrush = new ColorStyle(new DeviceColor(this.SetColor((canvas.GlyphsFill.Item as SolidColorBrushElement).Color)));
					}
					else if (canvas.GlyphsFill.Item is LinearGradientBrushElement)
					{
						imageBrush = this.SetBrush(canvas.GlyphsFill.Item as LinearGradientBrushElement);
					}
					else if (canvas.GlyphsFill.Item is RadialGradientBrushElement)
					{
						imageBrush = this.SetBrush(canvas.GlyphsFill.Item as RadialGradientBrushElement);
					}
				}

				// Bold simulation outlines the glyphs with a pen made from the fill brush, given
				// 0.3 through DashScale, and drawing then uses the pen-and-brush DrawString
				// overloads.
				if (canvas.StyleSimulations == FontStyleSimulation.BoldSimulation ||
					 canvas.StyleSimulations == FontStyleSimulation.BoldItalicSimulation)
				{
					if (!font.GetContainer().Name.Contains("Arabic"))
					{
						isStroke = true;
						pen = new Pen2(imageBrush);
						pen.DashScale(0.3f);
					}
				}

				// A clip is applied only when it has no line segments (_inPdfPageTemplate is false
				// after parsing it) or when its first four points have x values x0, x1, x1, x0
				// with x1 different from x0.
				if (canvas.Clip != null)
				{
					BezierPath clippath = this.ParsePathData(canvas.Clip);
					float top = 0;
					float left = 0;
					float right = 0;

					// Only points 1 to 3 are read: top, left and right hold the x values of points
					// 1, 2 and 3.
					for (int i = 0; i < clippath.GetPoints().Length; i++)
					{
						if (i == 1)
						{
							top = clippath.GetPoints()[i].X;
						}
						else if (i == 2)
						{
							left = clippath.GetPoints()[i].X;
						}
						else if (i == 3)
						{
							right = clippath.GetPoints()[i].X;
						}
					}
					// Example: clip points (0,0), (100,0), (100,50), (0,50) give x values 0, 100,
					// 100, 0, so the clip is applied even though it was built from line segments.
					if (clippath.GetPoints()[0].X != top &&
						top == left && right == clippath.GetPoints()[0].X || !this._inPdfPageTemplate)
					{
						this._graphics.ClipPath(clippath);
					}
				}
				// One locked paragraph format is shared by every draw of this run.
				Paragraph2 format = new Paragraph2();
				format.SetLocked(true);

				// Per-character placement is used only for Indices that contain a comma and none
				// of the listed substrings.
				if (canvas.Indices != null && canvas.Indices.Contains(",")
					&& !canvas.Indices.Contains(";") && !canvas.Indices.Contains("next())")
					&& !canvas.Indices.Contains("1,") && !canvas.Indices.Contains("1,17")
					&& !canvas.Indices.Contains("1,16") && !canvas.Indices.Contains("1,106"))

				{
					// Runs when the origin lies above the page height, or whenever a render
					// transform exists.
					if (_textY < this._page.GetPageSize().Height || canvas.RenderTransform != null)
					{
						// Indices containing ';' were excluded above, so this split always yields
						// a single entry: only the first character is positioned by its advance
						// and the rest is drawn as one string after the loop.
						string[] indices = canvas.Indices.Split(';');
						LabelElement formattedText = new LabelElement();
						PlacedItem placedItem = null;
						float width = 0;

						// Guards canvas.UnicodeString[i] below, since there are never more entries
						// than characters.
						if (indices.Length > 0 && indices.Length <= canvas.UnicodeString.Length)
						{
							for (int i = 0; i < indices.Length; i++)
							{
								formattedText.Text(canvas.UnicodeString[i].ToString());
								formattedText.Encoding(font);
								formattedText.Format(imageBrush);
								if (isStroke)
								{
									formattedText.Fill(pen);
								}
								formattedText.Layout(format);

								// From the second character on, x continues from the previous
								// placed item: its left edge plus the advance width when one was
								// given, otherwise its right edge.
								if (placedItem != null)
								{
									if (width != 0)
									{
										p.X = placedItem.Bounds().Left + width;
									}
									else
									{
										p.X = placedItem.Bounds().Right;
									}
								}
								width = 0;
								this._graphics.UseAutoSize = false;
								if (indices[i].Length > 0 && indices[i].Contains(","))
								{
									// An entry of the form index,advance keeps the advance, and
									// width = advance × em size / 100, then converted; for example
									// advance 50 at em size 20 gives 10 before conversion.
									indices[i] = indices[i].Split(',')[1];
									width = (float)(ParseFloat(indices[i]) * canvas.FontRenderingEmSize / 100d);
									width = this.ConvertAsSizeF((double)width);
								}
								// When the advance is wider than the glyph, the character is laid
								// out in a box of that width and the loop continues without
								// drawing it a second time.
								if (width > 0 && width > font.MeasureChar(canvas.UnicodeString[i], format))
								{
									if (_textY < this._page.GetPageSize().Height)
									{
										placedItem = formattedText.CreateSized(this._page, p, width, new ImageDescriptor());
										continue;
									}
								}
								// Origins at or below the page height fall back to DrawString and
								// advance x by the width themselves.
								if (_textY < this._page.GetPageSize().Height)
								{
									placedItem = formattedText.Draw(this._page, p);
								}
								else
								{
									this._graphics.DrawString(formattedText.Text(), font, pen, imageBrush, p, format);
									p.X += width;
								}
							}
							if (width > 0 && placedItem != null)
							{
								p.X = placedItem.Bounds().X + width;
								width = 0;
							}
							else if (placedItem != null)
							{
								p.X = placedItem.Bounds().Right;
							}
							// Characters after the individually placed ones are drawn in one call
							// from the updated x.
							string str = canvas.UnicodeString.Substring(indices.Length);

							if (isStroke == false)
							{
								this._graphics.DrawString(str, font, imageBrush, p, format);
							}
							else
							{
								this._graphics.DrawString(str, font, pen, imageBrush, p, format);
							}
							if (state1 != null)
							{
								this._graphics.RestoreState(state1);
								state1 = null;
							}
							if (glyphState != null)
							{
								this._graphics.RestoreState(glyphState);
							}
							if (state != null)
							{
								this._graphics.RestoreState(state);
							}
							// Early return, so the generic drawing below does not draw the run
							// again.
							return;
						}
					}
				}
				if (canvas.IsSideways == true)
				{
					// Each character is drawn on its own with x and y swapped: x becomes -p.Y
					// minus half the glyph width, y becomes p.X, and p.X advances by the converted
					// glyph height; SetLeading(90) afterwards undoes SetLeading(-90).
					this._graphics.SetLeading(-90f);
					foreach (char chr in canvas.UnicodeString.ToCharArray())
					{
						ParagraphLayout layout = new ParagraphLayout();
						string str = chr.ToString();
						TextLayout3 glyphtext = layout.LayoutTextInSize(str, font, format, default(SizeF));
						PointF sidewaysPoint = p;

						this._graphics.UseAutoSize = false;
						sidewaysPoint.X = -p.Y - glyphtext.GetSize().Width / 2f;
						sidewaysPoint.Y = p.X;
						if (isStroke == false)
						{
							this._graphics.DrawString(chr.ToString(), font, imageBrush, sidewaysPoint, format);
						}
						else
						{
							this._graphics.DrawString(chr.ToString(), font, pen, imageBrush, sidewaysPoint, format);
						}
						p.X += this.ConvertAsSizeF((double)glyphtext.GetSize().Height);
					}
					this._graphics.SetLeading(90f);
				}
				else if (isStroke == false)
				{
					// A run starting with U+2062 is drawn without that first character.
					if (canvas.UnicodeString.StartsWith("\u2062"))
					{
						string unicodeString = canvas.UnicodeString.Substring(1);
						this._graphics.DrawString(unicodeString, font, imageBrush, p, format);
					}
					else
					{
						this._graphics.DrawString(canvas.UnicodeString, font, imageBrush, p, format);
					}

				}
				else
				{
					if (canvas.UnicodeString.StartsWith("\u2062"))
					{
						string unicodeString = canvas.UnicodeString.Substring(1);
						this._graphics.DrawString(unicodeString, font, pen, imageBrush, p, format);
					}
					else
					{
						this._graphics.DrawString(canvas.UnicodeString, font, pen, imageBrush, p, format);
					}
				}
				// The italic-simulation state is restored before the outer state.
				if (state1 != null)
				{
					this._graphics.RestoreState(state1);
					state1 = null;
				}
			}
		}
		if (glyphState != null)
		{
			this._graphics.RestoreState(glyphState);
		}
		if (state != null)
		{
			this._graphics.RestoreState(state);
		}
	}

	/// <summary>
	/// Converts the specified path data to a <see cref="BezierPath"/> object.
	/// </summary>
	/// <param name="pathdata">The path data.</param>
	/// <returns>A <see cref="BezierPath"/> object that represents the converted path.</returns>
	internal BezierPath ParsePathData(string pathdata)
	{
		// Cleared on every call, so the flag reflects only the most recent path data, including
		// clip parses.
		this._inPdfPageTemplate = false;
		// Null data returns null; RenderPath relies on that to fall back to PathData geometry.
		if (pathdata == null)
		{
			return null;
		}

		// Data containing this marker is treated as a resource key: a PathGeometry with a Figures
		// string is parsed as text below, otherwise its figure elements are built by SetPath.
		if (pathdata.Contains(StringResolver.Decode(-76001193)))
		{
			PathGeometryElement path = this.SetMergeTransfrom(pathdata) as PathGeometryElement;
			if (path.Figures != null)
			{
				pathdata = path.Figures;
			}
			else
			{
				return this.SetPath(path);
			}
		}
		pathdata = pathdata.Trim();

		GraphicsPath myPath;
		TextScanner2 parser = new TextScanner2(pathdata);
		parser.Position(0);
		char seg;
		PointF lastPosition = PointF.Empty;
		PointF lastControl = PointF.Empty;
		myPath = new GraphicsPath();
		// Reads one command letter at a time; letters without a case below are ignored.
		while ((seg = parser.NextDelimiter()) != 0)
		{
			switch (seg)
			{
				case 'F':
					{
						// F0 selects even-odd (Alternate) filling; any other number selects
						// nonzero (Winding).
						if (parser.TryReadNumber(out float fillRule))
						{
							myPath.FillMode = fillRule == 0f ? FillMode.Alternate : FillMode.Winding;
						}
						break;
					}
				case 'M':
					{
						// M starts a new figure and clears lastControl, so the next L or C starts
						// from this point.
						if (parser.TryReadPoint(out PointF p))
						{
							myPath.StartFigure();
							lastPosition = this.TransformPoint(p);
							lastControl = PointF.Empty;
						}
						break;
					}
				case 'L':
				case 'l':
					{
						this._inPdfPageTemplate = true;
						// Lines start at lastControl when it is set, else at lastPosition; each
						// point read continues the polyline and becomes the new lastControl.
						PointF Start = (lastControl != PointF.Empty) ? lastControl : lastPosition;
						PointF p;
						while (parser.TryReadPoint(out p))
						{
							PointF end = this.TransformPoint(p);
							if (seg == 'l')
							{
								end = new PointF(Start.X + end.X, Start.Y + end.Y);
							}
							myPath.AddLine(Start, end); 
							Start = lastControl = end;
						}
						break;
					}
				case 'C':
					{
						// The start point plus all following points; AddBeziers needs 1 + 3n
						// points, for example a start and two triples give 7, so any other count
						// is drawn as straight lines.
						List<PointF> points1 = new List<PointF>();
						if (lastControl != PointF.Empty)
						{
							points1.Add(lastControl);
						}
						else
						{
							points1.Add(lastPosition);
						}

						//Control points are consecutive sets of two points
						PointF[] BezierPoints = null;
						while (parser.TryReadPoints(out BezierPoints))
						{
							foreach (PointF point in BezierPoints)
							{
								points1.Add(TransformPoint(point));
							}
						}
						if ((points1.Count - 1) % 3 == 0)
						{
							myPath.AddBeziers(points1.ToArray());
						}
						else
						{
							myPath.AddLines(points1.ToArray());
						}
						// The last point becomes the start of the next segment.
						lastControl = points1[points1.Count - 1];
						points1.Clear();
						break;
					}
				case 'H':
					{
						//Get the X co-ordinate
						if (parser.TryReadNumber(out float am))
						{
							// H moves to an absolute x and keeps y; h below adds to x instead.
							// Both start from the current point.
							float ax = this.ConvertAsSizeF(am);
							PointF current = (lastControl != PointF.Empty) ? lastControl : lastPosition;
							myPath.AddLine(current, new PointF(ax, current.Y));
							lastControl = lastPosition = new PointF(ax, current.Y);
						}
						break;
					}
				case 'V':
					{
						//Get the Y co-ordinate
						if (parser.TryReadNumber(out float ay))
						{
							float aw = this.ConvertAsSizeF(ay);
							PointF current = (lastControl != PointF.Empty) ? lastControl : lastPosition;
							myPath.AddLine(current, new PointF(current.X, aw));
							lastControl = lastPosition = new PointF(current.X, aw);
						}
						break;
					}
				case 'h':
					{
						//Get the X co-ordinate
						if (parser.TryReadNumber(out float an))
						{
							float av = this.ConvertAsSizeF(an);
							PointF current = (lastControl != PointF.Empty) ? lastControl : lastPosition;
							myPath.AddLine(current, new PointF(current.X + av, current.Y));
							lastControl = lastPosition = new PointF(current.X + av, current.Y);
						}
						break;
					}
				case 'v':
					{
						//Get the Y co-ordinate
						if (parser.TryReadNumber(out float au))
						{
							float at = this.ConvertAsSizeF(au);
							PointF current = (lastControl != PointF.Empty) ? lastControl : lastPosition;
							myPath.AddLine(current, new PointF(current.X, current.Y + at));
							lastControl = lastPosition = new PointF(current.X, current.Y + at);
						}
						break;
					}
				case 'A':
					{
						// A reads the radii point, the rotation angle, the large-arc flag, the
						// sweep flag and the end point; radii and end are converted, the angle is
						// not, and a sweep flag of 1 becomes sweep false in GetArc.
						if (parser.TryReadPoint(out PointF am))
						{
							float am1;
							parser.TryReadNumber(out am1);
							float rotate;
							parser.TryReadNumber(out rotate);
							float am2;
							parser.TryReadNumber(out am2);
							parser.TryReadPoint(out PointF end);
							am = this.TransformPoint(am);
							end = this.TransformPoint(end);
							if (lastControl != PointF.Empty)
							{
								lastPosition = lastControl;
							}
							List<PointF> points = this.GetArc(lastPosition, end, am.X, am.Y, am1, (rotate == 1), !(am2 == 1));
							if (points.Count == 0)
							{
								myPath.AddLine(lastPosition, end);
								lastPosition = end;
							}
							myPath.AddBeziers(points.ToArray());
							// The arc end becomes both lastPosition and lastControl.
							lastControl = lastPosition = points[points.Count - 1];
							points.Clear();
						}
						break;
					}
				case 'Z':
				case 'z':
					{
						// Z at the end of the data closes every open figure; elsewhere it closes
						// only the current one.
						if (parser.ReachedEnd())
						{
							myPath.CloseAllFigures();
						}
						else
						{
							myPath.CloseFigure();
						}
						break;
					}
			}
		}
		// Parsed points are copied into a BezierPath with the matching fill rule; data that
		// produced no points yields an empty BezierPath rather than null.
		if (myPath.PathData.Points.Length > 0)
		{
			BezierPath path = new BezierPath(myPath.PathPoints, myPath.PathTypes);
			path.SetLineStyle(myPath.FillMode == FillMode.Alternate ? FillMode2.Alternate : FillMode2.Winding);
			path.CloseFigures();
			return path;
		}
		return new BezierPath();

	}

	/// <summary>
	/// Approximates an elliptical arc by bezier points.
	/// </summary>
	/// <returns>The start point followed by the bezier points of the arc.</returns>
	private List<PointF> GetArc(PointF StartPoint, PointF EndPoint, float radx, float rady, double angle, bool largeArc, bool sweep)
	{
		// Endpoint-to-centre arc conversion: the half chord is rotated by minus the angle and
		// divided by the radii, giving a unit-circle space where the start and end vectors elem1
		// and elem2 lie on the unit circle, and matrix maps that space back to page coordinates.
		// The list holds the start point, three points per bezier segment and the exact end point,
		// so 1 + 3n entries as AddBeziers requires.
		double x1dash, y1dash, cx, cy, g;
		double theta, deltaTheta, cos, sin, nextTheta;
		double angle2;

		List<PointF> points = new List<PointF>();
		points.Add(StartPoint);

		bool radiusCheck = false;

		// Half of the chord vector from start to end.
		x1dash = (0 + (EndPoint.X - StartPoint.X)) / 2;
		y1dash = (0 + (EndPoint.Y - StartPoint.Y)) / 2;

		angle = (-angle) * (Math.PI / 180);

		cos = Math.Cos((double)angle);
		sin = Math.Sin((double)angle);

		g = x1dash * cos - y1dash * sin;

		y1dash = x1dash * sin + y1dash * cos;

		x1dash = g;
		x1dash /= radx;
		y1dash /= rady;

		g = (x1dash * x1dash) + (y1dash * y1dash);

		// Check radius
		if (g > 1)
		{
			// A squared length above 1 means the radii cannot reach both ends, so they are scaled
			// up by its square root and the centre sits at the chord midpoint. Example: half chord
			// 2 with radius 1 gives g = 4, the radii become 2 and the arc is a half ellipse.
			g = Math.Sqrt(g);
			radx *= (float)g;
			rady *= (float)g;

			cx = cy = 0;
			radiusCheck = true;
			x1dash /= g;
			y1dash /= g;
		}
		else
		{
			// Otherwise the centre is offset perpendicular to the chord by sqrt((1 - g) / g), on
			// the side chosen by whether sweep equals largeArc; for example g = 0.5 gives an
			// offset of 1.
			g = Math.Sqrt((1.0 - g) / g);
			if (sweep == largeArc)
			{
				cx = (-g * y1dash);
				cy = (g * x1dash);
			}
			else
			{
				cx = (g * y1dash);
				cy = (-g * x1dash);
			}
		}

		PointF elem1 = new PointF((float)(-x1dash - cx), (float)(-y1dash - cy));
		PointF elem2 = new PointF((float)(x1dash - cx), (float)(y1dash - cy));

		// With enlarged radii the centre offset is 0; otherwise it is rotated and scaled back into
		// page space and added to the chord midpoint in the matrix translation.
		angle2 = radiusCheck ? 0 : cos * radx * cx + sin * radx * cy;

		double angle3 = radiusCheck ? 0 : -sin * rady * cx + cos * rady * cy;

		Matrix matrix = new Matrix((float)cos * radx, (float)-sin * radx,
								(float)sin * rady, (float)cos * rady,
								(float)angle2 + (EndPoint.X + StartPoint.X) / 2,
								(float)angle3 + (EndPoint.Y + StartPoint.Y) / 2);

		// GetPoint splits the swept angle into drawCount equal steps and returns the cosine and
		// sine of one step.
		GetPoint(elem1, elem2, largeArc, sweep, out theta, out nextTheta, out int drawCount);
		// PointValue gives the bezier handle length for one step on the unit circle,
		// 4/3·tan(step/4); it is negated for sweep so the tangents follow the reverse direction.
		deltaTheta = PointValue(theta, 1);
		if (sweep)
			deltaTheta = -deltaTheta;

		float sinX2 = (float)-deltaTheta * elem1.Y;
		float sinY2 = (float)deltaTheta * elem1.X;

		// Each pass rotates elem1 by one step; the two control points are the previous point plus
		// its tangent and the new point minus its tangent, all mapped to page space.
		for (int pointCount = 1; pointCount < drawCount; pointCount++)
		{
			PointF drawPoint1 = new PointF((float)(elem1.X * theta - elem1.Y * nextTheta),
				(float)(elem1.X * nextTheta + elem1.Y * theta));

			PointF drawPoint2 = new PointF((float)-deltaTheta * drawPoint1.Y,
				(float)deltaTheta * drawPoint1.X);

			PointF root = new PointF(elem1.X + sinX2, elem1.Y + sinY2);
			PointF sinePoint = new PointF(drawPoint1.X - drawPoint2.X, drawPoint1.Y - drawPoint2.Y);

			PointF[] points1 = new PointF[]
				{
					root,
					sinePoint,
					drawPoint1
				};

			matrix.TransformPoints(points1);
			points.AddRange(points1);
			elem1 = drawPoint1;
			sinX2 = drawPoint2.X;
			sinY2 = drawPoint2.Y;
		}
		// The last segment ends at elem2, and the caller's EndPoint is appended untransformed so
		// the arc ends exactly on it.
		PointF drawPoint3 = new PointF((float)-deltaTheta * elem2.Y,
			(float)deltaTheta * elem2.X);

		PointF root1 = new PointF(elem1.X + sinX2, elem1.Y + sinY2);
		PointF sinePoint1 = new PointF(elem2.X - drawPoint3.X, elem2.Y - drawPoint3.Y);
		PointF[] lastPoints = new PointF[] { root1, sinePoint1 };
		matrix.TransformPoints(lastPoints);
		points.AddRange(lastPoints);
		points.Add(new PointF(EndPoint.X, EndPoint.Y));
		return points;
	}

	private void GetPoint(PointF ele1, PointF ele2, bool getLargeArc, bool isSweep, out double adjustedTheta, out double adjustedAngle, out int num)
	{
		// Dot and cross product of two unit vectors, that is the cosine and sine of the angle
		// between them. Segments: 1 for a small arc up to 90°, 2 for a small arc above 90°, 3 for
		// a large arc above 90°, 4 for a large arc otherwise.
		adjustedTheta = ele1.X * ele2.X + ele1.Y * ele2.Y;
		adjustedAngle = ele1.X * ele2.Y - ele1.Y * ele2.X;

		if (adjustedTheta >= 0)
		{
			if (getLargeArc)
			{
				num = 4;
			}
			else
			{
				num = 1;
				// With one segment the dot and cross products already are the step's cosine and
				// sine, so no trigonometry is needed.
				return;
			}
		}
		else if (getLargeArc)
		{
			num = 3;
		}
		else
		{
			num = 2;
		}
		// The signed angle is wrapped into 0..2π without sweep and into -2π..0 with sweep, then
		// divided into num steps; for example -90° without sweep becomes 270°, and with num 3 each
		// step is 90°.
		double x = Math.Atan2(adjustedAngle, adjustedTheta);
		if (!isSweep)
		{
			if (x < 0.0)
			{
				x += 6.283185307179586;
			}
		}
		else if (x > 0.0)
		{
			x -= 6.283185307179586;
		}
		x /= (double)num;
		adjustedTheta = Math.Cos(x);
		adjustedAngle = Math.Sin(x);
	}

	private double PointValue(double x, double y)
	{
		// Called with y = 1 and x = cos φ: num2 becomes cos²(φ/2), num3 becomes sin²(φ/2), and the
		// result is 4(1 − cos(φ/2)) / (3 sin(φ/2)) = 4/3·tan(φ/4). Example: φ = 90° gives about
		// 0.5523.
		double num = y * y;
		double result = 0.0;
		double num2 = (num + x) / 2.0;
		// A negative num2 or a non-positive num3 returns 0, which also avoids dividing by zero for
		// a zero-length step.
		if (num2 < 0.0)
		{
			return result;
		}
		double num3 = num - num2;
		if (num3 <= 0.0)
		{
			return result;
		}
		num3 = Math.Sqrt(num3);
		num2 = Math.Sqrt(num2);
		result = 4.0 * (y - num2) / 3.0;
		// Results at or below a millionth of num3 count as 0.
		if (result <= num3 * 1E-06)
		{
			result = 0.0;
		}
		else
		{
			result = 4.0 * (y - num2) / num3 / 3.0;
		}
		return result;
	}
	private void SetValidatorId()
	{
	}

	/// <summary>
	/// Set the stroke, fill, transform and so on, and draws the path.
	/// </summary>
	/// <param name="path">The path object.</param>
	internal void RenderPath(PathElement path)
	{
		// Builds the geometry first, then applies transform, dash pattern, stroke, fill, opacity
		// and clip in that order, and finally either records a hyperlink area, draws an image fill
		// directly, or paints the path with pen and brush.
		float[] dashArray = null;
		Pen2 pen = null;
		CloneableNode imageBrush = null;
		Image image = null;
		SizeF bounds = SizeF.Empty;
		RenderContext state = this.GetGraphics().PushState();
		// The Data string comes first; a null result means there is no Data attribute and the
		// PathData element is used instead.
		BezierPath pdfPath = this.ParsePathData(path.Data);

		if (pdfPath == null)
		{
			if (path.PathData != null)
			{
				pdfPath = this.SetPath(path.PathData.PathGeometry);
				if (path.PathData.PathGeometry != null)
				{
					if (path.PathData.PathGeometry.PathFigure != null)
					{
						// Several figures are rendered one per recursive call. newPath refers to
						// the same element, so its PathFigure array is replaced by each single
						// figure in turn and the element keeps only the last one afterwards.
						if (path.PathData.PathGeometry.PathFigure.Length > 1)
						{
							var strType = path.Fill;

							foreach (PathFigureElement item in path.PathData.PathGeometry.PathFigure)
							{
								PathElement newPath = path;
								newPath.Fill = strType;
								newPath.PathData.PathGeometry.PathFigure = new PathFigureElement[1];
								newPath.PathData.PathGeometry.PathFigure[0] = item;
								RenderPath(newPath);
							}
							this.GetGraphics().RestoreState(state);
							return;
						}
						// A single figure marked as not filled clears Fill, so no fill colour is
						// taken from the Fill string.
						if (!path.PathData.PathGeometry.PathFigure[0].IsFilled)
						{
							path.Fill = null;
						}
					}   
				}

			}
		}

		// Render transfrom
		if (path.RenderTransform != null)
		{
			string transform = path.RenderTransform;
			// A transform given as a resource key resolves to a MatrixTransform2 whose matrix
			// string is applied.
			if (transform.Contains(StringResolver.Decode(-76001193)))
			{
				transform = (this.SetMergeTransfrom(transform) as MatrixTransform2).Matrix;
			}
			this.SetRenderTransform(transform);
		}
		// Get the stroke style, and draw
		if (path.StrokeDashArray != null)
		{
			// Dash lengths are read as strings and each converted through ConvertAsSizeF.
			TextScanner2 parse = new TextScanner2(path.StrokeDashArray);
			parse.TryReadStrings(out string[] dashList);
			dashArray = new float[dashList.Length];
			for (int i = 0; i < dashList.Length; i++)
			{
				dashArray[i] = this.ConvertAsSizeF((double)ParseFloat(dashList[i]));
			}
		}

		if (path.Stroke != null)
		{
			// A stroke resource key is resolved into PathStroke and handled below; a colour stroke
			// builds a pen only when StrokeThickness is nonzero.
			if (path.Stroke.Contains(StringResolver.Decode(-76001193)))
			{
				path.PathStroke = this.SetMergeTransfrom(path.Stroke) as ResourceWrapper;
			}
			else if (path.StrokeThickness != 0)
			{
				//Set Thichness
				pen = new Pen2(new DeviceColor(SetColor(path.Stroke)), this.ConvertAsSizeF(path.StrokeThickness));
				// Bevel and Miter map directly and everything else maps to Round; the join is set
				// again by name further down.
				pen.EndCap(path.StrokeLineJoin == JoinStyle.Bevel ? LineJoinKind.Bevel : (path.StrokeLineJoin == JoinStyle.Miter ? LineJoinKind.Miter : LineJoinKind.Round));

				if (dashArray != null)
				{
					pen.DashStyle(DashKind.Dash);
					pen.DashPattern(dashArray);
				}
			}
		}

		if (path.PathStroke != null)
		{
			if (path.PathStroke.Item is LinearGradientBrushElement)
			{
				LinearGradientBrushElement lineBrush1 = path.PathStroke.Item as LinearGradientBrushElement;
				pen = new Pen2(this.SetBrush(lineBrush1), this.ConvertAsSizeF(path.StrokeThickness));
			}
			else if (path.PathStroke.Item is ImageBrushElement)
			{
				//Stroke Image Brush

				ImageBrushElement BoderIamge = path.PathStroke.Item as ImageBrushElement;
				// Image stroke: the image becomes a tiled pen around the rectangle from path
				// points 0, 1 and 2 (width x1 − x0, height y2 − y0), so the path is expected to be
				// a rectangle with at least three points.
				if (!string.IsNullOrEmpty(BoderIamge.Transform))
				{
					this.SetRenderTransform(BoderIamge.Transform);
				}

				// Any failure while loading or drawing the image is caught and ignored, leaving
				// this stroke undrawn.
				try
				{
					image = Image.FromStream(this._package.OpenStream(BoderIamge.ImageSource));

					SizeF imageSize1 = new SizeF(this.ConvertAsSizeF(image.Size.Width), this.ConvertAsSizeF(image.Size.Height));

					if (pdfPath != null)
					{
						bounds = new SizeF((pdfPath.EnsurePoints()[1].X - pdfPath.EnsurePoints()[0].X),
							(pdfPath.EnsurePoints()[2].Y - pdfPath.EnsurePoints()[0].Y));
					}


					LayoutItem3 imageBrush1 = new LayoutItem3(imageSize1);
					if (BoderIamge.TileMode != TileModes.None)
					{
						ImageSource2 imageBrushImage = null;
						RectangleF Viewportrectangle = RectangleF.Empty;
						RectangleF Viewboxrectangle = RectangleF.Empty;
						imageBrushImage = ImageSource2.Create(image);

						if (!string.IsNullOrEmpty(BoderIamge.Viewport))
						{
							Viewportrectangle = this.SetRectangle(BoderIamge.Viewport);
						}
						if (!string.IsNullOrEmpty(BoderIamge.Viewbox))
						{
							Viewboxrectangle = this.SetRectangle(BoderIamge.Viewbox);
						}


						// A viewport of 0.75 or less in either dimension skips tiling and
						// stretches the image over the rectangle instead.
						if (Viewportrectangle.Width > 0.75f && Viewportrectangle.Height > 0.75f)
						{
							LayoutItem3 tilingBrush = new LayoutItem3(Viewboxrectangle, this._page);
							// The tile is scaled by viewport over viewbox; for example a viewport
							// 50 wide over a viewbox 100 wide gives 0.5.
							tilingBrush.GetBuilder().ApplyScale(Viewportrectangle.Width / Viewboxrectangle.Width, Viewportrectangle.Height / Viewboxrectangle.Height);
							Viewportrectangle.X -= Viewboxrectangle.X;
							Viewportrectangle.Y -= Viewboxrectangle.Y;
							Viewportrectangle.Width = imageBrushImage.GetPixelWidth();
							Viewportrectangle.Height = imageBrushImage.GetPixelHeight();
							tilingBrush.GetBuilder().DrawImageRect(imageBrushImage, Viewboxrectangle);
							Pen2 penBrush = new Pen2(tilingBrush, (float)path.StrokeThickness);
							this.GetGraphics().StrokeRectangle(penBrush, new RectangleF(pdfPath.EnsurePoints()[0], bounds));

						}
						else
						{
							this.GetGraphics().DrawImageRect(imageBrushImage, new RectangleF(pdfPath.EnsurePoints()[0], bounds));
						}
						// Cleared for tiled brushes, so the direct image drawing at the end is
						// skipped.
						image = null;
					}
				}

				catch (Exception)
				{
				}
			}
			else if (path.PathStroke.Item is SolidColorBrushElement)
			{
				ColorStyle solidBrush1 = new ColorStyle(new DeviceColor(ColorTranslator.FromHtml((path.PathStroke.Item as SolidColorBrushElement).Color)));
				pen = new Pen2(solidBrush1, this.ConvertAsSizeF(path.StrokeThickness));
			}
			else if (path.PathStroke.Item is RadialGradientBrushElement)
			{
				RadialGradientBrushElement strokeRadiant = path.PathStroke.Item as RadialGradientBrushElement;
				pen = new Pen2(this.SetBrush(strokeRadiant), this.ConvertAsSizeF(path.StrokeThickness));
			}
			else if (path.PathStroke.Item is VisualBrushElement)
			{
				VisualBrushElement tx125Type = path.PathStroke.Item as VisualBrushElement;
				// A visual brush holding glyphs is drawn once into a tile scaled by viewport over
				// viewbox and used as a pen around the path rectangle; any other visual is drawn
				// directly through SetPath.
				if (tx125Type.VisualBrushVisual.Item is GlyphsElement)
				{
					GlyphsElement tx73Type = tx125Type.VisualBrushVisual.Item as GlyphsElement;

					bounds = new SizeF((pdfPath.EnsurePoints()[1].X - pdfPath.EnsurePoints()[0].X),
						(pdfPath.EnsurePoints()[2].Y - pdfPath.EnsurePoints()[0].Y));

					RectangleF viewport = this.SetRectangle(tx125Type.Viewport);
					RectangleF viewBox = this.SetRectangle(tx125Type.Viewbox);

					MeasuredText font = this.SetFont(tx73Type);

					LayoutItem3 tiling = new LayoutItem3(
						new SizeF(viewport.Width, viewport.Height));

					CloneableNode brush = new ColorStyle(new DeviceColor(ColorTranslator.FromHtml(tx73Type.Fill)));

					tiling.GetBuilder().ApplyScale(viewport.Width / viewBox.Width, viewport.Height / viewBox.Height);
					tiling.GetBuilder().DrawString(tx73Type.UnicodeString, font, brush, default(PointF));

					Pen2 pen1 = new Pen2(tiling, (float)path.StrokeThickness);

					this.GetGraphics().StrokeRectangle(pen1, new RectangleF(pdfPath.EnsurePoints()[0], bounds));
				}
				else
				{
					this.SetPath(tx125Type);
				}
			}
		}

		// Get the fill style, and draw
		if(path.Fill != null)
		{
			// Fill strings: a resource key is resolved into PathFill, a string with the -76001160
			// marker leaves no brush, and anything else is parsed as a colour.
			if(path.Fill.Contains(StringResolver.Decode(-76001193)))
			{
				path.PathFill = this.SetMergeTransfrom(path.Fill) as ResourceWrapper;
			}
			else if(path.Fill.Contains(StringResolver.Decode(-76001160)))
			{
				imageBrush = null;
			}
			else
			{
				Color color = SetColor(path.Fill);
				// When the fill holds the -76001162 marker the opacity is alpha/256, for example
				// alpha 128 gives 0.5; the alpha/255 step below is applied as well.
				if (path.Fill.Contains(StringResolver.Decode(-76001162)))
				{
					double opacty = color.A < 255 ? color.A / 256d : 1;
					if (opacty <1)
					{
						this.GetGraphics().WriteFontSize((float)opacty);
					}
				}

				// A fully transparent colour creates no brush, so nothing is filled.
				if(color.A != 0)
				{
					imageBrush = new ColorStyle(new DeviceColor(color));
				}
				if (color.A < 255 && color.A > 0)
				{
					float opacity = color.A / 255f;
					this.GetGraphics().WriteFontSize(opacity);
				}
			}
		}

		if (path.PathFill != null)
		{
			// Set Image  
			if (path.PathFill.Item is ImageBrushElement)
			{
				ImageBrushElement ImageBrushfill = path.PathFill.Item as ImageBrushElement;
				// Counts image fills; once it is nonzero RenderGlyphs changes how it applies
				// render transforms.
				this._isKey++;

				if (!string.IsNullOrEmpty(ImageBrushfill.Transform))
				{
					this.SetRenderTransform(ImageBrushfill.Transform);
				}
				try
				{
					image = Image.FromStream(this._package.OpenStream(ImageBrushfill.ImageSource));

					SizeF imageSize = new SizeF(this.ConvertAsSizeF(image.Size.Width),
						this.ConvertAsSizeF(image.Size.Height));

					if (pdfPath != null)
					{
						bounds = new SizeF((pdfPath.EnsurePoints()[1].X - pdfPath.EnsurePoints()[0].X),
							(pdfPath.EnsurePoints()[2].Y - pdfPath.EnsurePoints()[0].Y));
					}

					LayoutItem3 tilingBrush = new LayoutItem3(imageSize);

					if (ImageBrushfill.TileMode != TileModes.None)
					{
						RectangleF Viewportrectangle = RectangleF.Empty;
						RectangleF Viewboxrectangle = RectangleF.Empty;
						ImageSource2 imageBrushImage;
						imageBrushImage = ImageSource2.Create(image);

						if (!string.IsNullOrEmpty(ImageBrushfill.Viewport))
						{
							Viewportrectangle = this.SetRectangle(ImageBrushfill.Viewport);
						}
						if (!string.IsNullOrEmpty(ImageBrushfill.Viewbox))
						{
							Viewboxrectangle = this.SetRectangle(ImageBrushfill.Viewbox);
						}

						// When the current matrix scales x below 1, the viewport is shrunk by the
						// matrix's x and y scale factors.
						if (this.GetGraphics().GetTextMatrix().GetMatrix().Elements[0] < 1)
							Viewportrectangle.Size = new SizeF(Viewportrectangle.Width * this.GetGraphics().GetTextMatrix().GetMatrix().Elements[0], Viewportrectangle.Height * this.GetGraphics().GetTextMatrix().GetMatrix().Elements[3]);

						if (Viewportrectangle.Width > 0.75f && Viewportrectangle.Height > 0.75f)
						{
							if (ImageBrushfill.ImageBrushTransform != null)
							{
								// Transform The Image Design according to given Transformation
								float[] tranformValue = new float[6];
								// Expects six comma-separated numbers; a positive x and y scale
								// resizes both rectangles by the current matrix and gives the tile
								// the brush matrix.
								var imagebrushTransform = ImageBrushfill.ImageBrushTransform.MatrixTransform.Matrix.Split(
								this._seperator);

								for (int i = 0; i < tranformValue.Length; i++)
								{
									tranformValue[i] = ParseFloat(imagebrushTransform[i]);
								}
								if(tranformValue[0] >0 && tranformValue[3]>0)
								{
									Viewportrectangle.Size = new SizeF(Viewportrectangle.Width * this.GetGraphics().GetTextMatrix().GetMatrix().Elements[0], Viewportrectangle.Height * this.GetGraphics().GetTextMatrix().GetMatrix().Elements[3]);
									Viewboxrectangle.Size = new SizeF(Viewboxrectangle.Width * this.GetGraphics().GetTextMatrix().GetMatrix().Elements[0], Viewboxrectangle.Height * this.GetGraphics().GetTextMatrix().GetMatrix().Elements[3]);

									tilingBrush = new LayoutItem3(Viewportrectangle, this._page);
									Matrix transformMatrix1 = new Matrix(tranformValue[0], tranformValue[1], tranformValue[2],
									 tranformValue[3], tranformValue[4], tranformValue[5]);
									tilingBrush.SetLayout(this.SetTransformValue(transformMatrix1));
								}
								else
								{
									tilingBrush = new LayoutItem3(Viewportrectangle, this._page);
								}
							}
							else
							{
								tilingBrush = new LayoutItem3(Viewportrectangle, this._page);
							}
							tilingBrush.GetBuilder().ApplyScale(Viewportrectangle.Width / Viewboxrectangle.Width, Viewportrectangle.Height / Viewboxrectangle.Height);
							Viewportrectangle.X -= Viewboxrectangle.X;
							Viewportrectangle.Y -= Viewboxrectangle.Y;
							Viewportrectangle.Width = imageBrushImage.GetPixelWidth();
							Viewportrectangle.Height = imageBrushImage.GetPixelHeight();
							tilingBrush.GetBuilder().DrawImageRect(imageBrushImage, Viewportrectangle);
							// The tile fills the rectangle that starts at path point 0 with the
							// bounds computed above.
							this.GetGraphics().FillRectangle(tilingBrush, new RectangleF(pdfPath.EnsurePoints()[0], bounds));
						}
						else
						{
							this.GetGraphics().DrawImageRect(imageBrushImage, new RectangleF(pdfPath.EnsurePoints()[0], bounds));
						}
						image = null;
					}


				}
				catch (Exception)
				{
				}
			}
			else if (path.PathFill.Item is SolidColorBrushElement)
			{
				ColorBrushElement solidBrush = path.PathFill.Item as ColorBrushElement;
				// The colour string is parsed with ColorTranslator.FromHtml, not SetColor.
				imageBrush = new ColorStyle(new DeviceColor(ColorTranslator.FromHtml(solidBrush.Color)));
			}
			else if (path.PathFill.Item is LinearGradientBrushElement)
			{
				LinearGradientBrushElement lineBrush = path.PathFill.Item as LinearGradientBrushElement;
				imageBrush = this.SetBrush(lineBrush);

			}
			else if (path.PathFill.Item is RadialGradientBrushElement)
			{
				RadialGradientBrushElement fillRadiant = path.PathFill.Item as RadialGradientBrushElement;
				imageBrush = this.SetBrush(fillRadiant);
			}
			else if (path.PathFill.Item is VisualBrushElement)
			{
				VisualBrushElement fillVisual = path.PathFill.Item as VisualBrushElement;

				// Visual fill: the referenced visual is drawn inside its own state, scaled by
				// viewport over viewbox and moved by the viewport offset minus the viewbox origin.
				RenderContext state1 = this.GetGraphics().PushState();
				RectangleF viewport = RectangleF.Empty, viewBox = RectangleF.Empty;

				if (!string.IsNullOrEmpty(fillVisual.Viewport))
				{
					viewport = this.SetRectangle(fillVisual.Viewport);
				}
				if (!string.IsNullOrEmpty(fillVisual.Viewbox))
				{
					viewBox = this.SetRectangle(fillVisual.Viewbox);
				}

				this.GetGraphics().ApplyScale(
					viewport.Width / viewBox.Width, viewport.Height / viewBox.Height);

				viewport.X -= viewBox.X;
				viewport.Y -= viewBox.Y;

				this.GetGraphics().MoveTo(viewport.X, viewport.Y);
				this.SetPath(path.PathFill.Item as VisualBrushElement);
				this.GetGraphics().RestoreState(state1);
			}
		}

		if (path.Opacity < 1)
		{
			this.GetGraphics().WriteFontSize((float)path.Opacity);
		}
		// The clip is parsed and applied after fill and stroke are chosen and before painting.
		if (path.Clip != null)
		{
			BezierPath clippath = this.ParsePathData(path.Clip);
			this.GetGraphics().ClipPath(clippath);
		}

		if (pen != null)
		{
			// Maps by enum name: every JoinStyle name must also exist in LineJoinKind, and every
			// CapStyle name other than Triangle in LineCapKind, or Enum.Parse throws.
			pen.EndCap((LineJoinKind)Enum.Parse(
			typeof(LineJoinKind), Enum.GetName(typeof(JoinStyle), path.StrokeLineJoin)));
		}

		if (pen != null && path.StrokeStartLineCap != CapStyle.Triangle)
		{
			pen.StartCap((LineCapKind)Enum.Parse(
			typeof(LineCapKind), Enum.GetName(typeof(CapStyle), path.StrokeStartLineCap)));
		}

		//FixedPage Image SetNavigationUrl
		TextLabel linkAnnotation = null;
		// A path with a navigate URI becomes only a link annotation and is not painted: its area
		// is the rectangle from points 0 and 2, scaled by the last render transform. Example:
		// points (10,20) and (60,70) with scale 2 give a link at (20,40) sized 100 by 100.
		if (path.FixedPageNavigateUri != null && this._nextMatrix != null)
		{
			if (pdfPath != null)
			{
				bounds = new SizeF((pdfPath.EnsurePoints()[2].X - pdfPath.EnsurePoints()[0].X) * this._nextMatrix.GetMatrix().Elements[0],
					(pdfPath.EnsurePoints()[2].Y - pdfPath.EnsurePoints()[0].Y) * this._nextMatrix.GetMatrix().Elements[3]);

				linkAnnotation = new TextLabel(
					new RectangleF(new PointF(pdfPath.EnsurePoints()[0].X *
					this._nextMatrix.GetMatrix().Elements[0], pdfPath.EnsurePoints()[0].Y *
					this._nextMatrix.GetMatrix().Elements[3]), bounds));
			}
			else
			{
				// Without geometry the link gets an empty rectangle.
				linkAnnotation = new TextLabel(RectangleF.Empty);
			}
			linkAnnotation.SetUri(path.FixedPageNavigateUri);
			linkAnnotation.SetBorderColor(new DeviceColor(Color.Transparent));
			this._page.EnsureAnnotations().Add(linkAnnotation);
		}

		else if (path.PathFill != null && path.PathFill.Item is ImageBrushElement && image != null && pdfPath.GetPointCount() > 0)
		{
			// Untiled image fill: the image is stretched over the path rectangle, and a negative
			// height with a non-negative brush y scale is flipped so the rectangle starts that
			// many units above point 0.
			ImageBrushElement imageBrushElement = path.PathFill.Item as ImageBrushElement;
			float transformValue = 0;
			if (imageBrushElement.ImageBrushTransform != null)
			{
				string[] imagebrushTransform = imageBrushElement.ImageBrushTransform.MatrixTransform.Matrix.Split(this._seperator);
				// Element 3 of the brush matrix is its y scale.
				transformValue = ParseFloat(imagebrushTransform[3]);
			}
			if (bounds.Height < 0 && transformValue >= 0)
			{
				bounds.Height = - bounds.Height;
				this.GetGraphics().DrawImageRect(ImageSource2.Create(image), new
					RectangleF(new PointF(pdfPath.EnsurePoints()[0].X, pdfPath.EnsurePoints()[0].Y - bounds.Height), bounds));
			}
			else
			{
				this.GetGraphics().DrawImageRect(ImageSource2.Create(image), new
				RectangleF(new PointF(pdfPath.EnsurePoints()[0].X, pdfPath.EnsurePoints()[0].Y), bounds));
			}

			if (pen != null)
			{
				this.GetGraphics().StrokePath(pen, pdfPath);
			}
		}
		else
			this.GetGraphics().PaintPath(pen, imageBrush, pdfPath);
		this.GetGraphics().RestoreState(state);
		//Image dispose
		if (image != null)
		{
			// The image is disposed only after drawing, and only when it was not handed to a tiled
			// brush.
			image.Dispose();
		}
	}

	private void SetPath(VisualBrushElement tx125)
	{
		// Visual brushes whose key equals this decoded value are not drawn.
		if (tx125.Key != null && tx125.Key == StringResolver.Decode(-76001268))
		{
			return;
		}
		if (tx125.Transform != null)
		{
			// The brush transform is multiplied into the canvas matrix without a state push of its
			// own, so it stays in effect until the caller restores its state.
			this.SetRenderTransform(tx125.Transform);
		}

		object refTyps = null;

		// An inline visual takes precedence over a Visual resource key.
		if (tx125.VisualBrushVisual != null)
		{
			refTyps = tx125.VisualBrushVisual.Item;
		}
		else if (!string.IsNullOrEmpty(tx125.Visual) && tx125.Visual.Contains(StringResolver.Decode(-76001193)))
		{
			refTyps = this.SetMergeTransfrom(tx125.Visual);
		}
		if (refTyps != null)
		{
			if (refTyps is CanvasElement)
			{
				this.RenderCanvas(refTyps as CanvasElement);
			}
			else if (refTyps is GlyphsElement)
			{
				this.RenderGlyphs(refTyps as GlyphsElement);
			}
			else if (refTyps is PathElement)
			{
				this.RenderPath(refTyps as PathElement);
			}
		}
	}

	private GradientBrush2 SetBrush(LinearGradientBrushElement gradientBrush)
	{
		//Get the Point and convert point
		TextScanner2 parser = new TextScanner2(gradientBrush.StartPoint);
		// Start and end points are parsed and converted like any other coordinates.
		parser.TryReadPoint(out PointF startPoint);
		PointF start = new PointF(this.ConvertAsSizeF(startPoint.X),
						this.ConvertAsSizeF(startPoint.Y));
		TextScanner2 parser1 = new TextScanner2(gradientBrush.EndPoint);
		parser1.TryReadPoint(out PointF endPoint);
		PointF end = new PointF(this.ConvertAsSizeF(endPoint.X),
						this.ConvertAsSizeF(endPoint.Y));

		//Convert the Color
		this.GetBrushColor(gradientBrush.LinearGradientBrushGradientStops,
			out List<object> OfsetsColors, out List<DeviceColor> colors);

		//Convert the Color Distance
		float[] ColorDistance = new float[OfsetsColors.Count];
		// Each stop offset becomes a blend weight in the same order as colors; both lists are
		// sorted and normalized by GetBrushColor.
		int count = 0;
		foreach (var Offset in OfsetsColors)
		{
			ColorDistance[count] = ParseFloat(Offset.ToString());
			count++;
		}

		// The brush is created with the first and last colours; the blend set below supplies the
		// intermediate stops.
		GradientBrush2 brush = new GradientBrush2(start, end, colors[0], colors[colors.Count-1]);

		// Pad maps to AnchorFlags.Both; Repeat and Reflect both map to None, so they render alike.
		if(gradientBrush.SpreadMethod == GradientSpreadMethod.Pad)
		{
			brush.SetAnchorFlags(AnchorFlags.Both);
		}
		else if(gradientBrush.SpreadMethod == GradientSpreadMethod.Repeat)
		{
			brush.SetAnchorFlags(AnchorFlags.None);
		}
		else if(gradientBrush.SpreadMethod == GradientSpreadMethod.Reflect)
		{
			brush.SetAnchorFlags(AnchorFlags.None);
		}

		ColorRamp pdfColorBlend = new ColorRamp(brush);
		pdfColorBlend.SetWeights(ColorDistance);
		pdfColorBlend.SetStops(colors.ToArray());
		brush.SetColorBlend(pdfColorBlend);

		return brush;
	}

	private PathShape SetBrush(RadialGradientBrushElement gradientBrush)
	{
		PathShape brush;
		float x = (float)gradientBrush.RadiusX;
		float y = (float)gradientBrush.RadiusY;

		//Get the Point and convert point
		TextScanner2 GradientOriginparser = new TextScanner2(gradientBrush.GradientOrigin);
		// Origin and centre are parsed and converted the same way as the linear brush points.
		GradientOriginparser.TryReadPoint(out PointF GradientOriginPoint);
		PointF GradientOrigins = new PointF(this.ConvertAsSizeF(GradientOriginPoint.X),
						this.ConvertAsSizeF(GradientOriginPoint.Y));
		TextScanner2 parser = new TextScanner2(gradientBrush.Center);
		parser.TryReadPoint(out PointF centerPoint);
		PointF center = new PointF(this.ConvertAsSizeF(centerPoint.X),
						this.ConvertAsSizeF(centerPoint.Y));

		//Convert the Color
		this.GetBrushColor(gradientBrush.RadialGradientBrushGradientStops,
			out List<object> OfsetsColors, out List<DeviceColor> colors);

		//Convert the Color Distance
		float[] ColorDistance = new float[OfsetsColors.Count];
		int count = 0;
		foreach (var Offset in OfsetsColors)
		{
			ColorDistance[count] = ParseFloat(Offset.ToString());
			count++;
		}

		// Argument order is centre, RadiusX, origin, RadiusY, then the first and last colours.
		brush = new PathShape(center, x, GradientOrigins, y, colors[0], colors[colors.Count-1]);

		if(gradientBrush.SpreadMethod == GradientSpreadMethod.Pad)
		{
			brush.SetEndpointFlags(AnchorFlags.Both);
		}
		else if(gradientBrush.SpreadMethod == GradientSpreadMethod.Repeat)
		{
			brush.SetEndpointFlags(AnchorFlags.None);
		}
		else if(gradientBrush.SpreadMethod == GradientSpreadMethod.Reflect)
		{
			brush.SetEndpointFlags(AnchorFlags.None);
		}
		ColorRamp pdfColorBlend = new ColorRamp(brush);
		pdfColorBlend.SetWeights(ColorDistance);
		pdfColorBlend.SetStops(colors.ToArray());
		brush.SetGeometry(pdfColorBlend);

		return brush;
	}

	private BezierPath SetPath(PathGeometryElement path)
	{
		// Returns null only for a null geometry; a Figures string goes to ParsePathData, and
		// figure elements are built into one GraphicsPath.
		BezierPath path1 = null;
		if (path == null)
		{
			return path1;
		}

		if (path.Figures != null)
		{
			path1 = this.ParsePathData(path.Figures);
		}

		else if (path.PathFigure != null)
		{
			PathFigureElement[] Figures = path.PathFigure;
			GraphicsPath Path = new GraphicsPath();

			for (int i = 0; i < Figures.Length; i++)
			{
				PathFigureElement pathFigure = Figures[i];
				PointF lastpoint, lastPosition;
				// Each figure starts at its converted StartPoint; lastpoint keeps that start while
				// lastPosition follows the drawn segments.
				lastpoint = this.ConvertGeometryPoint(pathFigure.StartPoint);
				lastPosition = lastpoint;

				foreach (object items in pathFigure.Items)
				{
					if (items is PolyLineSegment2)
					{

						//Get the points
						foreach (string point in (items as PolyLineSegment2).Points.Split(' '))
						{
							// Polyline points are space-separated x,y pairs, each joined to the
							// previous position by a line.
							PointF PointsDraw = this.ConvertGeometryPoint(point);

							Path.AddLine(lastPosition, PointsDraw);
							lastPosition = PointsDraw;
						}
					}
					else if (items is ArcSegmentElement)
					{
						ArcSegmentElement ArcSegment = items as ArcSegmentElement;
						//Get Point
						PointF point = this.ConvertGeometryPoint(ArcSegment.Point);

						//Get Size
						PointF size = this.ConvertGeometryPoint(ArcSegment.Size);
						bool sweep = false;

						List<PointF> points = null;
						// Clockwise maps to sweep false and counterclockwise to true, matching the
						// A command in ParsePathData, where sweep flag 1 gives false.
						if (ArcSegment.SweepDirection == RotationDirection.Clockwise)
						{
							sweep = false;
						}
						else if (ArcSegment.SweepDirection == RotationDirection.Counterclockwise)
						{
							sweep = true;
						}
						points = this.GetArc(lastPosition, point, size.X, size.Y, (float)ArcSegment.RotationAngle, ArcSegment.IsLargeArc, sweep);

						// Unstroked arcs still move the current position but add nothing to the
						// path.
						if (points.Count == 0)
						{
							if (ArcSegment.IsStroked)
							{
								Path.AddLine(lastpoint, point);
							}
							lastpoint = point;
						}
						else if (points.Count > 0)
						{
							if (ArcSegment.IsStroked)
							{
								Path.AddBeziers(points.ToArray());
							}
							lastPosition = points[points.Count - 1];
							points.Clear();
						}
					}
					else if (!(items is PolyQuadraticBezierSegment) && items is PolyBezierSegment2)
					{
						// Poly bezier points continue from the current position; quadratic
						// segments are excluded by the type test and draw nothing.
						PolyBezierSegment2 PolyBezierSegment = items as PolyBezierSegment2;
						List<PointF> points1 = new List<PointF>();
						string[] PolyBezierSegmentPoint = PolyBezierSegment.Points.Split(' ');
						if (lastPosition != PointF.Empty)
						{
							points1.Add(lastPosition);
						}
						else
						{
							points1.Add(lastpoint);
						}
						foreach (string points in PolyBezierSegmentPoint)
						{
							points1.Add(this.ConvertGeometryPoint(points));
						}
						if (PolyBezierSegment.IsStroked)
						{
							Path.AddBeziers(points1.ToArray());
						}
						lastPosition = points1[points1.Count - 1];
						points1.Clear();
					}
				}
				// Closing ends the figure and starts a new one, so the next figure is not joined
				// to it.
				if (pathFigure.IsClosed)
				{
					Path.CloseFigure();
					Path.StartFigure();
					lastPosition = PointF.Empty;
				}
			}
			// Geometry that produced no points gives an empty BezierPath.
			if (Path.PointCount > 0)
			{
				path1 = new BezierPath(Path.PathPoints, Path.PathTypes);
				path1.SetLineStyle(Path.FillMode == FillMode.Alternate ? FillMode2.Alternate : FillMode2.Winding);
				path1.CloseFigures();
			}
			else if (path1 == null)
			{
				path1 = new BezierPath();
			}
		}
		return path1;
	}
	private PointF ConvertGeometryPoint(string geometryPoint)
	{
		// Expects x,y; fewer than two parts throws.
		string[] points = geometryPoint.Split(',');
		PointF point = new PointF(ParseFloat(points[0]), ParseFloat(points[1]));
		return this.TransformPoint(point);
	}

	/// <summary>
	/// Converts a comma separated rectangle to points.
	/// </summary>
	/// <param name="convertValue">the value which will convert to point</param>
	/// <returns>The converted rectangle</returns>
	private RectangleF SetRectangle(string convertValue)
	{
		// Expects x,y,width,height; the size also goes through TransformPoint, so width and height
		// are converted like coordinates.
		string[] points = convertValue.Split(',');

		PointF Location = new PointF(ParseFloat(points[0]),
			ParseFloat(points[1]));
		PointF size = new PointF(ParseFloat(points[2]),
			ParseFloat(points[3]));

		Location = this.TransformPoint(Location);
		size = this.TransformPoint(size);
		SizeF points1 = new SizeF(size.X, size.Y);
		return new RectangleF(Location, points1);
	}
	/// <summary>
	/// Get the Color of Gradient And Set Corresponding Color if color has Offset as same
	/// </summary>
	/// <param name="gradientStops">The current gradient stops</param>
	/// <param name="offsets">The Offset Value to Set Distance</param>
	/// <param name="colors">You can Get the color By given Offset</param>
	private void GetBrushColor(GradientStopElement[] gradientStops, out List<object> offsets, out List<DeviceColor> colors)
	{
		// Builds parallel lists sorted by offset, then makes them start at 0 and end at 1.
		// Example: stops 0.2 red and 0.8 blue give offsets 0, 0.2, 0.8, 1 with colours red, red,
		// blue, blue.
		offsets = new List<object>();
		colors = new List<DeviceColor>();

		float Offset = -1f;
		int PreviousIndex;
		int MinimumZeroIndex;
		DeviceColor color = DeviceColor.GetEmpty();

		foreach (GradientStopElement stopsItem in gradientStops)
		{
			Offset = (float)stopsItem.Offset;
			color = new DeviceColor(SetColor(stopsItem.Color));

			// IndexOf and LastIndexOf tell whether this offset is present none, one or several
			// times.
			PreviousIndex = offsets.IndexOf(Offset);
			MinimumZeroIndex = offsets.LastIndexOf(Offset);

			if (PreviousIndex == -1 && PreviousIndex == MinimumZeroIndex)
			{
				// A new offset is inserted in sorted position, with its colour at the same index.
				offsets.Add(Offset);
				offsets.Sort();

				PreviousIndex = offsets.IndexOf(Offset);
				colors.Insert(PreviousIndex, color);
			}
			else if (PreviousIndex > -1 && PreviousIndex == MinimumZeroIndex)
			{
				// A second stop at an existing offset goes after the first one, so a hard colour
				// edge at that offset is kept.
				offsets.Add(Offset);
				offsets.Sort();

				MinimumZeroIndex = offsets.LastIndexOf(Offset);

				colors.Insert(MinimumZeroIndex, color);
			}
			else if (PreviousIndex > -1 && PreviousIndex != MinimumZeroIndex)
			{
				// A third or later stop at the same offset replaces the last one.
				MinimumZeroIndex = offsets.LastIndexOf(Offset);

				offsets.RemoveAt(MinimumZeroIndex);
				colors.RemoveAt(MinimumZeroIndex);

				offsets.Insert(MinimumZeroIndex, Offset);
				colors.Insert(MinimumZeroIndex, color);
			}
		}

		DeviceColor crrColor;
		// At least one stop is required, because offsets[0] below fails on an empty list.
		if (!offsets.Contains(0f))
		{
			object object1 = offsets.FindLast(FindMinimumZero);
			object object2 = offsets.Find(FindMaximumOne);
			// When the first offset is above 0, a 0 stop with the first colour is prepended.
			if ((float)offsets[0] > 0)
			{
				offsets.Insert(0, 0f);
				color = colors[0];
				colors.Insert(0, color);
			}

			object1 = offsets.FindLast(FindMinimumZero);
			object2 = offsets.Find(FindMaximumOne);

			// Negative offsets followed by a positive one: all negatives are removed and a 0 stop
			// is inserted with the 0.5 RGB interpolation of the last negative and first positive
			// colours. Example: -0.5 red and 0.5 blue leave offsets 0 and 0.5.
			if (object1 != null && object2 != null)
			{
				DeviceColor previousColor = colors[offsets.IndexOf(object1)];
				DeviceColor nextColor = colors[offsets.IndexOf(object2)];
				crrColor = colors[offsets.IndexOf(object1)];
				crrColor = SampleMath.InterpolateColor(0.5, previousColor, nextColor, ColorSpace3.RGB);

				while (object1 != null)
				{
					PreviousIndex = offsets.IndexOf(object1);
					offsets.RemoveAt(PreviousIndex);
					colors.RemoveAt(PreviousIndex);
					object1 = offsets.Find(FindMinimumZero);
				}

				offsets.Insert(0, 0f);
				colors.Insert(0, crrColor);
			}

			else if (object1 != null && object2 == null)
			{
				// With only negative offsets, all are removed and replaced by one 0 stop with the
				// last colour.
				DeviceColor previousColor = colors[colors.Count - 1];

				while (object1 != null)
				{
					MinimumZeroIndex = offsets.IndexOf(object1);
					offsets.RemoveAt(MinimumZeroIndex);
					colors.RemoveAt(MinimumZeroIndex);
					object1 = offsets.Find(FindMinimumZero);
				}

				offsets.Insert(0, 0f);
				colors.Insert(0, previousColor);
			}
		}

		// The same steps mirrored at 1: a list ending below 1 gets a 1 stop with the last colour,
		// and offsets above 1 collapse into one 1 stop, coloured by interpolating the neighbours
		// around 1, or with the first colour when nothing lies below 1.
		if (!offsets.Contains(1f))
		{
			object object1 = offsets.FindLast(FindLessOne);
			object object2 = offsets.Find(FindGreater);

			if ((float)offsets[offsets.Count - 1] < 1)
			{
				int count = offsets.Count;
				offsets.Add(1f);
				color = colors[count - 1];
				colors.Add(color);
			}

			object1 = offsets.FindLast(FindLessOne);
			object2 = offsets.Find(FindGreater);

			if (object2 != null && object1 != null)
			{
				DeviceColor previousColor = colors[offsets.IndexOf(object1)];
				DeviceColor nextColor = colors[offsets.IndexOf(object2)];

				crrColor = colors[offsets.IndexOf(object2)];
				crrColor = SampleMath.InterpolateColor(0.5, previousColor, nextColor, ColorSpace3.RGB);

				while (object2 != null)
				{
					MinimumZeroIndex = offsets.IndexOf(object2);
					offsets.RemoveAt(MinimumZeroIndex);
					colors.RemoveAt(MinimumZeroIndex);
					object2 = offsets.Find(FindGreater);
				}

				offsets.Add(1f);
				colors.Add(crrColor);
			}

			object1 = offsets.FindLast(FindLessOne);
			object2 = offsets.Find(FindGreater);

			if (object2 != null && object1 == null)
			{
				DeviceColor previousColor = colors[0];

				while (object2 != null)
				{
					PreviousIndex = offsets.IndexOf(object2);
					offsets.RemoveAt(PreviousIndex);
					colors.RemoveAt(PreviousIndex);
					object2 = offsets.Find(FindGreater);
				}

				offsets.Add(1f);
				colors.Add(previousColor);
			}
		}
	}

	private static bool FindMinimumZero(object item)
	{
		// Matches negative offsets; offsets are stored boxed as float, so every item must be a
		// float for this cast.
		if ((float)item < 0f)
		{
			return true;
		}
		return false;
	}

	private static bool FindMaximumOne(object item)
	{
		// Matches positive offsets.
		if ((float)item > 0f)
		{
			return true;
		}
		return false;
	}

	private static bool FindLessOne(object item)
	{
		// Matches offsets below 1.
		if ((float)item < 1f)
		{
			return true;
		}
		return false;
	}

	private static bool FindGreater(object item)
	{
		// Matches offsets above 1.
		if ((float)item > 1f)
		{
			return true;
		}
		return false;
	}
	/// <summary>
	/// Looks up a resource by the given key.
	/// </summary>
	/// <param name="resourceKey">The value of x:Key</param>
	/// <returns>The resource found in the canvas or page resources</returns>
	private object SetMergeTransfrom(string resourceKey)
	{
		// Strips the braces and the decoded prefix to get the bare key, then searches the current
		// canvas resources, then each parent canvas, then the page resources.
		resourceKey = resourceKey.Trim(new char[] { '{', '}' }).Replace(StringResolver.Decode(-76001251), string.Empty);
		object value = null;
		int currentpageindex = this._page.GetDocument().GetPages().IndexOf(this._page);
		object[] pageresource = null;

		if (this._canvas != null)
		{
			pageresource = this.SetResourceDictionary(this._canvas.CanvasResources);
			value = this.SetResourceKey(pageresource, resourceKey);
		}

		if (this._canvas != null && value == null)
		{
			CanvasElement canvas = this._canvas;
			while (canvas.m_parent != null)
			{
				canvas = canvas.m_parent as CanvasElement;
				pageresource = this.SetResourceDictionary(canvas.CanvasResources);
				value = this.SetResourceKey(pageresource, resourceKey);
				if (value != null)
				{
					break;
				}
			}
		}

		// Page resources are searched when no canvas dictionary held the key.
		if (value == null && this._package.GetPageParts()[currentpageindex].FixedPageResources != null)
		{
			pageresource = this.SetResourceDictionary(this._package.GetPageParts()[currentpageindex].FixedPageResources);
			value = this.SetResourceKey(pageresource, resourceKey);
		}

		// Brush matches come back wrapped in ResourceWrapper, while geometries and transforms come
		// back unwrapped, which is why callers cast with as to the type they expect.
		return value;
	}

	private object[] SetResourceDictionary(ResourceDictionaryHolder pageResource)
	{
		if (pageResource != null)
		{
			ResourceDictionaryElement resourceCollection = pageResource.ResourceDictionary;
			if (resourceCollection != null)
			{
				// A dictionary with a Source and no inline items is read from the package with
				// XmlSerializer and stored back into the holder, so each external dictionary is
				// read only once.
				if (resourceCollection.Items == null && resourceCollection.Source != null &&
					resourceCollection.Source != string.Empty)
				{
					System.IO.TextReader StreamReader = new System.IO.StreamReader(this._package.ReadUntilMarker(resourceCollection.Source));
					System.Xml.Serialization.XmlSerializer serialData = new System.Xml.Serialization.XmlSerializer(typeof(ResourceDictionaryElement));
					resourceCollection = (ResourceDictionaryElement)serialData.Deserialize(StreamReader);
					pageResource.ResourceDictionary = resourceCollection;
				}
			}
		}
		// Returns null when the holder or its dictionary is missing.
		if (pageResource != null && pageResource.ResourceDictionary != null)
		{
			return pageResource.ResourceDictionary.Items;
		}

		return null;
	}

	/// <summary>
	/// Set Reference Dictionary
	/// </summary>
	/// <param name="resources">Array of page resources</param>
	/// <param name="resourceKey">Resource key value</param>
	/// <returns>Returns the Object of reference Key Value</returns>
	private object SetResourceKey(object[] resources, string resourceKey)
	{
		object value = null;
		ResourceWrapper resourceId = new ResourceWrapper();
		if (resources != null)
		{

			if (resources.Length != 0)
			{
				// Keys are compared exactly, case included, and the first match in array order
				// wins.
				for (int i = 0; i < resources.Length; i++)
				{
					value = resources[i];
					if (value is ImageBrushElement && (value as ImageBrushElement).Key == resourceKey)
					{
						resourceId.Item = value;
						return resourceId;
					}
					else if (value is VisualBrushElement && (value as VisualBrushElement).Key == resourceKey)
					{
						resourceId.Item = value;
						return resourceId;
					}
					else if (value is LinearGradientBrushElement && (value as LinearGradientBrushElement).Key == resourceKey)
					{
						resourceId.Item = value;
						return resourceId;
					}
					else if (value is RadialGradientBrushElement && (value as RadialGradientBrushElement).Key == resourceKey)
					{
						resourceId.Item = value;
						return resourceId;
					}
					else if (value is PathGeometryElement && (value as PathGeometryElement).Key == resourceKey)
					{
						return value as PathGeometryElement;
					}
					else if (value is MatrixTransform2 && (value as MatrixTransform2).Key == resourceKey)
					{
						return value as MatrixTransform2;
					}
				}
			}
		}
		return null;
	}

	/// <summary>
	///  Draws canvas path and transforms if any.
	/// </summary>
	/// <param name="canvas">The canvas element</param>
	internal void RenderCanvas(CanvasElement canvas)
	{
		// Recursion keeps two pieces of shared state in step: _canvas points to the canvas being
		// drawn and gets its parent back at the end, and _opacityList holds the opacities of the
		// enclosing canvases.
		float totalOpacity;
		int opacityIndex;
		float opacity;

		// Set transform.
		RenderContext state = this.GetGraphics().PushState();
		this.ApplyCanvasTransforms(canvas);
		if (this._canvas != null)
		{
			// The parent link lets resource lookups walk outward from nested canvases.
			canvas.m_parent = this._canvas;
		}

		this._canvas = canvas;
		// render opacity
		if (canvas.Opacity < 1)
		{
			this.GetGraphics().WriteFontSize((float)canvas.Opacity);
		}

		// In order to support opacity attribute in <path> element,
		// we need to do it recursilvely.
		if (canvas.Items != null)
		{
			opacity = (float)canvas.Opacity;
			// Children are processed in document order; a nested canvas pushes this canvas's
			// opacity for the length of its own rendering.
			foreach (object item in canvas.Items)
			{
				if (item is CanvasElement)
				{
					this._opacityList.Add(opacity);
					this.RenderCanvas((CanvasElement)item);
					// Remove drops the first equal value; equal values are interchangeable, so the
					// product stays the same.
					this._opacityList.Remove(opacity);
				}
				else if (item is PathElement)
				{
					// Example: enclosing opacities 0.5 and 0.8 with this canvas at 0.5 give 0.2,
					// which overwrites the canvas Opacity and is passed on before the path is
					// drawn.
					totalOpacity = 1;
					for (opacityIndex = 0; opacityIndex < this._opacityList.Count; opacityIndex++)
					{
						totalOpacity = this._opacityList[opacityIndex] * totalOpacity;
					}
					this._canvas.Opacity = totalOpacity * opacity;
					this.GetGraphics().WriteFontSize((float)canvas.Opacity);
					this.RenderPath((PathElement)item);
				}
				else if (item is GlyphsElement)
				{
					totalOpacity = 1;
					for (opacityIndex = 0; opacityIndex < this._opacityList.Count; opacityIndex++)
					{
						totalOpacity = this._opacityList[opacityIndex] * totalOpacity;
					}

					this._canvas.Opacity = totalOpacity * opacity;
					this.GetGraphics().WriteFontSize((float)canvas.Opacity);
					this.RenderGlyphs((GlyphsElement)item);
				}
				else
				{
					// Any child other than a canvas, path or glyph run throws
					// NotImplementedException.
					throw new NotImplementedException(item.GetType().ToString());
				}
			}
		}

		// Restores the enclosing canvas, or null at the top level.
		this._canvas = (CanvasElement)this._canvas.m_parent;

		// restore graphics state.
		this.GetGraphics().RestoreState(state);
	}

	/// <summary>
	/// Set the transform and clip for the canvas.
	/// </summary>
	/// <param name="canvas">The canvas element</param>
	internal void ApplyCanvasTransforms(CanvasElement canvas)
	{
		if (canvas == null)
		{
			throw new ArgumentNullException("canvas");
		}

		// The nested matrix transform is applied before the RenderTransform attribute, and the
		// clip last, so the clip is in the transformed space.
		if (canvas.CanvasRenderTransform != null)
		{
			this.SetRenderTransform(canvas.CanvasRenderTransform.MatrixTransform.Matrix);
		}

		if (canvas.RenderTransform != null)
		{
			this.SetRenderTransform(canvas.RenderTransform);
		}

		if (canvas.Clip != null)
		{
			BezierPath clippath = this.ParsePathData(canvas.Clip);
			this.GetGraphics().ClipPath(clippath);
		}
	}

	internal void ApplyMatrix(string transform, PageCanvas graphics)
	{
		// Writes the transform as the text matrix directly, without multiplying it into the
		// current one as SetRenderTransform does.
		Matrix matrix = this.SetRenderTransformValue(transform);
		MatrixTransform3 value = this.SetTransformValue(matrix);
		this.GetGraphics().WriteTextMatrix(value);
	}

	internal void SetRenderTransform(string transform)
	{
		Matrix matrix = null;
		// A resource-key transform resolves to a MatrixTransform2 whose matrix string is parsed.
		if (transform.Contains(StringResolver.Decode(-76001193)))
		{
			matrix = this.SetRenderTransformValue((this.SetMergeTransfrom(transform) as MatrixTransform2).Matrix);
		}
		else
		{
			matrix = this.SetRenderTransformValue(transform);
		}
		MatrixTransform3 transformMatrix = this.SetTransformValue(matrix);
		// Multiplied into the current text matrix and written to the canvas, and also kept for
		// hyperlink sizing in RenderPath.
		this.GetGraphics().GetTextMatrix().Multiply(transformMatrix);
		this.GetGraphics().WriteTextMatrix(transformMatrix);
		this._nextMatrix = transformMatrix;
	}

	private MatrixTransform3 SetTransformValue(Matrix matrix)
	{
		// The matrix is placed between two Scale(1, -1) calls, flipping the y axis on both sides.
		MatrixTransform3 transform = new MatrixTransform3();
		MatrixTransform3 tranformValue = new MatrixTransform3();

		transform.SetMatrix(matrix);
		tranformValue.Scale(1, -1);
		tranformValue.Multiply(transform);
		tranformValue.Scale(1, -1);

		return tranformValue;
	}
	/// <summary>
	/// Return the matrix for the given comma separated transform value.
	/// </summary>
	/// <param name="transform">The transform value</param>
	/// <returns>A Matrix representting this transform</returns>
	private Matrix SetRenderTransformValue(string transform)
	{
		if (transform == null)
		{
			throw new ArgumentNullException("transform");
		}

		// Six comma-separated numbers a,b,c,d,e,f, of which only the translation e,f is converted
		// through ConvertAsSizeF; fewer than six parts throws IndexOutOfRangeException.
		float[] transformValue = new float[6];
		string[] transformPath = transform.Split(this._seperator);
		for (int transformCount = 0; transformCount < transformValue.Length; transformCount++)
		{
			transformValue[transformCount] = ParseFloat(transformPath[transformCount]);
		}
		return new Matrix(transformValue[0], transformValue[1], transformValue[2], transformValue[3],
			this.ConvertAsSizeF((double)transformValue[4]), this.ConvertAsSizeF((double)transformValue[5]));
	}

	/// <summary>
	/// Set the font 
	/// </summary>
	/// <param name="canvas">The glyphs element</param>
	/// <returns>The font for the glyphs element</returns>
	private MeasuredText SetFont(GlyphsElement canvas)
	{
		PdfFont2 Xfont = null;

		//Conver the Font Size 
		float size = this.ConvertAsSizeF(canvas.FontRenderingEmSize);

		if (canvas.UnicodeString != null)
		{
			TextValue.Normalize(canvas.UnicodeString);
		}

		if (canvas.FontUri != null)
		{
			// Fonts are cached per FontUri in the package: a hit wraps the cached font at this
			// size, and a miss reads the font bytes, builds a font, caches it and returns it
			// directly.
			if (this._package.GetResourceCache().ContainsKey(canvas.FontUri))
			{
				Xfont = this._package.GetResourceCache()[canvas.FontUri];
				Xfont = new PdfFont2(Xfont, this._fontContext.IsVisible(), size);
			}
			else
			{
				// ReadEntryBytes must return a MemoryStream here, or the cast throws.
				MemoryStream fontFile = (MemoryStream)this._package.ReadEntryBytes(canvas.FontUri);
				// The position is reset before and after FontSubsetter2 reads the stream, so the
				// font constructor reads from the start.
				fontFile.Position = 0;
				new FontSubsetter2(new System.IO.BinaryReader(fontFile));
				fontFile.Position = 0;
				Xfont = new PdfFont2(fontFile, size, this._fontContext.IsVisible());
				this._package.GetResourceCache().Add(canvas.FontUri, Xfont);
				return Xfont;
			}
		}
		else if (canvas.DeviceFontName != null)
		{
			// Device fonts come from System.Drawing with bold or italic taken from the style
			// simulations; with neither FontUri nor DeviceFontName the result is null.
			Xfont = new PdfFont2(new System.Drawing.Font(canvas.DeviceFontName, size, this.SetFontStyle(canvas.StyleSimulations)), this._fontContext.IsVisible());
		}
		return Xfont;
	}

	/// <summary>
	/// Set Gradient Brush Colors
	/// </summary>
	/// <param name="gradienBrush">Gradient Brush value</param>
	/// <returns>Brush Instance</returns>
	private CloneableNode SetBrush(string gradienBrush)
	{
		// Null gives null. A resource key gives a solid, linear or radial brush and falls back to
		// the cached transparent brush for other resource types. Any other string is parsed as an
		// HTML colour.
		if (gradienBrush == null)
		{
			return null;
		}
		if (gradienBrush.Contains(StringResolver.Decode(-76001193)))
		{
			CloneableNode brush = ColorBrushCache.GetTransparent();
			ResourceWrapper brushValue = this.SetMergeTransfrom(gradienBrush) as ResourceWrapper;
			if (brushValue.Item is SolidColorBrushElement)
			{
				brush = new ColorStyle(new DeviceColor(SetColor((brushValue.Item as SolidColorBrushElement).Color)));
			}
			else if (brushValue.Item is LinearGradientBrushElement)
			{
				brush = this.SetBrush(brushValue.Item as LinearGradientBrushElement);
			}
			else if (brushValue.Item is RadialGradientBrushElement)
			{
				brush = this.SetBrush(brushValue.Item as RadialGradientBrushElement);
			}
			return brush;
		}

		return new ColorStyle(new DeviceColor(ColorTranslator.FromHtml(gradienBrush)));
	}
	/// <summary>
	/// Converts the font style simulations to a <see cref="FontStyle"/> value.
	/// </summary>
	/// <param name="style">The font style simulations.</param>
	/// <returns>The corresponding <see cref="FontStyle"/> value.</returns>
	private FontStyle SetFontStyle(FontStyleSimulation style)
	{
		// Each simulation maps to the matching style; any other value stays Regular.
		FontStyle fontStyle = FontStyle.Regular;

		switch (style)
		{
			case FontStyleSimulation.BoldItalicSimulation:
				fontStyle = FontStyle.Bold | FontStyle.Italic;
				break;
			case FontStyleSimulation.BoldSimulation:
				fontStyle = FontStyle.Bold;
				break;
			case FontStyleSimulation.ItalicSimulation:
				fontStyle = FontStyle.Italic;
				break;
		}

		return fontStyle;
	}

	/// <summary>
	/// Obtains the <see cref="FontStyle"/> value corresponding to a <see cref="FontStyle2"/> value.
	/// </summary>
	/// <param name="style">A <see cref="FontStyle2"/> value.</param>
	/// <returns>The corresponding <see cref="FontStyle"/> value.</returns>
	private FontStyle SetFontStyle(FontStyle2 style)
	{
		// Flags combine; for example Bold | Underline gives FontStyle.Bold | FontStyle.Underline.
		FontStyle fontStyle = FontStyle.Regular;

		if ((style & FontStyle2.Bold) == FontStyle2.Bold)
		{
			fontStyle |= FontStyle.Bold;
		}

		if ((style & FontStyle2.Italic) == FontStyle2.Italic)
		{
			fontStyle |= FontStyle.Italic;
		}

		if ((style & FontStyle2.Strikeout) == FontStyle2.Strikeout)
		{
			fontStyle |= FontStyle.Strikeout;
		}

		if ((style & FontStyle2.Underline) == FontStyle2.Underline)
		{
			fontStyle |= FontStyle.Underline;
		}
		return fontStyle;
	}

	/// <summary>
	/// Convert the user-space to point.
	/// </summary>
	/// <param name="userSpace"></param>
	/// <returns>Point corresponding to the user space.</returns>
	private float ConvertAsSizeF(double userSpace)
	{
		// Every length in this class passes through the 96-dpi converter into points.
		return this._unitConvertor.FromBase((float)userSpace, MeasureUnit2.Point);
	}

	private PointF TransformPoint(PointF point)
	{
		// Only a unit conversion of x and y; no matrix is involved.
		return new PointF(this.ConvertAsSizeF(point.X), this.ConvertAsSizeF(point.Y));
	}
	private int GetFontFamilyIndex(string fam)
	{
		// Returns 0 when the family is absent, the same value as a match on the first family.
		for (int i = 0; i < this.GetPrivateFonts().Families.Length; i++)
		{
			if (this.GetPrivateFonts().Families[i].Name == fam)
			{
				return i;
			}
		}
		return 0;
	}
	private System.Drawing.Color SetColor(string element)
	{
		
		// With the -76001162 marker removed, four numbers are alpha followed by three channels,
		// and three numbers take alpha 1. A value of exactly 1 gives 255, other values are
		// multiplied by 256 (0.5 gives 128), and the second, third and fourth values fill the red,
		// green and blue arguments of Color.FromArgb. A single value goes to
		// ColorTranslator.FromHtml.
		string[] console = element.Replace(StringResolver.Decode(-76001162), string.Empty).Split(',');
		System.Drawing.Color color = System.Drawing.Color.Empty;
		if (console != null)
		{
			if (console.Length > 1)
			{
				//Getting the values for RGBA (red, green, blue and alpha/ opacity)
				int index = 0;
				double[] consoleColor = new double[4];
				if (console.Length == 4)
				{
					consoleColor[0] = ParseDouble(console[index++]);
				}
				else
				{
					consoleColor[0] = 1;
				}
				consoleColor[1] = ParseDouble(console[index++]);
				consoleColor[2] = ParseDouble(console[index++]);
				consoleColor[3] = ParseDouble(console[index++]);

				int a = (int)((consoleColor[0] == 1) ? 255 : consoleColor[0] * 256);
				int R = (int)((consoleColor[1] == 1) ? 255 : consoleColor[1] * 256);
				int B = (int)((consoleColor[2] == 1) ? 255 : consoleColor[2] * 256);
				int G = (int)((consoleColor[3] == 1) ? 255 : consoleColor[3] * 256);

				color = Color.FromArgb(a, R, B, G);
				return color;
			}
		}
		color = System.Drawing.ColorTranslator.FromHtml(element);

		return color;
	}
	/// <summary>
	///  Converts the string to a float value without exception.
	/// </summary>
	/// <param name="value">The string.</param>
	/// <returns>The float value.</returns>
	internal static float ParseFloat(string value)
	{
		float result = 0;
		if (System.Globalization.CultureInfo.CurrentCulture.ToString() == "es_AR")
		{
			value = value.Replace(',', '.');
		}
		else if (System.Globalization.CultureInfo.CurrentCulture.ToString() == "es_ES")
		{
			value = value.Replace(',', '.');
		}
		// Unparsable text returns 0 instead of throwing; with NumberStyles.Any and the invariant
		// culture a comma is read as a thousands separator, so 1,5 parses as 15.
		if (float.TryParse(value, System.Globalization.NumberStyles.Any,
			System.Globalization.CultureInfo.InvariantCulture, out result))
		{
			result = float.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
		}
		return result;
	}
	/// <summary>
	/// Converts the string to a double value without exception.
	/// </summary>
	/// <param name="value">The string.</param>
	/// <returns>The double value.</returns>
	internal static double ParseDouble(string value)
	{
		double result = 0;
		// Same contract as ParseFloat: 0 for text that cannot be parsed.
		if (double.TryParse(value, System.Globalization.NumberStyles.Any,
			System.Globalization.CultureInfo.InvariantCulture, out result))
		{
			result = double.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
		}
		return result;
	}
	#endregion
	/// <summary>
	/// Releases nothing; the page, its canvas and the package are not disposed here.
	/// </summary>
	public void Dispose()
	{ 
	}
}
