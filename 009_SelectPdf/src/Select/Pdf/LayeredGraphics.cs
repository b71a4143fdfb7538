/*
 * Translates System.Drawing-style drawing calls into PDF page content and sends each shape, image
 * or text run to one or more output targets. A GDI+ Graphics on a shared 1x1 bitmap only holds the
 * current transform, clip and saved-state values. Transform and clip setters change that Graphics
 * and raise a dirty flag; the next drawing call runs SyncState, which closes the previous state
 * level, opens a new one, and writes and emits the current matrix and clip. When the surface is
 * layered, every drawing method writes to the host of each extra layer; otherwise it writes to the
 * primary layout, and in both cases it then writes to each post-layer cell's owner frame.
 * InitializeScratchGraphics must run before anything that touches GetGraphics, and
 * ReleaseScratchGraphics closes the last open state level and disposes that Graphics.
 */
using System;
using System.Drawing;
using System.Security;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;

namespace Select.Pdf
{
	/// <summary>
	/// Sealed drawing surface whose transform and clip setters only record changes; the drawing
	/// methods flush those changes before they write output.
	/// </summary>
	internal sealed class LayeredGraphics : GraphicsBase
	{
		/// <summary>
		/// Reads the detached and layered flags from the object returned by
		/// renderContext.__n7d1a76e8d21e7eb822a2bbf9() before checking any argument. A null
		/// document always throws. A null primary throws only when neither flag is set. With a null
		/// renderContext both flags stay false, so a primary is then required.
		/// </summary>
		public LayeredGraphics(Document2 document, IGraphicsContext primary, RenderContext2 renderContext)
		{
			if (renderContext != null)
			{
				if (renderContext.__n7d1a76e8d21e7eb822a2bbf9() != null)
				{
					// jxf and jxg are bools copied once here, so later changes to that object do
					// not reach this surface.
					this.isDetached = renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxf;
					this.isLayered = renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxg;
				}
			}
			if (document == null)
			{
				throw new Exception(StringResolver.Decode(-75906194));
			}
			if (!this.isDetached && !this.isLayered && primary == null)
			{
				throw new Exception(StringResolver.Decode(-75906301));
			}
			this.document = document;
			this.primary = primary;
			this.renderContext = renderContext;
		}
		public Document2 GetContext()
		{
			return this.document;
		}
		/// <summary>
		/// Returns null when primary is an IGraphicsContext other than DocumentLayout, and every
		/// non-layered draw goes through this cast.
		/// </summary>
		public DocumentLayout GetPrimary()
		{
			return this.primary as DocumentLayout;
		}
		public void SetPrimary(DocumentLayout primary)
		{
			this.primary = primary;
		}
		/// <summary>
		/// Null until InitializeScratchGraphics has run; every transform, clip and sync step reads
		/// through it, so those calls need that setup first.
		/// </summary>
		public Graphics GetGraphics()
		{
			return this.graphics;
		}
		public LayoutNode[] GetExtraLayers()
		{
			return this.extraLayers;
		}
		/// <summary>
		/// Drawing calls go to the layers set here, while PushLayerStates, PopLayerStates and the
		/// final emit pass in SyncState read their lists from renderContext instead.
		/// </summary>
		public void SetExtraLayers(LayoutNode[] layers)
		{
			this.extraLayers = layers;
		}
		public ViewportCell[] GetPostLayers()
		{
			return this.postLayers;
		}
		public void SetPostLayers(ViewportCell[] cells)
		{
			this.postLayers = cells;
		}
		/// <summary>
		/// Every output call passes this empty rectangle as its clip argument; the clip itself
		/// reaches the output through ApplyClip during SyncState.
		/// </summary>
		private RectangleF NoClip()
		{
			return RectangleF.Empty;
		}
		/// <summary>
		/// Graphics.Transform returns a copy, so editing the returned Matrix changes nothing;
		/// assign through the setter, which also marks the state for the next SyncState.
		/// </summary>
		public Matrix Transform
		{
			get
			{
				return this.GetGraphics().Transform;
			}
			set
			{
				this.GetGraphics().Transform = value;
				this.MarkTransformChanged();
			}
		}
		public float PageScale
		{
			get
			{
				return this.GetGraphics().PageScale;
			}
			set
			{
				this.GetGraphics().PageScale = value;
				if (this.GetGraphics().PageScale != 1f)
				{
					// For any scale other than 1, a pure scale matrix replaces the transform only
					// until the finally block puts the original back. What remains is the
					// PageScale stored on Graphics and the raised flag, so the next SyncState
					// writes the original matrix.
					Matrix original = this.Transform;
					try
					{
						Matrix scaled = new Matrix();
						scaled.Scale(this.GetGraphics().PageScale, this.GetGraphics().PageScale);
						this.GetGraphics().Transform = scaled;
						this.MarkTransformChanged();
					}
					finally
					{
						this.GetGraphics().Transform = original;
					}
				}
			}
		}
		/// <summary>
		/// Stored on Graphics only; no change flag is raised, so nothing is written until some
		/// other change triggers SyncState.
		/// </summary>
		public GraphicsUnit PageUnit
		{
			get
			{
				return this.GetGraphics().PageUnit;
			}
			set
			{
				this.GetGraphics().PageUnit = value;
			}
		}
		/// <summary>
		/// Opens a new state level on every target without closing the level the last SyncState
		/// opened, and raises the flag so the next draw rewrites matrix and clip inside it.
		/// </summary>
		public GraphicsContainer BeginContainer()
		{
			this.PushLayerStates();
			this.stateChanged = true;
			return this.GetGraphics().BeginContainer();
		}
		/// <summary>
		/// Pushes like the parameterless form and raises the flag as well, so the next draw
		/// resyncs.
		/// </summary>
		public GraphicsContainer BeginContainer(RectangleF destRect, RectangleF srcRect, GraphicsUnit unit)
		{
			this.PushLayerStates();
			this.stateChanged = true;
			return this.GetGraphics().BeginContainer(destRect, srcRect, unit);
		}
		/// <summary>
		/// Clears the scratch bitmap, then paints the colour over the current clip bounds through
		/// FillRectangles, so the output receives a filled rectangle rather than an erase.
		/// </summary>
		public void Clear(Color color)
		{
			this.GetGraphics().Clear(color);
			Brush brush = new SolidBrush(color);
			try
			{
				RectangleF[] rects = new RectangleF[]
				{
					this.GetGraphics().ClipBounds
				};
				this.FillRectangles(brush, rects);
			}
			finally
			{
				brush.Dispose();
			}
		}
		/// <summary>
		/// Strokes a rectangle with corner radii through DrawRectSpan on each target, after the
		/// paint checks shared by all pen and brush methods.
		/// </summary>
		public void DrawRoundedRectangle(Pen pen, RectangleF rect, float radiusX, float radiusY)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906268));
			}
			// Both radii change sign before they are passed on, so a radiusX of 5 arrives as -5;
			// StrokeRectangleShifted and FillRoundedRectangle do the same.
			radiusX *= -1f;
			radiusY *= -1f;
			// When PaintResolver.aing returns true, the call ends with nothing drawn and no state
			// synced.
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				// The call also ends when the style's __ndc72a1b531eb7c697038699a() object reports
				// 0 from __ne970a650c3e5051edae67e0f(); a null style or a null object lets drawing
				// go on.
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			// Flushes pending transform and clip changes so that the shape lands inside the
			// current state level.
			this.SyncState();
			// Layered surfaces write to every extra layer's host and skip the primary, so a null
			// or empty extraLayers leaves only the post layers to receive the shape.
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().DrawRectSpan(rect, radiusX, radiusY, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().DrawRectSpan(rect, radiusX, radiusY, style, this.NoClip());
			}
			// Post-layer cells receive the shape in both modes, after the main targets.
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().DrawRectSpan(rect, radiusX, radiusY, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Splits the points into cubic curves that share end points: the first point starts the
		/// run, and each following triple is control, control, end.
		/// </summary>
		public void DrawBeziers(Pen pen, PointF[] points)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906069));
			}
			if (points == null)
			{
				throw new Exception(StringResolver.Decode(-75906856));
			}
			// Fewer than four points cannot form even one curve, so this throws.
			if (points.Length < 4)
			{
				throw new Exception(StringResolver.Decode(-75906821));
			}
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			int index = 0;
			PointF start = points[index];
			index++;
			// SyncState runs once before the loop, so all curves share one state level.
			this.SyncState();
			int pointsPerSegment = 3;
			while (true)
			{
				// A trailing group of one or two points that does not complete a triple is
				// dropped. With 7 points the curves are (0,1,2,3) and (3,4,5,6); an 8th point is
				// ignored.
				if (index + pointsPerSegment > points.Length)
				{
					break;
				}
				PointF control1 = points[index];
				index++;
				PointF control2 = points[index];
				index++;
				PointF end = points[index];
				index++;
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array = this.extraLayers;
						for (int i = 0; i < array.Length; i++)
						{
							LayoutNode layer = array[i];
							layer.GetHost().DrawCurve(start, control1, control2, end, style, this.NoClip());
						}
					}
				}
				else
				{
					this.GetPrimary().DrawCurve(start, control1, control2, end, style, this.NoClip());
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array2 = this.postLayers;
					for (int i = 0; i < array2.Length; i++)
					{
						ViewportCell cell = array2[i];
						cell.GetOwnerFrame().DrawCurve(start, control1, control2, end, style, this.NoClip());
					}
				}
				// The end of this curve becomes the start of the next, which keeps the run
				// continuous.
				start = end;
			}
		}
		public void DrawClosedCurve(Pen pen, PointF[] points, float tension, FillMode fillMode)
		{
		}
		public void DrawCurve(Pen pen, PointF[] points, int offset, int numberOfSegments, float tension)
		{
		}
		public void DrawEllipse(Pen pen, RectangleF rect)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906268));
			}
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			this.DrawEllipseShape(rect, style);
		}
		/// <summary>
		/// Places the image at destRect's location and size on every target, using the brushless
		/// style from PaintResolver.ainf; unlike the pen methods, there is no zero check.
		/// </summary>
		public void DrawImage(Image image, RectangleF destRect, RectangleF srcRect, GraphicsUnit unit)
		{
			if (image == null)
			{
				throw new Exception(StringResolver.Decode(-75906917));
			}
			RenderContext2 style = PaintResolver.ainf(this);
			this.SyncState();
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().Render(destRect.Location, image, destRect.Size, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().Render(destRect.Location, image, destRect.Size, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().Render(destRect.Location, image, destRect.Size, style, this.NoClip());
				}
			}
		}
		public void DrawImage(Image image, PointF[] destPoints, RectangleF srcRect, GraphicsUnit unit)
		{
			if (image == null)
			{
				throw new Exception(StringResolver.Decode(-75906883));
			}
			// Any count other than exactly three throws, matching the GDI+ upper-left,
			// upper-right, lower-left form.
			if (destPoints.Length < 3 || destPoints.Length > 3)
			{
				throw new Exception(StringResolver.Decode(-75906980));
			}
			// x is the smaller of the two left-edge X values, y and width come from points 0 and
			// 1, and height runs from point 0 to point 2. (10,20), (110,20), (10,70) give x 10, y
			// 20, width 100, height 50, and the result is always axis-aligned.
			float x = Math.Min(destPoints[0].X, destPoints[2].X);
			float y = destPoints[0].Y;
			float width = destPoints[1].X - destPoints[0].X;
			float height = destPoints[2].Y - destPoints[0].Y;
			RectangleF destRect = new RectangleF(x, y, width, height);
			RenderContext2 style = PaintResolver.ainf(this);
			this.SyncState();
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().Render(destRect.Location, image, destRect.Size, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().Render(destRect.Location, image, destRect.Size, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().Render(destRect.Location, image, destRect.Size, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Shorthand with no alpha and no mask, so only the raster-operation switch in the full
		/// overload can draw.
		/// </summary>
		public void DrawRasterImage(Image image, Brush brush, RectangleF destRect, RectangleF srcRect, uint rasterOperation)
		{
			this.DrawRasterImage(image, brush, destRect, srcRect, rasterOperation, false, null, false);
		}
		/// <summary>
		/// Reads a palette from a throwaway 1x1 indexed bitmap whose format fits the count: up to 2
		/// colours gives 1bpp, 3 to 16 gives 4bpp, and more gives 8bpp with 256 entries.
		/// </summary>
		private ColorPalette CreatePalette(uint colorCount)
		{
			PixelFormat pixelFormat = PixelFormat.Format1bppIndexed;
			if (colorCount > 2u)
			{
				pixelFormat = PixelFormat.Format4bppIndexed;
			}
			if (colorCount > 16u)
			{
				pixelFormat = PixelFormat.Format8bppIndexed;
			}
			Bitmap bitmap = new Bitmap(1, 1, pixelFormat);
			// Bitmap.Palette hands back a copy, so the palette stays usable after the bitmap is
			// disposed.
			ColorPalette palette = bitmap.Palette;
			bitmap.Dispose();
			return palette;
		}
		[SecuritySafeCritical]
		private Bitmap CreateAlphaMask(Image image)
		{
			// The source must be a Bitmap, because LockBits is called on the cast result.
			Bitmap source = image as Bitmap;
			int width = image.Width;
			int height = image.Height;
			Bitmap mask = new Bitmap(width, height, PixelFormat.Format8bppIndexed);
			ColorPalette palette = this.CreatePalette(256u);
			// Entry i is gray level i (i*255/255 equals i), so an alpha byte stored as an index
			// shows as the same gray level.
			for (uint index = 0u; index < 256u; index++)
			{
				uint gray = index * 255u / 255u;
				palette.Entries[(int)index] = Color.FromArgb(255, (int)gray, (int)gray, (int)gray);
			}
			mask.Palette = palette;
			// Locks with the source's own pixel format. The reads below assume four bytes per
			// pixel with alpha in the fourth byte, which is the memory layout of 32bpp ARGB.
			BitmapData sourceData = source.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, image.PixelFormat);
			BitmapData maskData = mask.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, mask.PixelFormat);
			IntPtr maskScan = maskData.Scan0;
			IntPtr sourceScan = sourceData.Scan0;
			int sourceStride = sourceData.Stride;
			int maskStride = maskData.Stride;
			int offset = 0;
			int row = 0;
			int count = 0;
			for (int y = 0; y < height; y++)
			{
				int rowOffset = sourceStride * y;
				for (int x = 0; x < sourceData.Width; x++)
				{
					// Reads the alpha byte of pixel x in row y, using the source stride to find
					// the row start.
					byte alpha = Marshal.ReadByte(sourceScan, rowOffset + x * 4 + 3);
					Marshal.WriteByte(maskScan, offset, alpha);
					offset++;
					count++;
					// Mask rows are padded to a four-byte stride, so after each full row of Width
					// bytes the write offset jumps to the next padded row: a width of 5 gives
					// stride 8, and offsets run 0-4 and then 8-12.
					if (count % maskData.Width == 0)
					{
						row++;
						offset = row * maskStride;
					}
				}
			}
			mask.UnlockBits(maskData);
			source.UnlockBits(sourceData);
			return mask;
		}
		/// <summary>
		/// Tries an image with alpha first, then an image with an explicit mask, then a switch on
		/// the raster-operation code; an earlier path that succeeds sets drawn and skips the rest.
		/// </summary>
		public void DrawRasterImage(Image image, Brush brush, RectangleF destRect, RectangleF srcRect, uint rasterOperation, bool hasAlpha, Bitmap mask, bool useMask)
		{
			// Syncs before anything else, so even a NOP operation flushes pending transform and
			// clip changes.
			this.SyncState();
			// Without a render context, opacity stays 100 and both kinds of mask stay allowed.
			int opacity = 100;
			bool alphaMaskAllowed = true;
			bool maskAllowed = true;
			if (this.renderContext != null)
			{
				opacity = this.renderContext.__nb37b6261ebb282e8af7b9ea6();
				this.renderContext.__n31e7507c60bc65ac76772a1a();
				alphaMaskAllowed = this.renderContext.__n01a71170719e626e576818f2();
				maskAllowed = this.renderContext.__n3d0fed36384f934d62f2b9f7();
			}
			// Alpha masks are turned off when the document is not merged, or when it targets
			// PDF/A-1b or PDF/X-1a, standards that exclude transparency.
			if (!this.GetContext().GetIsMerged() || this.GetContext().GetConformanceLevel() == PdfConformance2.Pdf_A_1b || this.GetContext().GetConformanceLevel() == PdfConformance2.Pdf_X_1a)
			{
				alphaMaskAllowed = false;
			}
			bool drawn = false;
			if (image != null)
			{
				if (hasAlpha)
				{
					// The state comes from GetTransform on the first extra layer's host or on the
					// primary, and every target then shares it. When the surface is layered but
					// has no extra layers, it stays null and this path draws nothing.
					RenderContext2 state = null;
					if (this.isLayered)
					{
						LayoutNode[] array = this.extraLayers;
						if (this.extraLayers != null && this.extraLayers.Length != 0)
						{
							state = array[0].GetHost().GetTransform();
						}
					}
					else
					{
						state = this.GetPrimary().GetTransform();
					}
					if (state != null)
					{
						state.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
						int imageOpacity = opacity;
						// Bits 16-23 of the code carry an alpha value, and bits 24-31 select the
						// mode; a value of 1 there requests an alpha-mask draw.
						uint alphaValue = rasterOperation >> 16 & 255u;
						if ((rasterOperation >> 24 & 255u) == 1u)
						{
							if (alphaMaskAllowed)
							{
								try
								{
									// Integer division maps alpha to a percentage: 128 gives
									// 12800/255 = 50, and 255 gives 100. Only a value below 100
									// attaches an element from AddEmptyElement to hold the
									// percentage.
									imageOpacity = (int)(alphaValue * 100u / 255u);
									if (imageOpacity != 100)
									{
										state.__n8d1df3847bd84dd5784ded8e(this.GetContext().AddEmptyElement());
										state.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f(imageOpacity);
									}
									// The mask is built once, and the same image and mask pair
									// goes to every target.
									Bitmap alphaMask = this.CreateAlphaMask(image);
									if (this.isLayered)
									{
										LayoutNode[] array2 = this.extraLayers;
										if (this.extraLayers != null && this.extraLayers.Length != 0)
										{
											for (int i = 0; i < array2.Length; i++)
											{
												LayoutNode layer = array2[i];
												layer.GetHost().DrawImagePairSizedStyled(destRect.Location, new SizeF(destRect.Width, destRect.Height), image, alphaMask, state);
											}
										}
									}
									else
									{
										this.GetPrimary().DrawImagePairSizedStyled(destRect.Location, new SizeF(destRect.Width, destRect.Height), image, alphaMask, state);
									}
									if (this.postLayers != null)
									{
										ViewportCell[] array3 = this.postLayers;
										for (int i = 0; i < array3.Length; i++)
										{
											ViewportCell cell = array3[i];
											cell.GetOwnerFrame().DrawImagePairSizedStyled(destRect.Location, new SizeF(destRect.Width, destRect.Height), image, alphaMask, state);
										}
									}
									// Any exception while building or drawing leaves drawn false,
									// so the switch below runs as a fallback, possibly after some
									// targets have already received the image.
									drawn = true;
								}
								catch (Exception)
								{
								}
							}
						}
						else
						{
							// Outside mask mode the same percentage applies, but the image is
							// drawn alone, without a mask.
							imageOpacity = (int)(alphaValue * 100u / 255u);
							if (imageOpacity != 100)
							{
								state.__n8d1df3847bd84dd5784ded8e(this.GetContext().AddEmptyElement());
								state.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f(imageOpacity);
							}
							if (this.isLayered)
							{
								LayoutNode[] array4 = this.extraLayers;
								if (this.extraLayers != null && this.extraLayers.Length != 0)
								{
									for (int i = 0; i < array4.Length; i++)
									{
										LayoutNode layer2 = array4[i];
										layer2.GetHost().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state);
									}
								}
							}
							else
							{
								this.GetPrimary().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state);
							}
							if (this.postLayers != null)
							{
								ViewportCell[] array5 = this.postLayers;
								for (int i = 0; i < array5.Length; i++)
								{
									ViewportCell cell2 = array5[i];
									cell2.GetOwnerFrame().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state);
								}
							}
							drawn = true;
						}
					}
				}
				else if (mask != null & maskAllowed)
				{
					// Reached only without hasAlpha: when the context allows masks, the explicit
					// mask is drawn with the image, and useMask is passed through unchanged.
					RenderContext2 state2 = null;
					if (this.isLayered)
					{
						LayoutNode[] array6 = this.extraLayers;
						if (this.extraLayers != null && this.extraLayers.Length != 0)
						{
							state2 = array6[0].GetHost().GetTransform();
						}
					}
					else
					{
						state2 = this.GetPrimary().GetTransform();
					}
					if (state2 != null)
					{
						state2.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
						try
						{
							if (this.isLayered)
							{
								LayoutNode[] array7 = this.extraLayers;
								if (this.extraLayers != null && this.extraLayers.Length != 0)
								{
									for (int i = 0; i < array7.Length; i++)
									{
										LayoutNode layer3 = array7[i];
										layer3.GetHost().DrawImagePairSizedStyledClippedFlag(destRect.Location, new SizeF(destRect.Width, destRect.Height), image, mask, state2, RectangleF.Empty, useMask);
									}
								}
							}
							else
							{
								this.GetPrimary().DrawImagePairSizedStyledClippedFlag(destRect.Location, new SizeF(destRect.Width, destRect.Height), image, mask, state2, RectangleF.Empty, useMask);
							}
							if (this.postLayers != null)
							{
								ViewportCell[] array8 = this.postLayers;
								for (int i = 0; i < array8.Length; i++)
								{
									ViewportCell cell3 = array8[i];
									cell3.GetOwnerFrame().DrawImagePairSizedStyledClippedFlag(destRect.Location, new SizeF(destRect.Width, destRect.Height), image, mask, state2, RectangleF.Empty, useMask);
								}
							}
							drawn = true;
						}
						catch (Exception)
						{
						}
					}
				}
			}
			if (drawn)
			{
				return;
			}
			// The whole 32-bit value is cast, so a code with its top two bytes set, such as an
			// alpha-mask request the document refused, matches no named case and falls to default.
			RasterOperation2 operation = (RasterOperation2)rasterOperation;
			switch (operation)
			{
			// SRCCOPY becomes an ordinary DrawImage; its own SyncState finds nothing pending.
			case RasterOperation2.SRCCOPY:
				if (image != null)
				{
					this.DrawImage(image, destRect, srcRect, GraphicsUnit.Pixel);
					return;
				}
				break;
			// SRCAND maps to the Multiply blend, which darkens the backdrop the way an AND of
			// colours does.
			case RasterOperation2.SRCAND:
				if (image != null)
				{
					RenderContext2 state3 = null;
					if (this.isLayered)
					{
						LayoutNode[] array9 = this.extraLayers;
						if (this.extraLayers != null && this.extraLayers.Length != 0)
						{
							state3 = array9[0].GetHost().GetTransform();
						}
					}
					else
					{
						state3 = this.GetPrimary().GetTransform();
					}
					if (state3 != null)
					{
						state3.__n8d1df3847bd84dd5784ded8e(this.GetContext().AddEmptyElement());
						state3.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f(BlendMode.Multiply);
						state3.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
						if (this.isLayered)
						{
							LayoutNode[] array10 = this.extraLayers;
							if (this.extraLayers != null && this.extraLayers.Length != 0)
							{
								for (int i = 0; i < array10.Length; i++)
								{
									LayoutNode layer4 = array10[i];
									layer4.GetHost().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state3);
								}
							}
						}
						else
						{
							this.GetPrimary().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state3);
						}
						if (this.postLayers != null)
						{
							ViewportCell[] array11 = this.postLayers;
							for (int i = 0; i < array11.Length; i++)
							{
								ViewportCell cell4 = array11[i];
								cell4.GetOwnerFrame().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state3);
							}
						}
						return;
					}
				}
				break;
			// SRCPAINT maps to the Screen blend, which lightens the backdrop the way an OR of
			// colours does.
			case RasterOperation2.SRCPAINT:
				if (image != null)
				{
					RenderContext2 state4 = null;
					if (this.isLayered)
					{
						if (this.extraLayers != null && this.extraLayers.Length != 0)
						{
							state4 = this.extraLayers[0].GetHost().GetTransform();
						}
					}
					else
					{
						state4 = this.GetPrimary().GetTransform();
					}
					if (state4 != null)
					{
						state4.__n8d1df3847bd84dd5784ded8e(this.GetContext().AddEmptyElement());
						state4.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f(BlendMode.Screen);
						state4.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
						if (this.isLayered)
						{
							if (this.extraLayers != null && this.extraLayers.Length != 0)
							{
								LayoutNode[] array12 = this.extraLayers;
								for (int i = 0; i < array12.Length; i++)
								{
									LayoutNode layer5 = array12[i];
									layer5.GetHost().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state4);
								}
							}
						}
						else
						{
							this.GetPrimary().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state4);
						}
						if (this.postLayers != null)
						{
							ViewportCell[] array13 = this.postLayers;
							for (int i = 0; i < array13.Length; i++)
							{
								ViewportCell cell5 = array13[i];
								cell5.GetOwnerFrame().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state4);
							}
						}
						return;
					}
				}
				break;
			case RasterOperation2.PATCOPY:
			{
				// Without a context the flag counts as true.
				bool fillFullPage = (this.renderContext != null) ? this.renderContext.__nd0d88046146360e71ae685ad() : true;
				bool coversPage = false;
				if (!this.isLayered)
				{
					// Sizes are compared after truncation to int, so a 595.7 by 842.2 rectangle
					// matches a 595 by 842 page.
					coversPage = ((int)destRect.Width == (int)this.GetPrimary().Host().__nd39bd7683cd565e477c20a93().Width && (int)destRect.Height == (int)this.GetPrimary().Host().__nd39bd7683cd565e477c20a93().Height);
				}
				else if (this.renderContext.__n7d1a76e8d21e7eb822a2bbf9() != null)
				{
					// Layered surfaces compare against jxh from the same object that supplied the
					// layer flags; without that object, coversPage stays false.
					coversPage = ((int)destRect.Width == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Width && (int)destRect.Height == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Height);
				}
				// The condition reduces to !fillFullPage && coversPage. A page-sized fill is
				// dropped only when the flag is off, and every other PATCOPY fills destRect with
				// the brush.
				if (!fillFullPage && (fillFullPage || coversPage))
				{
					break;
				}
				this.FillRectangles(brush, new RectangleF[]
				{
					destRect
				});
				return;
			}
			// NOP draws nothing beyond the sync already done.
			case RasterOperation2.NOP:
				break;
			default:
				// Other codes draw the image at the context opacity; with no image and a solid
				// brush they fill destRect, and any other brush draws nothing.
				if (image != null)
				{
					RenderContext2 state5 = null;
					if (this.isLayered)
					{
						if (this.extraLayers != null && this.extraLayers.Length != 0)
						{
							state5 = this.extraLayers[0].GetHost().GetTransform();
						}
					}
					else
					{
						state5 = this.GetPrimary().GetTransform();
					}
					if (state5 != null)
					{
						state5.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
						// Only an opacity other than 100 attaches an element to carry it.
						if (opacity != 100)
						{
							state5.__n8d1df3847bd84dd5784ded8e(this.GetContext().AddEmptyElement());
							state5.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f(opacity);
						}
						if (this.isLayered)
						{
							if (this.extraLayers != null && this.extraLayers.Length != 0)
							{
								LayoutNode[] array14 = this.extraLayers;
								for (int i = 0; i < array14.Length; i++)
								{
									LayoutNode layer6 = array14[i];
									layer6.GetHost().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state5);
								}
							}
						}
						else
						{
							this.GetPrimary().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state5);
						}
						if (this.postLayers != null)
						{
							ViewportCell[] array15 = this.postLayers;
							for (int i = 0; i < array15.Length; i++)
							{
								ViewportCell cell6 = array15[i];
								cell6.GetOwnerFrame().Render(destRect.Location, image, new SizeF(destRect.Width, destRect.Height), state5);
							}
							return;
						}
					}
				}
				else if (brush is SolidBrush)
				{
					RenderContext2 fillStyle = PaintResolver.ainf(this, brush);
					// The fill is skipped when the brush style's __ndc72a1b531eb7c697038699a()
					// object reports 0, the same zero check the shape methods use.
					if (fillStyle == null || fillStyle.__ndc72a1b531eb7c697038699a() == null || fillStyle.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() != 0)
					{
						if (this.isLayered)
						{
							if (this.extraLayers != null && this.extraLayers.Length != 0)
							{
								LayoutNode[] array16 = this.extraLayers;
								for (int i = 0; i < array16.Length; i++)
								{
									LayoutNode layer7 = array16[i];
									layer7.GetHost().DrawRect(destRect, fillStyle, this.NoClip());
								}
							}
						}
						else
						{
							this.GetPrimary().DrawRect(destRect, fillStyle, this.NoClip());
						}
						if (this.postLayers != null)
						{
							ViewportCell[] array17 = this.postLayers;
							for (int i = 0; i < array17.Length; i++)
							{
								ViewportCell cell7 = array17[i];
								cell7.GetOwnerFrame().DrawRect(destRect, fillStyle, this.NoClip());
							}
						}
					}
				}
				break;
			}
		}
		/// <summary>
		/// Draws each consecutive pair of points as a segment, then adds end and start caps as
		/// filled shapes in the pen colour.
		/// </summary>
		public void StrokeLines(Pen pen, PointF[] points)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906069));
			}
			if (points == null)
			{
				throw new Exception(StringResolver.Decode(-75906856));
			}
			int count = points.Length;
			if (count < 2)
			{
				throw new Exception(StringResolver.Decode(-75906958));
			}
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			// previous trails current by one point, so n points give n-1 segments, all in one
			// state level.
			PointF previous = points[0];
			this.SyncState();
			for (int i = 1; i < count; i++)
			{
				PointF current = points[i];
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array = this.extraLayers;
						for (int j = 0; j < array.Length; j++)
						{
							LayoutNode layer = array[j];
							layer.GetHost().DrawSegment(previous, current, style, this.NoClip());
						}
					}
				}
				else
				{
					this.GetPrimary().DrawSegment(previous, current, style, this.NoClip());
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array2 = this.postLayers;
					for (int j = 0; j < array2.Length; j++)
					{
						ViewportCell cell = array2[j];
						cell.GetOwnerFrame().DrawSegment(previous, current, style, this.NoClip());
					}
				}
				previous = current;
			}
			// Caps use a fresh DefaultPen style filled with the pen colour, separate from the
			// stroke style resolved above.
			RenderContext2 capStyle = new DefaultPen();
			capStyle.__n8d1df3847bd84dd5784ded8e((ColorValue)pen.Color);
			capStyle.__n8d1df3847bd84dd5784ded8e(PaintStyle.Fill);
			float halfWidth = pen.Width / 2f;
			LineCap lineCap = pen.EndCap;
			// count is at least 2 here, so both caps are always attempted; DrawLineCap draws only
			// Round and Triangle caps.
			if (count > 1 || lineCap == LineCap.Round)
			{
				// The end cap's direction runs from the second-to-last point to the last.
				this.DrawLineCap(lineCap, points, count - 2, count - 1, halfWidth, capStyle);
			}
			lineCap = pen.StartCap;
			if (count > 1 || lineCap == LineCap.Round)
			{
				// The start cap passes indices 1 then 0, so its direction points outward past the
				// first point.
				this.DrawLineCap(lineCap, points, 1, 0, halfWidth, capStyle);
			}
		}
		/// <summary>
		/// Strokes a GraphicsPath through the shared DrawPathShape, which writes its points, types
		/// and fill rule.
		/// </summary>
		public void DrawPath(Pen pen, GraphicsPath path)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906069));
			}
			if (path == null)
			{
				throw new Exception(StringResolver.Decode(-75907043));
			}
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			this.DrawPathShape(path, style);
		}
		/// <summary>
		/// Sends the points unchanged to DrawPolyline on every target; no closing point is added
		/// here.
		/// </summary>
		public void StrokePolygon(Pen pen, PointF[] points)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906069));
			}
			if (points == null)
			{
				throw new Exception(StringResolver.Decode(-75907009));
			}
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().DrawPolyline(points, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().DrawPolyline(points, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().DrawPolyline(points, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Follows the same flow as DrawRoundedRectangle but writes through FillRectSpan.
		/// </summary>
		public void StrokeRectangleShifted(Pen pen, RectangleF rect, float radiusX, float radiusY)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906594));
			}
			radiusX *= -1f;
			radiusY *= -1f;
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().FillRectSpan(rect, radiusX, radiusY, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().FillRectSpan(rect, radiusX, radiusY, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().FillRectSpan(rect, radiusX, radiusY, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Draws each rectangle on every target before moving to the next. An empty array draws
		/// nothing but still flushes pending state.
		/// </summary>
		public void DrawRectangles(Pen pen, RectangleF[] rects)
		{
			if (pen == null)
			{
				throw new Exception(StringResolver.Decode(-75906594));
			}
			if (rects == null)
			{
				throw new Exception(StringResolver.Decode(-75906565));
			}
			if (PaintResolver.aing(this, pen))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, pen);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			for (int i = 0; i < rects.Length; i++)
			{
				RectangleF rect = rects[i];
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array = this.extraLayers;
						for (int j = 0; j < array.Length; j++)
						{
							LayoutNode layer = array[j];
							layer.GetHost().DrawRect(rect, style, this.NoClip());
						}
					}
				}
				else
				{
					this.GetPrimary().DrawRect(rect, style, this.NoClip());
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array2 = this.postLayers;
					for (int j = 0; j < array2.Length; j++)
					{
						ViewportCell cell = array2[j];
						cell.GetOwnerFrame().DrawRect(rect, style, this.NoClip());
					}
				}
			}
		}
		/// <summary>
		/// Draws text without a StringFormat, first shrinking it horizontally when it is wider than
		/// a finite layout box.
		/// </summary>
		public void DrawString(string text, Font font, Brush brush, RectangleF layoutRect)
		{
			if (text == null)
			{
				throw new Exception(StringResolver.Decode(-75906658));
			}
			if (font == null)
			{
				throw new Exception(StringResolver.Decode(-75906655));
			}
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906744));
			}
			// FitTextWidth below throws when this style is null.
			RenderContext2 style = PaintResolver.ainf(this, brush);
			Font2 textFont = this.CreateTextLayout(text, font);
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					// Only the first extra layer's host is consulted for BlendBrushes, and the
					// result is stored on the font that all layers share.
					textFont.__nc3efb11bf045fd2c79792bf3(array[0].GetHost().BlendBrushes(textFont.__nc66bbf7dcb8ded3cb5462d62(), array[0].GetHost().GetBrush(), MeasureUnit.Pixel));
				}
			}
			else
			{
				textFont.__nc3efb11bf045fd2c79792bf3(this.GetPrimary().BlendBrushes(textFont.__nc66bbf7dcb8ded3cb5462d62(), this.GetPrimary().GetBrush(), MeasureUnit.Pixel));
			}
			// Fitting runs on the original width, before that width is replaced.
			this.FitTextWidth(text, textFont, layoutRect, style);
			// 2.1474836E+09 is about int.MaxValue, so the width passed on is effectively
			// unbounded; fitting has already dealt with a narrow box.
			layoutRect.Width = 2.1474836E+09f;
			// A non-empty value from __n3e4c46d6043020ad638192c5() is handed to
			// __nada73f94f59e20098064ee22 and then replaced by an empty ColorValue.
			if (!style.__n3e4c46d6043020ad638192c5().IsEmpty())
			{
				style.__nada73f94f59e20098064ee22(style.__n3e4c46d6043020ad638192c5());
				style.__n8d1df3847bd84dd5784ded8e(ColorValue.GetEmpty());
			}
			this.SyncState();
			// Width was just set large, so only a zero Height enters here, and the measured size
			// then replaces both dimensions.
			if (layoutRect.Width == 0f || layoutRect.Height == 0f)
			{
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array = this.extraLayers;
						layoutRect.Size = array[0].GetHost().MeasureStringStyled(text, textFont, null);
					}
				}
				else
				{
					layoutRect.Size = this.GetPrimary().MeasureStringStyled(text, textFont, null);
				}
			}
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().MeasureTextInRect(layoutRect, text, textFont, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().MeasureTextInRect(layoutRect, text, textFont, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().MeasureTextInRect(layoutRect, text, textFont, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Routes to DrawGlyphText in text mode with no extra spacing.
		/// </summary>
		public void DrawString(string text, Font font, Brush brush, RectangleF layoutRect, StringFormat format)
		{
			this.DrawGlyphText(text, null, false, font, brush, layoutRect, format, 0f);
		}
		/// <summary>
		/// Draws either a string or an array of glyph indices, chosen by useGlyphs; only the input
		/// that the mode uses must be non-null.
		/// </summary>
		public void DrawGlyphText(string text, ushort[] glyphs, bool useGlyphs, Font font, Brush brush, RectangleF layoutRect, StringFormat format, float extraSpacing)
		{
			if (!useGlyphs && text == null)
			{
				throw new Exception(StringResolver.Decode(-75906658));
			}
			if (useGlyphs && glyphs == null)
			{
				throw new Exception(StringResolver.Decode(-75906736));
			}
			if (font == null)
			{
				throw new Exception(StringResolver.Decode(-75906805));
			}
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (format == null)
			{
				throw new Exception(StringResolver.Decode(-75906795));
			}
			RenderContext2 style = PaintResolver.ainf(this, brush, format);
			if (!style.__n3e4c46d6043020ad638192c5().IsEmpty())
			{
				style.__nada73f94f59e20098064ee22(style.__n3e4c46d6043020ad638192c5());
				style.__n8d1df3847bd84dd5784ded8e(ColorValue.GetEmpty());
			}
			// extraSpacing is added to the value the style already holds, so 0.5 on top of 1 gives
			// 1.5.
			style.__n96b50746db64451b04daf9ec(style.__n778296ee67d670af143554b7() + extraSpacing);
			// Glyph input always embeds its font, while text input lets CreateTextLayout decide.
			Font2 textFont = useGlyphs ? this.CreateGlyphLayout(glyphs, font) : this.CreateTextLayout(text, font);
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					textFont.__nc3efb11bf045fd2c79792bf3(array[0].GetHost().BlendBrushes(textFont.__nc66bbf7dcb8ded3cb5462d62(), array[0].GetHost().GetBrush(), MeasureUnit.Pixel));
				}
			}
			else
			{
				textFont.__nc3efb11bf045fd2c79792bf3(this.GetPrimary().BlendBrushes(textFont.__nc66bbf7dcb8ded3cb5462d62(), this.GetPrimary().GetBrush(), MeasureUnit.Pixel));
			}
			this.SyncState();
			// Unlike DrawString, there is no width fitting; the width simply becomes unbounded
			// after syncing.
			layoutRect.Width = 2.1474836E+09f;
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().aswl(layoutRect, text, glyphs, useGlyphs, textFont, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().aswl(layoutRect, text, glyphs, useGlyphs, textFont, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().aswl(layoutRect, text, glyphs, useGlyphs, textFont, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Closes a level that SyncState opened and that is still open, setting skipNextPop so the
		/// second pop takes the level beneath. It then restores GDI+ state and raises the flag so
		/// the next draw rewrites matrix and clip.
		/// </summary>
		public void EndContainer(GraphicsContainer container)
		{
			if (container == null)
			{
				throw new Exception(StringResolver.Decode(-75906763));
			}
			if (!this.skipNextPop)
			{
				this.PopLayerStates();
				this.skipNextPop = true;
			}
			this.PopLayerStates();
			this.GetGraphics().EndContainer(container);
			this.stateChanged = true;
		}
		public void FillClosedCurve(Brush brush, PointF[] points, FillMode fillMode, float tension)
		{
		}
		/// <summary>
		/// Differs from DrawEllipse only in that the style is derived from a brush; both go through
		/// DrawEllipseShape.
		/// </summary>
		public void FillEllipse(Brush brush, RectangleF rect)
		{
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (PaintResolver.aing(this, brush))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, brush);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			this.DrawEllipseShape(rect, style);
		}
		/// <summary>
		/// Differs from DrawPath only in that the style is derived from a brush; both go through
		/// DrawPathShape.
		/// </summary>
		public void FillPath(Brush brush, GraphicsPath path)
		{
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (path == null)
			{
				throw new Exception(StringResolver.Decode(-75890962));
			}
			if (PaintResolver.aing(this, brush))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, brush);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			this.DrawPathShape(path, style);
		}
		/// <summary>
		/// Builds the rectangle from separate coordinates and writes it through FillRectSpan with
		/// sign-flipped radii.
		/// </summary>
		public void FillRoundedRectangle(Brush brush, float x, float y, float width, float height, float radiusX, float radiusY)
		{
			RectangleF rect = new RectangleF(x, y, width, height);
			radiusX *= -1f;
			radiusY *= -1f;
			if (PaintResolver.aing(this, brush))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, brush);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().FillRectSpan(rect, radiusX, radiusY, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().FillRectSpan(rect, radiusX, radiusY, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().FillRectSpan(rect, radiusX, radiusY, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Makes the same DrawPolyline call as StrokePolygon; the only difference is that the style
		/// is derived from a brush.
		/// </summary>
		public void FillPolygon(Brush brush, PointF[] points)
		{
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (points == null)
			{
				throw new Exception(StringResolver.Decode(-75906856));
			}
			if (PaintResolver.aing(this, brush))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, brush);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().DrawPolyline(points, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().DrawPolyline(points, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().DrawPolyline(points, style, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Fills each rectangle on every target; Clear, FillRegion and the PATCOPY case also end up
		/// here.
		/// </summary>
		public void FillRectangles(Brush brush, RectangleF[] rects)
		{
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (rects == null)
			{
				throw new Exception(StringResolver.Decode(-75906565));
			}
			if (PaintResolver.aing(this, brush))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, brush);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			this.SyncState();
			for (int i = 0; i < rects.Length; i++)
			{
				RectangleF rect = rects[i];
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array = this.extraLayers;
						for (int j = 0; j < array.Length; j++)
						{
							LayoutNode layer = array[j];
							layer.GetHost().DrawRect(rect, style, this.NoClip());
						}
					}
				}
				else
				{
					this.GetPrimary().DrawRect(rect, style, this.NoClip());
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array2 = this.postLayers;
					for (int j = 0; j < array2.Length; j++)
					{
						ViewportCell cell = array2[j];
						cell.GetOwnerFrame().DrawRect(rect, style, this.NoClip());
					}
				}
			}
		}
		/// <summary>
		/// Same as FillRectangles, except that __n70fc16313d7b77a741720175 is set to 0 on the style
		/// first.
		/// </summary>
		public void FillRectanglesNoStroke(Brush brush, RectangleF[] rects)
		{
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (rects == null)
			{
				throw new Exception(StringResolver.Decode(-75906565));
			}
			if (PaintResolver.aing(this, brush))
			{
				return;
			}
			RenderContext2 style = PaintResolver.ainf(this, brush);
			if (style != null)
			{
				if (style.__ndc72a1b531eb7c697038699a() != null && style.__ndc72a1b531eb7c697038699a().__ne970a650c3e5051edae67e0f() == 0)
				{
					return;
				}
			}
			style.__n70fc16313d7b77a741720175(0f);
			this.SyncState();
			for (int i = 0; i < rects.Length; i++)
			{
				RectangleF rect = rects[i];
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array = this.extraLayers;
						for (int j = 0; j < array.Length; j++)
						{
							LayoutNode layer = array[j];
							layer.GetHost().DrawRect(rect, style, this.NoClip());
						}
					}
				}
				else
				{
					this.GetPrimary().DrawRect(rect, style, this.NoClip());
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array2 = this.postLayers;
					for (int j = 0; j < array2.Length; j++)
					{
						ViewportCell cell = array2[j];
						cell.GetOwnerFrame().DrawRect(rect, style, this.NoClip());
					}
				}
			}
		}
		/// <summary>
		/// Breaks the region into untransformed scan rectangles, since the output matrix applies
		/// the current transform, and fills them. An
		/// empty region gives no rectangles, and the second SyncState inside FillRectangles finds
		/// nothing pending.
		/// </summary>
		public void FillRegion(Brush brush, Region region)
		{
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (region == null)
			{
				throw new Exception(StringResolver.Decode(-75891064));
			}
			Matrix matrix = new Matrix();
			RectangleF[] regionScans = region.GetRegionScans(matrix);
			this.SyncState();
			this.FillRectangles(brush, regionScans);
		}
		/// <summary>
		/// Like every transform setter, this changes only the GDI+ matrix and raises the flag; the
		/// output sees the change at the next draw.
		/// </summary>
		public void MultiplyTransform(Matrix matrix, MatrixOrder order)
		{
			if (matrix == null)
			{
				throw new Exception(StringResolver.Decode(-75891032));
			}
			this.GetGraphics().MultiplyTransform(matrix, order);
			this.MarkTransformChanged();
		}
		public void TranslateClip(float dx, float dy)
		{
			this.GetGraphics().TranslateClip(dx, dy);
			this.stateChanged = true;
		}
		/// <summary>
		/// With both curve flags cleared, the next ApplyClip reads the plain Graphics clip, which
		/// is infinite after a reset and so produces no clip path.
		/// </summary>
		public void ResetClip2()
		{
			this.GetGraphics().ResetClip();
			this.hasCurvedClip = false;
			this.flattenClip = false;
			this.stateChanged = true;
		}
		public void ResetTransform2()
		{
			this.stateChanged = true;
			this.GetGraphics().ResetTransform();
		}
		/// <summary>
		/// Pairs with SaveState: it closes any level SyncState opened since the save, then the
		/// save's own level, and then restores GDI+ state.
		/// </summary>
		public void Restore(GraphicsState state)
		{
			if (!this.skipNextPop)
			{
				this.PopLayerStates();
				this.skipNextPop = true;
			}
			this.PopLayerStates();
			this.GetGraphics().Restore(state);
			this.stateChanged = true;
		}
		public void RotateTransform(float angle, MatrixOrder order)
		{
			this.GetGraphics().RotateTransform(angle, order);
			this.MarkTransformChanged();
		}
		/// <summary>
		/// Closes a level still open from SyncState, opens a fresh level for the saved state and
		/// leaves skipNextPop true, so the next SyncState opens its level inside this one without
		/// popping it.
		/// </summary>
		public GraphicsState SaveState()
		{
			if (!this.skipNextPop)
			{
				this.PopLayerStates();
				this.skipNextPop = true;
			}
			this.PushLayerStates();
			this.stateChanged = true;
			return this.GetGraphics().Save();
		}
		public void ScaleTransform(float sx, float sy, MatrixOrder order)
		{
			this.GetGraphics().ScaleTransform(sx, sy, order);
			this.MarkTransformChanged();
		}
		/// <summary>
		/// Drops curve tracking without touching the Graphics clip, so ApplyClip falls back to the
		/// plain clip.
		/// </summary>
		public void ClearClipFlags()
		{
			this.hasCurvedClip = false;
			this.flattenClip = false;
		}
		/// <summary>
		/// Tracks whether the clip contains Bezier curves, so that ApplyClip can write the curve
		/// itself next to a rectangle approximation of the earlier clip.
		/// </summary>
		public void SetClip(GraphicsPath path, CombineMode combineMode)
		{
			bool hasBezier = false;
			PathPointType[] pathTypes = this.GetPathPointTypes(path);
			// Only a type byte equal to PathPointType.Bezier counts, and the scan stops at the
			// first match.
			for (int i = 0; i < pathTypes.Length; i++)
			{
				PathPointType pathPointType = pathTypes[i];
				if (pathPointType == PathPointType.Bezier)
				{
					hasBezier = true;
					break;
				}
			}
			// A curve placed on an earlier curved clip sets flattenClip, so the earlier region is
			// later turned into finer rectangles.
			if (hasBezier && this.hasCurvedClip)
			{
				this.flattenClip = true;
			}
			if (hasBezier)
			{
				this.hasCurvedClip = true;
				// The path is cloned so that later changes by the caller do not reach it, and the
				// region saved is the clip as it stood before the curve is combined in.
				this.curvedClipPath = (path.Clone() as GraphicsPath);
				this.clipBeforeCurve = (this.GetGraphics().Clip.Clone() as Region);
				this.GetGraphics().SetClip(path, combineMode);
			}
			else
			{
				// A straight-edged path that replaces a curved clip also sets flattenClip, and
				// then curve tracking ends.
				if (this.hasCurvedClip)
				{
					this.flattenClip = true;
				}
				this.hasCurvedClip = false;
				this.GetGraphics().SetClip(path, combineMode);
			}
			this.MarkClipChanged();
		}
		/// <summary>
		/// Rectangle and region clips end both curve tracking and flattening outright.
		/// </summary>
		public void SetClip(RectangleF rect, CombineMode combineMode)
		{
			this.hasCurvedClip = false;
			this.flattenClip = false;
			this.GetGraphics().SetClip(rect, combineMode);
			this.MarkClipChanged();
		}
		public void SetClip(Region region, CombineMode combineMode)
		{
			this.hasCurvedClip = false;
			this.flattenClip = false;
			this.GetGraphics().SetClip(region, combineMode);
			this.MarkClipChanged();
		}
		/// <summary>
		/// These exclude and intersect calls only mark the state; the curve flags stay as they
		/// were.
		/// </summary>
		public void ExcludeClip(Rectangle rect)
		{
			this.GetGraphics().ExcludeClip(rect);
			this.MarkClipChanged();
		}
		public void ExcludeClip(Region region)
		{
			this.GetGraphics().ExcludeClip(region);
			this.MarkClipChanged();
		}
		public void IntersectClip(RectangleF rect)
		{
			this.GetGraphics().IntersectClip(rect);
			this.MarkClipChanged();
		}
		public void IntersectClipRegion(Region region)
		{
			this.GetGraphics().IntersectClip(region);
			this.MarkClipChanged();
		}
		public void TransformPoints(CoordinateSpace destSpace, CoordinateSpace srcSpace, PointF[] points)
		{
			this.stateChanged = true;
			this.GetGraphics().TransformPoints(destSpace, srcSpace, points);
		}
		/// <summary>
		/// Only GDI+ stores the origin; no state change is flagged.
		/// </summary>
		public void SetRenderingOrigin(Point origin)
		{
			this.GetGraphics().RenderingOrigin = origin;
		}
		public void SetTransform(Matrix matrix)
		{
			if (matrix == null)
			{
				throw new Exception(StringResolver.Decode(-75891035));
			}
			this.GetGraphics().Transform = matrix;
			this.MarkTransformChanged();
		}
		public void TranslateTransform2(float dx, float dy, MatrixOrder order)
		{
			this.GetGraphics().TranslateTransform(dx, dy, order);
			this.MarkTransformChanged();
		}
		/// <summary>
		/// Must run before drawing. It creates the Graphics that holds transform and clip, always
		/// on the shared 1x1 scratch bitmap.
		/// </summary>
		public void InitializeScratchGraphics()
		{
			this.graphics = Graphics.FromImage(LayeredGraphics.scratchImage);
			// In non-layered mode, when the primary's host is a PdfPage2, its four margins are
			// saved and then all set to 0; ReleaseScratchGraphics puts them back.
			if (!this.isLayered)
			{
				PdfPage2 page = this.GetPrimary().Host() as PdfPage2;
				if (page != null)
				{
					Margins2 margins = page.__ncbac5d69b142d65287a30528();
					this.savedMargins = new Margins2();
					this.savedMargins.Top(margins.Top());
					this.savedMargins.Left(margins.Left());
					this.savedMargins.Right(margins.Right());
					this.savedMargins.Bottom(margins.Bottom());
					page.__ncbac5d69b142d65287a30528().SetAll(0f);
				}
			}
		}
		public void ReleaseScratchGraphics()
		{
			// skipNextPop false means a level opened by SyncState is still open and must be
			// closed.
			if (!this.skipNextPop)
			{
				this.PopLayerStates();
			}
			if (!this.isLayered)
			{
				PdfPage2 page = this.GetPrimary().Host() as PdfPage2;
				if (page != null)
				{
					Margins2 margins = page.__ncbac5d69b142d65287a30528();
					margins.Top(this.savedMargins.Top());
					margins.Left(this.savedMargins.Left());
					margins.Right(this.savedMargins.Right());
					margins.Bottom(this.savedMargins.Bottom());
				}
			}
			if (this.graphics != null)
			{
				this.graphics.Dispose();
			}
		}
		/// <summary>
		/// The exception is not inspected; cleanup is the same as ReleaseScratchGraphics.
		/// </summary>
		public void ReleaseAfterError(Exception error)
		{
			this.ReleaseScratchGraphics();
		}
		/// <summary>
		/// Describes the ellipse as a centre, the radius of the inscribed circle and the extra
		/// half-extent along each axis: a 100 by 60 rectangle at (0,0) gives centre (50,30), radius
		/// 30, extraX 20 and extraY 0.
		/// </summary>
		private void DrawEllipseShape(RectangleF rect, RenderContext2 style)
		{
			if (style == null)
			{
				throw new Exception(StringResolver.Decode(-75592185));
			}
			float halfWidth = rect.Width / 2f;
			float halfHeight = rect.Height / 2f;
			float centerX = rect.X + halfWidth;
			float centerY = rect.Y + halfHeight;
			float radius = Math.Min(halfWidth, halfHeight);
			float extraX = halfWidth - radius;
			float extraY = halfHeight - radius;
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().DrawEllipseStyledClipped(centerX, centerY, radius, extraX, extraY, style, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().DrawEllipseStyledClipped(centerX, centerY, radius, extraX, extraY, style, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().DrawEllipseStyledClipped(centerX, centerY, radius, extraX, extraY, style, this.NoClip());
				}
			}
		}
		private void DrawPathShape(GraphicsPath path, RenderContext2 style)
		{
			if (path == null)
			{
				throw new Exception(StringResolver.Decode(-75891107));
			}
			if (style == null)
			{
				throw new Exception(StringResolver.Decode(-75891073));
			}
			// The fill rule from the path's FillMode is stored on the style before any target
			// writes.
			style.__n8d1df3847bd84dd5784ded8e(this.GetFillRule(path));
			PathPointType[] array = this.GetPathPointTypes(path);
			Matrix transform = this.GetGraphics().Transform;
			// The bounds passed alongside are computed under the current transform, while the
			// points are passed untransformed.
			RectangleF bounds = path.GetBounds(transform);
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array2 = this.extraLayers;
					for (int i = 0; i < array2.Length; i++)
					{
						LayoutNode layer = array2[i];
						layer.GetHost().WritePathPoints(path.PathPoints, array, style, bounds, this.NoClip());
					}
				}
			}
			else
			{
				this.GetPrimary().WritePathPoints(path.PathPoints, array, style, bounds, this.NoClip());
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array3 = this.postLayers;
				for (int i = 0; i < array3.Length; i++)
				{
					ViewportCell cell = array3[i];
					cell.GetOwnerFrame().WritePathPoints(path.PathPoints, array, style, bounds, this.NoClip());
				}
			}
		}
		/// <summary>
		/// Calls WriteFill and then Emit on every layer the render context lists, or on the
		/// primary, and then on every post-layer cell from the context. PopLayerStates makes the
		/// same pass with WriteStroke, and the two are used as an opening and closing pair.
		/// </summary>
		private void PushLayerStates()
		{
			if (this.isLayered)
			{
				// The lists come from renderContext, not from the extraLayers and postLayers
				// fields, and renderContext is dereferenced without a check, so this path needs a
				// context in both modes.
				LayoutNode[] array = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz();
				if (array != null && array.Length != 0)
				{
					LayoutNode[] array2 = array;
					for (int i = 0; i < array2.Length; i++)
					{
						LayoutNode layer = array2[i];
						layer.GetHost().WriteFill();
						layer.GetHost().Emit();
					}
				}
			}
			else
			{
				this.GetPrimary().WriteFill();
				this.GetPrimary().Emit();
			}
			ViewportCell[] array3 = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anth();
			if (array3 != null)
			{
				ViewportCell[] array4 = array3;
				for (int i = 0; i < array4.Length; i++)
				{
					ViewportCell cell = array4[i];
					cell.GetOwnerFrame().WriteFill();
					cell.GetOwnerFrame().Emit();
				}
			}
		}
		/// <summary>
		/// Single-layer form of the push pass.
		/// </summary>
		private void PushLayerState(LayoutNode layer)
		{
			layer.GetHost().WriteFill();
			layer.GetHost().Emit();
		}
		private void PopLayerStates()
		{
			if (this.isLayered)
			{
				LayoutNode[] array = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz();
				if (array != null && array.Length != 0)
				{
					LayoutNode[] array2 = array;
					for (int i = 0; i < array2.Length; i++)
					{
						LayoutNode layer = array2[i];
						layer.GetHost().WriteStroke();
						layer.GetHost().Emit();
					}
				}
			}
			else
			{
				this.GetPrimary().WriteStroke();
				this.GetPrimary().Emit();
			}
			ViewportCell[] array3 = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anth();
			if (array3 != null)
			{
				ViewportCell[] array4 = array3;
				for (int i = 0; i < array4.Length; i++)
				{
					ViewportCell cell = array4[i];
					cell.GetOwnerFrame().WriteStroke();
					cell.GetOwnerFrame().Emit();
				}
			}
		}
		/// <summary>
		/// Single-layer form of the pop pass.
		/// </summary>
		private void PopLayerState(LayoutNode layer)
		{
			layer.GetHost().WriteStroke();
			layer.GetHost().Emit();
		}
		/// <summary>
		/// Transform and clip changes both raise the same flag, so SyncState always rewrites matrix
		/// and clip together.
		/// </summary>
		private void MarkTransformChanged()
		{
			this.stateChanged = true;
		}
		private void MarkClipChanged()
		{
			this.stateChanged = true;
		}
		/// <summary>
		/// Writes the current clip to every target as one or two paths, each with a new graphics
		/// state from CreateGraphicsState.
		/// </summary>
		private void ApplyClip()
		{
			GraphicsPath clipPath = null;
			// With a curved clip, the region from before the curve is written as rectangles;
			// otherwise the whole current clip is.
			if (this.hasCurvedClip)
			{
				clipPath = this.RegionToPath(this.clipBeforeCurve, this.flattenClip);
			}
			else
			{
				clipPath = this.GetClipPath(this.flattenClip);
			}
			// An empty or infinite region yields null, and then no rectangle path is written.
			if (clipPath != null)
			{
				RenderContext2 state = this.GetContext().CreateGraphicsState();
				PointF[] pathPoints = clipPath.PathPoints;
				PathPointType[] array = this.GetPathPointTypes(clipPath);
				state.__n8d1df3847bd84dd5784ded8e(this.GetFillRule(clipPath));
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array2 = this.extraLayers;
						for (int i = 0; i < array2.Length; i++)
						{
							LayoutNode layer = array2[i];
							layer.GetHost().RenderPath(pathPoints, array, state);
						}
					}
				}
				else
				{
					this.GetPrimary().RenderPath(pathPoints, array, state);
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array3 = this.postLayers;
					for (int i = 0; i < array3.Length; i++)
					{
						ViewportCell cell = array3[i];
						cell.GetOwnerFrame().RenderPath(pathPoints, array, state);
					}
				}
			}
			// The curve is written as a second path with its own points, types and fill rule, so
			// the page clip becomes the earlier clip narrowed by the actual curve.
			if (this.hasCurvedClip)
			{
				RenderContext2 curveState = this.GetContext().CreateGraphicsState();
				PointF[] pathPoints2 = this.curvedClipPath.PathPoints;
				PathPointType[] array4 = this.GetPathPointTypes(this.curvedClipPath);
				curveState.__n8d1df3847bd84dd5784ded8e(this.GetFillRule(this.curvedClipPath));
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array5 = this.extraLayers;
						for (int i = 0; i < array5.Length; i++)
						{
							LayoutNode layer2 = array5[i];
							layer2.GetHost().RenderPath(pathPoints2, array4, curveState);
						}
					}
				}
				else
				{
					this.GetPrimary().RenderPath(pathPoints2, array4, curveState);
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array6 = this.postLayers;
					for (int i = 0; i < array6.Length; i++)
					{
						ViewportCell cell2 = array6[i];
						cell2.GetOwnerFrame().RenderPath(pathPoints2, array4, curveState);
					}
				}
			}
		}
		/// <summary>
		/// Copies each type byte into the enum unchanged, keeping flag bits such as the
		/// close-subpath marker.
		/// </summary>
		private PathPointType[] GetPathPointTypes(GraphicsPath path)
		{
			if (path == null)
			{
				throw new Exception(StringResolver.Decode(-75891107));
			}
			byte[] pathTypes = path.PathTypes;
			PathPointType[] array = new PathPointType[pathTypes.Length];
			for (int i = 0; i < pathTypes.Length; i++)
			{
				PathPointType pathPointType = (PathPointType)pathTypes[i];
				array[i] = pathPointType;
			}
			return array;
		}
		/// <summary>
		/// Winding maps to the nonzero rule; Alternate, the only other FillMode, maps to even-odd.
		/// </summary>
		private FillRule2 GetFillRule(GraphicsPath path)
		{
			if (path == null)
			{
				throw new Exception(StringResolver.Decode(-75891107));
			}
			if (path.FillMode == FillMode.Winding)
			{
				return FillRule2.NonzeroWindingNumber;
			}
			return FillRule2.EvenOdd;
		}
		private GraphicsPath GetClipPath()
		{
			return this.GetClipPath(false);
		}
		private GraphicsPath GetClipPath(bool fullCurveFlatten)
		{
			return this.RegionToPath(this.GetGraphics().Clip, fullCurveFlatten);
		}
		private GraphicsPath RegionToPath(Region region)
		{
			return this.RegionToPath(region, false);
		}
		/// <summary>
		/// Converts a region into a path of its scan rectangles; empty or infinite regions give
		/// null.
		/// </summary>
		private GraphicsPath RegionToPath(Region region, bool fullCurveFlatten)
		{
			float scale = 100f;
			GraphicsPath graphicsPath = null;
			int maxScans = 2750;
			if (!region.IsEmpty(this.GetGraphics()))
			{
				if (!region.IsInfinite(this.GetGraphics()))
				{
					// The Winding fill makes overlapping rectangles act as one union.
					graphicsPath = new GraphicsPath(FillMode.Winding);
					if (fullCurveFlatten)
					{
						// Flattening requests scans at 100x scale to get finer rectangles along
						// curved edges, then divides them back to user units.
						RectangleF[] array = region.GetRegionScans(new Matrix(scale, 0f, 0f, scale, 0f, 0f));
						if (array.Length > maxScans)
						{
							// Too many scans shrink the scale in proportion, never below 1: 5500
							// scans give 2750*100/5500 = 50.
							scale = (float)maxScans * scale / (float)array.Length;
							if (scale < 1f)
							{
								scale = 1f;
							}
							array = region.GetRegionScans(new Matrix(scale, 0f, 0f, scale, 0f, 0f));
						}
						// If there are still more than 2750, unscaled scans are used, and they
						// need no division.
						if (array.Length > maxScans)
						{
							array = region.GetRegionScans(new Matrix());
						}
						else
						{
							for (int i = 0; i < array.Length; i++)
							{
								RectangleF rectangleF = array[i];
								rectangleF = new RectangleF(rectangleF.X / scale, rectangleF.Y / scale, rectangleF.Width / scale, rectangleF.Height / scale);
								array[i] = rectangleF;
							}
						}
						graphicsPath.AddRectangles(array);
					}
					else
					{
						RectangleF[] rects = region.GetRegionScans(new Matrix());
						graphicsPath.AddRectangles(rects);
					}
				}
			}
			return graphicsPath;
		}
		/// <summary>
		/// Registers a clone of the font with the document's font library and returns the library's
		/// entry.
		/// </summary>
		public Font2 CreateTextLayout(string text, Font font)
		{
			if (text == null)
			{
				throw new Exception(StringResolver.Decode(-75891170));
			}
			if (font == null)
			{
				throw new Exception(StringResolver.Decode(-75891144));
			}
			bool nonAscii = DrawingHelpers.HasNonAsciiChars(text);
			font = font.Clone() as Font;
			bool embed;
			// Any non-ASCII character forces embedding. Pure ASCII text follows the context flag
			// __nbfc147af524e750f918e5b8c(), or skips embedding when there is no context.
			if (nonAscii)
			{
				embed = true;
			}
			else if (this.renderContext != null)
			{
				embed = this.renderContext.__nbfc147af524e750f918e5b8c();
			}
			else
			{
				embed = false;
			}
			return this.GetContext().GetFontLibrary().AddFontWithFormat(font, null, embed);
		}
		/// <summary>
		/// Glyph runs always request embedding, using a clone of the font.
		/// </summary>
		public Font2 CreateGlyphLayout(ushort[] glyphs, Font font)
		{
			if (glyphs == null)
			{
				throw new Exception(StringResolver.Decode(-75890726));
			}
			if (font == null)
			{
				throw new Exception(StringResolver.Decode(-75891144));
			}
			font = font.Clone() as Font;
			return this.GetContext().GetFontLibrary().AddFontWithFormat(font, null, true);
		}
		/// <summary>
		/// Builds a font entry from settings, then stores IsAntialiased and IsEmbedded on it
		/// through two setters.
		/// </summary>
		public Font2 CreateTextLayoutFromDescriptor(FontSettings settings)
		{
			if (settings == null)
			{
				throw new Exception(StringResolver.Decode(-75891144));
			}
			IFontList fontList = this.GetContext().GetFontLibrary();
			Font2 font = fontList.AddFontWithFormat(null, settings, true);
			font.__nc3efb11bf045fd2c79792bf3(settings.IsAntialiased());
			font.__nee4557e532b7ff68462d7921(settings.IsEmbedded());
			return font;
		}
		/// <summary>
		/// Sets Italic and Underline on the TextMetricsProxy the library returns, then returns its
		/// source as an EmbeddedFont, or null when the source is some other type.
		/// </summary>
		public EmbeddedFont CreateStyledText(Font font, bool italic, bool underline)
		{
			if (font == null)
			{
				throw new Exception(StringResolver.Decode(-75891144));
			}
			font = font.Clone() as Font;
			TextMetricsProxy proxy = this.GetContext().GetFontLibrary().AddFontWithFormat(font, null, true) as TextMetricsProxy;
			proxy.Italic(italic);
			proxy.Underline(underline);
			return proxy.GetSource() as EmbeddedFont;
		}
		/// <summary>
		/// Works on a duplicate of settings; the proxy's Italic and Underline take the duplicate's
		/// IsAntialiased and IsEmbedded values.
		/// </summary>
		public EmbeddedFont CreateStyledDescriptor(FontSettings settings)
		{
			if (settings == null)
			{
				throw new Exception(StringResolver.Decode(-75891144));
			}
			settings = settings.Duplicate();
			TextMetricsProxy proxy = this.GetContext().GetFontLibrary().AddFontWithFormat(null, settings, true) as TextMetricsProxy;
			proxy.Italic(settings.IsAntialiased());
			proxy.Underline(settings.IsEmbedded());
			return proxy.GetSource() as EmbeddedFont;
		}
		/// <summary>
		/// Does nothing until stateChanged is raised. It then closes the previous level unless none
		/// is open, opens a new one, writes the full Graphics matrix (not a difference from the
		/// last one), writes the clip, emits on every target and clears the flag.
		/// </summary>
		private void SyncState()
		{
			if (this.stateChanged)
			{
				// skipNextPop is true at the start and after SaveState, Restore or EndContainer,
				// meaning no level opened here is waiting to be closed.
				if (this.skipNextPop)
				{
					this.skipNextPop = false;
				}
				else
				{
					this.PopLayerStates();
				}
				this.PushLayerStates();
				Transform2D transform = new Transform2D();
				transform.Matrix(this.GetGraphics().Transform);
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array = this.extraLayers;
						for (int i = 0; i < array.Length; i++)
						{
							LayoutNode layer = array[i];
							layer.GetHost().WriteMatrix(transform);
						}
					}
				}
				else
				{
					this.GetPrimary().WriteMatrix(transform);
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array2 = this.postLayers;
					for (int i = 0; i < array2.Length; i++)
					{
						ViewportCell cell = array2[i];
						cell.GetOwnerFrame().WriteMatrix(transform);
					}
				}
				// While text is drawn under a non-identity transform, the clip is left out of this
				// level.
				if (!this.isDrawingText || this.GetGraphics().Transform.IsIdentity)
				{
					this.ApplyClip();
				}
				if (this.isLayered)
				{
					LayoutNode[] array3 = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz();
					if (array3 != null && array3.Length != 0)
					{
						LayoutNode[] array4 = array3;
						for (int i = 0; i < array4.Length; i++)
						{
							LayoutNode layer2 = array4[i];
							layer2.GetHost().Emit();
						}
					}
				}
				else
				{
					this.GetPrimary().Emit();
				}
				// This emit pass reads the render context's lists, as push and pop do.
				ViewportCell[] array5 = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anth();
				if (array5 != null)
				{
					ViewportCell[] array6 = array5;
					for (int i = 0; i < array6.Length; i++)
					{
						ViewportCell cell2 = array6[i];
						cell2.GetOwnerFrame().Emit();
					}
				}
				this.stateChanged = false;
			}
		}
		private void MarkDirty()
		{
			this.stateChanged = true;
		}
		/// <summary>
		/// Only Round and Triangle caps produce output; Flat, Square and all other caps draw
		/// nothing.
		/// </summary>
		private void DrawLineCap(LineCap lineCap, PointF[] points, int start, int end, float halfWidth, RenderContext2 style)
		{
			if (lineCap != LineCap.Round)
			{
				if (lineCap == LineCap.Triangle)
				{
					PointF tip = points[end];
					PointF previous = points[start];
					float x = tip.X;
					float y = tip.Y;
					float dx = x - previous.X;
					float dy = y - previous.Y;
					// Direction runs from points[start] to points[end]. For (0,0) to (10,0) with
					// halfWidth 2 the unit vector is (1,0), giving right (10,-2), tip (12,0) and
					// left (10,2). Coincident points make length 0 and the coordinates NaN.
					float length = (float)Math.Sqrt((double)(dx * dx + dy * dy));
					float unitX = dx / length;
					float offsetY = dy / length * halfWidth;
					float offsetX = unitX * halfWidth;
					float leftX = x - offsetY;
					float leftY = y + offsetX;
					float rightX = x + offsetY;
					float rightY = y - offsetX;
					float tipX = x + offsetX;
					float tipY = y + offsetY;
					PointF[] array = new PointF[]
					{
						new PointF(rightX, rightY),
						new PointF(tipX, tipY),
						new PointF(leftX, leftY)
					};
					if (this.isLayered)
					{
						if (this.extraLayers != null && this.extraLayers.Length != 0)
						{
							LayoutNode[] array2 = this.extraLayers;
							for (int j = 0; j < array2.Length; j++)
							{
								LayoutNode layer = array2[j];
								layer.GetHost().DrawPolygonStyled(array, style);
							}
						}
					}
					else
					{
						this.GetPrimary().DrawPolygonStyled(array, style);
					}
					if (this.postLayers != null)
					{
						ViewportCell[] array3 = this.postLayers;
						for (int j = 0; j < array3.Length; j++)
						{
							ViewportCell cell = array3[j];
							cell.GetOwnerFrame().DrawPolygonStyled(array, style);
						}
					}
				}
			}
			else
			{
				if (this.isLayered)
				{
					if (this.extraLayers != null && this.extraLayers.Length != 0)
					{
						LayoutNode[] array4 = this.extraLayers;
						for (int k = 0; k < array4.Length; k++)
						{
							LayoutNode layer2 = array4[k];
							// The round cap is centred on the end point and receives halfWidth/2,
							// a quarter of the pen width, as its size argument.
							layer2.GetHost().DrawArcSweepStyled(points[end], halfWidth / 2f, 0f, 0f, style);
						}
					}
				}
				else
				{
					this.GetPrimary().DrawArcSweepStyled(points[end], halfWidth / 2f, 0f, 0f, style);
				}
				if (this.postLayers != null)
				{
					ViewportCell[] array5 = this.postLayers;
					for (int k = 0; k < array5.Length; k++)
					{
						ViewportCell cell2 = array5[k];
						cell2.GetOwnerFrame().DrawArcSweepStyled(points[end], halfWidth / 2f, 0f, 0f, style);
					}
				}
			}
		}
		/// <summary>
		/// Measures the text with the first extra layer's host or the primary. When the text
		/// overflows a finite positive width, it stores a horizontal scale percentage on the style;
		/// layoutRect is a struct copy, so the caller's rectangle is unchanged.
		/// </summary>
		private void FitTextWidth(string text, Font2 font, RectangleF layoutRect, RenderContext2 style)
		{
			if (text == null)
			{
				throw new Exception(StringResolver.Decode(-75891170));
			}
			if (font == null)
			{
				throw new Exception(StringResolver.Decode(-75891144));
			}
			if (style == null)
			{
				throw new Exception(StringResolver.Decode(-75891073));
			}
			SizeF size = SizeF.Empty;
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					size = this.extraLayers[0].GetHost().MeasureStringStyled(text, font, style);
				}
			}
			else
			{
				size = this.GetPrimary().MeasureStringStyled(text, font, style);
			}
			// A zero, negative or unbounded 2.1474836E+09 width turns fitting off.
			if (layoutRect.Width > 0f && layoutRect.Width < 2.1474836E+09f && size.Width > layoutRect.Width)
			{
				// A 100-wide run in an 80-wide box gives 80 / 100 * 100 = 80, then rounded by
				// RoundToThousandth.
				float scale = layoutRect.Width / size.Width * 100f;
				scale = DrawingHelpers.RoundToThousandth(scale);
				style.__n56b628bfce0337391856a796(scale);
			}
		}
		/// <summary>
		/// Like DrawGlyphText, except that a FontSettings, when given, supplies the font, italic
		/// and underline values are set on it, and clipRect and clipped are passed to RenderPage.
		/// </summary>
		public void DrawTextDescriptor(string text, ushort[] glyphs, bool useGlyphs, Font font, FontSettings settings, Brush brush, RectangleF layoutRect, StringFormat format, float extraSpacing, bool clipped, RectangleF clipRect, bool italic, bool underline)
		{
			if (!useGlyphs && text == null)
			{
				throw new Exception(StringResolver.Decode(-75906658));
			}
			if (useGlyphs && glyphs == null)
			{
				throw new Exception(StringResolver.Decode(-75906736));
			}
			if (font == null)
			{
				throw new Exception(StringResolver.Decode(-75891144));
			}
			if (brush == null)
			{
				throw new Exception(StringResolver.Decode(-75906060));
			}
			if (format == null)
			{
				throw new Exception(StringResolver.Decode(-75906795));
			}
			RenderContext2 style = PaintResolver.ainf(this, brush, format);
			if (!style.__n3e4c46d6043020ad638192c5().IsEmpty())
			{
				style.__nada73f94f59e20098064ee22(style.__n3e4c46d6043020ad638192c5());
				style.__n8d1df3847bd84dd5784ded8e(ColorValue.GetEmpty());
			}
			style.__n96b50746db64451b04daf9ec(style.__n778296ee67d670af143554b7() + extraSpacing);
			Font2 textFont;
			if (settings != null)
			{
				textFont = this.CreateTextLayoutFromDescriptor(settings);
			}
			else
			{
				textFont = (useGlyphs ? this.CreateGlyphLayout(glyphs, font) : this.CreateTextLayout(text, font));
			}
			textFont.__nc3efb11bf045fd2c79792bf3(italic);
			textFont.__nee4557e532b7ff68462d7921(underline);
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					textFont.__nc3efb11bf045fd2c79792bf3(array[0].GetHost().BlendBrushes(textFont.__nc66bbf7dcb8ded3cb5462d62(), array[0].GetHost().GetBrush(), MeasureUnit.Pixel));
				}
			}
			else
			{
				textFont.__nc3efb11bf045fd2c79792bf3(this.GetPrimary().BlendBrushes(textFont.__nc66bbf7dcb8ded3cb5462d62(), this.GetPrimary().GetBrush(), MeasureUnit.Pixel));
			}
			// isDrawingText is true only around this SyncState, so a pending clip is left out of
			// the new level when the transform is not identity; no other method sets it.
			this.isDrawingText = true;
			this.SyncState();
			this.isDrawingText = false;
			layoutRect.Width = 2.1474836E+09f;
			if (this.isLayered)
			{
				if (this.extraLayers != null && this.extraLayers.Length != 0)
				{
					LayoutNode[] array = this.extraLayers;
					for (int i = 0; i < array.Length; i++)
					{
						LayoutNode layer = array[i];
						layer.GetHost().RenderPage(layoutRect, text, glyphs, useGlyphs, textFont, style, clipRect, clipped);
					}
				}
			}
			else
			{
				this.GetPrimary().RenderPage(layoutRect, text, glyphs, useGlyphs, textFont, style, clipRect, clipped);
			}
			if (this.postLayers != null)
			{
				ViewportCell[] array2 = this.postLayers;
				for (int i = 0; i < array2.Length; i++)
				{
					ViewportCell cell = array2[i];
					cell.GetOwnerFrame().RenderPage(layoutRect, text, glyphs, useGlyphs, textFont, style, clipRect, clipped);
				}
			}
		}
		/// <summary>
		/// One 1x1 bitmap shared by all instances. Each instance's Graphics is created on it only
		/// to hold transform and clip, and its pixels are never read in this class.
		/// </summary>
		private static Image scratchImage = new Bitmap(1, 1);
		/// <summary>
		/// Raised by transform, clip, save and container calls, and cleared only at the end of
		/// SyncState.
		/// </summary>
		private bool stateChanged;
		/// <summary>
		/// Only relaxes the constructor's check for a primary.
		/// </summary>
		private bool isDetached;
		/// <summary>
		/// Fixed at construction; selects extra layers over the primary as drawing targets.
		/// </summary>
		private bool isLayered;
		private LayoutNode[] extraLayers;
		/// <summary>
		/// Written to in both modes, after the main targets.
		/// </summary>
		private ViewportCell[] postLayers;
		private Document2 document;
		private IGraphicsContext primary;
		private RenderContext2 renderContext;
		private Graphics graphics;
		/// <summary>
		/// Margins of the primary page, held between InitializeScratchGraphics and
		/// ReleaseScratchGraphics.
		/// </summary>
		private Margins2 savedMargins;
		private bool isDrawingText;
		/// <summary>
		/// True while the last path clip contained a Bezier; ApplyClip then writes clipBeforeCurve
		/// plus curvedClipPath instead of the Graphics clip.
		/// </summary>
		private bool hasCurvedClip;
		/// <summary>
		/// Makes RegionToPath use scaled, finer scan rectangles.
		/// </summary>
		private bool flattenClip;
		private GraphicsPath curvedClipPath;
		private Region clipBeforeCurve;
		/// <summary>
		/// Starts true because no SyncState level exists yet. False means one is open, and the next
		/// SyncState, SaveState, Restore, EndContainer or release closes it first.
		/// </summary>
		private bool skipNextPop = true;
	}
}
