/*
 * Turns the path, image and glyph operations of a page content stream into GDI+ drawing calls. The
 * path builders (ApplyMoveTo, ApplyLineTo and the curve variants) append segments to the current
 * subpath astn inside the collection astl, and the cursor position tracks the last end point.
 * StrokeCurrentPath or FillPathWithStyle then converts astl with BuildGraphicsPath, draws it under
 * a temporary pixel-unit transform, resets astl and astn for the next path, and restores the saved
 * transform and page unit. The image handlers place decoder resources as unit-square images or as
 * glyph bitmaps through ImageDrawer, and one-bit masks are expanded by DecodeBitmap.
 */
using System;
using System.Buffers;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;

internal sealed partial class PageRenderer4
{
	/// <summary>
	/// Strokes the accumulated path, which must be called after the subpath builders, with a pen
	/// made from the fill brush (black when there is none).
	/// </summary>
	private void StrokeCurrentPath()
	{
		Pen pen = new Pen((GetFillBrush() == null) ? new SolidBrush(Color.Black) : GetFillBrush());
		float[] array;
		AffineTransform offset = GetTopOffset();
		// The top matrix is combined with the top offset and applied as the whole graphics
		// transform, so the path itself is built with the identity transform.
		AffineTransform combined = new AffineTransform(GetTopMatrix().Elements[0], GetTopMatrix().Elements[1], GetTopMatrix().Elements[2], GetTopMatrix().Elements[3], GetTopMatrix().OffsetX, GetTopMatrix().OffsetY) * offset;
		Matrix matrix = new Matrix((float)combined.M11(), (float)combined.M12(), (float)combined.M21(), (float)combined.M22(), (float)combined.M31(), (float)combined.M32());
		Matrix matrix2 = new Matrix();
		matrix2.Multiply(matrix);
		Matrix transform = GetGraphics().Transform;
		GraphicsUnit pageUnit = GetGraphics().PageUnit;
		GetGraphics().PageUnit = GraphicsUnit.Pixel;
		GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
		GetGraphics().Transform = matrix2;
		GraphicsPath gp = BuildGraphicsPath(this.astl, new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0));
		// A zero ascent leaves the pen at its default width.
		if (GetTopLayerAscent() != 0f)
		{
			pen.Width = GetTopLayerAscent();
		}
		// The dash pattern is consumed here, so it affects only this one stroke.
		if (pendingDashPattern != null)
		{
			string text = pendingDashPattern[0];
			// Drops the first and last characters (the array brackets) before splitting. For
			// example "[ 3 2 ]" becomes "3 2" after trimming and yields the dashes 3 and 2.
			text = text.Substring(1, text.Length - 2);
			text = text.Trim();
			List<string> list = new List<string>();
			string[] parts = text.Split(new char[]
			{
				' '
			});
			foreach (string part in parts)
			{
				// A "d" token is read as a dash length of 1; empty tokens from repeated spaces are
				// skipped.
				if (part == "d")
				{
					list.Add("1");
				}
				else if (part != string.Empty)
				{
					list.Add(part);
				}
			}
			array = new float[list.Count];
			for (int i = 0; i < list.Count; i++)
			{
				if (list[i] != string.Empty)
				{
					array[i] = float.Parse(list[i]);
				}
			}
			// GDI+ measures dash lengths in multiples of the pen width, so lengths are divided by
			// the width when the width is non-zero and smaller than the first dash. For example,
			// width 2 with "[6 3]" gives 3 and 1.5, which still draws 6 and 3 units.
			if (array.Length != 0 && GetTopLayerAscent() < array[0] && GetTopLayerAscent() != 0f)
			{
				for (int j = 0; j < array.Length; j++)
				{
					array[j] /= GetTopLayerAscent();
				}
			}
			if (array.Length != 0)
			{
				pen.DashPattern = array;
			}
			if (this.assa == 1f)
			{
				pen.DashCap = DashCap.Round;
			}
			this.pendingDashPattern = null;
		}
		// With fillUsesOpacity set or not, a zero layer leading draws with the transparent pen, so
		// nothing visible is painted; otherwise the pen is used.
		gp.FillMode = FillMode.Alternate;
		if (this.fillUsesOpacity)
		{
			if (this.GetLayerLeading() != 0f)
			{
				GetGraphics().DrawPath(pen, gp);
			}
			else
			{
				pen = Pens.Transparent;
				GetGraphics().DrawPath(pen, gp);
			}
		}
		else if (this.GetLayerLeading() == 0f)
		{
			pen = Pens.Transparent;
			GetGraphics().DrawPath(pen, gp);
		}
		else
		{
			GetGraphics().DrawPath(pen, gp);
		}
		// Starting a new empty collection and clearing the current subpath keeps the next path
		// from reusing these segments.
		this.astl = new ShapeCollection3();
		this.astn = null;
		GetGraphics().Transform = transform;
		GetGraphics().PageUnit = pageUnit;
	}

	/// <summary>
	/// Fills the accumulated path, choosing one of three transform setups by astc and astj, and
	/// advances the pivot afterwards when astc is set.
	/// </summary>
	private void FillPathWithStyle(string fillRule)
	{
		Matrix matrix = default(Matrix);
		Pen pen = null;
		// Non-texture brushes are wrapped in a pen whose brush is used later. For a TextureBrush,
		// pen stays null and the brush is used directly by every fill branch that sees it.
		if (!(this.GetStrokeBrush() is TextureBrush))
		{
			if (this.GetStrokeBrush() != null)
			{
				pen = new Pen(this.GetStrokeBrush());
			}
			else
			{
				pen = new Pen(Color.Black);
			}
		}
		else if (this.GetStrokeBrush() is TextureBrush && this.GetStrokeBrush() != null && this.assv == 3)
		{
			TextureBrush textureBrush = this.GetStrokeBrush() as TextureBrush;
			// Only the linear part of the top matrix goes into the texture transform; its
			// translation is fixed at (1, 1).
			Matrix matrix2 = new Matrix(this.GetTopMatrix().Elements[0], this.GetTopMatrix().Elements[1], this.GetTopMatrix().Elements[2], this.GetTopMatrix().Elements[3], 1f, 1f);
			matrix = matrix2;
			textureBrush.MultiplyTransform(matrix);
		}
		Matrix transform;
		GraphicsUnit pageUnit;
		if (!this.astc)
		{
			AffineTransform offset = this.GetTopOffset();
			AffineTransform current = new AffineTransform(this.GetTopMatrix().Elements[0], this.GetTopMatrix().Elements[1], this.GetTopMatrix().Elements[2], this.GetTopMatrix().Elements[3], this.GetTopMatrix().OffsetX, this.GetTopMatrix().OffsetY);
			// A top matrix with negative M11 and negative M32 is replaced by the identity before
			// the offset is applied.
			if (current.M11() < 0.0 && current.M32() < 0.0)
			{
				current = AffineTransform.Identity();
			}
			AffineTransform mm = current * offset;
			Matrix matrix4 = new Matrix((float)mm.M11(), (float)mm.M12(), (float)mm.M21(), (float)mm.M22(), (float)mm.M31(), (float)mm.M32());
			Matrix matrix5 = new Matrix();
			matrix5.Multiply(matrix4);
			transform = this.GetGraphics().Transform;
			pageUnit = this.GetGraphics().PageUnit;
			GetGraphics().PageUnit = GraphicsUnit.Pixel;
			GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			GetGraphics().Transform = matrix5;
		}
		else if (!this.astj)
		{
			// Scale built from the layer width with Y negated; the result is pushed onto astd, and
			// astd's current entry becomes the graphics transform.
			AffineTransform scale = default(AffineTransform);
			scale.SetM11((double)this.GetTopLayerWidth());
			scale.SetM22((double)(-this.GetTopLayerWidth()));
			scale.SetM32((double)this.GetTopLayerWidth());
			AffineTransform combined = scale * this.GetTopPivot() * this.GetTopTransform();
			AffineTransform adjust = AffineTransform.Identity();
			adjust.ScaleAndTranslate(0.01, 0.01, 0.0, 0.0);
			adjust.Translate(0.0, 1.0);
			this.astd.Push(adjust * combined);
			Matrix matrix6 = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			Matrix matrix7 = matrix6.Clone();
			matrix7.Multiply(this.ToSystemMatrix(this.astd.Current()));
			transform = this.GetGraphics().Transform;
			pageUnit = this.GetGraphics().PageUnit;
			GetGraphics().PageUnit = GraphicsUnit.Pixel;
			GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			GetGraphics().Transform = matrix7;
		}
		else
		{
			AffineTransform scale = default(AffineTransform);
			scale.SetM11((double)this.GetTopLayerWidth());
			scale.SetM22((double)(-this.GetTopLayerWidth()));
			scale.SetM32((double)this.GetTopLayerWidth());
			AffineTransform combined = scale * this.GetTopPivot();
			AffineTransform adjust = AffineTransform.Identity();
			adjust.ScaleAndTranslate(1.0, 1.0, 0.0, 0.0);
			this.astd.Push(adjust * combined);
			Matrix matrix8 = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			Matrix matrix9 = matrix8.Clone();
			matrix9.Multiply(this.ToSystemMatrix(this.astd.Current()));
			// The existing vertical offset is read before the transform is reset, so the final
			// matrix keeps the Y translation that was in effect before this call.
			float offsetY = this.GetGraphics().Transform.Elements[5];
			transform = this.GetGraphics().Transform;
			pageUnit = this.GetGraphics().PageUnit;
			GetGraphics().PageUnit = GraphicsUnit.Pixel;
			GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			AffineTransform textTransform = this.GetTopTransform();
			// The diagonal terms are rescaled by the text transform's M11 and M22 and the layer
			// width; the shear terms are kept as they are.
			float tx = (float)(matrix9.Elements[0] * textTransform.M11() * (double)this.GetTopLayerWidth());
			float ty = matrix9.Elements[1];
			float add = matrix9.Elements[2];
			textTransform = this.GetTopTransform();
			matrix9 = new Matrix(tx, ty, add, (float)(matrix9.Elements[3] * textTransform.M22() * (double)this.GetTopLayerWidth()), matrix9.Elements[4], offsetY);
			GetGraphics().Transform = matrix9;
		}
		// Every subpath is marked enabled and locked, so BuildGraphicsPath closes every figure of
		// a filled path.
		foreach (RenderState subpath in this.astl.Shapes())
		{
			subpath.SetIsEnabled(true);
			subpath.SetIsLocked(true);
		}
		this.astl.Style((fillRule == "Even-Odd") ? FillRule.EvenOdd : FillRule.Nonzero);
		GraphicsPath gp;
		if (this.astc)
		{
			// In the astc case the path coordinates are scaled by one tenth with Y flipped before
			// the graphics transform is applied.
			gp = BuildGraphicsPath(this.astl, new AffineTransform(0.1, 0.0, 0.0, -0.1, 0.0, 0.0));
		}
		else
		{
			gp = BuildGraphicsPath(this.astl, new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0));
		}
		gp.FillMode = ((this.astl.Style() == FillRule.Nonzero) ? FillMode.Winding : FillMode.Alternate);
		if (this.fillUsesOpacity)
		{
			if (this.GetStrokeBrush() is TextureBrush)
			{
				GetGraphics().FillPath(this.GetStrokeBrush(), gp);
			}
			else if (this.GetStrokeBrush() is LinearGradientBrush || this.GetStrokeBrush() is PathGradientBrush)
			{
				GetGraphics().FillPath(pen.Brush, gp);
			}
			else
			{
				// Both branches produce the layer line spacing clamped to [0, 1], because the
				// second runs only when assc equals it. For example, 0.5 gives floor(127.5) = 127;
				// exactly 1 gives 255.
				Color color = pen.Color;
				float alpha;
				if (this.assc != GetLayerLineSpacing())
				{
					alpha = Math.Max(0f, Math.Min(1f, GetLayerLineSpacing()));
				}
				else
				{
					alpha = Math.Max(0f, Math.Min(1f, this.assc));
				}
				int alphaByte = (int)Math.Floor((double)((alpha == 1f) ? 255f : (alpha * 255f)));
				pen.Color = Color.FromArgb(alphaByte, (int)color.R, (int)color.G, (int)color.B);
				GetGraphics().FillPath(pen.Brush, gp);
			}
		}
		else if (this.GetStrokeBrush() is TextureBrush)
		{
			GetGraphics().FillPath(this.GetStrokeBrush(), gp);
		}
		else
		{
			GetGraphics().FillPath(pen.Brush, gp);
		}
		this.astl = new ShapeCollection3();
		this.astn = null;
		GetGraphics().Transform = transform;
		GetGraphics().PageUnit = pageUnit;
		float spacing;
		// Advance distance is SpaceMatrix.M11, or |M21 - M31| when M11 is zero. The pivot moves by
		// that times asta only in the astc case.
		if (this.SpaceMatrix.M11() == 0.0)
		{
			spacing = (float)(this.SpaceMatrix.M21() - this.SpaceMatrix.M31());
			if (spacing < 0f)
			{
				spacing = -spacing;
			}
		}
		else
		{
			spacing = (float)this.SpaceMatrix.M11();
		}
		if (this.astc)
		{
			SetTopPivot(OffsetByDistance(this.GetTopPivot(), spacing * this.asta, true));
		}
	}

	/// <summary>
	/// Pre-multiplies a horizontal translation. An absolute distance is used as is; otherwise it is
	/// read in thousandths of the layer width, so 500 at width 12 moves 6 units.
	/// </summary>
	private AffineTransform TranslateByDistance(AffineTransform transform, float distance, bool isAbsolute)
	{
		double xp;
		if (isAbsolute)
		{
			xp = (double)distance;
		}
		else
		{
			xp = distance * this.GetTopLayerWidth() * 0.001;
		}
		return new AffineTransform(1.0, 0.0, 0.0, 1.0, xp, 0.0) * transform;
	}

	private Matrix ToSystemMatrix(AffineTransform transform)
	{
		return new Matrix((float)transform.M11(), (float)transform.M12(), (float)transform.M21(), (float)transform.M22(), (float)transform.M31(), (float)transform.M32());
	}

	/// <summary>
	/// Needs a current subpath from ApplyMoveTo or MoveTo; astn being null throws here.
	/// </summary>
	private void ApplyLineTo(string[] operands)
	{
		SetCursorPosition(new PointF(this.ParseNumber(operands[0]), this.ParseNumber(operands[1])));
		List<ExpressionNode> items = this.astn.GetItems();
		LineSegment segment = new LineSegment();
		segment.SetState((PointD)this.GetCursorPosition());
		items.Add(segment);
	}

	/// <summary>
	/// Operands are the two control points and the end point; the end point becomes the new cursor.
	/// </summary>
	private void ApplyCubicTo(string[] operands)
	{
		BorderStyles curve = new BorderStyles();
		curve.Primary((PointD)new PointF(this.ParseNumber(operands[0]), this.ParseNumber(operands[1])));
		curve.Secondary((PointD)new PointF(this.ParseNumber(operands[2]), this.ParseNumber(operands[3])));
		curve.Tertiary((PointD)new PointF(this.ParseNumber(operands[4]), this.ParseNumber(operands[5])));
		this.astn.GetItems().Add(curve);
		SetCursorPosition(new PointF(this.ParseNumber(operands[4]), this.ParseNumber(operands[5])));
	}

	/// <summary>
	/// The current cursor serves as the first control point, so only the second control point and
	/// the end point are read.
	/// </summary>
	private void ApplySmoothCubicTo(string[] operands)
	{
		BorderStyles curve = new BorderStyles();
		curve.Primary((PointD)this.GetCursorPosition());
		curve.Secondary((PointD)new PointF(this.ParseNumber(operands[0]), this.ParseNumber(operands[1])));
		curve.Tertiary((PointD)new PointF(this.ParseNumber(operands[2]), this.ParseNumber(operands[3])));
		this.astn.GetItems().Add(curve);
		SetCursorPosition(new PointF(this.ParseNumber(operands[2]), this.ParseNumber(operands[3])));
	}

	/// <summary>
	/// Stored as a cubic whose first control point is the operand control point and whose second
	/// control point coincides with the end point.
	/// </summary>
	private void ApplyQuadTo(string[] operands)
	{
		BorderStyles curve = new BorderStyles();
		curve.Primary((PointD)new PointF(this.ParseNumber(operands[0]), this.ParseNumber(operands[1])));
		curve.Secondary((PointD)new PointF(this.ParseNumber(operands[2]), this.ParseNumber(operands[3])));
		curve.Tertiary((PointD)new PointF(this.ParseNumber(operands[2]), this.ParseNumber(operands[3])));
		this.astn.GetItems().Add(curve);
		SetCursorPosition(new PointF(this.ParseNumber(operands[2]), this.ParseNumber(operands[3])));
	}

	/// <summary>
	/// Before opening a new subpath, an empty current subpath causes the GetPageBox result to be
	/// removed from the shapes. The new subpath starts at the cursor.
	/// </summary>
	private void ApplyMoveTo(string[] operands)
	{
		SetCursorPosition(new PointF(this.ParseNumber(operands[0]), this.ParseNumber(operands[1])));
		if (this.astn != null && this.astn.GetItems().Count == 0)
		{
			this.astl.Shapes().Remove(this.GetPageBox());
		}
		this.astn = new RenderState();
		this.astn.SetStyle((PointD)this.GetCursorPosition());
		this.astl.Shapes().Add(this.astn);
	}

	private void MoveTo(float x, float y)
	{
		SetCursorPosition(new PointF(x, y));
		if (this.astn != null && this.astn.GetItems().Count == 0)
		{
			this.astl.Shapes().Remove(this.GetPageBox());
		}
		this.astn = new RenderState();
		this.astn.SetStyle((PointD)this.GetCursorPosition());
		this.astl.Shapes().Add(this.astn);
	}

	/// <summary>
	/// Marks the subpath so BuildGraphicsPath closes its figure; it has no effect when there is no
	/// current subpath.
	/// </summary>
	private void CloseSubpath()
	{
		if (this.astn != null)
		{
			this.astn.SetIsEnabled(true);
		}
	}

	private void AddLineTo(float x, float y)
	{
		SetCursorPosition(new PointF(x, y));
		List<ExpressionNode> items = this.astn.GetItems();
		LineSegment segment = new LineSegment();
		segment.SetState((PointD)this.GetCursorPosition());
		items.Add(segment);
	}

	/// <summary>
	/// Walks every subpath from its start point, tracking the untransformed end of the previous
	/// segment as the next start. Each segment's points are mapped by the matrix from
	/// PathCache.ToMatrix before being added, and the result is returned as a clone.
	/// </summary>
	public GraphicsPath BuildGraphicsPath(ShapeCollection3 shapes, AffineTransform transform)
	{
		PointD point = default(PointD);
		GraphicsPath graphicsPath = new GraphicsPath();
		Matrix matrix = PathCache.ToMatrix(transform);
		foreach (RenderState subpath in shapes.Shapes())
		{
			graphicsPath.StartFigure();
			point = subpath.GetStyle();
			PointF current = new PointF((float)point.GetX(), (float)point.GetY());
			foreach (ExpressionNode node in subpath.GetItems())
			{
				if (node is LineSegment)
				{
					LineSegment segment = (LineSegment)node;
					PointF[] linePoints = new PointF[2];
					linePoints[0] = current;
					point = segment.GetState();
					linePoints[1] = new PointF((float)point.GetX(), (float)point.GetY());
					matrix.TransformPoints(linePoints);
					graphicsPath.AddLine(linePoints[0], linePoints[1]);
					// Any transformed point with a negative X or Y sets hasNegativeCoordinates;
					// the flag is only ever set here, never cleared.
					if (linePoints[0].X < 0f || linePoints[0].Y < 0f || linePoints[1].X < 0f || linePoints[1].Y < 0f)
					{
						this.hasNegativeCoordinates = true;
					}
					point = segment.GetState();
					current = new PointF((float)point.GetX(), (float)point.GetY());
				}
				else if (node is BorderStyles)
				{
					// A curve's Primary, Secondary and Tertiary are its first control point,
					// second control point and end point, in that order.
					BorderStyles curve = (BorderStyles)node;
					PointF[] curvePoints = new PointF[4];
					curvePoints[0] = current;
					point = curve.Primary();
					curvePoints[1] = new PointF((float)point.GetX(), (float)point.GetY());
					point = curve.Secondary();
					curvePoints[2] = new PointF((float)point.GetX(), (float)point.GetY());
					point = curve.Tertiary();
					curvePoints[3] = new PointF((float)point.GetX(), (float)point.GetY());
					matrix.TransformPoints(curvePoints);
					graphicsPath.AddBezier(curvePoints[0], curvePoints[1], curvePoints[2], curvePoints[3]);
					if (curvePoints[0].X < 0f || curvePoints[0].Y < 0f || curvePoints[1].X < 0f || curvePoints[1].Y < 0f || curvePoints[2].X < 0f || curvePoints[2].Y < 0f || curvePoints[3].X < 0f || curvePoints[3].Y < 0f)
					{
						this.hasNegativeCoordinates = true;
					}
					point = curve.Tertiary();
					current = new PointF((float)point.GetX(), (float)point.GetY());
				}
			}
			if (subpath.GetIsEnabled())
			{
				graphicsPath.CloseFigure();
			}
		}
		return (GraphicsPath)graphicsPath.Clone();
	}

	/// <summary>
	/// Resolves the operand name with every "/" removed in resources; names that are not found draw
	/// nothing.
	/// </summary>
	private void RenderElementReference(string[] operands)
	{
		FaxImageDecoder decoder;
		if (this.resources.Contains(operands[0].Replace("/", string.Empty)))
		{
			if (this.resources[operands[0].Replace("/", string.Empty)] is GraphicsRenderer)
			{
				// Transparency settings are passed on only when astv is set; otherwise the
				// renderer keeps its own.
				if (this.astv)
				{
					(this.resources[operands[0].Replace("/", string.Empty)] as GraphicsRenderer).IsTransparent = this.astv;
					(this.resources[operands[0].Replace("/", string.Empty)] as GraphicsRenderer).Opacity = this.astx;
				}
				List<TextElement4> ownedElements;
				// The renderer's elements are moved into assp and the out list is cleared after
				// copying.
				this.asrg = (this.resources[operands[0].Replace("/", string.Empty)] as GraphicsRenderer).RenderPage(GetGraphics(), this.resources, this.asrg, this.GraphicsStack, out ownedElements, this.asss, this.isHyphenated, this.assn);
				this.assp.AddRange(ownedElements);
				ownedElements.Clear();
				return;
			}
			// Image resources are skipped while nested or hidden, and any other resource type is
			// ignored.
			if (!(this.resources[operands[0].Replace("/", string.Empty)] is FaxImageDecoder) || this.IsNested || this.isHidden)
			{
				return;
			}
			decoder = this.resources[operands[0].Replace("/", string.Empty)] as FaxImageDecoder;
			// invertBits must be set before LoadDecodedImage so the decode uses it.
			decoder.invertBits = this.isClipped;
			Image image = decoder.LoadDecodedImage();
			Matrix transform = this.GetGraphics().Transform;
			GraphicsUnit pageUnit = this.GetGraphics().PageUnit;
			GetGraphics().PageUnit = GraphicsUnit.Pixel;
			GetGraphics().Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			AffineTransform flipped = new AffineTransform(this.GetTopMatrix().Elements[0], this.GetTopMatrix().Elements[1], this.GetTopMatrix().Elements[2], this.GetTopMatrix().Elements[3], this.GetTopMatrix().OffsetX, this.GetTopMatrix().OffsetY);
			// Vertical flip of the top matrix, so an image drawn into the unit rectangle below is
			// placed upright by the page transform.
			flipped.ScaleAndTranslate(1.0, -1.0, 0.0, 1.0);
			AffineTransform placement = flipped * this.GetTopOffset();
			// When M11, M12 and M21 are all zero, M11 is replaced by 0.0001. This keeps the
			// determinant, M11*M22 - M12*M21, non-zero whenever M22 is non-zero.
			if (placement.M11() != 0.0 || placement.M12() != 0.0 || placement.M21() != 0.0)
			{
				GetGraphics().Transform = new Matrix((float)placement.M11(), (float)placement.M12(), (float)placement.M21(), (float)placement.M22(), (float)placement.M31(), (float)Math.Round((double)(float)placement.M32(), 5));
			}
			else
			{
				GetGraphics().Transform = new Matrix(0.0001f, (float)placement.M12(), (float)placement.M21(), (float)placement.M22(), (float)placement.M31(), (float)Math.Round((double)(float)placement.M32(), 5));
			}
			// For fully opaque masks, an image not yet decoded is built by DecodeImage. A decoded
			// one is tinted unless needsPhotometricFix is set or the first owner name is
			// "FormatRGB".
			if (decoder.GetIsFullyOpaque())
			{
				if (image == null)
				{
					image = DecodeImage(decoder);
				}
				else if (!decoder.needsPhotometricFix && decoder.GetOwnerNames()[0] != "FormatRGB")
				{
					image = TintBlackPixels(image);
				}
			}
			if (image != null)
			{
				InterpolationMode interpolationMode = GetGraphics().InterpolationMode;
				PixelOffsetMode pixelOffsetMode = GetGraphics().PixelOffsetMode;
				GetGraphics().InterpolationMode = InterpolationMode.HighQualityBicubic;
				GetGraphics().PixelOffsetMode = PixelOffsetMode.None;
				ImageAttributes imageAttributes = new ImageAttributes();
				try
				{
					// For CalRGB images, Matrix33 of the colour matrix scales the alpha channel by
					// the layer line spacing.
					if (decoder.GetPageTags() != null && decoder.GetPageTags().ContainsKey("CS") && (decoder.GetPageTags().Get("CS") as PdfName).GetName() == "CalRGB")
					{
						ColorMatrix colorMatrix = new ColorMatrix();
						colorMatrix.Matrix33 = GetLayerLineSpacing();
						imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
					}
					imageAttributes.SetWrapMode(WrapMode.TileFlipXY);
					// The whole source image is drawn into the 1 by 1 destination square; the
					// current transform alone sets its final size and position.
					GetGraphics().DrawImage(image, new Rectangle(0, 0, 1, 1), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, imageAttributes);
				}
				finally
				{
					((IDisposable)imageAttributes).Dispose();
				}
				GetGraphics().PixelOffsetMode = pixelOffsetMode;
				GetGraphics().InterpolationMode = interpolationMode;
			}
			// Runs after a drawn or null image, restoring the transform and unit saved before
			// placement.
			GetGraphics().Transform = transform;
			GetGraphics().PageUnit = pageUnit;
		}
	}

	/// <summary>
	/// Draws an image resource as a glyph through ImageDrawer at the current point raised by the
	/// layer width. Unlike RenderBitmapNode it does not check aste for null before use.
	/// </summary>
	private void RenderShapeElement(string[] operands)
	{
		if (this.resources.Contains(operands[0].Replace("/", string.Empty)) && this.resources[operands[0].Replace("/", string.Empty)] is FaxImageDecoder)
		{
			FaxImageDecoder decoder = this.resources[operands[0].Replace("/", string.Empty)] as FaxImageDecoder;
			Image image = decoder.LoadDecodedImage();
			if (decoder.GetIsFullyOpaque())
			{
				if (image == null)
				{
					image = DecodeBitmap(decoder);
				}
				else
				{
					image = TintImage(image, decoder);
				}
			}
			EmbeddedFont2 font = this.aste;
			ImageDrawer drawer = new ImageDrawer(image, this.GetTopOffset());
			drawer.SourceImage = image;
			drawer.SetFontSize(this.GetTopLayerWidth());
			drawer.SetTextScale(this.asri);
			drawer.SetFont(font.GetFont());
			drawer.RenderFlag = this.asry;
			drawer.CharNames = font.GetSharedCharNames();
			Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
			drawer.Font = font;
			drawer.TextTransform = this.GetTopTransform();
			drawer.BaseTransform = new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0);
			drawer.LayerIndex = this.GetTopLayerIndex();
			drawer.OffsetTransform = this.GetTopOffset();
			drawer.Text = this.GetTopLayerText();
			drawer.CodeToGidMap = font.GetCodeToGidMap();
			drawer.FontSizePercent = this.GetTopFontSize();
			drawer.SetEncodingName(font.GetEncodingName());
			drawer.Ascent = this.GetTopLayerAscent();
			drawer.SetRenderMode(this.assb);
			drawer.FontCache = this.assl;
			if (this.GetStrokeBrush() != null)
			{
				drawer.SetBrush(this.GetStrokeBrush());
			}
			else
			{
				drawer.SetBrush(new SolidBrush(Color.Black));
			}
			drawer.SetOffsetY(this.GetTopLayer().OffsetY());
			drawer.SetOffsetX(this.GetTopLayer().OffsetX());
			AffineTransform resultTransform;
			drawer.Draw(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), (double)this.asri, glyphIndexMap, (double)font.GetHeightScale(), font.GlyphWidths, font.GetStringMap(), font.DefaultWidth, out resultTransform);
			// The pivot advances by SpaceMatrix.M11 as an absolute distance, and ClipMatrix
			// follows the new pivot.
			this.SetTopPivot(this.TranslateByDistance(this.GetTopPivot(), (float)this.SpaceMatrix.M11(), true));
			this.ClipMatrix = this.GetTopPivot();
		}
	}

	/// <summary>
	/// Decodes or tints the image even when there is no font; drawing and advancing happen only
	/// when aste is set.
	/// </summary>
	private void RenderBitmapNode(FaxImageDecoder decoder)
	{
		Image image = decoder.LoadDecodedImage();
		if (decoder.GetIsFullyOpaque())
		{
			if (image == null)
			{
				image = DecodeBitmap(decoder);
			}
			else
			{
				image = TintImage(image, decoder);
			}
		}
		EmbeddedFont2 font = this.aste;
		if (font != null)
		{
			ImageDrawer drawer = new ImageDrawer(image, this.GetTopOffset());
			drawer.SourceImage = image;
			drawer.SetFontSize(this.GetTopLayerWidth());
			drawer.SetTextScale(this.asri);
			drawer.SetFont(font.GetFont());
			drawer.RenderFlag = this.asry;
			drawer.CharNames = font.GetSharedCharNames();
			drawer.SetText(string.Empty);
			Dictionary<int, int> glyphIndexMap = font.GetGlyphIndexMap();
			drawer.Font = font;
			drawer.TextTransform = this.GetTopTransform();
			drawer.BaseTransform = new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0);
			drawer.LayerIndex = this.GetTopLayerIndex();
			drawer.OffsetTransform = this.GetTopOffset();
			drawer.Text = this.GetTopLayerText();
			drawer.CodeToGidMap = font.GetCodeToGidMap();
			drawer.FontSizePercent = this.GetTopFontSize();
			drawer.SetEncodingName(font.GetEncodingName());
			drawer.Ascent = this.GetTopLayerAscent();
			drawer.SetRenderMode(this.assb);
			drawer.FontCache = this.assl;
			if (this.GetStrokeBrush() != null)
			{
				drawer.SetBrush(this.GetStrokeBrush());
			}
			else
			{
				drawer.SetBrush(new SolidBrush(Color.Black));
			}
			drawer.SetOffsetY(this.GetTopLayer().OffsetY());
			drawer.SetOffsetX(this.GetTopLayer().OffsetX());
			AffineTransform resultTransform;
			// The glyph is drawn only when asql is set, but the pivot and graphics still advance
			// either way.
			if (this.asql)
			{
				drawer.Draw(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), (double)this.asri, glyphIndexMap, (double)font.GetHeightScale(), font.GlyphWidths, font.GetStringMap(), font.DefaultWidth, out resultTransform);
			}
			float spacing;
			if (this.SpaceMatrix.M11() == 0.0)
			{
				spacing = (float)(this.SpaceMatrix.M21() - this.SpaceMatrix.M31());
				if (spacing < 0f)
				{
					spacing = -spacing;
				}
			}
			else
			{
				spacing = (float)this.SpaceMatrix.M11();
			}
			// Pivot advance is the spacing scaled by assw.M11, while the graphics origin shifts by
			// spacing times asta times the layer width.
			this.SetTopPivot(this.OffsetByDistance(this.GetTopPivot(), (float)(spacing * this.assw.M11()), true));
			this.GetGraphics().TranslateTransform((float)(spacing * this.asta * this.GetTopLayerWidth()), 0f);
			this.ClipMatrix = this.GetTopPivot();
			this.assp.AddRange(drawer.TextElements);
			drawer.TextElements.Clear();
		}
	}

	/// <summary>
	/// The isAbsolute argument does not change the result. For example, distance 0.5, width 12,
	/// zero offset and asth, and font size 100 give xp = 6.
	/// </summary>
	private AffineTransform OffsetByDistance(AffineTransform transform, float distance, bool isAbsolute)
	{
		double xp = ((double)distance * (double)this.GetTopLayerWidth() + this.GetTopLayer().OffsetX() + (double)this.asth) * (this.GetTopFontSize() / 100f);
		return new AffineTransform(1.0, 0.0, 0.0, 1.0, xp, 0.0) * transform;
	}

	/// <summary>
	/// Requires a Bitmap. Only pixels exactly equal to opaque black are recoloured, with the stroke
	/// brush's pen colour taking priority over the fill brush's.
	/// </summary>
	private Image TintImage(Image image, FaxImageDecoder decoder)
	{
		Bitmap bitmap = (Bitmap)image;
		if (this.GetStrokeBrush() != null || this.GetFillBrush() != null)
		{
			for (int i = 0; i < bitmap.Height; i++)
			{
				for (int j = 0; j < bitmap.Width; j++)
				{
					Color pixel = bitmap.GetPixel(j, i);
					if (pixel.ToArgb() == Color.Black.ToArgb())
					{
						if (this.GetStrokeBrush() != null)
						{
							bitmap.SetPixel(j, i, new Pen(this.GetStrokeBrush()).Color);
						}
						else if (this.GetFillBrush() != null)
						{
							bitmap.SetPixel(j, i, new Pen(this.GetFillBrush()).Color);
						}
					}
				}
			}
		}
		// The tinted bitmap is saved as PNG into the decoder's currentStream, replacing the data
		// RenderDecodedBitmap reads when asql is not set.
		MemoryStream memoryStream = new MemoryStream();
		bitmap.Save(memoryStream, ImageFormat.Png);
		decoder.currentStream = memoryStream;
		if (!this.asql)
		{
			this.RenderDecodedBitmap(decoder);
		}
		return bitmap;
	}

	private Image DecodeBitmap(FaxImageDecoder decoder)
	{
		// XResolution is used as the row count and YResolution as the column count. The check
		// needs enough bytes for every row padded to whole bytes; for example, 10 columns need (10
		// + 7) / 8 = 2 bytes per row.
		byte[] data = decoder.currentStream.ToArray();
		long maskRows = (long)(int)decoder.GetXResolution();
		long maskColumns = (long)(int)decoder.GetYResolution();
		if (maskRows <= 0 || maskColumns <= 0 || maskRows * ((maskColumns + 7) / 8) > data.LongLength)
		{
			throw new InvalidDataException("Image mask dimensions do not match the sample data.");
		}
		Color bgClr;
		if (this.GetStrokeBrush() != null)
		{
			bgClr = new Pen(this.GetStrokeBrush()).Color;
		}
		else
		{
			bgClr = Color.Black;
		}
		ObjectArray2 colorSpace = null;
		if (decoder.GetPageTags().ContainsKey("ColorSpace") && (decoder.GetPageTags().Get("ColorSpace") as ObjectArray2) != null)
		{
			colorSpace = (decoder.GetPageTags().Get("ColorSpace") as ObjectArray2);
		}
		bool isSytarexMask = false;
		if (colorSpace != null && colorSpace[0] is NumericValue && (colorSpace[0] as NumericValue).IntValue() == 1 && decoder.GetOwnerNames()[0] == "SYTAREXBased")
		{
			isSytarexMask = true;
		}
		// Packs the stroke colour, or black when there is none, into one ARGB integer for the zero
		// samples.
		int fillArgb = bgClr.A << 24 | (int)bgClr.R << 16 | (int)bgClr.G << 8 | (int)bgClr.B;
		int bitsPerSample = 1;
		int byteIndex = 0;
		int bitOffset = 0;
		int mask = (1 << bitsPerSample) - 1;
		int sampleBits = bitsPerSample;
		int sample = 0;
		int transparentValue = 0;
		List<int> list = new List<int>();
		for (int i = 0; i < (int)decoder.GetXResolution(); i++)
		{
			for (int j = 0; j < (int)decoder.GetYResolution(); j++)
			{
				if (sampleBits == 8)
				{
					sample = (int)data[byteIndex++];
				}
				else if (sampleBits == 16)
				{
					sample = ((int)data[byteIndex++] << 8 | (int)data[byteIndex++]);
				}
				else
				{
					// With one bit per sample, bits are read most significant first. For byte
					// 0b10110000, offsets 0 to 3 yield 1, 0, 1, 1.
					sample = ((int)data[byteIndex] >> 8 - bitOffset - bitsPerSample & mask);
					bitOffset += bitsPerSample;
					if (bitOffset == 8)
					{
						byteIndex++;
						bitOffset = 0;
					}
				}
				// A zero sample becomes transparent for SYTAREX masks and the fill colour otherwise. A
				// one becomes opaque black for SYTAREX masks; otherwise the raw 1 is stored, which
				// Color.FromArgb reads as alpha 0.
				if (transparentValue == sample)
				{
					if (isSytarexMask)
					{
						list.Add(0);
					}
					else
					{
						list.Add(fillArgb);
					}
				}
				else if (isSytarexMask && sample == 1)
				{
					list.Add(-16777216);
				}
				else
				{
					list.Add(sample);
				}
			}
			// A partly used byte at the end of a row is skipped, so each row starts on a byte
			// boundary.
			if (bitOffset != 0)
			{
				byteIndex++;
				bitOffset = 0;
			}
		}
		int[] pixels = list.ToArray();
		// The width is YResolution and the height is XResolution, matching the row and column
		// order of the loop above.
		Bitmap bitmap = new Bitmap((int)decoder.GetYResolution(), (int)decoder.GetXResolution(), PixelFormat.Format32bppArgb);
		BitmapData bitmapData = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
		// The buffer is sized by stride, which may exceed four bytes per pixel, so each row's
		// offset uses Stride rather than the width.
		byte[] buffer = new byte[bitmapData.Stride * bitmap.Height];
		for (int k = 0; k < pixels.Length; k++)
		{
			Color color = Color.FromArgb(pixels[k]);
			int column = k % (int)decoder.GetYResolution();
			int row = k / (int)decoder.GetYResolution();
			// Bytes are written in B, G, R, A order, matching the memory layout of
			// Format32bppArgb.
			buffer[bitmapData.Stride * row + 4 * column] = color.B;
			buffer[bitmapData.Stride * row + 4 * column + 1] = color.G;
			buffer[bitmapData.Stride * row + 4 * column + 2] = color.R;
			buffer[bitmapData.Stride * row + 4 * column + 3] = color.A;
		}
		System.Runtime.InteropServices.Marshal.Copy(buffer, 0, bitmapData.Scan0, buffer.Length);
		bitmap.UnlockBits(bitmapData);
		MemoryStream memoryStream = new MemoryStream();
		bitmap.Save(memoryStream, ImageFormat.Png);
		Image image = Image.FromStream(memoryStream);
		if (!this.asql)
		{
			this.RenderDecodedBitmap(decoder);
		}
		return image;
	}
}
