/*
 * Wraps a DocumentEngine in the public PdfDocument API. Each constructor creates or loads an
 * engine, then calls InitializeComponents, which builds the page, font, template, information,
 * security, viewer and open-action wrappers around this same instance and resets logging. Most
 * members then forward to the engine and turn any failure into a PdfDocumentException that carries
 * only the inner message. IsReadOnly, set only by CreateFromEngine, makes some setters throw and
 * others do nothing. Invoice attachments copy the XML into memory, attach it through
 * AddAssociatedFile, then record metadata through EmbedAttachment, and they need a PDF/A-3
 * conformance level.
 */
using System;
using System.Drawing;
using System.IO;

using SelectPdf;

using Microsoft.Extensions.Logging;

namespace SelectPdf
{
	/// <summary>
	/// Represents a pdf document instance offering methods and properties to access the pdf document pages collection, fonts collection,
	/// templates collection and document other features like document information, document security, open action management.
	/// </summary>
	public partial class PdfDocument
	{
		#region Fields
		#pragma warning disable CS8618

		/// <summary>
		/// The document engine.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		internal DocumentEngine Engine;

		/// <summary>
		/// Indicates if the document is read-only.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		internal bool IsReadOnly;

		/// <summary>
		/// The PdfPageCollection object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfPageCollection pages;

		/// <summary>
		/// The PdfFontCollection object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfFontCollection fonts;

		/// <summary>
		/// The PdfTemplateCollection object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfTemplateCollection templates;

		/// <summary>
		/// The PdfMargins object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfMargins margins;

		/// <summary>
		/// The PdfDocumentInformation object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfDocumentInformation documentInformation;

		/// <summary>
		/// The PdfDocumentSecurity object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfDocumentSecurity security;

		/// <summary>
		/// The PdfViewerPreferences object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfViewerPreferences viewerPreferences;

		/// <summary>
		/// The PdfDocumentOpenAction object.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfDocumentOpenAction openAction;

		/// <summary>
		/// Folder given through LFN. InitializeComponents resets it to null. Templates reached
		/// through Header, Footer and AddTemplate receive the same value.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string logFolderName;

		/// <summary>
		/// Factory behind logger. Every LFN assignment of a new non-empty folder adds a FileLoggerProvider to it.
		/// SetLoggerFactory can replace it.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private ILoggerFactory loggerFactory;

		/// <summary>
		/// Logger created from loggerFactory for PdfDocument. The Save overloads use it to record
		/// failures before wrapping them.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private ILogger logger;
		#pragma warning restore CS8618

		#endregion

		#region "Constructors"

		/// <summary>
		/// Constructor.
		/// </summary>
		public PdfDocument()
		{
			// Any failure while creating or initializing the engine surfaces as
			// PdfDocumentException. Only the inner message is kept, not the inner exception
			// object.
			try
			{
				this.Engine = new DocumentEngine();
				this.InitializeComponents(false);
			}
			catch (Exception e)
			{
				throw new PdfDocumentException(string.Format("Unable to load pdf document. Inner exception {0}.", e.Message));
			}
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <exception cref="PdfDocumentException"></exception>
		public PdfDocument(PdfStandard pdfStandard)
		{
			try
			{
				// Takes the conformance standard from the caller but always uses the RGB color
				// space, mapped to engine values through EnumMapper.
				this.Engine = new DocumentEngine(EnumMapper.FromLibraryStandard(pdfStandard), EnumMapper.FromLibraryColorSpace(PdfColorSpace.RGB));
				this.InitializeComponents(false);
			}
			catch (Exception e)
			{
				throw new PdfDocumentException(string.Format("Unable to load pdf document. Inner exception {0}.", e.Message));
			}
		}

		internal PdfDocument(Stream stream)
		{
			// The null check sits outside the try, so a null stream gets this specific message
			// instead of the generic wrapped one.
			if (stream == null)
			{
				throw new PdfDocumentException("Unable to load pdf document. The stream is null.");
			}

			try
			{
				// The stream is handed to the engine. Nothing here copies or closes it.
				this.Engine = new DocumentEngine(stream);
				this.InitializeComponents(false);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to load pdf document. Inner exception {0}.", ex.Message));
			}
		}

		private PdfDocument(string fileName)
		{
			// A null file name is rejected here. An empty or missing file only fails inside the
			// engine and is reported as the wrapped message below.
			if (fileName == null)
			{
				throw new PdfDocumentException("Unable to load pdf document. The file name is null.");
			}

			try
			{
				this.Engine = new DocumentEngine(fileName);
				this.InitializeComponents(false);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to load pdf document. Inner exception {0}.", ex.Message));
			}
		}

		private PdfDocument(Stream stream, string password)
		{
			if (stream == null)
			{
				throw new PdfDocumentException("Unable to load pdf document. The stream is null.");
			}

			// Both arguments are checked before the engine is touched. An empty password passes
			// this check; only null is rejected.
			if (password == null)
			{
				throw new PdfDocumentException("Unable to load pdf document. The password is null.");
			}

			try
			{
				this.Engine = new DocumentEngine(stream, password);
				this.InitializeComponents(false);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to load pdf document. Inner exception {0}.", ex.Message));
			}
		}

		/// <summary>
		/// File and password variant. Same validation order as the stream overload: file name
		/// first, then password.
		/// </summary>
		private PdfDocument(string fileName, string password)
		{
			if (fileName == null)
			{
				throw new PdfDocumentException("Unable to load pdf document. The file name is null.");
			}

			if (password == null)
			{
				throw new PdfDocumentException("Unable to load pdf document. The password is null.");
			}

			try
			{
				this.Engine = new DocumentEngine(fileName, password);
				this.InitializeComponents(false);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to load pdf document. Inner exception {0}.", ex.Message));
			}
		}

		/// <summary>
		/// Creates a new instance of PdfDocument from a document engine.
		/// </summary>
		/// <param name="engine">The document engine.</param>
		internal static PdfDocument CreateFromEngine(DocumentEngine engine)
		{
			try
			{
				// Builds an instance, assigns the supplied engine and marks it read-only before
				// InitializeComponents runs. The wrappers are therefore created over this engine
				// and see IsReadOnly already set.
				PdfDocument pdfDocument = new PdfDocument(true);
				pdfDocument.Engine = engine;
				pdfDocument.IsReadOnly = true;
				pdfDocument.InitializeComponents(true);
				return pdfDocument;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to load pdf document. Inner exception {0}.", ex.Message));
			}
		}

		/// <summary>
		/// Initializes the instance of PdfDocument.
		/// </summary>
		/// <param name="readOnly"></param>
		internal void InitializeComponents(bool readOnly)
		{
			// Margins are read from the engine first. Every wrapper below receives this instance,
			// so Engine must already be assigned before this method is called.
			this.margins = new PdfMargins(this.Engine.owl());
			this.pages = new PdfPageCollection(this);
			this.fonts = new PdfFontCollection(this);
			this.templates = new PdfTemplateCollection(this);
			this.documentInformation = new PdfDocumentInformation(this);
			// Every initialization, including loading an existing file, overwrites the producer
			// entry with this fixed text.
			this.documentInformation.SetProducer("HTML to PDF");
			this.security = new PdfDocumentSecurity(this);
			this.viewerPreferences = new PdfViewerPreferences(this);
			this.openAction = new PdfDocumentOpenAction(this);
			// Logging state is rebuilt here, so a folder or factory set earlier is lost.
			// SetLoggerFactory and LFN must be applied after initialization.
			this.logFolderName = null;
			this.loggerFactory = new LoggerFactory();
			this.logger = this.loggerFactory.CreateLogger<PdfDocument>();
		}

		internal void SetLoggerFactory(ILoggerFactory factory)
		{
			// A null factory falls back to a fresh LoggerFactory, so logger is never left null.
			// The logger is recreated so later errors go to the new factory.
			this.loggerFactory = factory == null ? new LoggerFactory() : factory;
			this.logger = this.loggerFactory.CreateLogger<PdfDocument>();
		}

		#endregion

		#region Methods

		/// <summary>
		/// Closes the PdfDocument instance.
		/// </summary>
		public void Close()
		{
			try
			{
				// Delegates closing to the engine through owt. Errors are rewrapped with a
				// close-specific message.
				this.Engine.owt();
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to close pdf document. Inner exception {0}.", ex.Message));
			}
		}

		/// <summary>
		/// Detach the stream from PdfDocument engine.
		/// </summary>
		public void DetachStream()
		{
			// Read-only documents return without touching the engine, so no exception is raised
			// for them.
			if (this.IsReadOnly)
			{
				return;
			}

			try
			{
				this.Engine.oww();
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to detach stream from pdf document. Inner exception {0}.", ex.Message));
			}
		}

		private void PrepareForSave()
		{
		}

		/// <summary>
		/// Saves the pdf document to a file.
		/// </summary>
		/// <param name="fileName">The file name.</param>
		/// <exception cref="PdfDocumentException">Invalid file. The directory does not exist.</exception>
		public void Save(string fileName)
		{
			// PrepareForSave is called before writing in all three Save overloads. The engine
			// writes straight to the named file through oxq.
			this.PrepareForSave();
			try
			{
				Engine.oxq(fileName);
			}
			catch (System.Threading.ThreadAbortException)
			{
				// do nothing when thread abort is called to stop the process
			}
			catch (Exception e)
			{
				// Logs the full exception through the configured logger, then rethrows as
				// PdfDocumentException with only the message.
				logger.LogError(e, "Unable to save pdf document.");
				throw new PdfDocumentException(string.Format("Unable to save pdf document. Inner exception {0}.", e.Message));
			}
		}

		/// <summary>
		/// Saves the pdf document writting the result in a stream.
		/// </summary>
		/// <param name="stream">The stream.</param>
		/// <exception cref="PdfDocumentException">Invalid stream. The stream is disposed.</exception>
		public void Save(Stream stream)
		{
			this.PrepareForSave();
			try
			{
				// The caller's stream receives the output. It is not disposed or rewound here.
				Engine.owm(stream);
			}
			catch (System.Threading.ThreadAbortException)
			{
				// do nothing when thread abort is called to stop the process
			}
			catch (Exception e)
			{
				logger.LogError(e, "Unable to save pdf document.");
				throw new PdfDocumentException(string.Format("Unable to save pdf document. Inner exception {0}.", e.Message));
			}
		}

		/// <summary>
		/// Saves the pdf document writting the result in an array of bytes.
		/// </summary>
		/// <returns>The array of bytes that contains the pdf document.</returns>
		/// <exception cref="PdfDocumentException">Unable to save pdf document.</exception>
		public byte[] Save()
		{
			this.PrepareForSave();
			byte[] bytes = null;
			// Output is written to a private MemoryStream that is always disposed in the finally
			// block below.
			MemoryStream stream = new MemoryStream();
			try
			{
				Engine.owm(stream);
				// GetBuffer returns the whole internal buffer, which can be larger than the data
				// written. Copying only stream.Length bytes drops the spare capacity. For example,
				// with a 512-byte buffer holding 300 bytes, only 300 are copied.
				bytes = new byte[stream.Length];
				Array.Copy(stream.GetBuffer(), bytes, bytes.Length);
			}
			catch (System.Threading.ThreadAbortException)
			{
				// do nothing when thread abort is called to stop the process
			}
			catch (Exception e)
			{
				logger.LogError(e, "Unable to save pdf document.");
				throw new PdfDocumentException(string.Format("Unable to save pdf document. Inner exception {0}.", e.Message));
			}
			finally
			{
				stream.Dispose();
			}
			// Stays null only if the abort branch was taken before bytes was assigned.
			return bytes;
		}

		#region Pages, Templates and Fonts Collections

		/// <summary>
		/// Gets the PdfPageCollection object that represent the PdfPage collecton for PdfDocument.
		/// </summary>
		public PdfPageCollection Pages
		{
			get
			{
				return this.pages;
			}
		}

		/// <summary>
		/// Gets the PdfFontCollection object that represent the collection of PdfFont objects for PdfDocument.
		/// </summary>
		public PdfFontCollection Fonts
		{
			get
			{
				return this.fonts;
			}
		}

		/// <summary>
		/// Gets the PdfTamplateCollection object that represent the collection of PdfTemplate objects for PdfDocument.
		/// </summary>
		public PdfTemplateCollection Templates
		{
			get
			{
				return this.templates;
			}
		}

		/// <summary>
		/// Gets the bookmarks collection of the pdf document.
		/// </summary>
		public PdfBookmarksCollection Bookmarks
		{
			get
			{
				// A new PdfBookmarksCollection is built on every read, so each access returns a
				// fresh wrapper over the document.
				PdfBookmarksCollection bookmarks;
				try
				{
					bookmarks = new PdfBookmarksCollection(this);
					return bookmarks;
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Unable to get bookmarks collection. Inner exception {0}.", ex.Message));
				}
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the document margins.
		/// </summary>
		public PdfMargins Margins
		{
			get
			{
				return this.margins;
			}
			set
			{
				// Unlike Header, Footer and the compression setters, which silently ignore the
				// value, this setter throws on a read-only document.
				if (this.IsReadOnly)
				{
					throw new PdfDocumentException("Unable to perform operation. The document is read from an existing file.");
				}

				this.margins = value;
				// Stores the object, then pushes its values to the engine, so later changes to the
				// same PdfMargins instance are not sent unless it is assigned again.
				this.Engine.owm(this.margins.values);
			}
		}

		/// <summary>
		/// Sets the document margins.
		/// </summary>
		/// <param name="margins">The margins</param>
		internal void SetMargins(PdfMargins margins)
		{
			// Only replaces the stored object. Unlike the Margins setter, nothing is sent to the
			// engine and the read-only check is skipped.
			this.margins = margins;
		}

		/// <summary>
		/// Gets or sets the folder where log files are written.
		/// </summary>
		public string LFN
		{
			get
			{
				return this.logFolderName;
			}
			set
			{
				// Null or empty values are only stored. Assigning the current value again does
				// nothing. Each new non-empty value adds another FileLoggerProvider, and providers
				// added earlier stay registered.
				if (String.Equals(this.logFolderName, value))
				{
					return;
				}

				this.logFolderName = value;
				if (!String.IsNullOrEmpty(this.logFolderName))
				{
					this.loggerFactory.AddProvider(new FileLoggerProvider(this.logFolderName));
				}
			}
		}

		public PdfTemplate Header {
			get
			{
				// The current LFN is copied to the header on every read, so a folder set after the
				// header was created still reaches it.
				var header = this.templates.Header;
				if (header != null)
					header.LFN = this.LFN;
				return header;
			}
			set
			{
				// On a read-only document the assignment is ignored without an error.
				if (!this.IsReadOnly)
				{
					this.templates.Header = value;
				}
			}
		}

		public PdfTemplate Footer {
			get
			{
				// Mirrors Header: copies LFN onto the footer on each read and skips assignment for
				// read-only documents.
				var footer = this.templates.Footer;
				if (footer != null)
					footer.LFN = this.LFN;
				return footer;
			}
			set
			{
				if (!this.IsReadOnly)
				{
					this.templates.Footer = value;
				}
			}
		}

		#endregion

		#region Methods of document manipulation

		/// <summary>
		/// Adds a new template with the specified width and height.
		/// </summary>
		/// <param name="width">Width of the template.</param>
		/// <param name="height">Height of the template</param>
		/// <returns>The PdfTemplate object that represents the newly added template.</returns>
		public PdfTemplate AddTemplate(float width, float height)
		{
			// The new template inherits the document's current log folder. It does not track later
			// LFN changes.
			PdfTemplate template = this.templates.Add(width, height);
			template.LFN = LFN;
			return template;
		}

		/// <summary>
		/// Adds a new template with the specified bounds.
		/// </summary>
		/// <param name="bounds">The template bounds.</param>
		/// <returns>The PdfTemplate object that represents the newly added template.</returns>
		public PdfTemplate AddTemplate(RectangleF bounds)
		{
			// Same as the width and height overload, but the size and position come from a
			// RectangleF.
			PdfTemplate template = this.templates.Add(bounds);
			template.LFN = LFN;
			return template;
		}

		/// <summary>
		/// Creates a document page and adds it to the end of the document pages collection.
		/// </summary>
		/// <returns>The PdfPage object that represents the newly added page.</returns>
		public PdfPage AddPage()
		{
			// All AddPage, InsertPage and RemovePage overloads forward to the page collection,
			// which owns validation of indexes and arguments.
			return this.pages.Add();
		}

		/// <summary>
		/// Creates a document page with the specified margins and adds it to the end of the document pages collection.
		/// </summary>
		/// <param name="pageMargins">The margins of the new page.</param>
		/// <returns>The PdfPage object that represents the newly added page.</returns>
		public PdfPage AddPage(PdfMargins pageMargins)
		{
			return this.pages.Add(pageMargins);
		}

		/// <summary>
		/// Creates a document page with the specified parameters and adds it to the end of the document pages collection.
		/// </summary>
		/// <param name="pageSize">The size of the new page.</param>
		/// <param name="pageMargins">The margins of the new page.</param>
		/// <returns>The PdfPage object that represents the newly added page.</returns>
		public PdfPage AddPage(PdfCustomPageSize pageSize, PdfMargins pageMargins)
		{
			return this.pages.Add(pageSize, pageMargins);
		}

		/// <summary>
		/// Creates a document page with the specified parameters and adds it to the end of the document pages collection.
		/// </summary>
		/// <param name="pageSize">The size of the new page.</param>
		/// <param name="pageMargins">The margins of the new page.</param>
		/// <param name="pageOrientation">The orientation of the new page.</param>
		/// <returns>The PdfPage object that represents the newly added page.</returns>
		public PdfPage AddPage(PdfCustomPageSize pageSize, PdfMargins pageMargins, PdfPageOrientation pageOrientation)
		{
			return this.pages.Add(pageSize, pageMargins, pageOrientation);
		}

		/// <summary>
		/// Adds the specified page to the end of the document pages collection.
		/// </summary>
		/// <param name="pdfPage">The Page to add.</param>
		public void AddPage(PdfPage pdfPage)
		{
			this.pages.Add(pdfPage);
		}

		/// <summary>
		/// Inserts a document page into the document pages collection at the specified location.
		/// </summary>
		/// <param name="index">The index where to insert the page in pages collection.</param>
		/// <param name="pageSize">The size of the new page.</param>
		/// <param name="pageMargins">The margins of the new page.</param>
		/// <param name="pageOrientation">The orientation of the new page.</param>
		/// <returns>The PdfPage object that represents the newly inserted page.</returns>
		public PdfPage InsertPage(int index, PdfCustomPageSize pageSize, PdfMargins pageMargins, 
										PdfPageOrientation pageOrientation)
		{
			return this.pages.Insert(index, pageSize, pageMargins, pageOrientation);
		}

		/// <summary>
		/// Inserts the specified document page into the document pages collection at the specified index location.
		/// </summary>
		/// <param name="pageIndex">The index where to insert the page in pages collection.</param>
		/// <param name="pdfPage">The page to insert.</param>
		public void InsertPage(int pageIndex, PdfPage pdfPage)
		{
			this.pages.Insert(pageIndex, pdfPage);
		}

		/// <summary>
		/// Appends the pages of another pdf document to this document.
		/// </summary>
		/// <param name="doc">The document to append to this.</param>
		public void Append(PdfDocument doc)
		{
			// Rejects null, the same instance, and any document that shares this engine, since
			// that would copy pages into their own source.
			if (doc == null)
			{
				throw new PdfDocumentException(string.Format("Unable to append pages. Invalid document argument."));
			}

			if (doc == this || doc.Engine == this.Engine)
			{
				throw new PdfDocumentException("The document can not be appended to itself.");
			}

			// Page count before appending. Together with the count afterwards it gives the new
			// range. For example, 3 pages here plus 2 appended gives start 3 and length 5 - 3 = 2
			// in the owm call below.
			int num = Pages.Count;

			try
			{
				// Only a failure while copying pages is reported. Failures in the bookmark and
				// engine steps that follow are caught and ignored, so the appended pages remain.
				for (int i = 0; i < doc.Pages.Count; i++)
				{
					PdfPage page = doc.Pages[i];
					page.Rotation = page.Rotation;
					Pages.Add(page);
				}
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to clone pages from the document. Inner exception {0}.", ex.Message));
			}

			try
			{
				foreach (PdfBookmark bm in doc.Bookmarks)
				{
					// Bookmarks is re-read on each iteration, building a new collection wrapper
					// each time. Each source bookmark's nativeBookmark is passed to the target's
					// nativeBookmarks.
					Bookmarks.nativeBookmarks.__n7e8fcddb07cdf689fbe68745(bm.nativeBookmark);
				}
			}
			catch
			{

			}

			try
			{
				Engine.owt(doc.Engine);
			}
			catch
			{

			}

			try
			{
				// Passes the source engine with the range of pages just appended, from num through
				// the new count.
				Engine.owm(doc.Engine, num, this.Pages.Count - num);
			}
			catch
			{

			}

			try
			{
				Engine.owm(doc.Engine);
			}
			catch
			{

			}

			// The source engine is added to the collection returned by owp. This step is outside
			// any try, so an exception here propagates unwrapped.
			Engine.owp().Add(doc.Engine);
		}

		/// <summary>
		/// Removes the specified page from this document pages collection.
		/// </summary>
		/// <param name="pdfPage">The page to remove.</param>
		public void RemovePage(PdfPage pdfPage)
		{
			this.pages.Remove(pdfPage);
		}

		/// <summary>
		/// Removes the document page at the specified index location from this document pages collection.
		/// </summary>
		/// <param name="index">The index location of the page to be removed.</param>
		public void RemovePageAt(int index)
		{
			this.pages.RemoveAt(index);
		}

		#endregion

		#region Fonts

		/// <summary>
		/// Adds a PdfFont base on a system font. Glyph data is embedded.
		/// </summary>
		/// <param name="font">The PdfFont to be added.</param>
		/// <returns>An instance of PdfFont.</returns>
		public PdfFont AddFont(Font font)
		{
			// Calls the two-argument overload with embedding forced on, matching the summary that
			// glyph data is embedded.
			return this.fonts.Add(font, true);
		}

		/// <summary>
		/// Adds a PdfFont base on a system font.
		/// </summary>
		/// <param name="font">The system font to be added.</param>
		/// <param name="embedFont">True to embed font.</param>
		/// <returns>An instance of PdfFont.</returns>
		public PdfFont AddFont(Font font, bool embedFont)
		{
			return this.fonts.Add(font, embedFont);
		}

		/// <summary>
		/// Adds a PdfFont base on a True Type Font file.
		/// </summary>
		/// <param name="fontFileName">The file name.</param>
		/// <returns>An instance of PdfFont.</returns>
		public PdfFont AddFont(string fontFileName)
		{
			return this.fonts.Add(fontFileName);
		}

		/// <summary>
		/// Adds a standard PdfFont.
		/// </summary>
		/// <param name="stdFont">The standard font.</param>
		/// <returns>An instance of PdfFont.</returns>
		public PdfFont AddFont(PdfStandardFont stdFont)
		{
			return this.fonts.Add(stdFont);
		}

		/// <summary>
		/// Adds a standard PdfFont CJK.
		/// </summary>
		/// <param name="stdCJKFont">The standard font.</param>
		/// <returns>An instance of PdfFont.</returns>
		public PdfFont AddFont(PdfStandardCJKFont stdCJKFont)
		{
			return this.fonts.Add(stdCJKFont);
		}

		#endregion

		#region Static Methods

		/// <summary>
		/// Gets number of pages contained in the specified document.
		/// </summary>
		/// <param name="fileName">The file name of existing pdf document.</param>
		/// <returns>The number of pages in the pdf document.</returns>
		public static int GetPagesCount(string fileName)
		{
			int count;
			// The file is opened read-only with shared read access. An exception from this
			// constructor, such as a missing file, is not wrapped in PdfDocumentException.
			Stream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
			try
			{
				count = GetPagesCount(stream);
			}
			finally
			{
				// Closes the file even when counting throws, so the handle is not held after an
				// error.
				stream.Close();
			}
			return count;
		}

		/// <summary>
		/// Gets number of pages contained in the specified document.
		/// </summary>
		/// <param name="stream">The stream that contains pdf document.</param>
		/// <returns>The number of pages in the pdf document.</returns>
		public static int GetPagesCount(Stream stream)
		{
			int result;
			try
			{
				// Counts pages through the static engine method without building a PdfDocument.
				// The stream position is left wherever the engine stops reading.
				result = DocumentEngine.oxq(stream);
				return result;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to get pages count. Inner exception {0}.", ex.Message));
			}
		}

		#endregion

		#region Document Properties

		/// <summary>
		/// Gets the DocumentInformation object that contains document information.
		/// </summary>
		public PdfDocumentInformation DocumentInformation
		{
			get
			{
				return this.documentInformation;
			}
		}

		/// <summary>
		/// Gets the DocumentSecurity object that contains document security settings.
		/// </summary>
		public PdfDocumentSecurity Security
		{
			get
			{
				return this.security;
			}
		}

		/// <summary>
		/// Gets the ViewerPreferences object that contains document viewer preferences.
		/// </summary>
		public PdfViewerPreferences ViewerPreferences
		{
			get
			{
				return this.viewerPreferences;
			}
		}

		#endregion

		#region Internal methods

		internal bool CheckEngineFlag()
		{
			// Returns the engine flag read through oxu unchanged.
			return this.Engine.oxu();
		}

		internal void SetCompressionFlag(bool isMM30)
		{
			// Passes the flag straight to the engine through oxv, with no read-only check.
			this.Engine.oxv(isMM30);
		}

		internal void ApplyOptions(DocumentOptions options)
		{
			// EnumMapper converts the options into a structure tag name before it is given to the
			// engine.
			this.Engine.owm(EnumMapper.GetStructureTagName(options));
		}

		internal void FlushEngine()
		{
			this.Engine.owm();
		}

		public string Language {
			get
			{
				// Language and Title read and write the engine directly. Neither setter checks
				// IsReadOnly or validates the value.
				return this.Engine.oxx();
			}
			set
			{
				this.Engine.owr(value);
			}
		}

		public string Title {
			get
			{
				return this.Engine.oxy();
			}
			set
			{
				this.Engine.owt(value);
			}
		}

		#endregion

		#region Bookmarks

		/// <summary>
		/// Adds a new bookmark to the PdfDocument bookmarks collection.
		/// </summary>
		/// <param name="text"></param>
		/// <param name="destination"></param>
		/// <returns></returns>
		public PdfBookmark AddBookmark(string text, PdfDestination destination)
		{
			try
			{
				// Adds a top-level entry through the engine's oxa result. A null destination
				// throws while dereferencing and is reported through the wrapped message.
				IElementDescriptor bookmark = this.Engine.oxa().__n7e8fcddb07cdf689fbe68745(text, destination.nativeDestination);
				// Wraps the engine result in a PdfBookmark bound to this document.
				PdfBookmark pdfBookmark = PdfBookmark.FromNativeBookmark(this, bookmark);
				return pdfBookmark;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to create bookmark. Inner exception {0}.", ex.Message));
			}
		}

		/// <param name="text"></param>
		/// <param name="destination"></param>
		/// <param name="parent"></param>
		public PdfBookmark AddBookmark(string text, PdfDestination destination, PdfBookmark parent)
		{
			// The parent is checked explicitly before the try, while a null destination is caught
			// only by the general handler below.
			if (parent == null)
			{
				throw new PdfDocumentException("Unable to create bookmark. Invalid argument.");
			}
			
			try
			{
				// Adds the new bookmark as a child of the parent's native bookmark rather than at
				// the top level.
				IElementDescriptor bookmark = parent.nativeBookmark.__n47bab4bc5abd3f341028e308().__n7e8fcddb07cdf689fbe68745(text, destination.nativeDestination);
				PdfBookmark pdfBookmark = PdfBookmark.FromNativeBookmark(this, bookmark);
				return pdfBookmark;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to create bookmark. Inner exception {0}.", ex.Message));
			}
		}

		#endregion

		#region Attachments

		/// <summary>
		/// Add an file attachement to PDF.
		/// </summary>
		public void AddAssociatedFile(string filePath, PdfAttachmentRelationship relationship,
						string mimeType, string description)
		{
			try
			{
				// Forwards path, mapped relationship, MIME type and description to the engine,
				// which reads the file itself.
				this.Engine.owm(filePath, EnumMapper.FromLibraryAttachmentRelationship(relationship), mimeType, description);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to add associated file to pdf. Inner exception {0}.", ex.Message));
			}
		}

		public void AddAssociatedFile(Stream stream, string fileName, PdfAttachmentRelationship relationship,
						string mimeType, string description)
		{
			try
			{
				// The stream overload also needs the file name that will be stored for the
				// attachment, since the stream carries no name.
				this.Engine.owm(stream, fileName, EnumMapper.FromLibraryAttachmentRelationship(relationship), mimeType, description);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to add associated file to pdf. Inner exception {0}.", ex.Message));
			}
		}

		internal void EmbedAttachment(string namespaceUri, string prefix, string versionName, System.Collections.Generic.IDictionary<string, string> properties)
		{
			try
			{
				// Sends the namespace, prefix, version label and property pairs to the engine.
				// Failures are reported as an electronic business document error.
				Engine.owm(namespaceUri, prefix, versionName, properties);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format("Unable to attach electronic business document to PDF. Inner exception {0}.", ex.Message));
			}
		}

		/// <param name="stream">The zugferd xml input stream</param>
		/// <param name="profile">The zugferd profile type</param>
		/// <param name="relationship">The attachment relationship</param>
		internal void AddInvoiceAttachment(Stream stream, InvoiceProfile profile, PdfAttachmentRelationship relationship)
		{
			// Defaults to FacturX10 when no version is given. The file path overload below does
			// the same.
			AddInvoiceAttachment(stream, profile, relationship, FacturXVersion.FacturX10);
		}

		/// <param name="stream">The zugferd xml input stream</param>
		/// <param name="profile">The zugferd profile type</param>
		/// <param name="relationship">The attachment relationship</param>
		/// <param name="version">The invoice standard version</param>
		internal void AddInvoiceAttachment(Stream stream, InvoiceProfile profile, PdfAttachmentRelationship relationship, FacturXVersion version)
		{
			if (stream == null)
			{
				throw new PdfDocumentException("Unable to attach electronic business document to PDF. The stream is null.");
			}

			// Only PDF/A-3b, PDF/A-3u or PDF/A-3a conformance is accepted. Any other level throws
			// before the input stream is read.
			if (Engine.oxt() != PdfConformance.Pdf_A_3b && Engine.oxt() != PdfConformance.Pdf_A_3u && Engine.oxt() != PdfConformance.Pdf_A_3a)
			{
				throw new PdfDocumentException("To create ZUGFeRD pdf documents the standard for this pdf\ndocument must be Pdf_A_3b, Pdf_A_3u or Pdf_A_3a.");
			}

			System.IO.MemoryStream memoryStream = new System.IO.MemoryStream();

			byte[] buffer = new byte[8192];
			int bytesRead;

			// Copies the caller's stream in 8192-byte chunks from its current position. For
			// example, 20000 bytes arrive as 8192, 8192 and 3616. The caller's stream is not
			// closed.
			while ((bytesRead = stream.Read(buffer, 0, buffer.Length)) > 0)
			{
	            memoryStream.Write(buffer, 0, bytesRead);
	        }

			// Rewinds the copy so the engine reads the XML from its first byte.
			memoryStream.Position = 0;

			// The stored attachment name depends on version and profile, as chosen in
			// GetInvoiceFileName.
			string fileName = GetInvoiceFileName(profile, version);

			// The file is attached as text/xml. Zugferd20 gets the ZUGFeRD description and every
			// other version the Factur-X one.
			AddAssociatedFile(memoryStream, fileName, relationship, "text/xml", 
				version == FacturXVersion.Zugferd20 ? "ZUGFeRD Invoice" : "Factur-X Invoice");
			
			System.Collections.Generic.Dictionary<string, string> properties =
				new System.Collections.Generic.Dictionary<string, string>();
			// The metadata relationship is always Alternative, independent of the relationship
			// argument used for the attachment above.
			properties["AFRelationship"] = "Alternative";
			properties["Filename"] = fileName;
			properties["Description"] = version == FacturXVersion.Zugferd20 ? "ZUGFeRD Invoice" : "Factur-X/ZUGFeRD invoice";
			// GetProfileName throws for an unlisted profile, but only after the file has already
			// been attached.
			properties["Profile"] = GetProfileName(profile);

			// Zugferd20 uses the ZUGFeRD namespace, prefix and version label. Every other version
			// uses the Factur-X ones.
			if (version == FacturXVersion.Zugferd20)
			{
				EmbedAttachment("http://www.ferd-net.de", "ZUGFeRD",  "ZUGFeRD Version", properties);
			}
			else
			{
				EmbedAttachment("urn:factur-x:schema:ExtendedRessourceFile:faktur-X_URI", "Factur-X", "Factur-X Version", properties);
			}
		}

		/// <param name="filePath">The zugferd filePath</param>
		/// <param name="profile">The zugferd profile type</param>
		/// <param name="relationship">The attachment relationship</param>
		internal void AddInvoiceAttachment(string filePath, InvoiceProfile profile, PdfAttachmentRelationship relationship)
		{
			AddInvoiceAttachment(filePath, profile, relationship, FacturXVersion.FacturX10);
		}

		/// <param name="filePath">The zugferd filePath</param>
		/// <param name="profile">The zugferd profile type</param>
		/// <param name="relationship">The attachment relationship</param>
		/// <param name="version">The invoice standard version</param>
		internal void AddInvoiceAttachment(string filePath, InvoiceProfile profile, PdfAttachmentRelationship relationship, FacturXVersion version)
		{
			// Null and empty paths are rejected before the existence check.
			if (string.IsNullOrEmpty(filePath))
			{
				throw new PdfDocumentException("Unable to attach electronic business document to PDF. The file path is empty.");
			}

			if (!System.IO.File.Exists(filePath))
			{
				throw new PdfDocumentException(string.Format("Unable to attach electronic business document to PDF. The file does not exist {0}.", filePath));
			}

			// The file is opened only for the duration of the attachment and is closed by the
			// using block even if attaching throws.
			using (System.IO.FileStream xmlStream = System.IO.File.OpenRead(filePath)) 
			{
				AddInvoiceAttachment(xmlStream, profile, relationship, version);
			}
		}

		private static string GetInvoiceFileName(InvoiceProfile type, FacturXVersion version)
		{
			// Version is tested first, so Zugferd20 gives zugferd-invoice.xml for every profile,
			// including XRechnung.
			if (version == FacturXVersion.Zugferd20)
			{
				return "zugferd-invoice.xml";
			}

			// Outside Zugferd20, only XRechnung gets its own name. For example, Basic with
			// FacturX10 falls through to factur-x.xml.
			if (type == InvoiceProfile.XRechnung)
			{
				return "xrechnung.xml";
			}

			return "factur-x.xml";
		}

		private static string GetProfileName(InvoiceProfile type)
		{
			// Maps each listed profile to its upper-case metadata label. BasicWL and En16931
			// produce names containing a space.
			switch (type)
			{
				case InvoiceProfile.Minimum:
					return "MINIMUM";
				case InvoiceProfile.BasicWL:
					return "BASIC WL";
				case InvoiceProfile.Basic:
					return "BASIC";
				case InvoiceProfile.En16931:
					return "EN 16931";
				case InvoiceProfile.Extended:
					return "EXTENDED";
				case InvoiceProfile.XRechnung:
					return "XRECHNUNG";
			}
			// Reached only for a value that none of the cases covers.
			throw new PdfDocumentException("Unable to attach electronic business document to PDF. Unknown zugferd profile type.");
		}

		#endregion

		#region Advanced settings

		public PdfCompressionLevel CompressionLevel {
			get
			{
				// Reads the engine level through owy and converts it to the public enum through
				// EnumMapper.
				return EnumMapper.ToLibraryCompressionLevel(this.Engine.owy());
			}
			set
			{
				// On a read-only document the new level is ignored without an error.
				if (!this.IsReadOnly)
				{
					this.Engine.owm(EnumMapper.FromLibraryCompressionLevel(value));
				}
			}
		}

		public bool JpegCompressionEnabled {
			get
			{
				// Read from the engine through owv. The setter forwards through oww and does
				// nothing on a read-only document.
				return this.Engine.owv();
			}
			set
			{
				if (!this.IsReadOnly)
				{
					this.Engine.oww(value);
				}
			}
		}

		public int JpegCompressionLevel {
			get
			{
				return this.Engine.owx();
			}
			set
			{
				if (!this.IsReadOnly)
				{
					// Out-of-range values are clamped to 0..100 rather than rejected. For example,
					// -5 becomes 0 and 150 becomes 100 before reaching the engine.
					if (value < 0)
					{
						value = 0;
					}

					if (value > 100)
					{
						value = 100;
					}

					this.Engine.owm(value);
				}
			}
		}
		#endregion

		#endregion
	}
}
