/*
 * Copies every page of the loaded source document (internalDoc) onto new pages of a separate
 * output document, drawing each source page as one object that is placed and sized by the
 * configured page size, margins, scaling, aspect ratio and alignment. ResizePages does the
 * per-page work and, along the way, records three things: a map from source page objects to new
 * pages, the link destinations it meets and the outline items it meets. After the loop it rewrites
 * those destinations and outlines so they point at the new pages, with coordinates scaled and
 * shifted the same way as the content. Every Save overload and GetDocument runs ResizePages and
 * then the watermark check before writing outputDocument, and Close releases both documents.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
namespace SelectPdf
{
	/// <summary>
	/// Settings are plain properties that are read only when a save or GetDocument call runs, so
	/// they may be set in any order beforehand.
	/// </summary>
	public class PdfResizeManager : PdfManager
	{
		/// <summary>
		/// Target document that receives the resized pages; it is created in the constructor and
		/// written by the Save overloads and GetDocument.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfDocument2 outputDocument;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool allowScale = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool keepAspectRatio = true;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfCustomPageSize pageSize;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfMargins pageMargins;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfPageOrientation pageOrientation;

		/// <summary>
		/// PointF.Empty is (0,0) and means "not set": only then is the alignment applied. An
		/// explicit (0,0) is therefore treated the same as not setting a position.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PointF startPosition;

		/// <summary>
		/// SizeF.Empty means the content is fitted to the new page's own drawable size; any other
		/// value overrides that size when scaling is on.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private SizeF contentSize;

		/// <summary>
		/// When true, each output page copies the source page's size, rotation and orientation
		/// instead of using pageSize and pageOrientation.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool keepOriginalPageSettings;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfHorizontalAlign horizontalAlign = PdfHorizontalAlign.Center;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfVerticalAlign verticalAlign = PdfVerticalAlign.Middle;

		public PdfCustomPageSize PageSize
		{
			get
			{

				return pageSize;
			}
			set
			{
				pageSize = value;
			}
		}

		public PdfMargins PageMargins
		{
			get
			{

				return pageMargins;
			}
			set
			{
				pageMargins = value;
			}
		}

		public PdfPageOrientation PageOrientation
		{
			get
			{

				return pageOrientation;
			}
			set
			{
				pageOrientation = value;
			}
		}

		public PointF StartPosition
		{
			get
			{

				return startPosition;
			}
			set
			{
				startPosition = value;
			}
		}

		public SizeF ContentSize
		{
			get
			{

				return contentSize;
			}
			set
			{
				contentSize = value;
			}
		}

		public bool AllowScale
		{
			get
			{
				return allowScale;
			}
			set
			{
				allowScale = value;
			}
		}

		public bool KeepAspectRatio
		{
			get
			{

				return keepAspectRatio;
			}
			set
			{
				keepAspectRatio = value;
			}
		}

		public PdfHorizontalAlign HorizontalAlign
		{
			get
			{

				return horizontalAlign;
			}
			set
			{
				horizontalAlign = value;
			}
		}

		public PdfVerticalAlign VerticalAlign
		{
			get
			{

				return verticalAlign;
			}
			set
			{
				verticalAlign = value;
			}
		}

		public bool KeepOriginalPageSettings
		{
			get
			{

				return keepOriginalPageSettings;
			}
			set
			{
				keepOriginalPageSettings = value;
			}
		}

		/// <summary>
		/// Defaults are A4, portrait, default margins, no start position and no explicit content
		/// size; the output document is set to normal compression.
		/// </summary>
		public PdfResizeManager()
		{
			internalManagerType = 4;
			pageSize = PdfCustomPageSize.A4;
			pageMargins = new PdfMargins();
			pageOrientation = PdfPageOrientation.Portrait;
			startPosition = PointF.Empty;
			contentSize = SizeF.Empty;
			outputDocument = new PdfDocument2();
			outputDocument.__neba900ea5939c97cf8478f0a().hib(MessageCatalog.Decode(-75755725));
			outputDocument.apns(CompressionLevel2.Normal);
		}

		private void ResizePages()
		{
			// Runs first so the output document's page size, margins and orientation are in place
			// before any page is added.
			ApplyPageSettings();
			List<TreeItemCollection> outlineItems = new List<TreeItemCollection>();
			List<ObjectArray2> destinations = new List<ObjectArray2>();
			// Cache keyed by source page objects; each entry is overwritten below with the new
			// page so destinations can later be retargeted.
			Dictionary<PdfObject2, object> pageMap = internalDoc.apod().GetObjectCache();
			Dictionary<PageBase, object> pageOutlines = internalDoc.BuildObjectIndex();
			Dictionary<PdfObject2, float[]> pageTransforms = new Dictionary<PdfObject2, float[]>();
			int pageCount = 0;
			bool hasOutlines = pageOutlines != null && pageOutlines.Count > 0;
			float scaleX = 1f;
			float scaleY = 1f;
			float offsetX = 0f;
			float outlineOffsetX = 0f;
			float offsetY = 0f;
			float outlineOffsetY = 0f;
			foreach (InternalPage sourcePage in internalDoc.GetPages())
			{
				// Casts each renderer element to SerializableNode, so an element of any other type
				// throws InvalidCastException before the page is copied.
				foreach (object element in sourcePage.GetRenderer())
				{
					_ = (SerializableNode)element;
				}
				PdfPage3 sourceNode = sourcePage.BuildDocumentNode();
				bool scale = allowScale;
				PointF position = startPosition;
				PdfPage4 page;
				if (keepOriginalPageSettings)
				{
					PageLayout5 layout = new PageLayout5();
					RectangleF cropBox = sourcePage.GetCropBox();
					// With a crop box, the content is shifted by the negative crop origin and
					// scaling is switched off, so the cropped area is drawn at its own size from
					// the page origin.
					if (cropBox != RectangleF.Empty)
					{
						layout.Size(new SizeF(cropBox.Width - cropBox.X, cropBox.Height - cropBox.Y));
						position = new PointF(0f - cropBox.X, 0f - cropBox.Y);
						scale = false;
					}
					else
					{
						layout.Size(sourcePage.__n2233a72ebfd72adeb1235ea9());
					}
					layout.SetMarginsAll(pageMargins.nativeMargins.agmq(), pageMargins.nativeMargins.agmt(), pageMargins.nativeMargins.agmr(), pageMargins.nativeMargins.agms());
					layout.PaperSource(sourcePage.GetRotation());
					// Orientation follows the source page's proportions: narrower than tall gives
					// portrait, anything else (square included) gives landscape.
					layout.Orientation((sourcePage.__n2233a72ebfd72adeb1235ea9().Width < sourcePage.__n2233a72ebfd72adeb1235ea9().Height) ? Orientation.Portrait : Orientation.Landscape);
					page = outputDocument.GetPdfaContext().apqk(layout);
				}
				else
				{
					page = outputDocument.GetPdfaContext().apqn();
				}
				if (position == PointF.Empty)
				{
					position = new PointF(0f, 0f);
				}
				// Both sizes start as the new page's drawable size. targetSize becomes the size
				// the content is drawn at, and availableSize stays the box it is aligned within.
				SizeF targetSize = page.GetCurrentRecord().aonm();
				SizeF availableSize = page.GetCurrentRecord().aonm();
				if (!scale)
				{
					targetSize = sourceNode.GetSize();
					availableSize = sourceNode.GetSize();
				}
				else
				{
					if (contentSize != SizeF.Empty)
					{
						targetSize = contentSize;
						availableSize = contentSize;
					}
					// Fits inside the box with the smaller ratio. For example, a 400x200 source in
					// a 600x600 box gives ratios 1.5 and 3, so it is drawn at 600x300, truncated
					// to whole units.
					if (keepAspectRatio)
					{
						float ratioX = targetSize.Width / sourceNode.GetWidth();
						float ratioY = targetSize.Height / sourceNode.GetHeight();
						float ratio = Math.Min(ratioX, ratioY);
						targetSize = new SizeF((int)(sourceNode.GetWidth() * ratio), (int)(sourceNode.GetHeight() * ratio));
					}
				}
				// Alignment only matters when the content is scaled with kept proportions and no
				// start position was given; Left and Top keep 0. In the 600x300 example, Middle
				// gives Y = (600 - 300) / 2 = 150.
				if (startPosition == PointF.Empty & scale && keepAspectRatio)
				{
					if (horizontalAlign == PdfHorizontalAlign.Center)
					{
						position.X = (availableSize.Width - targetSize.Width) / 2f;
					}
					else if (horizontalAlign == PdfHorizontalAlign.Right)
					{
						position.X = availableSize.Width - targetSize.Width;
					}
					if (verticalAlign == PdfVerticalAlign.Middle)
					{
						position.Y = (availableSize.Height - targetSize.Height) / 2f;
					}
					else if (verticalAlign == PdfVerticalAlign.Bottom)
					{
						position.Y = availableSize.Height - targetSize.Height;
					}
				}
				scaleX = targetSize.Width / sourceNode.GetWidth();
				scaleY = targetSize.Height / sourceNode.GetHeight();
				// Converts the top-down position into bottom-up PDF coordinates for the links.
				// With a page height of 842, Y 150 and a drawn height of 300, offsetY is the
				// bottom margin plus 842 - 450 = 392.
				offsetX = pageMargins.Left + position.X;
				outlineOffsetX = position.X;
				outlineOffsetY = position.Y;
				offsetY = pageMargins.Bottom + page.GetCurrentRecord().aonm().Height - (position.Y + targetSize.Height);
				// Draws the whole source page as one object at position and targetSize on the new
				// page.
				page.GetCurrentRecord().aonl(sourceNode, position, targetSize);
				pageMap[((ISource)sourcePage).Provide()] = page;
				pageTransforms[((ISource)sourcePage).Provide()] = new float[] { offsetX, offsetY, scaleX, scaleY };
				pageCount++;
				if (hasOutlines)
				{
					// Outline items are gathered only for pages that have an entry in the outline
					// index; pages without one add nothing.
					List<object> outlines = (!pageOutlines.ContainsKey(sourcePage)) ? null : (pageOutlines[sourcePage] as List<object>);
					if (outlines != null)
					{
						CollectOutlineItems(outlines, outlineItems);
					}
				}
				// Copies the page's child objects and appends link destinations to the list, which
				// RelocateDestinations later retargets.
				page.ApplyChildren(internalDoc, sourcePage, destinations);
				ObjectArray2 annotations = new ObjectArray2();
				if (page.GetDocumentNode().ContainsKey2(MessageCatalog.Decode(-75575491)))
				{
					annotations = (page.GetDocumentNode().GetValue(MessageCatalog.Decode(-75575491)) as ObjectArray2);
				}
				// Each annotation rectangle holds four numbers: x and y of one corner, then x and
				// y of the other. Each number is replaced in place through RemoveAt then Insert at
				// the same index, which keeps the order of the entries.
				for (int j = 0; j < annotations.GetCount(); j++)
				{
					PropertyBag3 annotation = (DocumentWriter2.UnwrapIndirect(annotations[j]) as PropertyBag3);
					ObjectArray2 rect = annotation.GetValue(MessageCatalog.Decode(-75575781)) as ObjectArray2;
					annotation.GetValue(MessageCatalog.Decode(-75527467));
					float left = (rect[0] as NumericValue).FloatValue() * scaleX + offsetX;
					rect.RemoveAt(0);
					rect.Insert(0, new NumericValue(left));
					float bottom = (rect[1] as NumericValue).FloatValue() * scaleY + offsetY;
					rect.RemoveAt(1);
					rect.Insert(1, new NumericValue(bottom));
					float right = (rect[2] as NumericValue).FloatValue() * scaleX + offsetX;
					rect.RemoveAt(2);
					rect.Insert(2, new NumericValue(right));
					float top = (rect[3] as NumericValue).FloatValue() * scaleY + offsetY;
					rect.RemoveAt(3);
					rect.Insert(3, new NumericValue(top));
				}
			}
			RelocateDestinations(pageMap, pageTransforms, destinations, offsetX, offsetY, scaleX, scaleY);
			if (hasOutlines)
			{
				// Outline relocation runs after all pages exist, so every outline target is
				// already mapped to a new page.
				RelocateOutlines(internalDoc, outlineItems, pageCount, pageOutlines, outlineOffsetX, outlineOffsetY, scaleX, scaleY);
				outputDocument.GetPageLabels().GetContext().SetDocument(outputDocument);
			}
			outlineItems.Clear();
			destinations.Clear();
			pageMap = null;
		}

		/// <summary>
		/// Flattens the per-page outline list into items and throws if any entry is not a
		/// TreeItemCollection. A null source adds nothing.
		/// </summary>
		private void CollectOutlineItems(List<object> source, List<TreeItemCollection> items)
		{
			if (source != null)
			{
				foreach (object entry in source)
				{
					TreeItemCollection item = entry as TreeItemCollection;
					if (item == null)
					{
						throw new Exception(MessageCatalog.Decode(-75593338));
					}
					items.Add(item);
				}
			}
		}

		/// <summary>
		/// Points each collected destination at the page that replaced its source page, then scales
		/// and shifts its coordinates with the offsets and scales of the page it points at, or with
		/// the given ones when that page has none in pageTransforms.
		/// </summary>
		private void RelocateDestinations(Dictionary<PdfObject2, object> pageMap, Dictionary<PdfObject2, float[]> pageTransforms, List<ObjectArray2> destinations, float offsetX, float offsetY, float scaleX, float scaleY)
		{
			ParameterSlot emptySlot = new ParameterSlot();
			float[] fallback = new float[] { offsetX, offsetY, scaleX, scaleY };
			for (int i = 0; i < destinations.Count; i++)
			{
				ObjectArray2 destination = destinations[i];
				if (destination == null)
				{
					continue;
				}
				// A mapped source page is swapped for a reference to its new page. If the mapped
				// value is null or not a PageBase, an empty slot is put in its place. Unmapped
				// targets are left unchanged.
				float[] transform = null;
				if (destination[0] is ValueReference)
				{
					PropertyBag3 target = (destination[0] as ValueReference).GetValue() as PropertyBag3;
					if (target != null)
					{
						pageTransforms.TryGetValue(target, out transform);
					}
					if (target != null && pageMap.ContainsKey(target) && pageMap[target] != null)
					{
						PageBase page = pageMap[target] as PageBase;
						destination.RemoveAt(0);
						if (page != null)
						{
							ValueReference reference = new ValueReference(page);
							destination.Insert(0, reference);
						}
						else
						{
							destination.Insert(0, emptySlot);
						}
					}
					else if (target != null && pageMap.ContainsKey(target) && pageMap[target] == null)
					{
						destination.RemoveAt(0);
						destination.Insert(0, emptySlot);
					}
				}
				transform = transform ?? fallback;
				// Coordinates are changed only for the one fit type named by the decoded string,
				// compared in upper case; other fit types keep their numbers.
				PdfName fitName = (destination[1] as PdfName);
				if (!(fitName != null) || !(fitName.GetName().ToUpper() == MessageCatalog.Decode(-75577168)))
				{
					continue;
				}
				// Entries 2 and 3 are x and y; each is updated only when it is numeric, so a
				// non-numeric entry stays as it is.
				if (destination[2] is NumericValue)
				{
					float value = (destination[2] as NumericValue).FloatValue() * transform[2] + transform[0];
					destination.RemoveAt(2);
					destination.Insert(2, new NumericValue(value));
				}
				if (destination[3] is NumericValue)
				{
					float value2 = (destination[3] as NumericValue).FloatValue() * transform[3] + transform[1];
					destination.RemoveAt(3);
					destination.Insert(3, new NumericValue(value2));
				}
			}
		}

		/// <summary>
		/// Rebuilds the source outline tree under the output document's outline root with a
		/// depth-first walk. The walk uses an explicit stack of cursors, each holding a list, an
		/// index into it and the parent that new copies go under.
		/// </summary>
		private void RelocateOutlines(PdfDocument3 sourceDocument, List<TreeItemCollection> pageItems, int pageCount, Dictionary<PageBase, object> pageOutlines, float offsetX, float offsetY, float scaleX, float scaleY)
		{
			TreeItemCollection parent = outputDocument.GetPageLabels();
			TreeItemCollection node = sourceDocument.GetPageLabels();
			List<string> addedTitles = null;
			if (node != null)
			{
				if (parent == null)
				{
					parent = new TreeItemCollection();
					// Creates the output outline root when none exists and registers it in the
					// document catalog under the decoded key.
					outputDocument.apoe().SetEntry(MessageCatalog.Decode(-75568410), new ValueReference(parent));
				}
				Stack<InternalDocument.NodeCursor> stack = new Stack<InternalDocument.NodeCursor>();
				InternalDocument.NodeCursor cursor = new InternalDocument.NodeCursor(parent, node.GetChildren());
				// When the source's mqo() count differs from pageCount, the walk starts from the
				// collected per-page items instead of the root's children, and titles already
				// added are tracked to skip duplicates.
				if (sourceDocument.GetPages().mqo() != pageCount)
				{
					cursor = new InternalDocument.NodeCursor(parent, pageItems);
					addedTitles = new List<string>();
				}
				while (true)
				{
					// When a list is used up, cursors are popped until one with items left is
					// found or the stack is empty. The walk ends when nothing remains.
					if (cursor.apop >= cursor.apor.Count)
					{
						if (stack.Count > 0)
						{
							cursor = stack.Pop();
							while (cursor.apop == cursor.apor.Count && stack.Count > 0)
							{
								cursor = stack.Pop();
							}
							parent = cursor.apoq;
						}
						if (cursor.apop >= cursor.apor.Count)
						{
							break;
						}
					}
					node = cursor.apor[cursor.apop];
					// Copies a per-page item once per title, keeping alignment, fill and a
					// destination whose point is scaled and shifted like the page content.
					if (pageItems.Contains(node) && addedTitles != null && !addedTitles.Contains((node as ControlNode).__n5edec168a6aea671547d0935()))
					{
						ControlNode source = node as ControlNode;
						ControlNode copy = parent.AddItem(source.__n5edec168a6aea671547d0935());
						copy.Alignment(source.Alignment());
						copy.Fill(source.Fill());
						PdfDestination2 sourceDestination = source.Content();
						PageBase sourceTarget = sourceDestination.Destination();
						PageBase target = (sourceDocument.apod().GetObjectCache()[((ISource)sourceTarget).Provide()] as PageBase);
						PointF location = sourceDestination.Location();
						location.X = location.X * scaleX + offsetX;
						location.Y = location.Y * scaleY + offsetY;
						copy.Content(new PdfDestination2(target, location));
						parent = copy;
						addedTitles.Add(copy.__n5edec168a6aea671547d0935());
					}
					else
					{
						ControlNode item = node as ControlNode;
						PdfDestination2 itemDestination = item.Content();
						// With matching counts, every item is copied and its extra entry under the
						// decoded key is kept. If the destination's page is not in the object
						// cache, that entry is removed from the copy and no destination is set.
						if (sourceDocument.GetPages().mqo() == pageCount)
						{
							ControlNode copy = parent.AddItem(item.__n5edec168a6aea671547d0935());
							if (item.GetProperties().ContainsKey2(MessageCatalog.Decode(-75685348)))
							{
								copy.GetProperties().SetEntry(MessageCatalog.Decode(-75685348), item.GetProperties().GetValue(MessageCatalog.Decode(-75685348)));
							}
							copy.Alignment(item.Alignment());
							copy.Fill(item.Fill());
							if (itemDestination != null)
							{
								PageBase sourceTarget = itemDestination.Destination();
								if (sourceDocument.apod().GetObjectCache().ContainsKey(sourceTarget.GetDocumentNode()) && sourceDocument.apod().GetObjectCache()[sourceTarget.GetDocumentNode()] != null)
								{
									PageBase target = (sourceDocument.apod().GetObjectCache()[sourceTarget.GetDocumentNode()] as PageBase);
									if (target != null)
									{
										PointF location = itemDestination.Location();
										location.X = location.X * scaleX + offsetX;
										location.Y = location.Y * scaleY + offsetY;
										copy.Content(new PdfDestination2(target, location));
									}
								}
								else
								{
									copy.GetProperties().Remove(MessageCatalog.Decode(-75685348));
								}
							}
							parent = copy;
						}
						else if (itemDestination != null && itemDestination.Destination() != null && sourceDocument.GetPages().mqn(itemDestination.Destination()) < pageCount && sourceDocument.apod().GetObjectCache().ContainsKey(itemDestination.Destination().GetDocumentNode()) && sourceDocument.apod().GetObjectCache()[itemDestination.Destination().GetDocumentNode()] != null)
						{
							PageBase sourceTarget = itemDestination.Destination();
							PageBase target = (sourceDocument.apod().GetObjectCache()[sourceTarget.GetDocumentNode()] as PageBase);
							ControlNode copy = parent.AddItem(item.__n5edec168a6aea671547d0935());
							if (item.GetProperties().ContainsKey2(MessageCatalog.Decode(-75685348)))
							{
								copy.GetProperties().SetEntry(MessageCatalog.Decode(-75685348), item.GetProperties().GetValue(MessageCatalog.Decode(-75685348)));
							}
							if (target != null)
							{
								copy.Alignment(item.Alignment());
								copy.Fill(item.Fill());
								PointF location = itemDestination.Location();
								location.X = location.X * scaleX + offsetX;
								location.Y = location.Y * scaleY + offsetY;
								copy.Content(new PdfDestination2(target, location));
								parent = copy;
							}
						}
					}
					// The index advances before any descent, so after the stack is popped the walk
					// resumes at the next sibling. Children are added under the copy just made,
					// which is held in parent.
					cursor.apop++;
					if (node.CountChildren() > 0)
					{
						stack.Push(cursor);
						cursor = new InternalDocument.NodeCursor(parent, node.GetChildren());
					}
					else
					{
						// A leaf resets parent to the cursor's own parent so the next sibling is
						// added at the same level.
						parent = cursor.apoq;
					}
				}
				if (addedTitles != null)
				{
					addedTitles.Clear();
				}
			}
		}

		/// <summary>
		/// The orientation only takes the two values: anything other than Portrait becomes
		/// landscape.
		/// </summary>
		private void ApplyPageSettings()
		{
			PageLayout5 layout = outputDocument.GetPageSize();
			layout.Size(new SizeF(pageSize.Width, pageSize.Height));
			outputDocument.GetPageSize().SetMarginsAll(pageMargins.nativeMargins.agmq(), pageMargins.nativeMargins.agmt(), pageMargins.nativeMargins.agmr(), pageMargins.nativeMargins.agms());
			outputDocument.GetPageSize().Orientation((pageOrientation == PdfPageOrientation.Portrait) ? Orientation.Portrait : Orientation.Landscape);
		}

		public override byte[] Save()
		{
			ResizePages();
			AddWatermarkIfRequired();
			byte[] array = null;
			MemoryStream memoryStream = new MemoryStream();
			try
			{
				outputDocument.__na1cc9dd3b30a435ea1c4fbe0(memoryStream);
				// GetBuffer can be longer than the written data, so only Length bytes are copied.
				array = new byte[memoryStream.Length];
				Array.Copy(memoryStream.GetBuffer(), array, array.Length);
				return array;
			}
			catch (ThreadAbortException)
			{
				return array;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910937) + ex.Message);
			}
			finally
			{
				memoryStream.Dispose();
			}
		}

		public override void Save(Stream stream)
		{
			ResizePages();
			AddWatermarkIfRequired();
			try
			{
				outputDocument.__na1cc9dd3b30a435ea1c4fbe0(stream);
			}
			catch (ThreadAbortException)
			{
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910937) + ex.Message);
			}
		}

		public override PdfDocument GetDocument()
		{
			ResizePages();
			AddWatermarkIfRequired();
			PdfDocument result = null;
			MemoryStream memoryStream = new MemoryStream();
			try
			{
				outputDocument.__na1cc9dd3b30a435ea1c4fbe0(memoryStream);
				memoryStream.Position = 0L;
				// The output document is reopened from the start of the stream with the first
				// non-empty of the two strings from apnu(), or with none when both are empty.
				if (!string.IsNullOrEmpty(outputDocument.apnu().afbe()))
				{
					return new PdfDocument(memoryStream, outputDocument.apnu().afbe());
				}
				if (!string.IsNullOrEmpty(outputDocument.apnu().afbf()))
				{
					return new PdfDocument(memoryStream, outputDocument.apnu().afbf());
				}
				return new PdfDocument(memoryStream);
			}
			catch (ThreadAbortException)
			{
				return result;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910993) + ex.Message);
			}
		}

		public override void Save(string fileName)
		{
			ResizePages();
			AddWatermarkIfRequired();
			try
			{
				outputDocument.apns(fileName);
			}
			catch (ThreadAbortException)
			{
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910937) + ex.Message);
			}
		}

		/// <summary>
		/// Releases the output document first and then the source. Any failure is replaced by one
		/// generic PdfDocumentException, and the original message is dropped.
		/// </summary>
		public override void Close()
		{
			try
			{
				outputDocument.apns();
				internalDoc.apns();
			}
			catch (ThreadAbortException)
			{
			}
			catch (Exception)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75911083));
			}
		}

		/// <summary>
		/// Without a license key the watermark is always wanted. With a key, a Limited license
		/// throws once the current time is past GetIssuedAt(), and only a Trial kind keeps the
		/// watermark.
		/// </summary>
		private void AddWatermarkIfRequired()
		{
			bool addWatermark = true;
			if (!string.IsNullOrEmpty(GlobalProperties.LicenseKey))
			{
				ReceiptRecord license = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
				if (license.GetStatus() == LicenseType.Limited && DateTime.Now.CompareTo(license.GetIssuedAt()) > 0)
				{
					throw new HtmlToPdfException(MessageCatalog.Decode(-75753811));
				}
				addWatermark = (license.GetKind() == Tx170_.Trial);
			}
			// Any error while watermarking is swallowed, so saving goes on without it.
			try
			{
				if (outputDocument.GetPdfaValidationCount() > 0 && addWatermark)
				{
					AddWatermark(outputDocument, MessageCatalog.Decode(-75753917));
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Writes the text once per page in red 14-point bold Helvetica, centred in a strip that
		/// spans the page width minus the left and right margins, starts at half the height left
		/// after removing the top and bottom margins, and is one line high.
		/// </summary>
		private void AddWatermark(PdfDocument2 document, string text)
		{
			if (text == null || text == string.Empty)
			{
				throw new ArgumentNullException(MessageCatalog.Decode(-75910771));
			}
			MeasuredText font = new StandardFontMetrics(Standard14Font.Helvetica, 14f, FontStyle2.Bold);
			Paragraph2 format = new Paragraph2();
			format.icv(TextAlignment.Center);
			foreach (PdfPage4 page in document.GetPdfaContext())
			{
				float width = page.__n2233a72ebfd72adeb1235ea9().Width - document.GetPageSize().Margins().acfc() - document.GetPageSize().Margins().acfe();
				float height = page.__n2233a72ebfd72adeb1235ea9().Height - document.GetPageSize().Margins().acfd() - document.GetPageSize().Margins().acff();
				RectangleF rectangle = new RectangleF(0f, height / 2f, width, font.MeasureHeight());
				page.GetCurrentRecord().aonl(text, font, ColorBrushCache.GetRed(), rectangle, format);
			}
		}
	}
}
