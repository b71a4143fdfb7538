/*
 * Lays a column of rendered page images onto one or more PDF pages and reports where each slice
 * landed. Vector images are scaled to the column width and can first be rendered as metafiles or
 * templates. Page breaks come from Paginate and are converted into scaled units. A loop then cuts
 * each image into slices at those breaks or at the space left on the frame, and moves to the next
 * page after each slice. For every slice it sets header and footer visibility and records the
 * on-page areas of external links, named anchors, internal links, link targets and text items, all
 * clipped to the slice.
 */
using System;
using System.Collections;
using System.Drawing;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
	/// <summary>
	/// The result is carried only in the out parameters: pageIndex and area describe the last slice
	/// placed, and areas holds one rectangle per page slot used. The method returns null on both of
	/// its return paths. A negative maxHeight means no height limit.
	/// </summary>
	public ImageSource LayoutColumn(PointF location, ImageSource[] images, float width, float maxHeight, float columnWidth, RenderContext2 context, RectangleF clip, out int pageIndex, out RectangleF area, out RectangleF[] areas)
	{
		pageIndex = -1;
		area = RectangleF.Empty;
		areas = null;
		// With no images, the out parameters keep their empty defaults and nothing is laid out.
		if (images == null || images.Length == 0)
		{
			return null;
		}
		IGraphicsContext graphics = this;
		ILayoutMetrics frame = this.currentFrame;
		double[] breaks = new double[0];
		ArrayList breakIndices = new ArrayList();
		double scaleY = 1.0;
		double scaleX = 1.0;
		// Only the first image decides whether the column is vector, so all images are treated
		// alike. Templates need both vector input and RenderOnTemplates.
		bool isVector = images[0].IsVector();
		bool useTemplates = isVector && context.GetPageSettings().RenderOnTemplates;
		if (isVector)
		{
			// The scale fits the first image to the requested width. For example, 400 against an
			// image width of 800 gives 0.5 on both axes. Raster input keeps a scale of 1.
			double scale = width / images[0].GetWidth();
			scaleY = scale;
			scaleX = scale;
		}
		images[0].GetWidth();
		double totalHeight = 0.0;
		for (int index = 0; index < images.Length; index++)
		{
			// totalHeight is in scaled units, the same units as breaks after rescaling, done and
			// limit.
			totalHeight += (double)images[index].GetHeight() * scaleY;
		}
		if (useTemplates)
		{
			// The templates are painted first, with each image offset below the previous one by
			// its unscaled height.
			context.SetOffsetY(0f);
			for (int templateIndex = 0; templateIndex < images.Length; templateIndex++)
			{
				this.PaintMetafile(images[templateIndex], context, clip);
				context.SetOffsetY(context.GetOffsetY() + images[templateIndex].GetHeight());
			}
		}
		Hashtable boxTable = new Hashtable();
		if (isVector && context.GetLayoutInfo() != null)
		{
			// Each break box is matched against the images stacked vertically in unscaled units.
			// For example, with two images 500 high, a box spanning y 450 to 550 gives two cells:
			// 450 to 500 in image 0 and 500 to 550 in image 1. Each cell keeps its image's top,
			// index and size.
			foreach (LayoutBox2 box in context.GetLayoutInfo().GetBreakBoxes().GetBoxes())
			{
				RectangleF boxBounds = box.GetBounds();
				boxBounds.Height = this.MeasureHeight(box);
				ItemBox itemBox = new ItemBox(boxBounds);
				double imageTop = 0.0;
				int imageIndex = -1;
				foreach (ImageSource image in images)
				{
					imageIndex++;
					double imageHeight = (double)image.GetHeight();
					RectangleF imageBounds = new RectangleF(0f, (float)imageTop, (float)image.GetWidth(), (float)image.GetHeight());
					if (boxBounds.IntersectsWith(imageBounds))
					{
						RectangleF cellBounds = boxBounds;
						cellBounds.Intersect(imageBounds);
						ViewportCell cell = new ViewportCell(cellBounds, null, imageTop, imageIndex, image.GetWidth(), image.GetHeight());
						itemBox.AddItem(cell);
						// Outside template mode each cell gets its own frame at once. The dirty
						// flag makes sure an ItemBox is queued in the pending boxes only once,
						// however many cells it has.
						if (!useTemplates)
						{
							DrawingElement element = (DrawingElement)this.aswd.CreateFrame(new SizeF((float)cell.GetTopEdge(), (float)cell.GetPitch()));
							cell.SetSource(element);
							if (!itemBox.GetIsDirty())
							{
								context.GetPendingBoxes().Add(itemBox);
								itemBox.SetIsDirty(true);
							}
						}
					}
					imageTop += imageHeight;
				}
				// boxTable maps each break box to its cells so that the slot drawing below can
				// find them.
				boxTable[box] = itemBox;
			}
		}
		if (isVector && context.GetLayoutInfo() != null)
		{
			// Hidden element bounds become hidden areas. Links, anchors, internal links and text
			// items whose bounds fall in these areas are skipped later.
			foreach (object holder in context.GetLayoutInfo().GetHiddenElements())
			{
				ViewBounds bounds = new ViewBounds(((BoundsHolder2)holder).Bounds());
				context.GetHiddenAreas().Add(bounds);
			}
		}
		if (!useTemplates && images[0].IsVector())
		{
			context.SetOffsetY(0f);
			int renderIndex = -1;
			foreach (ImageSource image in images)
			{
				renderIndex++;
				if (context.GetPageSettings() != null)
				{
					// CurrentImageSize and CurrentImageIndex are set before each render so the
					// page settings describe the image being drawn. The offset accumulates
					// unscaled image heights.
					context.GetPageSettings().CurrentImageSize = new Size(image.GetWidth(), image.GetHeight());
					context.GetPageSettings().CurrentImageIndex = renderIndex;
				}
				(graphics as DocumentLayout).RenderMetafile(image, context, clip);
				context.SetOffsetY(context.GetOffsetY() + image.GetHeight());
			}
		}
		double headerHeight;
		double bodyHeight;
		double footerHeight;
		// The header, body and footer heights of the current frame are passed to Paginate below.
		this.MeasureHeights(frame, context, out headerHeight, out bodyHeight, out footerHeight);
		int startPageIndex = -1;
		if (frame is PdfPage2)
		{
			startPageIndex = this.aswd.GetPageTree().IndexOf((PdfPage2)frame);
		}
		// For these two conformance levels, no external or internal link annotations are written.
		bool skipLinks = this.aswd.GetConformanceLevel() == PdfConformance2.Pdf_X_1a || this.aswd.GetConformanceLevel() == PdfConformance2.Pdf_SiqQ_a;
		bool skipInternalLinks = this.aswd.GetConformanceLevel() == PdfConformance2.Pdf_X_1a || this.aswd.GetConformanceLevel() == PdfConformance2.Pdf_SiqQ_a;
		ColumnSlot[] slots = null;
		if (context.IsPaginationEnabled() && frame is PdfPage2)
		{
			// Paginate works in unscaled units, so every input height is divided by scaleY. Slots
			// for break boxes come back through the out parameter. Without pagination, or when the
			// frame is not a page, breaks stays empty, and slices are limited only by the space
			// left on each frame.
			breaks = this.Paginate(context, headerHeight / scaleY, bodyHeight / scaleY, footerHeight / scaleY, (double)location.Y / scaleY, startPageIndex, context.GetPageSettings(), breakIndices, totalHeight / scaleY, isVector, out slots);
		}
		if (scaleY != 1.0)
		{
			for (int j = 0; j < breaks.Length; j++)
			{
				double breakPosition = breaks[j];
				// Breaks are converted back to scaled units. With scaleY 0.5, breaks at 1000 and
				// 2000 become 500 and 1000.
				breaks[j] = breakPosition * scaleY;
			}
		}
		double limit = (double)maxHeight;
		if (maxHeight < 0f)
		{
			// For example, a totalHeight of 800 with maxHeight 300 lays out only 300. A maxHeight
			// of -1 lays out all 800.
			limit = totalHeight;
		}
		else
		{
			limit = Math.Min(totalHeight, (double)maxHeight);
		}
		// done is the scaled height placed across the whole column, consumed is the sum of the
		// finished images' limits, and slotIndex counts the frames moved to. pageAreas holds one
		// clip per slot.
		double done = 0.0;
		int breakIndex = 0;
		double consumed = 0.0;
		bool firstPage = true;
		bool cancelled = false;
		bool stopped = false;
		bool finished = false;
		int slotIndex = 0;
		ArrayList pageAreas = new ArrayList();
		while (done < limit)
		{
			int imageIndex = -1;
			foreach (ImageSource image in images)
			{
				imageIndex++;
				if (frame is PdfPage2 && context.GetPageSettings() != null)
				{
					PdfPage2 page = (PdfPage2)frame;
					int pageNumber = this.aswd.GetPageTree().IndexOf(page) + 1;
					// The first page uses only the first-page flags. Other pages use the even or
					// odd flags with a 1-based page number, so page index 3 is page 4 and counts
					// as even.
					page.SetShowHeader(!(firstPage ? context.GetPageSettings().HideHeaderOnFirstPage : ((context.GetPageSettings().HideHeaderOnEvenPages && pageNumber % 2 == 0) || (context.GetPageSettings().HideHeaderOnOddPages && pageNumber % 2 != 0))));
					page.SetShowFooter(!(firstPage ? context.GetPageSettings().HideFooterOnFirstPage : ((context.GetPageSettings().HideFooterOnEvenPages && pageNumber % 2 == 0) || (context.GetPageSettings().HideFooterOnOddPages && pageNumber % 2 != 0))));
				}
				// The value returned here is used as the height still free on the frame below
				// location.Y, and each slice takes at most this much.
				double available = graphics.GetScaleFactorStyled(location.Y, context);
				bool top = true;
				PointF nextLocation = location;
				double placed = 0.0;
				double scaledHeight = (double)image.GetHeight() * scaleY;
				// An image is cut short when the column limit runs out inside it.
				double imageLimit = Math.Min(scaledHeight, limit - done);
				SizeF imageSize = new SizeF(width, (float)scaledHeight);
				while (placed < imageLimit)
				{
					// Breaks already at or behind done are skipped, so breakIndex points at the
					// first break still ahead.
					while (breaks.Length > breakIndex && done >= breaks[breakIndex])
					{
						breakIndex++;
					}
					double slotOffset = 0.0;
					if (isVector && slots != null && slotIndex < slots.Length)
					{
						ColumnSlot slot = slots[slotIndex];
						// A slot's boxes are drawn only once. Each cell is written with a clip
						// that stacks below the previous ones through boxOffset, and a frame is
						// created for any cell that has none yet.
						if (slot != null && !slot.IsPlaced())
						{
							LayoutBox2[] boxes = slot.Layout.GetBoxes();
							double boxOffset = 0.0;
							if (boxes.Length != 0)
							{
								foreach (LayoutBox2 box in boxes)
								{
									if (boxTable[box] != null)
									{
										ItemBox itemBox = (ItemBox)boxTable[box];
										foreach (ViewportCell cell in itemBox.ToArray())
										{
											RectangleF cellBounds = cell.GetBounds();
											// The cell is shifted up so that its part of the image
											// lines up with the clip placed at boxOffset.
											double cellTop = -(cellBounds.Y - cell.GetLeftEdge() - boxOffset) * scaleY;
											PointF cellLocation = new PointF(location.X, (float)cellTop);
											SizeF cellSize = new SizeF((float)(cell.GetTopEdge() * scaleY), (float)(cell.GetPitch() * scaleY));
											RectangleF cellClip = new RectangleF((float)(location.X + cell.GetBounds().X * scaleY), (float)(boxOffset * scaleY), (float)(cell.GetBounds().Width * scaleY), (float)(cell.GetBounds().Height * scaleY));
											if (cell.GetSource() == null)
											{
												DrawingElement element = (DrawingElement)this.aswd.CreateFrame(new SizeF((float)cell.GetTopEdge(), (float)cell.GetPitch()));
												cell.SetSource(element);
												if (!itemBox.GetIsDirty())
												{
													context.GetPendingBoxes().Add(itemBox);
													itemBox.SetIsDirty(true);
												}
											}
											(graphics as DocumentLayout).WriteImageAt(cellLocation, cellSize, (ContentBlock)cell.GetSource(), context, cellClip);
											boxOffset += (double)cell.GetBounds().Height;
											slot.SetPlaced(true);
										}
									}
								}
							}
							if (slot.IsPlaced())
							{
								// The stacked height of the slot, in scaled units, is kept and
								// used as slotOffset on every pass that visits this slot.
								slot.SetPlacedHeight(boxOffset * scaleY);
							}
						}
						if (slot != null)
						{
							slotOffset = slot.GetPlacedHeight();
						}
					}
					if (!top)
					{
						// On continuation frames, the slot content sits at the top, so the free
						// height shrinks and the image slice is drawn below it.
						available -= slotOffset;
						location.Y += (float)slotOffset;
					}
					double step = Math.Min(available, imageLimit - placed);
					double areaStart = done;
					double areaTop = placed;
					double areaHeight = 0.0;
					double blockLeft = 0.0;
					double blockTop = 0.0;
					double blockWidth = 0.0;
					double blockHeight = 0.0;
					ILayoutMetrics owner = frame;
					// This branch runs when a break falls strictly inside the next step. For
					// example, with done 0, step 700 and a break at 500, the slice is 500 high,
					// done and placed become 500, and nextLocation.Y is -500. The rest of the
					// image is then drawn shifted up on the next page.
					if (breaks.Length > breakIndex && done < breaks[breakIndex] && done + step > breaks[breakIndex])
					{
						clip = new RectangleF(top ? location : new PointF(location.X, (float)slotOffset), new SizeF(columnWidth, (float)(breaks[breakIndex] - done)));
						area = clip;
						// On breaks listed in breakIndices, the clip loses one scaled unit of
						// height, but only if it stays taller than that unit.
						if (breakIndices.Contains(breakIndex) && clip.Height > (float)scaleY)
						{
							clip.Height -= (float)scaleY;
						}
						if (frame is PdfPage2)
						{
							pageIndex = this.aswd.GetPageTree().IndexOf((PdfPage2)frame);
						}
						// area keeps the real slice, while the clip used for drawing can be
						// emptied.
						if (context.IgnoreClip())
						{
							clip = RectangleF.Empty;
						}
						// The area values are divided back by scaleY for the layout node, but the
						// block values stay in scaled page units.
						areaStart = done / scaleY;
						areaTop = placed / scaleY;
						areaHeight = (breaks[breakIndex] - done) / scaleY;
						blockLeft = (double)location.X;
						blockTop = top ? (double)location.Y : slotOffset;
						blockWidth = (double)imageSize.Width;
						blockHeight = breaks[breakIndex] - done;
						placed += breaks[breakIndex] - done;
						done = breaks[breakIndex];
						breakIndex++;
						// The next page draws the image with its top moved up by everything
						// already placed, so the slice continues where this one stopped.
						nextLocation.Y = (float)(-placed);
					}
					else
					{
						clip = new RectangleF(top ? location : new PointF(location.X, (float)slotOffset), new SizeF(columnWidth, (float)step));
						area = clip;
						if (frame is PdfPage2)
						{
							pageIndex = this.aswd.GetPageTree().IndexOf((PdfPage2)frame);
						}
						if (context.IgnoreClip())
						{
							clip = RectangleF.Empty;
						}
						areaStart = done / scaleY;
						areaTop = placed / scaleY;
						areaHeight = step / scaleY;
						blockLeft = (double)location.X;
						blockTop = top ? (double)location.Y : slotOffset;
						blockWidth = (double)imageSize.Width;
						blockHeight = step;
						placed += step;
						done += step;
						nextLocation.Y = (float)(-placed);
					}
					// The handler can select the region. Selecting it cancels the whole layout
					// right after the slice is measured and before it is drawn.
					PageRegion region = new PageRegion(pageIndex, area);
					if (this.fragmentHandler != null)
					{
						this.fragmentHandler(region);
					}
					if (region.IsSelected())
					{
						cancelled = true;
						break;
					}
					if (slotIndex >= pageAreas.Count)
					{
						// If a slot has no entry yet, any skipped slots are padded with empty
						// rectangles so that index and slot stay aligned. When a second image
						// lands on the same slot, its clip height is added to that slot's entry.
						for (int k = pageAreas.Count; k <= slotIndex; k++)
						{
							if (k == slotIndex)
							{
								pageAreas.Add(clip);
							}
							else
							{
								pageAreas.Add(RectangleF.Empty);
							}
						}
					}
					else
					{
						RectangleF previous = (RectangleF)pageAreas[slotIndex];
						pageAreas[slotIndex] = new RectangleF(previous.X, previous.Y, previous.Width, previous.Height + clip.Height);
					}
					if (useTemplates)
					{
						// In template mode a fresh template the size of the image is created for
						// every slice. A layout node records the slice, and the template is drawn
						// only when the node's angle and zoom are both positive.
						DrawingElement template = (DrawingElement)this.aswd.CreateFrame(new SizeF((float)image.GetWidth(), (float)image.GetHeight()));
						template.GetRenderer().SetAntiAlias(true);
						template.GetRenderer().SetClipped(context.IsClippingEnabled());
						LayoutNode node = new LayoutNode(template, owner, areaStart, areaTop, areaHeight, (double)image.GetWidth(), blockLeft, blockTop, blockWidth, blockHeight, clip, imageIndex);
						context.GetLayoutNodes().Add(node);
						if (node.GetAngle() > 0.0 && node.GetZoom() > 0.0)
						{
							(graphics as DocumentLayout).WriteImageAt(location, imageSize, (ContentBlock)template, context, clip);
						}
					}
					else if (image.IsVector())
					{
						(graphics as DocumentLayout).PlaceElement(location, image, imageSize, context, clip);
					}
					else
					{
						// For raster images, clipping binds the image to aswd before the block is
						// emitted.
						if (context != null && context.IsClippingEnabled())
						{
							image.BindDocument(this.aswd);
						}
						(graphics as DocumentLayout).EmitBlock(location, image, imageSize, context, clip);
					}
					if (!skipLinks && context.GetLayoutInfo() != null && context.GetLayoutInfo().GetExternalLinks() != null && context.AreLinksEnabled() && (frame is PdfPage2 || frame is DrawingElement))
					{
						IGraphicsContext frameGraphics = frame.GetRenderer();
						foreach (TextRegion3 link in context.GetLayoutInfo().GetExternalLinks())
						{
							RectangleF linkBounds = link.GetBounds();
							if (!context.GetHiddenAreas().Contains((double)linkBounds.X, (double)linkBounds.Y, (double)linkBounds.Width, (double)linkBounds.Height))
							{
								string text = link.GetText();
								frameGraphics.GetVisibleBounds();
								// Column coordinates are scaled and moved onto the page.
								// Subtracting consumed removes the heights of earlier images. At
								// scale 1, if the second image starts at y 450 after a first image
								// of 400, a link at column y 420 lands at 470.
								double itemTop = (double)linkBounds.Y * scaleY + (double)location.Y - consumed;
								double itemHeight = (double)linkBounds.Height * scaleY;
								double itemLeft = (double)linkBounds.X * scaleX + (double)location.X;
								double itemWidth = (double)linkBounds.Width * scaleX;
								double clipTop = (double)clip.Y;
								double clipHeight = (double)clip.Height;
								double clipLeft = (double)clip.X;
								double clipWidth = (double)clip.Width;
								// The item is kept only if it overlaps the clip on both axes. On
								// each axis it overlaps when its start lies inside, its end lies
								// inside, or it spans the whole clip.
								if (((itemTop >= clipTop && itemTop <= clipTop + clipHeight) || (itemTop + itemHeight >= clipTop && itemTop + itemHeight <= clipTop + clipHeight) || (itemTop < clipTop && itemTop + itemHeight > clipTop + clipHeight)) && ((itemLeft >= clipLeft && itemLeft <= clipLeft + clipWidth) || (itemLeft + itemWidth >= clipLeft && itemLeft + itemWidth <= clipLeft + clipWidth) || (itemLeft < clipLeft && itemLeft + itemWidth > clipLeft + clipWidth)))
								{
									double newTop = itemTop;
									double newHeight = itemHeight;
									// The link is trimmed to the clip. For example, top 90 and
									// height 20 in a clip from 0 to 100 gives height 10, and top
									// -5 and height 20 gives top 0 and height 15.
									if (itemTop >= clipTop && itemTop <= clipTop + clipHeight)
									{
										double overflow = itemTop + itemHeight - (clip.Y + clip.Height);
										newHeight = ((overflow > 0.0) ? (itemHeight - overflow) : ((double)linkBounds.Height * scaleY));
									}
									else if (itemTop + itemHeight >= clipTop && itemTop + itemHeight <= clipTop + clipHeight)
									{
										newTop = clipTop;
										newHeight = itemTop + itemHeight - clipTop;
									}
									else
									{
										newTop = clipTop;
										newHeight = clipHeight;
									}
									double newLeft = itemLeft;
									double newWidth = itemWidth;
									if (itemLeft >= clipLeft && itemLeft <= clipLeft + clipWidth)
									{
										double overflowX = itemLeft + itemWidth - (clipLeft + clipWidth);
										newWidth = ((overflowX > 0.0) ? (itemWidth - overflowX) : itemWidth);
									}
									else if (itemLeft + itemWidth >= clipLeft && itemLeft + itemWidth <= clipLeft + clipWidth)
									{
										newLeft = clipLeft;
										newWidth = itemLeft + itemWidth - newLeft;
									}
									else
									{
										newLeft = clipLeft;
										newWidth = clipWidth;
									}
									RectangleF linkArea = new RectangleF((float)newLeft, (float)newTop, (float)newWidth, (float)newHeight);
									// On a page, the clipped link becomes a shape carrying the
									// link text. Inside a drawing element, it is stored in that
									// element's links instead.
									if (frame is PdfPage2)
									{
										this.aswd.AddShape((PdfPage2)frame, linkArea, text);
									}
									else if (frame is DrawingElement)
									{
										DrawingElement element = (DrawingElement)frame;
										if (element != null)
										{
											element.GetLinks().Add(new PositionedText(linkArea, text));
										}
									}
								}
							}
						}
					}
					if (context.GetLayoutInfo() != null && context.GetLayoutInfo().GetNamedAnchors() != null && frame is PdfPage2)
					{
						IGraphicsContext anchorGraphics = frame.GetRenderer();
						for (int anchorIndex = 0; anchorIndex < context.GetLayoutInfo().GetNamedAnchors().Count; anchorIndex++)
						{
							TextRegion2 anchor = (TextRegion2)context.GetLayoutInfo().GetNamedAnchors().GetByIndex(anchorIndex);
							RectangleF anchorBounds = anchor.GetBounds();
							if (!context.GetHiddenAreas().Contains((double)anchorBounds.X, (double)anchorBounds.Y, (double)anchorBounds.Width, (double)anchorBounds.Height))
							{
								anchorGraphics.GetVisibleBounds();
								// Anchor coordinates are rounded to two decimals before the
								// half-open test, so an anchor lying exactly on the clip's bottom
								// or right edge goes to the next slice.
								double anchorTop = Math.Round((double)anchorBounds.Y * scaleY + (double)location.Y - consumed, 2);
								double anchorLeft = Math.Round((double)anchorBounds.X * scaleX + (double)location.X, 2);
								double clipTop = Math.Round((double)clip.Y, 2);
								double clipHeight = Math.Round((double)clip.Height, 2);
								double clipLeft = Math.Round((double)clip.X, 2);
								double clipWidth = Math.Round((double)clip.Width, 2);
								if (anchorTop >= clipTop && anchorTop < clipTop + clipHeight && anchorLeft >= clipLeft && anchorLeft < clipLeft + clipWidth)
								{
									// A destination point is added on the current page and
									// registered under the anchor's name.
									ActionTarget target = this.aswd.AddPathPointPair((PdfPage2)frame, new PointF((float)anchorLeft, (float)anchorTop));
									this.aswd.AddNamedReference(anchor.GetText(), target);
								}
							}
						}
					}
					if (!skipInternalLinks && context.GetLayoutInfo() != null && context.AreInternalLinksEnabled() && frame is PdfPage2)
					{
						PdfPage2 currentPage = (PdfPage2)frame;
						int currentPageIndex = this.aswd.GetPageTree().IndexOf(currentPage);
						IGraphicsContext linkGraphics = frame.GetRenderer();
						for (int linkIndex = 0; linkIndex < context.GetLayoutInfo().GetInternalLinks().Count; linkIndex++)
						{
							PageLayout7 internalLink = (PageLayout7)context.GetLayoutInfo().GetInternalLinks().GetByIndex(linkIndex);
							RectangleF linkBounds = internalLink.GetBounds();
							if (!context.GetHiddenAreas().Contains((double)linkBounds.X, (double)linkBounds.Y, (double)linkBounds.Width, (double)linkBounds.Height))
							{
								linkGraphics.GetVisibleBounds();
								double itemTop = (double)linkBounds.Y * scaleY + (double)location.Y - consumed;
								double itemHeight = (double)linkBounds.Height * scaleY;
								double itemLeft = (double)linkBounds.X * scaleX + (double)location.X;
								double itemWidth = (double)linkBounds.Width * scaleX;
								double clipTop = (double)clip.Y;
								double clipHeight = (double)clip.Height;
								double clipLeft = (double)clip.X;
								double clipWidth = (double)clip.Width;
								if (((itemTop >= clipTop && itemTop <= clipTop + clipHeight) || (itemTop + itemHeight >= clipTop && itemTop + itemHeight <= clipTop + clipHeight) || (itemTop < clipTop && itemTop + itemHeight > clipTop + clipHeight)) && ((itemLeft >= clipLeft && itemLeft <= clipLeft + clipWidth) || (itemLeft + itemWidth >= clipLeft && itemLeft + itemWidth <= clipLeft + clipWidth) || (itemLeft < clipLeft && itemLeft + itemWidth > clipLeft + clipWidth)))
								{
									double newTop = itemTop;
									double newHeight = itemHeight;
									if (itemTop >= clipTop && itemTop <= clipTop + clipHeight)
									{
										double overflow = itemTop + itemHeight - (clip.Y + clip.Height);
										newHeight = ((overflow > 0.0) ? (itemHeight - overflow) : ((double)linkBounds.Height * scaleY));
									}
									else if (itemTop + itemHeight >= clipTop && itemTop + itemHeight <= clipTop + clipHeight)
									{
										newTop = clipTop;
										newHeight = itemTop + itemHeight - clipTop;
									}
									else
									{
										newTop = clipTop;
										newHeight = clipHeight;
									}
									double newLeft = itemLeft;
									double newWidth = itemWidth;
									if (itemLeft >= clipLeft && itemLeft <= clipLeft + clipWidth)
									{
										double overflowX = itemLeft + itemWidth - (clipLeft + clipWidth);
										newWidth = ((overflowX > 0.0) ? (itemWidth - overflowX) : itemWidth);
									}
									else if (itemLeft + itemWidth >= clipLeft && itemLeft + itemWidth <= clipLeft + clipWidth)
									{
										newLeft = clipLeft;
										newWidth = itemLeft + itemWidth - newLeft;
									}
									else
									{
										newLeft = clipLeft;
										newWidth = clipWidth;
									}
									RectangleF linkArea = new RectangleF((float)newLeft, (float)newTop, (float)newWidth, (float)newHeight);
									// Each matching slice adds one area and the current page index
									// to the link. Both lists grow together and are paired by
									// position when annotations are written later.
									internalLink.GetAnnotations().Add(linkArea);
									internalLink.GetItems().Add(currentPageIndex);
								}
							}
						}
						for (int targetIndex = 0; targetIndex < context.GetLayoutInfo().GetLinkTargets().Count; targetIndex++)
						{
							PlacedText target = (PlacedText)context.GetLayoutInfo().GetLinkTargets().GetByIndex(targetIndex);
							RectangleF targetBounds = target.GetBounds();
							linkGraphics.GetVisibleBounds();
							double targetTop = (double)targetBounds.Y * scaleY + (double)location.Y - consumed;
							// Target tops are rounded to three decimals. A target inside this
							// slice takes the page index and point where it landed. If a target is
							// seen on several slices, the last one wins.
							targetTop = Math.Round(targetTop, 3);
							double targetLeft = (double)targetBounds.X * scaleX + (double)location.X;
							double clipTop = (double)clip.Y;
							double clipHeight = (double)clip.Height;
							double clipLeft = (double)clip.X;
							double clipWidth = (double)clip.Width;
							if (targetTop >= clipTop && targetTop < clipTop + clipHeight && targetLeft >= clipLeft && targetLeft < clipLeft + clipWidth)
							{
								target.SetOrigin(new PointF((float)targetLeft, (float)targetTop));
								target.SetAnchorIndex(currentPageIndex);
							}
						}
					}
					if (context.GetLayoutInfo() != null && context.GetLayoutInfo().GetTextItems() != null)
					{
						// Text items on a frame that is not a page are recorded with page index
						// -1.
						int textPageIndex = -1;
						if (frame is PdfPage2)
						{
							PdfPage2 textPage = (PdfPage2)frame;
							textPageIndex = this.aswd.GetPageTree().IndexOf(textPage);
						}
						frame.GetRenderer();
						for (int textIndex = 0; textIndex < context.GetLayoutInfo().GetTextItems().Count; textIndex++)
						{
							TextItem textItem = (TextItem)context.GetLayoutInfo().GetTextItems().GetByIndex(textIndex);
							RectangleF itemBounds = textItem.GetBounds();
							if (!context.GetHiddenAreas().Contains((double)itemBounds.X, (double)itemBounds.Y, (double)itemBounds.Width, (double)itemBounds.Height))
							{
								double itemTop = (double)itemBounds.Y * scaleY + (double)location.Y - consumed;
								double itemHeight = (double)itemBounds.Height * scaleY;
								double itemLeft = (double)itemBounds.X * scaleX + (double)location.X;
								double itemWidth = (double)itemBounds.Width * scaleX;
								double clipTop = (double)clip.Y;
								double clipHeight = (double)clip.Height;
								double clipLeft = (double)clip.X;
								double clipWidth = (double)clip.Width;
								if (((itemTop >= clipTop && itemTop <= clipTop + clipHeight) || (itemTop + itemHeight >= clipTop && itemTop + itemHeight <= clipTop + clipHeight) || (itemTop < clipTop && itemTop + itemHeight > clipTop + clipHeight)) && ((itemLeft >= clipLeft && itemLeft <= clipLeft + clipWidth) || (itemLeft + itemWidth >= clipLeft && itemLeft + itemWidth <= clipLeft + clipWidth) || (itemLeft < clipLeft && itemLeft + itemWidth > clipLeft + clipWidth)))
								{
									double newTop = itemTop;
									double newHeight = itemHeight;
									if (itemTop >= clipTop && itemTop <= clipTop + clipHeight)
									{
										double overflow = itemTop + itemHeight - (clip.Y + clip.Height);
										newHeight = ((overflow > 0.0) ? (itemHeight - overflow) : ((double)itemBounds.Height * scaleY));
									}
									else if (itemTop + itemHeight >= clipTop && itemTop + itemHeight <= clipTop + clipHeight)
									{
										newTop = clipTop;
										newHeight = itemTop + itemHeight - clipTop;
									}
									else
									{
										newTop = clipTop;
										newHeight = clipHeight;
									}
									double newLeft = itemLeft;
									double newWidth = itemWidth;
									if (itemLeft >= clipLeft && itemLeft <= clipLeft + clipWidth)
									{
										double overflowX = itemLeft + itemWidth - (clipLeft + clipWidth);
										newWidth = ((overflowX > 0.0) ? (itemWidth - overflowX) : itemWidth);
									}
									else if (itemLeft + itemWidth >= clipLeft && itemLeft + itemWidth <= clipLeft + clipWidth)
									{
										newLeft = clipLeft;
										newWidth = itemLeft + itemWidth - newLeft;
									}
									else
									{
										newLeft = clipLeft;
										newWidth = clipWidth;
									}
									// Height is rounded to three decimals, and areas with no
									// height or width are dropped.
									RectangleF itemArea = new RectangleF((float)newLeft, (float)newTop, (float)newWidth, (float)Math.Round(newHeight, 3));
									if (itemArea.Height > 0f && itemArea.Width > 0f)
									{
										textItem.GetItems().Add(textPageIndex);
										textItem.GetMarkers().Add(itemArea);
									}
								}
							}
						}
					}
					// Layout ends after this slice when the context cannot continue or the frame
					// is not a page. When the image is done, the next image starts right below the
					// slice area.
					if (!context.CanContinueOnNextPage())
					{
						finished = true;
						break;
					}
					if (!(frame is PdfPage2))
					{
						finished = true;
						break;
					}
					if (placed >= imageLimit)
					{
						location = new PointF(area.X, area.Y + area.Height);
						break;
					}
					FlagHolder2 flag = new FlagHolder2();
					// The cache callback can stop the layout before it moves to another page.
					if (this.cache != null)
					{
						this.cache(flag);
					}
					if (flag.Enabled())
					{
						stopped = true;
						break;
					}
					// Moving on gives the next container frame and a new slot. From there on, the
					// image's shifted top is used, and the free height is measured from y 0.
					frame = this.GetParentContainer(frame);
					slotIndex++;
					location.Y = nextLocation.Y;
					if (frame is PdfPage2 && context.GetPageSettings() != null)
					{
						PdfPage2 nextPage = (PdfPage2)frame;
						int nextPageNumber = this.aswd.GetPageTree().IndexOf(nextPage) + 1;
						// Continuation pages apply only the even and odd flags, never the
						// first-page flags, using the 1-based page number.
						nextPage.SetShowHeader((!context.GetPageSettings().HideHeaderOnEvenPages || nextPageNumber % 2 != 0) && (!context.GetPageSettings().HideHeaderOnOddPages || (nextPageNumber & 1) == 0));
						nextPage.SetShowFooter((!context.GetPageSettings().HideFooterOnEvenPages || nextPageNumber % 2 != 0) && (!context.GetPageSettings().HideFooterOnOddPages || (nextPageNumber & 1) == 0));
					}
					available = frame.GetRenderer().GetScaleFactorStyled(0f, context);
					graphics = frame.GetRenderer();
					top = false;
					firstPage = false;
				}
				if (cancelled || stopped || finished)
				{
					break;
				}
				// consumed grows by the finished image's scaled limit, so the link positions of
				// the next image start from its own top.
				consumed += imageLimit;
			}
			if (cancelled || stopped || finished)
			{
				break;
			}
		}
		if (context.GetLayoutInfo() != null && context.AreInternalLinksEnabled())
		{
			for (int linkIndex = 0; linkIndex < context.GetLayoutInfo().GetInternalLinks().Count; linkIndex++)
			{
				PageLayout7 internalLink = (PageLayout7)context.GetLayoutInfo().GetInternalLinks().GetByIndex(linkIndex);
				try
				{
					// Links that got no area, or whose style has a negative anchor index, are
					// skipped. Otherwise one destination is made on the anchor page, and one
					// annotation is added per recorded area on its source page. Exceptions from a
					// single area or link are caught and ignored, so the remaining links are still
					// processed.
					if (internalLink.GetItems().Count > 0 && internalLink.GetStyle().GetAnchorIndex() >= 0)
					{
						PointF origin = internalLink.GetStyle().GetOrigin();
						PdfPage2 targetPage = this.aswd.GetPageTree()[internalLink.GetStyle().GetAnchorIndex()];
						ActionTarget destination = this.aswd.AddPathPointPair(targetPage, origin);
						for (int areaIndex = 0; areaIndex < internalLink.GetItems().Count; areaIndex++)
						{
							RectangleF linkArea = (RectangleF)internalLink.GetAnnotations()[areaIndex];
							PdfPage2 sourcePage = this.aswd.GetPageTree()[(int)internalLink.GetItems()[areaIndex]];
							try
							{
								this.aswd.AddTextBlock(sourcePage, destination, linkArea);
							}
							catch
							{
							}
						}
					}
				}
				catch
				{
				}
			}
		}
		if (useTemplates)
		{
			// After layout, the templates are drawn again with the offset restarted at 0 and the
			// image size and index set for each image. The final clip is passed to every image.
			context.SetOffsetY(0f);
			int drawIndex = -1;
			foreach (ImageSource image in images)
			{
				drawIndex++;
				if (context.GetPageSettings() != null)
				{
					context.GetPageSettings().CurrentImageSize = new Size(image.GetWidth(), image.GetHeight());
					context.GetPageSettings().CurrentImageIndex = drawIndex;
				}
				this.DrawMetafile(image, context, clip);
				context.SetOffsetY(context.GetOffsetY() + image.GetHeight());
			}
		}
		// The per-slot rectangles are copied out in slot order, with empty entries where a slot
		// was padded.
		areas = new RectangleF[pageAreas.Count];
		pageAreas.CopyTo(areas);
		return null;
	}
}
