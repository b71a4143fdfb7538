/*
 * Places a sequence of images, metafiles or bitmaps, onto document pages, or, when renderMode
 * matches a fixed value, draws a source document read from two working files under basePath and
 * rebuilds its links, bookmarks, headings and form fields from a text layout description. In the
 * image path each placement's PlacedItem feeds the next, so later images continue below the
 * previous one or start on a fresh page. In the layout path RenderHtml fills the shared links,
 * titles, pendingTitles and textBlocks lists, then ApplyPendingItems, ApplyAnnotations and
 * ArrangeRegions consume them. Flags such as Paused, SinglePage, FitMode and AutoFit must be set
 * before a Render call, because they are only read while it runs.
 */
using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Globalization;
using System.Drawing.Imaging;

namespace Select.Pdf
{
	/// <summary>
	/// Holds the inputs of one placement run. Dispose disposes every image it was given, so the
	/// renderer owns those images once constructed.
	/// </summary>
	[SuppressMessage("Microsoft.Design", "CA1063:ImplementIDisposableCorrectly")]
	internal sealed class PageRenderer : IDisposable
	{

		/// <summary>
		/// When true, RenderHtml sorts the titles by level and afterwards builds a heading tree
		/// from them on the drawn pages.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool paused;
		/// <summary>
		/// When true, RenderHtml lets Layout() count and insert leading pages before the drawn
		/// content and then build onto them.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool singlePage;
		/// <summary>
		/// NoScale keeps the level read from title rows. Any other mode forces it to 0, and with
		/// more than one source page a new outputDocument is created.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PageFit fitMode;
		/// <summary>
		/// When true, the finally block of RenderHtml deletes the whole parent directory of
		/// basePath, recursively.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool hasLinks;
		/// <summary>
		/// Its PageCount() is the number of leading pages inserted before the drawn content. Page
		/// indexes for links, titles and fields are offset by it.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ChartLabelStyles layout = new ChartLabelStyles();
		/// <summary>
		/// Copied into a float array for metafile drawing, so its elements must be floats or
		/// ArrayList.CopyTo throws. A count above one also selects the multipage branch in Render.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ArrayList overlays;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ArrayList headers;
		/// <summary>
		/// Collects PositionedLabel entries from link and bookmark rows. Each one's font name holds
		/// the 1-based page number as text, which is matched against the page being drawn.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ArrayList links = new ArrayList();
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ArrayList videoItems;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ArrayList audioItems;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ArrayList flashItems;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ArrayList taggedItems;
		/// <summary>
		/// Headings gathered from bookmark fragments and title rows. A title's GetTitle holds the
		/// fragment name that later rows and link labels are matched against.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<HeadingNode> titles = new List<HeadingNode>();
		/// <summary>
		/// Bookmark rows without the fragment marker. They are only applied onto matching titles by
		/// ApplyPendingItems, after all rows are parsed.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<HeadingNode> pendingTitles = new List<HeadingNode>();
		/// <summary>
		/// One entry per form field record. ApplyAnnotations reads the page index back through
		/// GetFontSize, the id through GetText, read-only through GetIsBold and checked through
		/// GetIsItalic.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<TextBlockInfo> textBlocks = new List<TextBlockInfo>();
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Image[] images;
		/// <summary>
		/// Starting position for the first placement in the positioned Render overload and for the
		/// first drawn page in RenderHtml.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PointF scrollOffset;
		/// <summary>
		/// Zero means unset, so RenderMetafile only configures scaling when it is positive. The
		/// setter accepts only values in (0, 1].
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float zoom;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Stream sourceStream;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool autoFit;
		/// <summary>
		/// Recorded after an image Render only when pageWidth was given and the document scales to
		/// points.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float pageHeight;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float pageWidth;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PlacedItem lastResult;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool duplex;
		/// <summary>
		/// When true, each following image is placed at the top of a newly added page instead of
		/// continuing below the previous one.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal bool isCompact;
		/// <summary>
		/// Allocated only when AutoFit is on, with one slot per source page. ArrangeRegions reads
		/// it, so it must only run after RenderHtml has filled it.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PlacedItem[] pageResults;
		/// <summary>
		/// Passed to every metafile drawing as its dpi. It defaults to 100.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private long resolution = 100;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool visible = true;
		/// <summary>
		/// Prefix for the two working files RenderHtml reads and deletes. Its parent directory is
		/// removed when HasLinks is set.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string basePath = String.Empty;
		/// <summary>
		/// Compared against a fixed string by every Render overload to choose the layout path over
		/// the image path.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string renderMode = String.Empty;
		/// <summary>
		/// Relative link and bookmark targets are resolved against this. If it can't be parsed,
		/// Uri.TryCreate leaves the base null.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal string baseUri = String.Empty;
		/// <summary>
		/// Set only when a fit mode builds a fresh document. Render(PdfDocument2, FlagSet3) returns
		/// it in place of the input document.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfDocument2 outputDocument;


		/// <summary>
		/// Only stores the lists. Note that annotations become headers and pages become overlays.
		/// </summary>
		public PageRenderer(Image[] images,
			ArrayList pages,
			ArrayList annotations,
			ArrayList video,
			ArrayList audio,
			ArrayList flash,
			ArrayList tagged)
		{
			this.images = images;
			headers = annotations;
			overlays = pages;
			videoItems = video;
			audioItems = audio;
			flashItems = flash;
			taggedItems = tagged;
		}
		/// <summary>
		/// Same as the main constructor, plus a page width. A positive width makes the image Render
		/// record pageHeight and clear visible.
		/// </summary>
		internal PageRenderer(Image[] images,
			ArrayList pages,
			ArrayList annotations,
			ArrayList video,
			ArrayList audio,
			float pageWidth,
			ArrayList flash,
			ArrayList tagged)
		: this(images, pages, annotations, video, audio, flash, tagged)
		{
			this.pageWidth = pageWidth;
		}
		/// <summary>
		/// Leaves audio, flash and tagged items null. RenderMetafile passes those nulls on
		/// unchanged.
		/// </summary>
		public PageRenderer(Image[] images,
			ArrayList pages,
			ArrayList annotations,
			ArrayList video)
		{
			this.images = images;
			headers = annotations;
			overlays = pages;
			videoItems = video;
		}
		internal PageRenderer(Image[] images,
			ArrayList pages,
			ArrayList annotations,
			ArrayList video,
			float pageWidth)
		: this(images, pages, annotations, video)
		{
			this.pageWidth = pageWidth;
		}

		/// <summary>
		/// Leaves images null, so the image path of Render throws unless renderMode selects the
		/// layout path.
		/// </summary>
		public PageRenderer(Stream pdf)
		{
			sourceStream = pdf;
		}

		public PageRenderer() { }

		internal bool Paused()
		{
			return paused;
		}

		internal void Paused(bool value)
		{
			paused = value;
		}

		internal bool SinglePage()
		{
			return singlePage;
		}

		internal void SinglePage(bool value)
		{
			singlePage = value;
		}


		internal ChartLabelStyles Layout()
		{
			return layout;
		}

		internal void Layout(ChartLabelStyles value)
		{
			layout = value;
		}

		internal bool Duplex()
		{
			return duplex;
		}

		internal void Duplex(bool value)
		{
			duplex = value;
		}

		internal ArrayList Overlays()
		{
			return overlays;
		}

		internal ArrayList Headers()
		{
			return headers;
		}

		internal bool Visible()
		{
			return visible;
		}

		internal bool AutoFit()
		{
			return autoFit;
		}

		internal void AutoFit(bool value)
		{
			autoFit = value;
		}

		internal float PageHeight()
		{
			return pageHeight;
		}

		/// <summary>
		/// Throws if no images were given or the array is empty.
		/// </summary>
		public System.Drawing.Image FirstImage()
		{
			return images[0];
		}

		public System.Drawing.Image[] PageImages()
		{
			return images;
		}

		public void Resolution(long value)
		{
			resolution = value;
		}

		public System.Drawing.PointF ScrollOffset()
		{
			return scrollOffset;
		}

		public void ScrollOffset(System.Drawing.PointF value)
		{
			scrollOffset = value;
		}

		public float Zoom()
		{
			return zoom;
		}

		public void Zoom(float value)
		{
			// For example, 0.5 is stored, while 0, a negative value or 1.5 throws a FontException.
			if (value > 0 && value <= 1)
			{
				zoom = value;
			}
			else
			{
				throw new FontException(StringResolver.Decode(-75617382));
			}
		}

		internal PlacedItem LastResult()
		{
			return lastResult;
		}

		internal PageFit FitMode()
		{
			return fitMode;
		}

		internal void FitMode(PageFit value)
		{
			fitMode = value;
		}

		internal bool HasLinks()
		{
			return hasLinks;
		}

		internal void HasLinks(bool value)
		{
			hasLinks = value;
		}


		/// <summary>
		/// Deletes only when the file is present. RenderHtml calls this right after reading the
		/// layout file and again in its finally block, so a second call simply finds nothing.
		/// </summary>
		private void DeleteFile(string path)
		{
			if (File.Exists(path))
			{
				File.Delete(path);
			}
		}

		public void Render(PdfDocument2 document)
		{
			FlagSet3 dueObj;
			PdfPage4 page;

			// Layout mode draws onto the document's existing first page. The image path instead
			// appends a new page and places the images there.
			if (renderMode == StringResolver.Decode(-75754279))
			{
				dueObj = new FlagSet3();
				page = document.GetPdfaContext()[0];
				RenderHtml(page, dueObj);
				return;
			}

			dueObj = new FlagSet3();
			PdfPage4 jvObject = document.GetPdfaContext().Add();
			Render(jvObject, dueObj);
		}

		internal PdfDocument2 Render(PdfDocument2 document, FlagSet3 options)
		{
			// Always takes the layout path, whatever renderMode holds. The document is returned
			// unchanged unless a fit mode replaced it with outputDocument.
			RenderHtml(document.GetPdfaContext()[0], options);
			return outputDocument == null ? document : outputDocument;
		}

		public void Render(DocumentCanvas page, ImageDescriptor options)
		{
			if (page == null) {
				throw new FontException(StringResolver.Decode(-75617447));
			}

			// A null options argument is replaced by a default ImageDescriptor, so later code
			// never sees null here.
			options = options == null ? new ImageDescriptor() : options;
			if (renderMode == StringResolver.Decode(-75754279))
			{
				RenderHtml(page, options);
				return;
			}

			if (images == null)
			{
				throw new FontException(StringResolver.Decode(-75617436));
			}

			PlacedItem resultArea = null;
			FlagSet3 pdfOptions = options as FlagSet3;
			// Compact placement is also pushed into the PDF options, so the drawing objects see it
			// too.
			if (isCompact && pdfOptions != null){
				pdfOptions.IsCompact = true;
			}

			// Only the first image lands on the given page. Every later image consults the
			// previous result, and its branches run only when the previous placement's height fits
			// within the current page's client height.
			foreach (Image img in images)
			{
				if (resultArea != null)
				{
					SizeF pageSize = resultArea.Bounds().Size;
					if (pageSize.Height <= page.GetClientSize().Height) {
						// Continues on the page where the previous placement ended. With several
						// overlays and several images, compact mode starts each image on a new
						// page at its origin.
						page = resultArea.Target();

						//check if it's multipage document and copy into the new doc
						if (Overlays().Count > 1 && images.Length > 1) {
							if (isCompact) {
								page = resultArea.Target().GetDocument().GetPageList().AddPage();
								if (img is System.Drawing.Imaging.Metafile) {
									resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, page, RectangleF.Empty, options, resolution);
								} else {
									resultArea = RenderBitmap((System.Drawing.Bitmap)img, page, RectangleF.Empty, options);
								}
								continue;
							}
							// Non-compact multipage placement starts at the previous height with
							// the client width and zero height. For example, a previous height of
							// 320 starts the next image at y = 320.
							if (img is System.Drawing.Imaging.Metafile) {
								resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, page, new RectangleF(0, resultArea.Bounds().Size.Height, page.GetClientSize().Width, 0), options, resolution);
							} else {
								resultArea = RenderBitmap((System.Drawing.Bitmap)img, page, new RectangleF(0, resultArea.Bounds().Size.Height, page.GetClientSize().Width, 0), options);
							}
							continue;
						} else {
							//check if extend the content on first page or to be placed on second
							if (!isCompact) {
								// With a single overlay, non-compact placement starts 4 units
								// above the previous height. A previous height of 300 gives y =
								// 296, while compact mode again adds a page.
								if (img is System.Drawing.Imaging.Metafile) {
									resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, page, new RectangleF(0, resultArea.Bounds().Size.Height - 4, page.GetClientSize().Width, 0), options, resolution);
								} else {
									resultArea = RenderBitmap((System.Drawing.Bitmap)img, page, new RectangleF(0, resultArea.Bounds().Size.Height - 4, page.GetClientSize().Width, 0), options);
								}
							} else {
								page = resultArea.Target().GetDocument().GetPageList().AddPage();
								if (img is System.Drawing.Imaging.Metafile) {
									resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, page, RectangleF.Empty, options, resolution);
								} else {
									resultArea = RenderBitmap((System.Drawing.Bitmap)img, page, RectangleF.Empty, options);
								}
							}
							continue;
						}
					}
				}

				//print on the current page
				if (img is System.Drawing.Imaging.Metafile && resultArea == null)
				{
					// For a first metafile, when the root document scales to points the state is
					// pushed and scaled by 0.75, so a 400 wide drawing occupies 300. The scale is
					// reset and the state restored afterwards.
					RenderContext oldScale = null;
					if (page is PdfPage4 && (page as PdfPage4).GetRootContent().GetSettings().ScaleToPoints()) {
						oldScale = page.GetCurrentRecord().PushState();
						page.GetCurrentRecord().ApplyScale(0.75f, 0.75f);
					}
					resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, page, RectangleF.Empty, options, resolution);
					if (page is PdfPage4 && (page as PdfPage4).GetRootContent().GetSettings().ScaleToPoints() && oldScale != null) {
						page.GetCurrentRecord().ApplyScale(1f, 1f);
						page.GetCurrentRecord().RestoreState(oldScale);
					}
				}
				else
				{
					resultArea = RenderBitmap((System.Drawing.Bitmap)img, page, RectangleF.Empty, options);
				}				
			}

			// Only for pages of a PdfDocument2 that scales to points: with a page width set, the
			// last result's height becomes pageHeight and visible turns false. lastResult is kept
			// either way.
			if (page is PdfPage4 && (page as PdfPage4).GetDocument().GetOwner() is PdfDocument2 && (page as PdfPage4).GetDocument().GetOwner().GetSettings().ScaleToPoints()) {				
				if (pageWidth > 0) {
					pageHeight = resultArea.Bounds().Height;
					visible = false;
				} else {
					visible = true;
				}
				lastResult = resultArea;
			}

			//fix sub items coordinates if object split in more pages
			Dictionary<int, List<TextLabel>> toMove = new Dictionary<int, List<TextLabel>>();
			//get the base pdf page
			PdfDocument2 basePage = (page as PdfPage4).GetRootContent();
																					
			// Gives destinations to video link rectangles that lack one. For each, pages are
			// scanned in order, with annotations scanned backwards, looking for a TextLabel with
			// the same text; labels moved earlier are looked up in toMove first.
			if (basePage != null && videoItems != null && videoItems.Count > 0) {
				foreach (PdfPage4 pdfPg in basePage.GetPdfaContext()) 
				{
					for (int j = 0; j < pdfPg.EnsureAnnotations().Count(); j++) {
						if (pdfPg.EnsureAnnotations()[j] is LabeledRect) 
						{
							LabeledRect vid = pdfPg.EnsureAnnotations()[j] as LabeledRect;
							if (vid.GetDestination() == null) {
								float delta = 0;
								// The loop stops as soon as a destination is set. Otherwise delta
								// grows by each scanned page's clip height, so label positions
								// become relative to their own page.
								for (int myPdf = 0; myPdf < basePage.GetPdfaContext().Count(); myPdf++) 
								{
									if (vid.GetDestination() != null) {
										break;
									}

									//move previous found source
									PdfPage4 jvmyPdf = basePage.GetPdfaContext()[myPdf];
									for (int myPdfCont = jvmyPdf.EnsureAnnotations().Count() - 1; myPdfCont >= 0; myPdfCont--)
									{

										foreach (KeyValuePair<int, List<TextLabel>> enumerator in toMove)
										{
											bool found = false;
											if (enumerator.Key == myPdf)
											{
												foreach (TextLabel label in enumerator.Value)
												{
													if (label.Text() == vid.Text())
													{
														PdfDestination2 destination = new PdfDestination2((DocumentCanvas)label.ParentDocument(), label.Location());
														vid.SetDestination(destination);
														found = true; 
														break;
													}
												}
												if (!found) 
												{
													continue; 
												}
												break;
											}
											if (found) 
											{
												break; 
											}
										}
										
										if (jvmyPdf.EnsureAnnotations()[myPdfCont] is TextLabel) {
											TextLabel pdfImg = jvmyPdf.EnsureAnnotations()[myPdfCont] as TextLabel;
											if (pdfImg.Text() == vid.Text()) {
												//the source found
												PointF p = pdfImg.Location();
												// Subtracts the accumulated height only when the
												// label lies below it. For example, after one 800
												// high page, a label at Y 950 gets a destination at
												// 150.
												if (p.Y > delta) {
													p.Y -= delta;
												}
												PdfDestination2 nahd = new PdfDestination2((DocumentCanvas)jvmyPdf, p);
												vid.SetDestination(nahd);
												if (!toMove.ContainsKey(myPdf)) {
													toMove.Add(myPdf, new List<TextLabel>());
												}
												toMove[myPdf].Add(pdfImg);
												// The matched label is removed from the page and
												// kept in toMove, so it is not drawn as a visible
												// annotation but can still be found for later links.
												jvmyPdf.EnsureAnnotations().RemoveAt(myPdfCont);
												break;
											}
										}
									}
									delta += jvmyPdf.GetCurrentRecord().GetClipSize().Height;
								}
							}
						}
					}
				}
			}
			
			// The lookup table is only needed during the destination pass.
			toMove.Clear();
			toMove = null;

			//fix other images/text
			foreach (PdfPage4 pdfPg in basePage.GetPdfaContext()) {
				// Removes every TextLabel whose marker size is positive from every page. The index
				// steps back after each removal so the shifted next item is examined, and any
				// exception is ignored.
				int total = pdfPg.EnsureAnnotations().Count();
				try {
					for (int j = 0; j < total; j++) {
						ContentElement content = pdfPg.EnsureAnnotations()[j];
						if (content is TextLabel && content.GetMarker().GetSize() > 0) {
							pdfPg.EnsureAnnotations().Remove(content);
							j -= 1;
						}
					}
				} catch{ } //not important
			}	
		}


		public void Render(DocumentCanvas currentPage,ImageDescriptor currentTagOptions,out PlacedItem resultArea)
		{
			// Same as the overload above, except the result is returned through resultArea and the
			// first metafile is placed at ScrollOffset.
			if (currentPage == null)
			{
				throw new FontException(StringResolver.Decode(-75617447));
			}

			resultArea = null;
			currentTagOptions = currentTagOptions == null ? new ImageDescriptor() : currentTagOptions;
			if (renderMode == StringResolver.Decode(-75754279))
			{
				resultArea = RenderHtml(currentPage, currentTagOptions);
				return;
			}
			
			if (images == null)
			{
				throw new FontException(StringResolver.Decode(-75617436));
			}

			resultArea = null;
			FlagSet3 pdfOptions = currentTagOptions as FlagSet3;
			if (isCompact && pdfOptions != null){
				pdfOptions.IsCompact = true;
			}
			foreach (Image img in images)
			{
				if (resultArea != null)
				{
					SizeF pageSize = resultArea.Bounds().Size;
					// Later images follow the previous one only when its height fits within the
					// client height. Unlike the overload above, the single-overlay case continues
					// exactly at the previous height, with no offset and no compact check.
					if (pageSize.Height <= currentPage.GetClientSize().Height)
					{
						currentPage = resultArea.Target();

						//check if it's multipage document and copy into the new doc
						if (Overlays().Count > 1 && images.Length > 1){
							// In compact mode each image starts on a new page at its origin.
							if (isCompact) {
								currentPage = resultArea.Target().GetDocument().GetPageList().AddPage();
								if (img is System.Drawing.Imaging.Metafile) {
									resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, currentPage, RectangleF.Empty, currentTagOptions, resolution);
								} else {
									resultArea = RenderBitmap((System.Drawing.Bitmap)img, currentPage, RectangleF.Empty, currentTagOptions);
								}
								continue;
							}
							if (img is System.Drawing.Imaging.Metafile) {
								resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, currentPage, new RectangleF(0, resultArea.Bounds().Size.Height, currentPage.GetClientSize().Width, 0), currentTagOptions, resolution);
							} else {
								resultArea = RenderBitmap((System.Drawing.Bitmap)img, currentPage, new RectangleF(0, resultArea.Bounds().Size.Height, currentPage.GetClientSize().Width, 0), currentTagOptions);
							}
							continue;
						} else {
							if (img is System.Drawing.Imaging.Metafile) {
								resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, currentPage, new RectangleF(0, resultArea.Bounds().Size.Height, currentPage.GetClientSize().Width, 0), currentTagOptions, resolution);
							} else {
								resultArea = RenderBitmap((System.Drawing.Bitmap)img, currentPage, new RectangleF(0, resultArea.Bounds().Size.Height, currentPage.GetClientSize().Width, 0), currentTagOptions);
							}
							continue;
						}
					}
				}

				//when write in a specific location
				if (resultArea == null)
				{
					// The first metafile is drawn at ScrollOffset with the client width and an
					// open height.
					if (img is System.Drawing.Imaging.Metafile) {
						resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, currentPage, new RectangleF(ScrollOffset().X, ScrollOffset().Y, currentPage.GetClientSize().Width, 0), currentTagOptions, resolution);
						// On the same page the result's height is extended by the offset, so the
						// next image starts below both. For example, offset Y 50 and drawn height
						// 200 give 250.
						if (currentPage == resultArea.Target()) {
							resultArea = new PlacedItem(resultArea.Target(), new RectangleF(resultArea.Bounds().X, resultArea.Bounds().Y, resultArea.Bounds().Width, resultArea.Bounds().Height + ScrollOffset().Y));
						}
						continue;
					}
				}
				//print on the current page
				if (img is System.Drawing.Imaging.Metafile && resultArea == null)
				{
					resultArea = RenderMetafile((System.Drawing.Imaging.Metafile)img, currentPage, RectangleF.Empty, currentTagOptions, resolution);
				}
				else
				{
					resultArea = RenderBitmap((System.Drawing.Bitmap)img, currentPage, RectangleF.Empty, currentTagOptions);
				}
			}
		}

		PlacedItem RenderHtml(DocumentCanvas page, ImageDescriptor options)
		{
			// Number parsing and ToString below use the invariant culture. The thread culture is
			// restored in the finally block, even on failure.
			CultureInfo saveCulture = Thread.CurrentThread.CurrentCulture;
			Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

			// Starting result with an empty rectangle. It is replaced after each drawn page.
			PlacedItem r = new PlacedItem(page as PdfPage4, RectangleF.Empty);
			FlagSet3 pdfOptions = (options as FlagSet3) ?? new FlagSet3();
			PageItem printInfo = null;

			try
			{
				string path = basePath + StringResolver.Decode(-75617536);
				string path2 = basePath + StringResolver.Decode(-75617505);
				// Both working files must exist: the first holds the source document bytes and the
				// second the text layout description.
				if (!File.Exists(path) || !File.Exists(path2))
				{
					throw new FontException(StringResolver.Decode(-75618116));
				}

				PdfDocument3 source = new PdfDocument3(File.ReadAllBytes(path));

				// The whole layout is read into memory, then the layout file is deleted at once;
				// the finally block deletes both files again.
				string content = string.Empty;
				using (StreamReader sr = new StreamReader(path2))
				{
					content = sr.ReadToEnd();
				}
				
				//delete the layout file
				DeleteFile(path2);

				string[] framesets = new string[0];

				// With AutoFit, the section between two markers is cut out of the layout and split
				// into form field records. Both markers must be present, or Substring throws.
				if (AutoFit())
				{
					int start = content.IndexOf(StringResolver.Decode(-75617494), StringComparison.CurrentCultureIgnoreCase);
					int start2 = content.IndexOf(StringResolver.Decode(-75617478), StringComparison.CurrentCultureIgnoreCase);
					framesets = content.Substring(start, start2 - start).Split(new string[] { StringResolver.Decode(-75617484) }, StringSplitOptions.None);
					// Removes from the first marker up to seven characters past the second
					// marker's position, so the field records are not parsed again as rows.
					content = content.Remove(start, start2 + 7 - start);
				}

				// Row 0 is a header and row 1 holds the initial content scale. Records start at
				// row 2.
				string[] rows = content.Split(new string[] { StringResolver.Decode(-75673153) }, StringSplitOptions.RemoveEmptyEntries);

				// contentBox scales every position that follows. A one-field row later replaces it
				// for the next source page.
				float contentBox = float.Parse(rows[1].Trim(), CultureInfo.InvariantCulture);
				List<ValueCollection2> annots = new List<ValueCollection2>();
				ValueCollection2 annot = new ValueCollection2();
				ShapeList anchorArea = new ShapeList();
				List<ShapeList> anchorLocations = new List<ShapeList>();
				ShapeList bookmarkArea = new ShapeList();
				List<ShapeList> bookmarkLocations = new List<ShapeList>();

				string[] elements = rows[0].Split(new string[] { StringResolver.Decode(-75670775) }, StringSplitOptions.RemoveEmptyEntries);
				// The header's second field gives the starting content height. Two-field rows may
				// overwrite it later.
				float heightForTransform = float.Parse(elements[1].Trim(), CultureInfo.InvariantCulture);
				float linkStartX = 0;
				float linkStartY = 0;
				float factor = 0;
				// Records are classified by field count. Those with more than four fields are
				// typed by field 0, those with exactly two are an anchor end or a height, and a
				// single field starts a new page group. Unparseable rows are skipped.
				for (int i = 2; i < rows.Length; i++)
				{
					elements = rows[i].Split(new string[] { StringResolver.Decode(-75670775) }, StringSplitOptions.None);
					if (elements.Length > 4)
					{
						//Get the image location.
						if (elements[0] == StringResolver.Decode(-75665529))
						{
							// Image location row. It updates linkStartX, and so factor, which
							// later link, bookmark and title rows use to scale their coordinates.
							try
							{
								linkStartX = float.Parse(elements[1], CultureInfo.InvariantCulture);
								float dx = float.Parse(elements[2], CultureInfo.InvariantCulture);
								float dy = float.Parse(elements[3], CultureInfo.InvariantCulture);
								float height = float.Parse(elements[4], CultureInfo.InvariantCulture);
								float a = float.Parse(elements[5], CultureInfo.InvariantCulture);
								float b = float.Parse(elements[6], CultureInfo.InvariantCulture);
								float d = float.Parse(elements[7], CultureInfo.InvariantCulture);

								// Matrix.Multiply prepends by default, so OffsetY = contentBox ×
								// (linkStartX × d + dy). For example, contentBox 0.5, linkStartX
								// 2, d 20 and dy 10 give 25.
								Matrix t = new Matrix(1, 0, 0, 1, 0, 0);
								t.Multiply(new Matrix(contentBox, 0, 0, contentBox, 0, 0));
								t.Multiply(new Matrix(linkStartX, 0, 0, linkStartX, dx, dy));
								t.Multiply(new Matrix(1, 0, 0, 1, b, d));

								// factor is the product of the two scales, made positive here. The
								// link-end branch recomputes it without taking the absolute value.
								factor = contentBox * linkStartX;
								if (factor < 0) {
									factor = Math.Abs(factor);
								}
								DpiConverter dim = new DpiConverter(96);
								// The span starts at OffsetY minus (height − a) × factor and is
								// height × factor long. Both are passed through the 96 converter's
								// ToBase as Point values.
								float x = dim.ToBase(t.OffsetY - (height * factor - a * factor), MeasureUnit2.Point);
								float width = dim.ToBase(height * factor, MeasureUnit2.Point);
								VerticalSpan p = new VerticalSpan(x, width);

								annot.Add(p);
							}
							catch (Exception)
							{
								// Could not parse the image location.
								continue;
							}
						}else if (elements[0] == StringResolver.Decode(-75618112))	// Link
						{
							// Link row with a target, a page number, then x, y, width and height.
							try
							{
								string g = elements[1];
								int justLink = int.Parse(elements[2], CultureInfo.InvariantCulture);
								float f1 = float.Parse(elements[3], CultureInfo.InvariantCulture);
								float f2 = float.Parse(elements[4], CultureInfo.InvariantCulture);
								float i1 = float.Parse(elements[5], CultureInfo.InvariantCulture);
								float i2 = float.Parse(elements[6], CultureInfo.InvariantCulture);

								// If we have a real link not just link to a page
								if (justLink != -1)
								{
									// A page number of −1 marks a page-only link, and no label is
									// made for it.
									Uri baseAddress;
									Uri.TryCreate(baseUri, UriKind.RelativeOrAbsolute, out baseAddress);

									Uri uri;
									// If the URI can't be built, uri stays null and the catch
									// drops the row.
									Uri.TryCreate(baseAddress, g, out uri);

									PositionedLabel enhancementTag = new PositionedLabel();
									enhancementTag.SetBounds(new RectangleF(f1 * factor, f2 * factor, i1 * factor, i2 * factor));
									enhancementTag.SetCaption(uri.OriginalString);
									// The page number is stored as text in the font name. The
									// drawing loop matches it against each page's 1-based number.
									enhancementTag.SetFontName(justLink.ToString());
									links.Add(enhancementTag);
								}
							}
							catch (Exception)
							{
								// Could not parse the link location.
								continue;
							}
						}else if (elements[0] == StringResolver.Decode(-75618096))	// bookmark
						{
							// Bookmark row with the same layout as a link row. A page number of −1
							// drops it.
							try
							{
								int pageNum = int.Parse(elements[2], CultureInfo.InvariantCulture);
								float f1 = float.Parse(elements[3], CultureInfo.InvariantCulture);
								float f2 = float.Parse(elements[4], CultureInfo.InvariantCulture);
								float i1 = float.Parse(elements[5], CultureInfo.InvariantCulture);
								float i2 = float.Parse(elements[6], CultureInfo.InvariantCulture);

								PositionedLabel bookmark = new PositionedLabel();
								HeadingNode bMark = new HeadingNode();

								if (pageNum != -1)
								{
									Uri baseAddress;
									Uri.TryCreate(baseUri, UriKind.RelativeOrAbsolute, out baseAddress);

									Uri uri;
									Uri.TryCreate(baseAddress, elements[1], out uri);

									bookmark.SetBounds(new RectangleF(f1 * factor, f2 * factor, i1 * factor, i2 * factor));
									bookmark.SetCaption(uri.OriginalString);
									bookmark.SetFontName(pageNum.ToString());

									bMark.SetId(pageNum.ToString());
									bMark.SetBounds(new RectangleF(f1 * factor, f2 * factor, i1 * factor, i2 * factor));

									if (elements[1].Contains(StringResolver.Decode(-75684154)))
									{
										string[] link = elements[1].Split('#');

										// A target that is only the marker becomes a plain link.
										if (elements[1] == StringResolver.Decode(-75684154))
										{
											links.Add(bookmark);
											continue;
										}

										// The part before '#' equal to baseUri, empty, or starting
										// with a given character counts as an internal target.
										// Anything else becomes a link.
										if (link[0] == baseUri || link[0] == string.Empty || link[0].Substring(0, 1) == StringResolver.Decode(-75671065))
										{
											if (link[1] != string.Empty)
											{
												// A fragment with no letters, such as "12", is
												// treated as a page reference and stored as a link.
												// Fragments with letters become named titles, and an
												// empty fragment adds nothing.
												bool isInteger = true;
												for (int j = 0; j < link[1].Length; j++)
												{
													if (char.IsLetter(link[1][j]))
													{
														isInteger = false;
													}
												}

												if (isInteger)
												{
													links.Add(bookmark);
													continue;
												}
												bMark.SetTitle(link[1]);
												titles.Add(bMark);
											}										
										}
										else
										{
											links.Add(bookmark);
										}
									}
									else
									{
										// The page number field is stored as the level and the
										// first two coordinates, scaled by factor, as the
										// location. ApplyPendingItems copies these onto the title
										// with the same name.
										string a = elements[1];
										int pageNum2 = int.Parse(elements[2], CultureInfo.InvariantCulture);
										float f12 = float.Parse(elements[3], CultureInfo.InvariantCulture);
										float f22 = float.Parse(elements[4], CultureInfo.InvariantCulture);

										HeadingNode pending = new HeadingNode();
										pending.SetName(a);
										pending.SetLevel(pageNum2);
										pending.SetLocation(new PointF(f12 * factor, f22 * factor));
										pendingTitles.Add(pending);
									}
								}
							}
							catch
							{
								// Could not parse the bookmark location.
								continue;
							}
						}
						else if (elements[0] == StringResolver.Decode(-75618073))	// title
						{
							// Title row with tag, name, label, level and x, y.
							try
							{
								HeadingNode title = new HeadingNode();

								title.SetTag(elements[1]);
								title.SetName(elements[2]);
								title.SetLabel(elements[3]);
								// Only NoScale keeps the row's level. Other modes force level 0,
								// so the check below never keeps those titles.
								if (FitMode() == PageFit.NoScale)
								{
									title.SetLevel(int.Parse(elements[4], CultureInfo.InvariantCulture));
								}
								else
								{
									title.SetLevel(0);
								}

								float a = float.Parse(elements[5], CultureInfo.InvariantCulture);
								float b = float.Parse(elements[6], CultureInfo.InvariantCulture);
								
								// Kept only with level ≥ 1 and non-negative coordinates.
								if (title.GetLevel() >= 1)
								{
									if (a >= 0 && b >= 0)
									{
										bool foundT = false;
										//find item by title id
										foreach (HeadingNode t in titles)
										{
											// A title already created from a bookmark fragment
											// with the same name takes over this row's data and
											// scaled location. Otherwise the row is added as a new
											// title.
											if (t.GetTitle() == title.GetName() && t.GetTitle() != string.Empty)
											{
												t.SetTag(title.GetTag());
												t.SetName(title.GetName());
												t.SetLabel(title.GetLabel());
												t.SetLevel(title.GetLevel());
												t.SetLocation(new PointF(a * factor, b * factor));
												foundT = true;
												break;
											}
										}
										if (!foundT) {
											title.SetLocation(new PointF(a * factor, b * factor));
											titles.Add(title);
										}										
									}
								}
							}
							catch
							{
								// Could not parse the title.
								continue;
							}
						}
						else	// Link end
						{
							// Any other long row is a link-end record that adds an anchor span to
							// the current page group.
							try
							{
								linkStartX = float.Parse(elements[1], CultureInfo.InvariantCulture);
								float dx = float.Parse(elements[2], CultureInfo.InvariantCulture);
								float dy = float.Parse(elements[3], CultureInfo.InvariantCulture);
								float b = float.Parse(elements[4], CultureInfo.InvariantCulture);
								float d = float.Parse(elements[5], CultureInfo.InvariantCulture);
								// The value is parsed and discarded, so a malformed seventh field
								// still drops the row.
								float.Parse(elements[6], CultureInfo.InvariantCulture);
								float height = float.Parse(elements[7], CultureInfo.InvariantCulture);

								Matrix t = new Matrix(1, 0, 0, 1, 0, 0);
								t.Multiply(new Matrix(contentBox, 0, 0, contentBox, 0, 0));
								t.Multiply(new Matrix(linkStartX, 0, 0, linkStartX, dx, dy));
								t.Multiply(new Matrix(1, 0, 0, 1, b, d));

								// Here factor keeps its sign, unlike the image-location branch.
								factor = contentBox * linkStartX;
								DpiConverter dim2 = new DpiConverter(96);
								float f1 = dim2.ToBase(t.OffsetY, MeasureUnit2.Point);
								float f2 = dim2.ToBase(height * factor, MeasureUnit2.Point);
								Span2 cp = new Span2(f1, f2);

								anchorArea.Add(cp);
							}
							catch (Exception)
							{
								// Could not parse the link location.
								continue;
							}
						}
					}
					else if (elements.Length == 2)
					{
						// The anchor end tag's value, times contentBox, later replaces factor for
						// the form field records.
						if (elements[0] == StringResolver.Decode(-75618064))	// Anchor end tag
						{
							try
							{
								linkStartY = contentBox * float.Parse(elements[1].Trim(), CultureInfo.InvariantCulture);
							}
							catch (Exception)
							{
								// Could not parse the anchor end tag.
								continue;
							}
						}
						else	// Contain height
						{
							try
							{
								// Overwrites the content height that sizes output pages and the
								// returned result.
								heightForTransform = float.Parse(elements[1].Trim(), CultureInfo.InvariantCulture);
							}
							catch (Exception)
							{
								// Could not parse the height.
								continue;
							}
						}
					}
					else
					{
						try
						{
							if (elements.Length == 1)
							{
								// A single-field row starts the next source page. The image spans
								// collected so far are kept unless the options' GetEnabled is
								// true, and the anchor spans unless GetActive is true.
								contentBox = float.Parse(elements[0].Trim(), CultureInfo.InvariantCulture);
								if (!pdfOptions.GetEnabled())
								{
									annots.Add(annot);
								}
								annot = new ValueCollection2();
								if (!pdfOptions.GetActive())
								{
									anchorLocations.Add(anchorArea);
								}
								anchorArea = new ShapeList();
							}
						}
						catch (Exception)
						{
							continue;
						}
					}
				}

				// Runs only after every row is read, so pending bookmarks match titles wherever
				// those titles appear.
				ApplyPendingItems();

				// Flushes the last page group, which no one-field row closed.
				if (!pdfOptions.GetEnabled())
				{
					annots.Add(annot);
				}
				annot = new ValueCollection2();
				if (!pdfOptions.GetActive())
				{
					anchorLocations.Add(anchorArea);
				}
				anchorArea = new ShapeList();




				#region Anchors link

				// Starts at 1 because element 0 of the split is the text before the first record.
				for (int k = 1; k < framesets.Length; k++)
				{
					factor = linkStartY > 0 ? linkStartY : factor;
					string[] fields = Regex.Split(framesets[k], StringResolver.Decode(-75618164));
					string fieldType = fields[1];
					string id = fields[2];
					// Strips one pair of enclosing delimiters from the id, then replaces an inner
					// delimiter pair with the outer one.
					if (id.StartsWith(StringResolver.Decode(-75673161)) && id.EndsWith(StringResolver.Decode(-75673161)))
					{
						id = id.Substring(1, id.Length - 2);
						if (id.StartsWith(StringResolver.Decode(-75618137)) && id.EndsWith(StringResolver.Decode(-75618137)))
						{
							id = id.Replace(StringResolver.Decode(-75618137), StringResolver.Decode(-75673161));
						}
					}
					bool readOnly = false;
					if (fields[3] == StringResolver.Decode(-75633752))
					{
						readOnly = true;
					}
					bool isChecked = false;
					string state = fields[4];
					if (state == StringResolver.Decode(-75633834) || state == StringResolver.Decode(-75633846))
					{
						isChecked = true;
					}
					string extra = fields[5];
					string fieldValue = fields[6];
					// Field records use 1-based page numbers, and the stored index is 0-based.
					int pageIndex = int.Parse(fields[7], CultureInfo.InvariantCulture);
					pageIndex--;
					int left = int.Parse(fields[8], CultureInfo.InvariantCulture);
					int top = int.Parse(fields[9], CultureInfo.InvariantCulture);
					int boxWidth = int.Parse(fields[10], CultureInfo.InvariantCulture);
					int boxHeight = int.Parse(fields[11], CultureInfo.InvariantCulture);
					// Position and size are scaled by factor, which is linkStartY when an anchor
					// end tag set it.
					RectangleF bounds = new RectangleF(left * factor, top * factor, boxWidth * factor, boxHeight * factor);
					textBlocks.Add(new TextBlockInfo(fieldType, id, readOnly, isChecked, fieldValue, pageIndex, bounds, extra));
				}

				// Builds one span list per source page from the form fields on that page. Lists
				// are added even when empty, so the index into bookmarkLocations matches the page
				// index.
				for (int j = 0; j < source.GetPages().GetRootDepth(); j++)
				{
					foreach (TextBlockInfo enhancementTag in textBlocks)
					{
						if (enhancementTag.GetFontSize() == j)
						{
							// Dividing by factor undoes the scaling applied when the field was
							// read, and the matrix then gives OffsetY = contentBox × (linkStartX ×
							// anchorTop − 1).
							float startY = enhancementTag.GetBounds().X / factor;
							float anchorTop = enhancementTag.GetBounds().Y / factor;
							float height = enhancementTag.GetBounds().Height / factor;

							Matrix transform = new Matrix(1, 0, 0, 1, 0, 0);
							transform.Multiply(new Matrix(contentBox, 0, 0, contentBox, 0, 0));
							transform.Multiply(new Matrix(linkStartX, 0, 0, linkStartX, -1, -1));
							transform.Multiply(new Matrix(1, 0, 0, 1, startY, anchorTop));

							DpiConverter dim4 = new DpiConverter(96);
							Span2 b = new Span2(dim4.ToBase(transform.OffsetY, MeasureUnit2.Point), height);

							bookmarkArea.Add(b);
						}
					}
					//add the current anchor and create new one
					bookmarkLocations.Add(bookmarkArea);
					bookmarkArea = new ShapeList();
				}

				PdfPage4 mPdf = null;
				PlacedItem pdfPg = null;
				double totalHeight = 0;
				PdfDocument2 myPdf = null;

				// One slot per page as counted by source.GetPdfaValidationCount().
				if (AutoFit()) {
					pageResults = new PlacedItem[source.GetPdfaValidationCount()];
				}

				// Sorts titles by level, then regroups them for levels 1 up to the page count.
				// Titles with level 0 or a level above the page count are dropped.
				if (Paused() || SinglePage()) {
					titles.Sort(delegate(HeadingNode firstTitle, HeadingNode secondTitle) { return firstTitle.GetLevel().CompareTo(secondTitle.GetLevel()); });

					List<HeadingNode> sortedTags = new List<HeadingNode>();
					for (int bookmarkLoopCounter = 1; bookmarkLoopCounter <= source.GetPages().GetRootDepth(); bookmarkLoopCounter++)
					{
						foreach (HeadingNode title in titles)
						{
							if (title.GetLevel() == bookmarkLoopCounter)
							{
								sortedTags.Add(title);
							}
						}
					}
					titles = sortedTags;
				}

				PdfPage4 sourcePage = page as PdfPage4;
				// Layout counts how many leading pages the titles need, and that many blank pages
				// with the page's display size and zero margins are inserted at the front of the
				// source.
				if (SinglePage() && titles.Count != 0) {
					Layout().SetPageCount(Layout().CountPages(page, titles));
					Margins lineFormat = new Margins();
					lineFormat.SetUniform(0);

					// After this, source index j at or beyond PageCount() is an original page
					// whose 1-based number is j − PageCount() + 1.
					for (int j = 0; j < Layout().PageCount(); j++)
					{
						source.GetPages().CreateItemAtWithOptions(j, new SizeF(sourcePage.GetDisplaySize().Width, sourcePage.GetDisplaySize().Height), lineFormat);
					}
				}

				// Keeps the caller's page, because page may be redirected to a new document below.
				DocumentCanvas originalPage = page;

				// Fit modes with several pages draw into a new document with one tall page.
				if (FitMode() != PageFit.NoScale && source.GetPdfaValidationCount() > 1)
				{
					outputDocument = new PdfDocument2();
					// Height = ceiling of content height × factor plus the top and bottom margins,
					// plus the header and footer heights in FitWidth. For example, 1000.3 with
					// margins 36 + 36 gives 1073.
					float t = (int) Math.Ceiling(heightForTransform * factor);
					PdfDocument2 doc = (page as PdfPage4).GetRootContent();
					t += doc.GetPageSize().Margins().GetTop() + doc.GetPageSize().Margins().GetBottom();
					if (FitMode() == PageFit.FitWidth) {
						if (doc.GetDocumentInfo().GetHeader() != null) {
							t += doc.GetDocumentInfo().GetHeader().GetHeight();
						}
						if (doc.GetDocumentInfo().GetFooter() != null) {
							t += doc.GetDocumentInfo().GetFooter().GetHeight();
						}						
						outputDocument.SetDocumentInfo(doc.GetDocumentInfo());
					}

					// Portrait when the page width is less than that height, landscape otherwise.
					if (doc.GetPageSize().Size().Width < t) {
						outputDocument.GetPageSize().Orientation(Orientation.Portrait);
					} else {
						outputDocument.GetPageSize().Orientation(Orientation.Landscape);
					}
					
					outputDocument.GetPageSize().Margins(doc.GetPageSize().Margins());
					outputDocument.GetPageSize().PaperSource(doc.GetPageSize().PaperSource());
					outputDocument.GetPageSize().Size(new SizeF(doc.GetPageSize().Size().Width, t));
					// All pages drawn below go to the new document.
					page = outputDocument.GetPdfaContext().Add();
				}


				for (int j = 0; j < source.GetPages().GetRootDepth(); j++)
				{
					PdfPage3 refCurrentDocFormattedPage = source.GetPages()[j].BuildDocumentNode();
										
					//each new page
					printInfo = new PageItem();
					// The page takes its flags from the options. Inserted leading pages get no
					// links, titles or spans.
					printInfo.Visible(pdfOptions.GetEnabled());
					printInfo.Locked(pdfOptions.GetActive());
					printInfo.Owner(PageMode.Paginate);

					ArrayList bookmarksForPage = new ArrayList();

					if (j >= Layout().PageCount()) {
						foreach (PositionedLabel link in links) {
							// Links are matched by the 1-based original page number stored in
							// their font name.
							if (link.GetFontName() == (j - Layout().PageCount() + 1).ToString()) {
								// After the first original page, when the previous placement was
								// shorter than the display height, link positions are moved down
								// by pdfPg.Angle().
								if (pdfPg != null && j > Layout().PageCount() && pdfPg.Bounds().Height < ((PdfPage4)page).GetDisplaySize().Height) {
									link.SetBounds(new RectangleF(link.GetBounds().X, link.GetBounds().Y + (float)pdfPg.Angle(), link.GetBounds().Width, link.GetBounds().Height));
								}
								bookmarksForPage.Add(link);
							}
						}
						foreach (HeadingNode title in titles) {
							if (title.GetId() == (j - Layout().PageCount() + 1).ToString()) {
								// Headings of level 0 are never attached.
								if (title.GetLevel() > 0) {
									if (pdfPg != null && j > Layout().PageCount()) {
										title.SetBounds(new RectangleF(title.GetBounds().X, title.GetBounds().Y + pdfPg.Bounds().Height, title.GetBounds().Width, title.GetBounds().Height));
									}
									title.SetLocation(new PointF(title.GetLocation().X, title.GetLocation().Y));
									// NoScale points each heading at the source page given by its
									// level, offset past the inserted pages. Other modes point all
									// headings at the first source page.
									if (FitMode() == PageFit.NoScale) {
										title.SetElement(source.GetPages()[title.GetLevel() + Layout().PageCount() - 1]);
									} else {
										title.SetElement(source.GetPages()[0]);
									}
									
									printInfo.Elements().Add(title);
								}
							}
						}
					}

					printInfo.Entries(bookmarksForPage);

					if (j >= Layout().PageCount()) {
						//if we don't have any annotation
						if (!printInfo.Visible() && j < annots.Count + Layout().PageCount()) {
							// Span groups are attached only while an entry exists for this page.
							// Each check is bounded by the count of its own list.
							printInfo.Options(annots[j - Layout().PageCount()]);
						}

						//if we don't have any anchored page
						if (!printInfo.Locked() && j < anchorLocations.Count + Layout().PageCount()) {
							printInfo.Attributes(anchorLocations[j - Layout().PageCount()]);
						}

						if (AutoFit()) {
							// Records the placement as it stood before this page was drawn, so the
							// entry for the first original page is the initial empty one.
							pageResults[j - Layout().PageCount()] = r;
							printInfo.Metadata(bookmarkLocations[j - Layout().PageCount()]);
						}
					}

					// Gives the drawing the full content height, its page number and count, and
					// the offset where the previous page ended.
					printInfo.ContentHeight = heightForTransform * factor;
					printInfo.PageNumber = j + 1;
					printInfo.PageCount = source.GetPages().GetRootDepth();
					printInfo.PreviousOffset = totalHeight;
					// The first page, or any page after a placement taller than the client height,
					// starts at the scroll offset on the current page with its full display size.
					if (pdfPg == null || pdfPg.Bounds().Height > page.GetClientSize().Height)
					{
						mPdf = (page as PdfPage4);
						pdfPg = refCurrentDocFormattedPage.Draw(mPdf, printInfo, new RectangleF(ScrollOffset().X, ScrollOffset().Y, mPdf.GetDisplaySize().Width, mPdf.GetDisplaySize().Height));
					}
					else
					{
						// Otherwise drawing continues at the previous placement's bottom on the
						// page where it ended. mPdf always comes from the first branch, because
						// pdfPg is null on the first page.
						pdfPg = refCurrentDocFormattedPage.Draw(pdfPg.Target(), printInfo, new RectangleF(ScrollOffset().X, pdfPg.Bounds().Bottom, mPdf.GetDisplaySize().Width, mPdf.GetDisplaySize().Height));
					}

					// Inserted leading pages don't advance the offset.
					if (j >= Layout().PageCount()) {
						totalHeight = pdfPg.Angle();
					}

					//prepare result object
					r = pdfPg;
				}

				// Everything after this works on the document that the drawn pages belong to.
				myPdf = (page as PdfPage4).GetRootContent();

				if (Paused() && titles.Count != 0) {
					HeadingNode title = new HeadingNode();
					title.SetOrder(Layout().PageCount());
					title.BuildTree(mPdf, myPdf, titles);
				}

				if (SinglePage() && titles.Count != 0) {
					Layout().Build(myPdf, sourcePage, titles);
				}

				//Fix hyperlinks/titles that may proceed a splitting
				if (myPdf != null && titles != null && titles.Count > 0)
				{
					// Link rectangles still without a destination are matched to a heading by
					// text. They point at the page given by the heading's level, offset past the
					// inserted pages, at the heading's location.
					foreach (PdfPage4 jvinpdf in myPdf.GetPdfaContext())
					{
						for (int i = 0; i < jvinpdf.EnsureAnnotations().Count(); i++)
						{
							if (jvinpdf.EnsureAnnotations()[i] is LabeledRect)
							{
								LabeledRect vid = jvinpdf.EnsureAnnotations()[i] as LabeledRect;
								if (vid.GetDestination() == null) {
									foreach (HeadingNode da in titles) {
										if (vid.Text() == da.GetTitle())
										{
											PdfPage4 jvmyPdf = myPdf.GetPdfaContext()[da.GetLevel() + Layout().PageCount() - 1];
											vid.SetDestination(new PdfDestination2((DocumentCanvas)jvmyPdf));
											vid.GetDestination().Location(da.GetLocation());
											break;
										}
									}
								}
							}
						}
					}
				}

				// Form fields are created only with AutoFit, the only mode that fills pageResults.
				if (AutoFit()) {
					PdfDocument2 target = (page as PdfPage4).GetRootContent();
					ApplyAnnotations(target);
				}

				// Returned height = content height × factor − pdfPg.Angle() + last placement
				// height. For example, 2000 − 1500 + 400 gives 900.
				double contentHeight = (heightForTransform * factor) - pdfPg.Angle();
				contentHeight = contentHeight + pdfPg.Bounds().Height;

				PdfPage4 j1 = r.Target();
				r = new PlacedItem(j1, new RectangleF(r.Bounds().X, r.Bounds().Y, r.Bounds().Width, (float)contentHeight));

				// With a single source page whose Angle() exceeds the last target's client height,
				// that target page is removed and the result spans the whole first page.
				if (source.GetPdfaValidationCount() == 1 && pdfPg.Angle() > r.Target().GetClientSize().Height){
					PdfPage4 firstPage = page as PdfPage4;
					firstPage.GetRootContent().GetPdfaContext().Remove(r.Target());
					r = new PlacedItem(firstPage, new RectangleF(0f, 0f, firstPage.GetDisplaySize().Width, firstPage.GetDisplaySize().Height));
				}

				
				//resize the first page height if multipage
				if (FitMode() == PageFit.FitHeight && source.GetPdfaValidationCount() > 1) {					
					
					// FitHeight with several pages builds a second document, whose width is scaled
					// so the drawn page fits its height.
					PdfDocument2 fh = (originalPage as PdfPage4).GetRootContent();
					PdfPage3 refCurrentDocFit = page.BuildDocumentNode();
					
					// Ratio of the drawn form's height to the original client height. For example,
					// 2000 over 1000 gives 2, so a 600 wide page becomes 300 wide.
					float lw = refCurrentDocFit.GetHeight() / originalPage.GetClientSize().Height;
					
					outputDocument = new PdfDocument2();
					outputDocument.GetPageSize().Margins(fh.GetPageSize().Margins());
					outputDocument.GetPageSize().PaperSource(fh.GetPageSize().PaperSource());
					float fit = fh.GetPageSize().Width() / lw;
					if (fit < fh.GetPageSize().Height()) {
						outputDocument.GetPageSize().Orientation(Orientation.Portrait);
					} else {
						outputDocument.GetPageSize().Orientation(Orientation.Landscape);
					}

					outputDocument.GetPageSize().Size(new SizeF(fit, fh.GetPageSize().Height()));

					originalPage = outputDocument.GetPdfaContext().Add();						
					// The whole drawn page is placed as a form onto the new page, stretched to its
					// client size.
					originalPage.GetCurrentRecord().DrawFormCore(refCurrentDocFit, new PointF(0, 0), new SizeF(originalPage.GetClientSize().Width, originalPage.GetClientSize().Height));
				}
				



				#endregion

			}
			finally
			{
				// Runs on success or failure, so working files and the invariant culture never
				// outlive the call.
				if (HasLinks())
				{
					DirectoryInfo directory = new DirectoryInfo(basePath);
					Directory.Delete(directory.Parent.FullName, true);
				}

				DeleteFile(basePath + StringResolver.Decode(-75617505));
				DeleteFile(basePath + StringResolver.Decode(-75617536));

				//Restore cultureInfo
				Thread.CurrentThread.CurrentCulture = saveCulture;
			}

			return r;
		}

		PlacedItem RenderMetafile(Metafile metafile, DocumentCanvas page, RectangleF area, ImageDescriptor options, long dpi)
		{
			// The metafile is drawn at the renderer's dpi, and scaled equally on both axes only
			// when zoom is positive.
			MetafileDrawing foyObj = new MetafileDrawing(metafile);
			foyObj.SetResolution(dpi);
			if (zoom > 0)
			{
				foyObj.Configure(zoom, zoom, PdfBlendMode.Normal, true);
			}
			// Options that aren't FlagSet3 are replaced by fresh defaults, so the flags read below
			// always exist.
			FlagSet3 pdfOpts = (options != null && options is FlagSet3) ? options as FlagSet3 : new FlagSet3();
			float[] vl = new float[overlays.Count];

			// Extras are skipped only when both the active and enabled flags are set.
			if (pdfOpts.GetActive() && pdfOpts.GetEnabled())
			{
				foyObj.SetSkipExtras(true);
			}

			if (isCompact) {
				pdfOpts.IsCompact = true;
			}

			// The overlay values go to the drawing as a float array of the same length.
			overlays.CopyTo(vl);
			foyObj.SetHeaders(headers);
			foyObj.SetVideoItems(videoItems);
			foyObj.SetAudioItems(audioItems);
			foyObj.SetFlashItems(flashItems);
			foyObj.SetTaggedItems(taggedItems);
			foyObj.SetDuplex(Duplex());
			// page must be a PdfPage4, or this and the final cast throw.
			foyObj.ScaleToPoints = (page as PdfPage4).GetRootContent().GetSettings().ScaleToPoints();

			return foyObj.Draw((PdfPage4)page, area, vl, pdfOpts);
		}

		PlacedItem RenderBitmap(Bitmap bitmap, DocumentCanvas page, RectangleF area, ImageDescriptor options)
		{
			FrameImage frame = new FrameImage(bitmap);
			ImageDescriptor opts = options == null ? new ImageDescriptor() : options;
			// Only the area's location is used, so a bitmap is drawn at its own size from that
			// point.
			PlacedItem r = frame.Draw((PdfPage4)page, area.Location, opts);
			return r;
		}
		
		internal void ArrangeRegions(SizeF pdfHeight) {
			
			//move subitems to the next page if they do not fit
			for (int j = 0; j < pageResults.Length; j++) {
				// Fields on page j move down by that page's result height, but only when the
				// result is shorter than the printable height.
				foreach (TextBlockInfo enhancementTag in textBlocks)
				{	
					if (enhancementTag.GetFontSize() != j) {
						continue;
					}

					RectangleF maxLimit = pageResults[j].Bounds();
					//no need to run it if not split
					if (maxLimit.Height >= pdfHeight.Height) {
						continue;
					}

					enhancementTag.SetBounds(new RectangleF(enhancementTag.GetBounds().X, enhancementTag.GetBounds().Y + pageResults[j].Bounds().Height,
						enhancementTag.GetBounds().Width, enhancementTag.GetBounds().Height));

					// A field whose bottom passes the printable height moves to the next page. For
					// example, printable 800, result height 100, field Y 850 and height 20 give
					// 950, then Y 50 on page j + 1.
					if (enhancementTag.GetBounds().Y + enhancementTag.GetBounds().Height > pdfHeight.Height) {
						//split into multiple pages
						enhancementTag.SetFontSize(enhancementTag.GetFontSize() + 1);	//move to next page
						enhancementTag.SetBounds(new RectangleF(enhancementTag.GetBounds().X, enhancementTag.GetBounds().Y - pdfHeight.Height - pageResults[j].Bounds().Height,
							enhancementTag.GetBounds().Width, enhancementTag.GetBounds().Height));
					}
				}
			}
		}


		internal void ApplyPendingItems()
		{
			//update title index for internal links
			foreach (HeadingNode ad in pendingTitles)
			{
				// A pending bookmark copies its level and location onto the first title whose
				// GetTitle equals its name. Unmatched entries are ignored.
				foreach (HeadingNode ah in titles)
				{
					if (ah.GetTitle() == ad.GetName())
					{
						ah.SetLevel(ad.GetLevel());
						ah.SetLocation(ad.GetLocation());
						break;
					}
				}
			}
		}

		
		internal void ApplyAnnotations(PdfDocument2 document)
		{
			// Fields are first rearranged against the printable area, then each page index is
			// shifted past the inserted leading pages. Negative indexes are skipped.
			SizeF mdoc = document.GetPageSize().PrintableArea();
			ArrangeRegions(mdoc);
			for (int i = 0; i < textBlocks.Count; i++)
			{
				TextBlockInfo enhancementTag = textBlocks[i];
				enhancementTag.SetFontSize(enhancementTag.GetFontSize() + Layout().PageCount());
				if (enhancementTag.GetFontSize() >= 0)
				{
					// Six field types become text fields, and one of them is made multiline and
					// scrollable.
					if (enhancementTag.GetAlignment() == StringResolver.Decode(-75665529) || enhancementTag.GetAlignment() == StringResolver.Decode(-75621091) || enhancementTag.GetAlignment() == StringResolver.Decode(-75618224) || enhancementTag.GetAlignment() == StringResolver.Decode(-75730068) || enhancementTag.GetAlignment() == StringResolver.Decode(-75621067) || enhancementTag.GetAlignment() == StringResolver.Decode(-75618196))
					{
						// An empty id gets a fixed prefix plus a new Guid, so each field ends up
						// with a distinct name.
						if (enhancementTag.GetText() == string.Empty)
						{
							enhancementTag.SetText(StringResolver.Decode(-75618184) + Guid.NewGuid().ToString());
						}

						IFieldContainer textField = new IFieldContainer((DocumentCanvas)document.GetPdfaContext()[enhancementTag.GetFontSize()], enhancementTag.GetText());
						textField.SetBounds(enhancementTag.GetBounds());
						textField.SetValue(enhancementTag.GetFontName());
						textField.SetReadOnly(enhancementTag.GetIsBold());

						if (enhancementTag.GetAlignment() == StringResolver.Decode(-75621091))
						{
							textField.SetMultiline(true);
							textField.SetScrollable(true);
						}
						document.GetPageContents().GetFields().Add(textField);
					}
					else if (enhancementTag.GetAlignment() == StringResolver.Decode(-75633184))
					{
						// Check boxes follow the same naming rule and take their checked state
						// from the record.
						if (enhancementTag.GetText() == string.Empty)
						{
							enhancementTag.SetText(StringResolver.Decode(-75618188) + Guid.NewGuid().ToString());
						}

						CheckBox checkBox = new CheckBox(document.GetPdfaContext()[enhancementTag.GetFontSize()], enhancementTag.GetText());
						checkBox.SetBounds(enhancementTag.GetBounds());
						checkBox.SetChecked(enhancementTag.GetIsItalic());
						checkBox.SetReadOnly(enhancementTag.GetIsBold());

						document.GetPageContents().GetFields().Add(checkBox);
					}
					else if (enhancementTag.GetAlignment().Equals(StringResolver.Decode(-75621076), StringComparison.CurrentCultureIgnoreCase) || enhancementTag.GetAlignment().Equals(StringResolver.Decode(-75633190), StringComparison.CurrentCultureIgnoreCase) && enhancementTag.GetFontName() != string.Empty)
					{						
						// Because && binds tighter than ||, the first type always becomes a
						// button, while the second does so only when its value is non-empty.
						if (enhancementTag.GetText() == string.Empty)
						{
							enhancementTag.SetText(StringResolver.Decode(-75618300) + Guid.NewGuid().ToString());
						}

						CaptionLabel button = new CaptionLabel((DocumentCanvas)document.GetPdfaContext()[enhancementTag.GetFontSize()], enhancementTag.GetText());
						button.SetBounds(enhancementTag.GetBounds());
						button.SetCaption(enhancementTag.GetFontName());
						button.SetReadOnly(enhancementTag.GetIsBold());

						document.GetPageContents().GetFields().Add(button);
					}
					else if (enhancementTag.GetAlignment() == StringResolver.Decode(-75633984))
					{
						// Collects every record on the same page with the same id, this one
						// included, as an option.
						int selected = 0;
						bool flag = true;

						RadioGroup radioGroup = new RadioGroup(document.GetPdfaContext()[enhancementTag.GetFontSize()], enhancementTag.GetText());
						foreach (TextBlockInfo next in textBlocks)
						{
							if (next.GetFontSize() >= 0 && enhancementTag.GetText() == next.GetText() && enhancementTag.GetFontSize() == next.GetFontSize())
							{
								CheckableItem option = new CheckableItem(next.GetFontName());
								option.SetBounds(next.GetBounds());
								option.SetReadOnly(next.GetIsBold());
								// selected counts the unchecked options before the first checked
								// one. For example, unchecked, unchecked, checked gives index 2,
								// and no index is set if none is checked.
								if (!next.GetIsItalic() && flag)
								{
									selected++;
								}
								else
								{
									flag = false;
								}
								radioGroup.GetItems().Add(option);
							}
						}
						if (!flag && radioGroup.GetItems().Count() != 0)
						{
							radioGroup.SetSelectedIndex(selected);
						}

						document.GetPageContents().GetFields().Add(radioGroup);
					}
					else if (enhancementTag.GetAlignment() == StringResolver.Decode(-75639415))
					{
						// Combo entries are the records sharing this record's bounds, except those
						// whose bounds equal the previous record's.
						int selected = 0;
						bool flag = true;

						EditableComboBox2 comboBox = new EditableComboBox2((DocumentCanvas)document.GetPdfaContext()[enhancementTag.GetFontSize()], enhancementTag.GetText());
						foreach (TextBlockInfo next in textBlocks)
						{
							if (enhancementTag.GetBounds() == next.GetBounds() && (i == 0 || next.GetBounds() != textBlocks[i - 1].GetBounds()))
							{
								TextPair fi = new TextPair(next.GetFontName(), next.GetLanguage());
								comboBox.SetBounds(next.GetBounds());
								// Read-only is taken only from entries flagged as selected.
								if (next.GetIsItalic())
								{
									comboBox.SetReadOnly(next.GetIsBold());
								}
								if (!next.GetIsItalic() && flag)
								{
									selected++;
								}
								else
								{
									flag = false;
								}
								comboBox.GetItems().Add(fi);
							}
						}
						// The selected index is the number of leading unselected entries, or 0
						// when no entry is selected.
						if (!flag)
						{
							if (comboBox.GetItems().Count() != 0)
							{
								comboBox.SetSelectedIndex(selected);
							}
						}
						else if (comboBox.GetItems().Count() != 0)
						{
							comboBox.SetSelectedIndex(0);
						}
						document.GetPageContents().GetFields().Add(comboBox);
					}
				}
			}
		}

		#region IDisposable Members

		/// <summary>
		/// Disposes every image and drops the image and overlay references. A second call finds
		/// images null and disposes nothing.
		/// </summary>
		void IDisposable.Dispose()
		{
			if (images != null)
			{
				for (int i = 0; i < images.Length; i++)
				{
					images[i].Dispose();
				}
			}

			images = null;
			overlays = null;
		}

		#endregion
	}
}
