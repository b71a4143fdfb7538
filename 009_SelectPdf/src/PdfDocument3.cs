/*
 * Wraps a PDF held in a seekable stream in a DocumentWriter2 object model: every constructor
 * funnels into LoadDocument, which builds the writer, authenticates against any encryption
 * dictionary, installs the catalog and reads the version. The pages, forms, bookmarks, outlines,
 * document info and fonts are built lazily on first access and cached in fields until DisposeCore
 * clears them. Each render or search call creates a new PageSearcher and hands it a page together
 * with this instance. Save picks one of three paths: append the body to what the target already
 * holds, copy the source and then append, or rewrite through a fresh DocumentWriter2. WriteOutput
 * either saves in place or buffers the output in memory and copies it over the source path.
 * Disposal is split between Dispose, Dispose2 and DisposeCore according to IsOwner, and ownsStream
 * decides whether the source stream gets closed.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Globalization;
using System.Threading;
using System.Xml;
using System.Text.RegularExpressions;

/// <summary>
/// Represents a PDF document.
/// </summary>
public sealed class PdfDocument3 : Document3, IDisposable
{
	/// <summary>
	/// Creates a new instance by loading the PDF document from file.
	/// </summary>
	/// <param name="path">Path to PDF file.</param>
	public PdfDocument3(string path) : this(OpenFileStream(path))
	{
		// ownsStream is set only after the chained stream constructor has already run
		// LoadDocument, so from here on DisposeCore treats the opened file stream as belonging to
		// this instance and closes it.
		ownsStream = true;
		loadedFromSource = true;
		sourcePath = path;
	}

	/// <summary>
	/// Creates a new instance by loading the PDF document from file. Allows reading file in memory 
	/// or using file as a temporary file. 
	/// </summary>
	/// <param name="path">Path to PDF file.</param>
	/// <param name="loadInMemory">true to use memory stream, false to use temporary file.</param>
	public PdfDocument3(string path, bool loadInMemory) : this(OpenFileStream(path), loadInMemory)
	{
		ownsStream = true;
		loadedFromSource = true;
		sourcePath = path;
	}

	/// <summary>
	/// Also forwards realPdf, which the stream constructor stores in isRealPdf; Save then applies
	/// the AcroForm settings before writing whenever a form exists.
	/// </summary>
	internal PdfDocument3(string path, bool loadInMemory, bool realPdf) : this(OpenFileStream(path), loadInMemory, realPdf)
	{
		ownsStream = true;
		loadedFromSource = true;
		sourcePath = path;
	}
	
	public PdfDocument3(string path, string userPassword) : this(OpenFileStream(path), userPassword)
	{
		ownsStream = true;
		loadedFromSource = true;
		// The chained constructor has already authenticated with userPassword; storing the same
		// text here makes it available later through GetStoredPassword.
		SetStoredPassword(userPassword);
		sourcePath = path;
	}
	
	public PdfDocument3(string path, string userPassword, bool loadInMemory) : this(OpenFileStream(path), userPassword, loadInMemory)
	{
		ownsStream = true;
		loadedFromSource = true;
		SetStoredPassword(userPassword);
		sourcePath = path;
	}

	internal PdfDocument3(string path, string userPassword, bool loadInMemory, bool realPdf) : this(OpenFileStream(path), userPassword, loadInMemory, realPdf)
	{
		ownsStream = true;
		loadedFromSource = true;
		SetStoredPassword(userPassword);
		sourcePath = path;
	}

	/// <summary>
	/// Creates a new instance by loading the PDF document from a byte array.
	/// </summary>
	/// <param name="raw">PDF content stored in a byte array.</param>
	public PdfDocument3(byte[] raw) : this(CreateMemoryStream(raw))
	{
		// Byte-array sources leave sourcePath unset, so when WriteOutput cannot save in place, the
		// result stays in outputBuffer and no file is written.
		ownsStream = true;
		loadedFromSource = true;
	}

	/// <summary>
	/// Creates a new instance by loading the PDF document from a byte array.
	/// </summary>
	/// <param name="raw">PDF content stored in a byte array.</param>
	/// <param name="loadInMemory">true to use memory stream, false to use temporary file.</param>
	public PdfDocument3(byte[] raw, bool loadInMemory) : this(CreateMemoryStream(raw), loadInMemory)
	{
		ownsStream = true;
		loadedFromSource = true;
	}
	
	public PdfDocument3(byte[] raw, string userPassword) : this(CreateMemoryStream(raw), userPassword)
	{
		ownsStream = true;
		this.SetStoredPassword(userPassword);
		loadedFromSource = true;
	}
	
	public PdfDocument3(byte[] raw, string userPassword, bool loadInMemory) : this(CreateMemoryStream(raw), userPassword, loadInMemory)
	{
		ownsStream = true;
		this.SetStoredPassword(userPassword);
		loadedFromSource = true;
	}

	/// <summary>
	/// Creates a new instance by loading the PDF document from input stream.
	/// </summary>
	/// <param name="inputStream">Input stream for reading PDF content.</param>
	public PdfDocument3(Stream inputStream)
	{
		// A null stream and a zero-length stream are both rejected before anything is read. Unlike
		// the loadInMemory overloads, this one does not trim trailing zero bytes.
		if (inputStream == null) throw new ArgumentNullException(StringResolver.Decode(-75567756));
		if (inputStream.Length == 0) throw new FontException(StringResolver.Decode(-75567883));

		if (inputStream.Position != 0) inputStream.Position = 0;

		LoadDocument(inputStream);
	}

	/// <summary>
	/// Creates a new instance by loading the PDF document from input stream.
	/// </summary>
	/// <param name="inputStream">Input stream for reading PDF content.</param>
	/// <param name="loadInMemory">true to use memory stream, false to use temporary file.</param>
	public PdfDocument3(Stream inputStream, bool loadInMemory)
	{
		if (inputStream == null) throw new ArgumentNullException(StringResolver.Decode(-75567869));
		if (inputStream.Length == 0) throw new FontException(StringResolver.Decode(-75567883));

		// When the last byte is zero, TrimTrailingZeros returns a new MemoryStream and disposes
		// the caller's stream, so the caller must not use its stream afterwards.
		Stream stream = TrimTrailingZeros(inputStream);
		
		// In LoadDocument, isTolerant selects a different DocumentWriter2 constructor and allows
		// one retry after a failed load.
		isTolerant = loadInMemory;
		if (stream.Position != 0) stream.Position = 0;
		LoadDocument(stream);
	}

	internal PdfDocument3(Stream inputStream, bool loadInMemory, bool realPdf)
	{
		if (inputStream == null) throw new ArgumentNullException(StringResolver.Decode(-75567842));
		if (inputStream.Length == 0) throw new FontException(StringResolver.Decode(-75567883));

		Stream stream = TrimTrailingZeros(inputStream);

		isTolerant = loadInMemory;
		isRealPdf = realPdf;
		if (stream.Position != 0) stream.Position = 0;
		LoadDocument(stream);
	}

	/// <summary>
	/// Open PDF using provided user password.
	/// </summary>
	/// <param name="inputStream">Input stream for reading PDF content.</param>
	/// <param name="userPassword">User password.</param>
	public PdfDocument3(Stream inputStream, string userPassword)
	{
		if (inputStream == null) throw new ArgumentNullException(StringResolver.Decode(-75567851));
		if (inputStream.Length == 0) throw new FontException(StringResolver.Decode(-75567883));
		if (userPassword == null) throw new ArgumentNullException(StringResolver.Decode(-75567840));

		// The password overloads neither rewind nor trim the stream, so it is handed to
		// LoadDocument at whatever position the caller left it.
		this.userPassword = userPassword;
		LoadDocument(inputStream);
	}
	
	/// <summary>
	/// Open PDF using provided user password.
	/// </summary>
	/// <param name="inputStream">Input stream for reading PDF content.</param>
	/// <param name="userPassword">User password.</param>
	/// <param name="loadInMemory">true to use memory stream, false to use temporary file.</param>
	public PdfDocument3(Stream inputStream, string userPassword, bool loadInMemory)
	{
		if (inputStream == null) throw new ArgumentNullException(StringResolver.Decode(-75567809));
		if (inputStream.Length == 0) throw new FontException(StringResolver.Decode(-75567883));
		if (userPassword == null) throw new ArgumentNullException(StringResolver.Decode(-75568438));

		isTolerant = loadInMemory;
		this.userPassword = userPassword;
		LoadDocument(inputStream);
	}

	internal PdfDocument3(Stream inputStream, string userPassword, bool loadInMemory, bool realPdf)
	{
		if (inputStream == null) throw new ArgumentNullException(StringResolver.Decode(-75568447));
		if (inputStream.Length == 0) throw new FontException(StringResolver.Decode(-75567883));
		if (userPassword == null) throw new ArgumentNullException(StringResolver.Decode(-75568420));

		isTolerant = loadInMemory;
		isRealPdf = realPdf;
		this.userPassword = userPassword;
		LoadDocument(inputStream);
	}

	/// <summary>
	/// collectErrors is set first so that LoadDocument records its failures in Errors instead of
	/// throwing; the catch below also records the argument checks and password failures. The out
	/// parameter is always assigned, possibly to an empty list.
	/// </summary>
	internal PdfDocument3(Stream inputStream, string userPassword, out List<FontException> errors)
	{
		try
		{
			collectErrors = true;
			if (inputStream == null) throw new ArgumentNullException(StringResolver.Decode(-75568405));
			if (inputStream.Length == 0) throw new FontException(StringResolver.Decode(-75567883));

			SetStoredPassword(userPassword);

			Stream stream = TrimTrailingZeros(inputStream);
			if (stream.Position != 0)
				stream.Position = 0;
			LoadDocument(stream);
		}
		catch (Exception ex)
		{
			Errors.Add(new FontException(ex.Message));
		}
		errors = Errors;
	}

	internal bool HasFormOverride()
	{
		// needsFormRefresh is set during load by InspectAcroForm and is read by Save to decide
		// whether the AcroForm settings are applied.
		return needsFormRefresh;
	}
	internal void SetFormOverride(bool value)
	{
		needsFormRefresh = value;
	}

	internal bool HasConformanceEntry()
	{
		return hasConformanceEntry;
	}

	/// <summary>
	/// Settings for the document instance.
	/// </summary>
	public RenderOptions3 GetRenderSettings()
	{
		return renderOptions;
	}

	/// <summary>
	/// Settings for the document instance.
	/// </summary>
	public void SetRenderSettings(RenderOptions3 settings)
	{
		renderOptions = settings;
	}

	internal XmpSchemaBase GetXmpSchema()
	{
		return xmpSchema;
	}
	internal void SetXmpSchema(XmpSchemaBase value)
	{
		xmpSchema = value;
	}

	public ListNumberFormat GetNumberFormat()
	{
		return numberFormat;
	}

	public void AddNumberFormat(ListNumberFormat format)
	{
		// Creates the collection on first use; hasNumberFormats makes WriteBody call
		// UpdatePageBoxes on every save from then on, which relies on numberFormats being
		// non-null.
		if (numberFormats == null) numberFormats = new ItemCollection16();
		hasNumberFormats = true;
		numberFormats.Add(format);
	}

	internal string GetStoredPassword()
	{
		return storedPassword;
	}
	internal void SetStoredPassword(string password)
	{
		storedPassword = password;
	}

	public EmbeddedFileCollection GetBookmarks()
	{
		// An empty user password and a registered handler cause the handler to be asked for a
		// password, and whatever text it returns becomes userPassword before any decryption below.
		if (HasPasswordHandler() && userPassword == string.Empty)
		{
			LabelText args = new LabelText();
			passwordRequired(this, args);
			userPassword = args.GetText();
		}
		
		// Decrypt is run again in attachments-only mode; passing true keeps the metadata check on
		// in TryAuthenticatePassword.
		if (attachmentsOnly)
			Decrypt(attachmentsOnly);

		// The result is cached only when the names dictionary exists; without one, bookmarks stays
		// null and the lookup repeats on every call.
		if (bookmarks == null)
		{
			PropertyBag3 loc = GetNamesDictionary();
			if (loc != null)
			{
				// With the entry present, the collection is built from the names dictionary and
				// registered with the catalog. Without it, an empty collection becomes the root of
				// the catalog dictionary, if that dictionary exists.
				if (loc.ContainsKey2(StringResolver.Decode(-75576719)))
				{
					bookmarks = new EmbeddedFileCollection(loc, GetWriter());
					if (bookmarks != null)
						GetCatalog().SetSignature(bookmarks);
				}
				else
				{
					bookmarks = new EmbeddedFileCollection();
					if (GetCatalog().GetDictionary() != null)
						GetCatalog().GetDictionary().SetRoot(bookmarks);
				}
			}
		}
		
		return bookmarks;
	}

	public void SetFormFields(FolderViewState value)
	{
		GetCatalog().SetBorder(value);
	}

	public FolderViewState GetFormFields()
	{
		// Built once from the dictionary that GetFormDictionary returns. When that dictionary
		// names a path, the first bookmark whose Path equals it is handed to IconSize;
		// GetBookmarks may raise the password event along the way.
		if (formFields == null)
		{
			PropertyBag3 loc = GetFormDictionary();
			if (loc != null)
			{
				formFields = new FolderViewState(loc);
				TextValue n = loc.GetValue(StringResolver.Decode(-75684883)) as TextValue;
				if (n != null && !string.IsNullOrEmpty(n.GetString()))
				{
					foreach (DataCompressor r in GetBookmarks() ?? new EmbeddedFileCollection())
					{
						if (n.GetString() == r.Path())
						{
							formFields.IconSize(r);
							break;
						}
					}
				}
			}
		}
		return formFields;
	}

	/// <summary>
	/// The PDF colorspace.
	/// </summary>
	public ColorSpace3 GetColorMode()
	{
		// Any stored value other than Undefined, CMYK or GrayScale is reported as RGB; the setter
		// below applies the same rule when storing.
		if (colorMode == ColorSpace3.Undefined || colorMode == ColorSpace3.CMYK || colorMode == ColorSpace3.GrayScale)
			return colorMode;
		else
			return ColorSpace3.RGB;
	}

	/// <summary>
	/// The PDF colorspace.
	/// </summary>
	public void SetColorMode(ColorSpace3 value)
	{
		if (value == ColorSpace3.Undefined || value == ColorSpace3.CMYK || value == ColorSpace3.GrayScale)
			colorMode = value;
		else
			colorMode = ColorSpace3.RGB;
	}

	public FormDataManager GetAcroForm()
	{
		// Builds the form once. The page linking below runs only when the form has at least one
		// field and formLinked is still false. With no AcroForm dictionary, null is returned and
		// the lookup repeats on every call.
		if (acroForm == null)
		{
			PropertyBag3 loc = GetAcroFormDictionary();
			if (loc != null)
			{
				acroForm = new FormDataManager(loc, GetWriter());
				
				if (acroForm != null)
				{
					if (acroForm.GetFields().GetCount() != 0)
					{
						GetCatalog().SetResources(acroForm);
						formFieldCount = acroForm.GetFields().GetCount();

						List<long> catalogObjectNumbers = null;
						if (!formLinked)
						{
							// The loop bound is the page count of the document that owns the form,
							// reached through the form's own document chain rather than through
							// this instance.
							for (int n = 0; n < (acroForm.GetDocument().GetDocument() as PdfDocument3).GetPages().GetRootDepth(); n++)
							{
								PageElement pageBase = (acroForm.GetDocument().GetDocument() as PdfDocument3).GetPages()[n] as PageElement;
								if (catalogObjectNumbers == null && pageBase != null)
									catalogObjectNumbers = pageBase.GetObjectIds();
								if ((pageBase != null) && (catalogObjectNumbers != null) && (catalogObjectNumbers.Count > 0))
									pageBase.ApplyContentRefs(catalogObjectNumbers);
							}
							if (catalogObjectNumbers != null)
								catalogObjectNumbers.Clear();

							// A locked form keeps its fields uninitialized. formLinked makes sure
							// the linking and initialization happen only once per document.
							if (!acroForm.IsLocked())
								acroForm.GetFields().Initialize(formFieldCount);
							formLinked = true;
						}
					}
				}
			}
		}
		return acroForm;
	}

	/// <summary>
	/// PDF document pages.
	/// </summary>
	public ItemCollection GetPages()
	{
		// One ItemCollection is created per document and kept until DisposeCore clears it.
		if (pages == null)
			pages = new ItemCollection(this, GetWriter());
		return pages;
	}

	public override TreeItemCollection GetPageLabels()
	{
		if (pageLabels == null)
		{
			// When the catalog entry exists and resolves to a dictionary, the tree is rebuilt from
			// it and linked to its ancestors. In every other case CreateOutline replaces the entry
			// with an empty collection, so even a read can change the catalog.
			if (GetCatalog().ContainsKey2(StringResolver.Decode(-75568410)))
			{
				PropertyBag3 dict = DocumentWriter2.UnwrapIndirect(GetCatalog().GetValue(StringResolver.Decode(-75568410))) as PropertyBag3;
				if (dict != null)
				{
					pageLabels = new TreeItemCollection(dict, GetWriter());
					pageLabels.LinkAncestors();
				}
				else
					pageLabels = CreateOutline();
			}
			else
				pageLabels = CreateOutline();
		}
		return pageLabels;
	}

	public ItemCollection9 GetPageLabels2()
	{
		if (pageLabels2 == null)
		{
			// With the entry absent and autoCreateLabels false, null is returned and the check
			// repeats on the next call.
			if (GetCatalog().ContainsKey2(StringResolver.Decode(-75576731)))
			{
				if (pageLabels2 == null)
				{
					PropertyBag3 dict = DocumentWriter2.UnwrapIndirect(GetCatalog().GetValue(StringResolver.Decode(-75576731))) as PropertyBag3;
					pageLabels2 = new ItemCollection9(dict, GetWriter());
				}
			}
			if ((pageLabels2 == null) && (autoCreateLabels))
				pageLabels2 = CreatePageLabels2();
		}
		return pageLabels2;
	}

	/// <summary>
	/// Number of pages in document.
	/// </summary>
	public override int GetPdfaValidationCount()
	{
		// Page count; RenderPages and WriteFdf use it as the exclusive upper bound for page
		// indexes.
		return GetPages().GetRootDepth();
	}

	/// <summary>
	/// The outputs intent subtype. Set (and get) this property if the output conditions are specified.
	/// </summary>
	public PdfConformance GetConformance()
	{
		// Detection reruns only while the cached value is Undefined. DetectConformance returns
		// None when its metadata scan finds nothing, which is then cached, but it hands back
		// Undefined unchanged when an intent array exists without a recognized entry, and then
		// detection reruns on the next call.
		if (conformanceLevel == PdfConformance.Undefined)
			conformanceLevel = DetectConformance(conformanceLevel);
		return conformanceLevel;
	}

	/// <summary>
	/// The outputs intent subtype. Set this property if the output conditions are specified.
	/// </summary>
	public void SetConformance(PdfConformance value)
	{
		// Only Undefined and Pdf_A1B are accepted; any other value throws, with the value's name
		// inside the message.
		if (value != PdfConformance.Undefined && value != PdfConformance.Pdf_A1B)
			throw new FontException(StringResolver.Decode(-75568399) + value.ToString() + StringResolver.Decode(-75568494));
		
		conformanceLevel = value;
		if (value == PdfConformance.Pdf_A1B)
		{
			// PdfDocument2.conformance is static, so this setting is seen by every document until
			// Save puts back previousConformance and then resets the static to None after writing.
			forcesPdfA = true;
			previousConformance = PdfDocument2.conformance;
			PdfDocument2.conformance = value;
		}
	}

	/// <summary>
	/// Fonts used in document.
	/// </summary>
	public FontInfo[] GetWidgets()
	{
		// Fonts are collected once across all pages, but every call returns a new array copy of
		// the cached list.
		if (fonts == null)
			fonts = CollectFonts();
		return fonts.ToArray();
	}

	/// <summary>
	/// Returns true if document is Adobe LiveCycle encrypted, and is opened.
	/// </summary>
	public bool IsLiveCycleEncrypted()
	{
		// Rescans the whole source stream on every call; the result is not cached for later calls.
		isLiveCycle = DetectLiveCycle();
		return isLiveCycle;
	}

	/// <summary>
	///  Returns true if document is XFA(XML form), and is opened.
	/// </summary>
	public bool IsXfaForm()
	{
		// Reports true whenever the catalog entry read by GetFormDictionary resolves to a
		// dictionary, and isXfa simply mirrors the answer.
		bool xfaForm = GetFormDictionary() != null;
		if (xfaForm)
		{
			isXfa = true;
			return isXfa;
		}
		else
		{
			isXfa = false;
			return isXfa;
		}
	}
	
	internal bool IsImported()
	{
		return isImported;
	}
	internal void SetImported(bool value)
	{
		isImported = value;
	}

	internal Document3 GetOwner()
	{
		return owner;
	}
	internal void SetOwner(Document3 value)
	{
		owner = value;
	}

	public void AddPasswordRequired(PasswordRequiredHandler value)
	{
		// Lock-free add: the combined delegate is installed only if the field still holds the
		// value read at the start of the pass. If another thread changed it in the meantime, the
		// loop retries with the newer value.
		PasswordRequiredHandler current = passwordRequired;
		PasswordRequiredHandler previous;
		do
		{
			previous = current;
			PasswordRequiredHandler newHandler = (PasswordRequiredHandler)Delegate.Combine(previous, value);
			current = Interlocked.CompareExchange(ref passwordRequired, newHandler, previous);
		}
		while (current != previous);
	}
	
	public void RemovePasswordRequired(PasswordRequiredHandler value)
	{
		// Same compare-and-swap loop as the add; Delegate.Remove drops the last matching
		// registration and leaves the list unchanged when the handler was never added.
		PasswordRequiredHandler current = passwordRequired;
		PasswordRequiredHandler previous;
		do
		{
			previous = current;
			PasswordRequiredHandler newHandler = (PasswordRequiredHandler)Delegate.Remove(previous, value);
			current = Interlocked.CompareExchange(ref passwordRequired, newHandler, previous);
		}
		while (current != previous);
	}

	internal bool HasPasswordHandler()
	{
		return passwordRequired != null;
	}
	
	internal void RaisePasswordRequired(LabelText args)
	{
		// Invokes the field without a null check, so callers must first confirm
		// HasPasswordHandler.
		passwordRequired(this, args);
	}

	private static Stream OpenFileStream(string path)
	{
		// A null path throws ArgumentNullException and a missing file throws ArgumentException.
		// openedFromFile is static and shared by all instances; LoadDocument's failure path reads
		// it to decide whether to close SourceStream.
		if (path == null) throw new ArgumentNullException(StringResolver.Decode(-75568463));
		if (!File.Exists(path)) throw new ArgumentException(StringResolver.Decode(-75567919), StringResolver.Decode(-75568564));
		openedFromFile = true;
		FileInfo fileInfo = new FileInfo(path);
		Stream fileStream;
		// Read-only files are opened with OpenRead. Other files are opened for reading while still
		// letting other handles read, write or delete them.
		if ((fileInfo.Attributes & FileAttributes.ReadOnly) != 0)
		{
			fileStream = fileInfo.OpenRead();
		}
		else
		{
			try
			{
				fileStream = fileInfo.Open(System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Delete | System.IO.FileShare.ReadWrite | System.IO.FileShare.Read);
			}
			catch (System.IO.IOException)
			{
				fileStream = fileInfo.OpenRead();
			}
			catch (System.SystemException)
			{
				fileStream = fileInfo.OpenRead();
			}
		}
		
		fileStream.Position = 0;
		return fileStream;
	}

	private static Stream CreateMemoryStream(byte[] raw)
	{
		if (raw == null) throw new ArgumentNullException(StringResolver.Decode(-75568549));
		// The bytes are copied into an expandable MemoryStream, so an in-place save can append
		// to it without touching the caller's array.
		MemoryStream stream = new MemoryStream(raw.Length);
		stream.Write(raw, 0, raw.Length);
		stream.Position = 0;
		return stream;
	}

	/// <summary>
	/// Saves the document into its source.
	/// </summary>
	public void WriteOutput()
	{
		// Saves in place only when the encryption metadata flag still equals isEncrypted, no
		// security rebuild is needed, the version info is incremental, tolerant mode is off and
		// the source can be written.
		SourceStream.Position = 0;

		if ((GetEncryption().GetEncryptMetadata() == isEncrypted) && (!isEncrypted || !GetEncryption().GetDictionary().GetNeedsRebuild()) && 
			(GetVersionInfo().IsIncremental() && !isTolerant && SourceStream.CanWrite))
			Save(SourceStream);
		else
		{
			// Otherwise the whole document is saved to outputBuffer, which is then copied in
			// 8190-byte chunks over sourcePath; FileMode.Create truncates the file first. Without
			// a sourcePath the bytes stay only in outputBuffer.
			outputBuffer.SetLength(0);
			Save(outputBuffer);
			
			if (!string.IsNullOrEmpty(sourcePath)) 
			{
				using (FileStream fs = new FileStream(sourcePath, System.IO.FileMode.Create, System.IO.FileAccess.Write))
				{
					outputBuffer.Position = 0;
					byte[] buffer = new byte[8190];
					int bytesRead = outputBuffer.Read(buffer, 0, buffer.Length);
					while (bytesRead != 0)
					{
						fs.Write(buffer, 0, bytesRead);
						bytesRead = outputBuffer.Read(buffer, 0, buffer.Length);
					}
				}
			}
		}
	}

	public PageLayout2 GetRenderOptions()
	{
		// Created on first request and reused afterwards, so changes made to the returned object
		// persist between calls.
		if (renderLayout == null)
			renderLayout = new PageLayout2();
		return renderLayout;
	}

	/// <summary>
	/// Renders a selected page.
	/// </summary>
	/// <param name="pageIndex">Index of the page to render.</param>
	/// <returns>Rendered image.</returns>
	public Bitmap RenderPage(int pageIndex)
	{
		// Each call replaces searcher with a new PageSearcher, so the field only ever holds the
		// one from the most recent render or search.
		searcher = new PageSearcher();
		return searcher.RenderBitmap(GetPages()[pageIndex], this);
	}

	/// <summary>
	/// Renders a selected page.
	/// </summary>
	/// <param name="pageIndex">Index of the page to render.</param>
	/// <returns>Rendered image.</returns>
	internal Metafile RenderPageMetafile(int pageIndex)
	{
		searcher = new PageSearcher();
		return searcher.RenderMetafile(GetPages()[pageIndex]);
	}

	/// <summary>
	/// Renders a selected page.
	/// </summary>
	/// <param name="pageIndex">Index of the page to render.</param>
	/// <param name="width">Image width.</param>
	/// <param name="height">Image height.</param>
	/// <returns>Rendered image.</returns>
	public Bitmap RenderPage(int pageIndex, float width, float height)
	{
		searcher = new PageSearcher();
		return searcher.RenderBitmapWithResolution(GetPages()[pageIndex], width, height, this);
	}

	/// <summary>
	/// Renders a selected page.
	/// </summary>
	/// <param name="pageIndex">Index of the page to render.</param>
	/// <param name="imageSize">Size of the output image.</param>
	/// <param name="maintainAspectRatio">If this parameter is true page will be scaled proportionally 
	/// regarding its original dimensions.</param>
	/// <returns>Rendered image.</returns>
	public Bitmap RenderPage(int pageIndex, SizeF imageSize, bool maintainAspectRatio)
	{
		searcher = new PageSearcher();
		return searcher.RenderBitmapToSize(GetPages()[pageIndex], imageSize, maintainAspectRatio, this);
	}

	/// <summary>
	/// Renders a selected page. 
	/// </summary>
	/// <param name="pageIndex">Index of the page to render.</param>
	/// <param name="imageSize">Size of the output image.</param>
	/// <param name="left">Left coordinate of a sub image rectangle. Useful when rendering large images to use less memory.</param>
	/// <param name="top">Top coordinate of a sub image rectangle. Useful when rendering large images to use less memory.</param>
	/// <param name="maintainAspectRatio">If this parameter is true page will be scaled proportionally 
	/// regarding its original dimensions.</param>
	/// <returns>Rendered image.</returns>
	public Bitmap RenderPage(int pageIndex, SizeF imageSize, float left, float top, bool maintainAspectRatio)
	{
		searcher = new PageSearcher();
		return searcher.RenderBitmapToSizeWithDpi(GetPages()[pageIndex], imageSize, left, top, maintainAspectRatio, this);
	}

	/// <summary>
	/// Renders a selected page.
	/// </summary>
	/// <param name="pageIndex">Index of the page to render.</param>
	/// <param name="bitmapConversionOptions">Bitmap conversion options.</param>
	/// <returns>Rendered image.</returns>
	public Bitmap RenderPage(int pageIndex, PageLayout2 bitmapConversionOptions)
	{
		searcher = new PageSearcher();
		// Missing fonts are resolved first, so FontResources already holds substitutes when
		// rendering starts.
		this.ResolveMissingFonts(bitmapConversionOptions);
		// The branch depends on which values are positive. For example, Width 300, Height 200 and
		// Size 800×600 take the first branch; Width 0 with Size 800×600 takes the third; all zero
		// falls back to plain RenderBitmap. In the first branch, Width and Height fill the
		// positions the five-argument RenderPage uses for left and top, and IsLandscape fills the
		// aspect-ratio position.
		if (bitmapConversionOptions.Width() > 0f && bitmapConversionOptions.Height() > 0f && bitmapConversionOptions.Size().Height > 0f && bitmapConversionOptions.Size().Width > 0f)
		{
			return searcher.RenderBitmapToSizeWithDpi(GetPages()[pageIndex], bitmapConversionOptions.Size(), bitmapConversionOptions.Width(), bitmapConversionOptions.Height(), bitmapConversionOptions.IsLandscape(), this);
		}
		else if (bitmapConversionOptions.Width() > 0f && bitmapConversionOptions.Height() > 0f)
		{
			return searcher.RenderBitmapWithResolution(GetPages()[pageIndex], bitmapConversionOptions.Width(), bitmapConversionOptions.Height(), this);
		}
		else if (bitmapConversionOptions.Size().Height > 0f && bitmapConversionOptions.Size().Width > 0f)
		{
			return searcher.RenderBitmapToSize(GetPages()[pageIndex], bitmapConversionOptions.Size(), bitmapConversionOptions.IsLandscape(), this);
		}
		else
		return searcher.RenderBitmap(GetPages()[pageIndex], this);
	}

	/// <summary>
	/// Renders a range of pages.
	/// </summary>
	/// <param name="pageIndex1">Start page index.</param>
	/// <param name="pageIndex2">End page index.</param>
	/// <returns>Array of rendered pages.</returns>
	public Bitmap[] RenderPages(int pageIndex1, int pageIndex2)
	{
		searcher = new PageSearcher();
		// Both bounds are inclusive. A negative start or an end at or beyond the page count throws
		// ArgumentOutOfRangeException, and start greater than end throws ArgumentException.
		// Example: indexes 2 to 4 fill a three-element array at positions 0 to 2.
		if ((pageIndex1 < 0) || (pageIndex2 >= GetPdfaValidationCount()))
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75568554));
		if (pageIndex1 > pageIndex2)
			throw new ArgumentException(StringResolver.Decode(-75568157));
		
		Bitmap[] bitmaps = new Bitmap[pageIndex2 - pageIndex1 + 1];
		
		for (int i = pageIndex1, j = 0; i <= pageIndex2; i++, j++)
			bitmaps[j] = searcher.RenderBitmap(GetPages()[i], this);
		
		return bitmaps;
	}

	/// <summary>
	/// Renders a range of pages.
	/// </summary>
	/// <param name="pageIndex1">Start page index.</param>
	/// <param name="pageIndex2">End page index.</param>
	/// <param name="width">Image width.</param>
	/// <param name="height">Image height.</param>
	/// <returns>Array of rendered pages.</returns>
	public Bitmap[] RenderPages(int pageIndex1, int pageIndex2, float width, float height)
	{
		searcher = new PageSearcher();
		if ((pageIndex1 < 0) || (pageIndex2 >= GetPdfaValidationCount()))
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75568554));
		if (pageIndex1 > pageIndex2)
			throw new ArgumentException(StringResolver.Decode(-75568157));
		
		// Every page in the range is rendered with the same width and height.
		Bitmap[] bitmaps = new Bitmap[pageIndex2 - pageIndex1 + 1];
		
		for (int i = pageIndex1, j = 0; i <= pageIndex2; i++, j++)
			bitmaps[j] = searcher.RenderBitmapWithResolution(GetPages()[i], width, height, this);
		
		return bitmaps;
	}

	/// <summary>
	/// Renders a range of pages.
	/// </summary>
	/// <param name="pageIndex1">Start page index.</param>
	/// <param name="pageIndex2">End page index.</param>
	/// <param name="imageSize">Size of the output images.</param>
	/// <param name="maintainAspectRatio">If this parameter is true page will be scaled proportionally 
	/// regarding its original dimensions.</param>
	/// <returns>Array of rendered pages.</returns>
	public Bitmap[] RenderPages(int pageIndex1, int pageIndex2, SizeF imageSize, bool maintainAspectRatio)
	{
		searcher = new PageSearcher();
		if ((pageIndex1 < 0) || (pageIndex2 >= GetPdfaValidationCount()))
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75568554));
		if (pageIndex1 > pageIndex2)
			throw new ArgumentException(StringResolver.Decode(-75568157));
		
		// Every page in the range is scaled to the same target size.
		Bitmap[] bitmaps = new Bitmap[pageIndex2 - pageIndex1 + 1];
		
		for (int i = pageIndex1, j = 0; i <= pageIndex2; i++, j++)
			bitmaps[j] = searcher.RenderBitmapToSize(GetPages()[i], imageSize, maintainAspectRatio, this);
		
		return bitmaps;
	}

	/// <summary>
	/// Renders a range of pages. Subimage can be specified for all pages in range.
	/// </summary>
	/// <param name="pageIndex1">Start page index.</param>
	/// <param name="pageIndex2">End page index.</param>
	/// <param name="imageSize">Size of the output images.</param>
	/// <param name="left">Left coordinate of a sub image rectangle. Useful when rendering large images to use less memory.</param>
	/// <param name="top">Top coordinate of a sub image rectangle. Useful when rendering large images to use less memory.</param>
	/// <param name="maintainAspectRatio">If this parameter is true page will be scaled proportionally 
	/// regarding its original dimensions.</param>
	/// <returns>Array of rendered pages.</returns>
	public Bitmap[] RenderPages(int pageIndex1, int pageIndex2, SizeF imageSize, float left, float top, bool maintainAspectRatio)
	{
		searcher = new PageSearcher();
		if ((pageIndex1 < 0) || (pageIndex2 >= GetPdfaValidationCount()))
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75568554));
		if (pageIndex1 > pageIndex2)
			throw new ArgumentException(StringResolver.Decode(-75568157));
		
		// Every page in the range is rendered with the same target size and the same sub-image
		// offset.
		Bitmap[] bitmaps = new Bitmap[pageIndex2 - pageIndex1 + 1];
		
		for (int i = pageIndex1, j = 0; i <= pageIndex2; i++, j++)
			bitmaps[j] = searcher.RenderBitmapToSizeWithDpi(GetPages()[i], imageSize, left, top, maintainAspectRatio, this);
		
		return bitmaps;
	}

	/// <summary>
	/// Renders a range of pages.
	/// </summary>
	/// <param name="pageIndex1">Start page index.</param>
	/// <param name="pageIndex2">End page index.</param>
	/// <param name="bitmapConversionOptions">Bitmap conversion options.</param>
	/// <returns>Array of rendered pages.</returns>
	public Bitmap[] RenderPages(int pageIndex1, int pageIndex2, PageLayout2 bitmapConversionOptions)
	{
		searcher = new PageSearcher();
		if ((pageIndex1 < 0) || (pageIndex2 >= GetPdfaValidationCount()))
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75568554));
		if (pageIndex1 > pageIndex2)
			throw new ArgumentException(StringResolver.Decode(-75568157));
		
		Bitmap[] bitmaps = new Bitmap[pageIndex2 - pageIndex1 + 1];
		// Fonts are resolved once for the whole range; the branch is re-evaluated for each page
		// but always picks the same one, since the options do not change.
		this.ResolveMissingFonts(bitmapConversionOptions);
		for (int i = pageIndex1, j = 0; i <= pageIndex2; i++, j++)
		{
			if (bitmapConversionOptions.Width() > 0f && bitmapConversionOptions.Height() > 0f && bitmapConversionOptions.Size().Height > 0f && bitmapConversionOptions.Size().Width > 0f)
				bitmaps[j] = searcher.RenderBitmapToSizeWithDpi(GetPages()[i], bitmapConversionOptions.Size(), bitmapConversionOptions.Width(), bitmapConversionOptions.Height(), bitmapConversionOptions.IsLandscape(), this);
			else if (bitmapConversionOptions.Width() > 0f && bitmapConversionOptions.Height() > 0f)
				bitmaps[j] = searcher.RenderBitmapWithResolution(GetPages()[i], bitmapConversionOptions.Width(), bitmapConversionOptions.Height(), this);
			else if (bitmapConversionOptions.Size().Height > 0f && bitmapConversionOptions.Size().Width > 0f)
				bitmaps[j] = searcher.RenderBitmapToSize(GetPages()[i], bitmapConversionOptions.Size(), bitmapConversionOptions.IsLandscape(), this);
			else
				bitmaps[j] = searcher.RenderBitmap(GetPages()[i], this);
		}

		return bitmaps;
	}

	/// <summary>
	/// Finds the position of a string, and returns its bounding rectangles.
	/// </summary>
	/// <param name="textToFind">Text for searching.</param>
	/// <param name="pageIndex">Index of the page in PDF document to search.</param>
	/// <param name="results">A collection of bounding rectangles representing all occurrences of the given 
	/// text on the page. Count of this collection is 0 if the text was not found.</param>
	/// <returns>True if text is found.</returns>
	public bool FindText(string textToFind, int pageIndex, out List<RectangleF> results)
	{
		searcher = new PageSearcher();
		// Sets the calling thread's culture to invariant before searching; the previous culture
		// is put back when the method returns.
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		try
		{
			return searcher.FindTextRectangles(pageIndex, this, textToFind, out results);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of a string, and returns its bounding rectangles.
	/// </summary>
	/// <param name="textToFind">Text for searching.</param>
	/// <param name="results">A dictionary of all occurrences of the given text in the PDF document. 
	/// The key of each item in the dictionay is the page index. The value of each item in the dictionary is a collection 
	/// of bounding rectangles representing all the occurrences of the given text on the page.</param>
	/// <returns>True if text is found.</returns>
	public bool FindText(string textToFind, out Dictionary<int, List<RectangleF>> results)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		try
		{
			return searcher.FindTextRectanglesInDocument(this, textToFind, out results);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of strings, and returns the bounding rectangles.
	/// </summary>
	/// <param name="texts">Texts for searching.</param>
	/// <param name="result">Bounding rectangles representing all text found within the PDF document.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<string> texts, out HitMap result)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		// Plain string search over the whole document, with SearchOptions.None and the all-terms
		// flag fixed to true.
		try
		{
			return searcher.SearchDocument(this, texts, SearchOptions.None, out result, true);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of strings on one page, and returns the bounding rectangles.
	/// </summary>
	/// <param name="texts">Texts for searching.</param>
	/// <param name="pageIndex">Index of the page in PDF document to search.</param>
	/// <param name="results">Collection of the bounding rectangles representing all the occurrences of the text on the page.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<string> texts, int pageIndex, out List<DrawItem> results)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		try
		{
			return searcher.FindMatches(this, texts, pageIndex, SearchOptions.None, out results);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of regular expressions, and returns the bounding rectangles.
	/// </summary>
	/// <param name="regex">Regular expression(s) for searching.</param>
	/// <param name="result">Bounding rectangles representing all text found within the PDF document.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<NamedEntry> regex, out HitMap result)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		// Regular-expression lists go through SearchTermsInParallel rather than SearchDocument,
		// with the flag fixed to true.
		try
		{
			return searcher.SearchTermsInParallel(this, regex, out result, true);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of regular expressions on one page, and returns the bounding rectangles.
	/// </summary>
	/// <param name="regex">Regular expression(s) for searching.</param>
	/// <param name="pageIndex">Index of the page in PDF document to search.</param>
	/// <param name="results">Collection of the bounding rectangles representing all the occurrences of the regular expressions on the page.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<NamedEntry> regex, int pageIndex, out List<DrawItem> results)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		// Per-page regular-expression search returns DrawItem results instead of a HitMap.
		try
		{
			return searcher.FindMatchesForTerms(this, regex, pageIndex, out results);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of strings. Option is controlled by searchOption parameter.
	/// </summary>
	/// <param name="texts">Texts for searching.</param>
	/// <param name="searchOption">Indicates whether found strings are considered to be regular expressions or they are exact search terms.</param>
	/// <param name="result">Bounding rectangles representing all text found within the PDF document.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<string> texts, SearchOptions searchOption, out HitMap result)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		try
		{
			return searcher.SearchDocument(this, texts, searchOption, out result, true);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of strings on one page. Option is controlled by searchOption parameter.
	/// </summary>
	/// <param name="texts">Texts for searching.</param>
	/// <param name="pageIndex">Index of the page in PDF document to search.</param>
	/// <param name="searchOption">Indicates whether found strings are considered to be regular expressions or they are exact search terms.</param>
	/// <param name="results">Collection of the bounding rectangles representing all the occurrences of the text on the page.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<string> texts, int pageIndex, SearchOptions searchOption, out List<DrawItem> results)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		try
		{
			return searcher.FindMatches(this, texts, pageIndex, searchOption, out results);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of strings.
	/// </summary>
	/// <param name="texts">Texts for searching.</param>
	/// <param name="result">Bounding rectangles representing all text found within the PDF document.</param>
	/// <param name="anyTextMustBeFound">Search mode flag.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<string> texts, out HitMap result, bool anyTextMustBeFound)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		// Same as the string-list overload, except the caller chooses the search-mode flag.
		try
		{
			return searcher.SearchDocument(this, texts, SearchOptions.None, out result, anyTextMustBeFound);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of regular expressions.
	/// </summary>
	/// <param name="regex">Regular expression(s) for searching.</param>
	/// <param name="result">Bounding rectangles representing all text found within the PDF document.</param>
	/// <param name="anyRegexMustBeFound">Search mode flag.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<NamedEntry> regex, out HitMap result, bool anyRegexMustBeFound)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		try
		{
			return searcher.SearchTermsInParallel(this, regex, out result, anyRegexMustBeFound);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	/// <summary>
	/// Finds the position of strings. Option is controlled by searchOption parameter.
	/// </summary>
	/// <param name="texts">Texts for searching.</param>
	/// <param name="searchOption">Indicates whether found strings are considered to be regular expressions or they are exact search terms.</param>
	/// <param name="result">Bounding rectangles representing all text found within the PDF document.</param>
	/// <param name="anyTextMustBeFound">Search mode flag.</param>
	/// <returns>True if anything was found.</returns>
	public bool FindText(List<string> texts, SearchOptions searchOption, out HitMap result, bool anyTextMustBeFound)
	{
		searcher = new PageSearcher();
		CultureInfo culture = Thread.CurrentThread.CurrentCulture;
		Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
		try
		{
			return searcher.SearchDocument(this, texts, searchOption, out result, anyTextMustBeFound);
		}
		finally
		{
			Thread.CurrentThread.CurrentCulture = culture;
		}
	}

	private void ResolveMissingFonts(PageLayout2 layout)
	{
		// Names of installed font families are gathered once per call and then compared for exact
		// equality with the composed names below.
		FontFamily[] installedFonts;
		using (InstalledFontCollection fontCollection = new InstalledFontCollection())
			installedFonts = fontCollection.Families;
		int installedFontsCount = installedFonts.Length;
		List<string> localfonts = new List<string>();
		for (int i = 0; i < installedFontsCount; i++)
		{
			string fontname = installedFonts[i].Name;
			localfonts.Add(fontname);
		}
		string fontName = string.Empty;
		bool valid = false;
		// GetWidgets returns a new array each time it is called; a document font whose composed
		// name is installed is skipped, and the loop goes on to the fonts after it.
		for (int i = 0; i < GetWidgets().Length; i++)
		{
			valid = false;
			fontName = GetWidgets()[i].FontName();
			// Unless the encoding's text equals one fixed value, the encoding name is appended to
			// the font name after a separator before the lookup.
			if ((GetWidgets()[i].Encoding()).ToString() != StringResolver.Decode(-75517495))
			{
				fontName = fontName + StringResolver.Decode(-75665965) + (GetWidgets()[i].Encoding()).ToString();
			}
			if (localfonts.Contains(fontName))
			{
				valid = true;
				continue;
			}
			if (!valid)
			{
				MessageEventArgs fontsubsetobj = new MessageEventArgs(fontName);
				// The layout's event gets the chance to rewrite the message; two substrings are
				// then stripped from whatever text comes back.
				layout.RaiseLayoutChanged(fontsubsetobj);
				string fontname = fontsubsetobj.GetMessage().Replace(StringResolver.Decode(-75568235), string.Empty).Replace(StringResolver.Decode(-75517967), string.Empty);
				string tempfontname = fontname;
				if (tempfontname.Contains(StringResolver.Decode(-75526424)))
				{
					tempfontname = tempfontname.Replace(StringResolver.Decode(-75526424), StringResolver.Decode(-75665965));
				}
				string[] fontSplittedName = new string[1];
				fontSplittedName[0] = string.Empty;
				int arrayCounter = 0;
				// Splits the name into pieces. A new piece starts at each character from the
				// marker set that follows a character outside the set. Example: with markers X and
				// Y, "abXcdYe" becomes "ab", "Xcd", "Ye". A marker at index 0, or a marker right
				// after another marker, stays in the current piece.
				for (int cnt = 0; cnt < tempfontname.Length; cnt++)
				{
					string s = tempfontname.Substring(cnt, 1);
					if (StringResolver.Decode(-75519291).Contains(s))
					{
						if (cnt > 0)
						{
							if (!StringResolver.Decode(-75519291).Contains(tempfontname[cnt - 1].ToString()))
							{
								arrayCounter++;
								// The array grows by exactly one slot per split, copying the
								// finished pieces across.
								string[] temp = new string[arrayCounter + 1];
								Array.Copy(fontSplittedName, 0, temp, 0, arrayCounter);
								fontSplittedName = temp;
							}
						}
					}
					fontSplittedName[arrayCounter] = fontSplittedName[arrayCounter] + s;
				}
				
				fontname = string.Empty;
				// Each piece is trimmed and followed by the separator, so the joined name keeps a
				// separator after its last piece.
				foreach (string s in fontSplittedName)
				{
					string replacedString = s.Trim();
					fontname = fontname + replacedString + StringResolver.Decode(-75665965);
				}
				
				// The first matching rule replaces the whole composed name with a fixed family
				// name; the fourth rule needs an exact match, the others only containment.
				if (fontname.Contains(StringResolver.Decode(-75568221)))
					fontname = StringResolver.Decode(-75568194);
				else if (fontname.Contains(StringResolver.Decode(-75519248)))
					fontname = StringResolver.Decode(-75753657);
				else if (fontname == StringResolver.Decode(-75519348))
					fontname = StringResolver.Decode(-75519319);
				else if (fontname.Contains(StringResolver.Decode(-75598699)))
					fontname = StringResolver.Decode(-75626585);
				else if (fontname.Contains(StringResolver.Decode(-75568306)) && fontname.Contains(StringResolver.Decode(-75684476)))
					fontname = StringResolver.Decode(-75568315);
				fontname = fontname.Trim();
				// The first substitute recorded for a name wins; later runs never overwrite it.
				if (!FontResources.ContainsKey(fontname))
					FontResources.Add(fontname, fontsubsetobj.GetDetail());
			}
		}
	}
	
	public void SplitToFiles(string path)
	{
		// Numbering starts at zero.
		SplitToFiles(path, 0);
	}

	public void SplitToFiles(string path, int startIndex)
	{
		if (path == null) throw new ArgumentNullException(StringResolver.Decode(-75568277));
		// A path that does not match the pattern gets a format placeholder added: appended when
		// there is no dot, otherwise inserted before the last dot so the extension stays at the
		// end.
		Regex r = new Regex(StringResolver.Decode(-75568258));
		if (!r.Match(path).Success)
		{
			int index = path.LastIndexOf('.');
			if (index < 0)
				path = string.Format(StringResolver.Decode(-75609268), path, StringResolver.Decode(-75568382));
			else
				path = string.Format(StringResolver.Decode(-75568356), path.Substring(0, index), StringResolver.Decode(-75734162), path.Substring(index, (path.Length - index)));
		}

		// The path is used as a String.Format pattern with the argument i + startIndex. Example:
		// with startIndex 1, the third page (i = 2) is written to the name formatted with 3. Each
		// single-page PdfDocument2 is marked temporary and disposed right after it is written.
		for (int i = 0, count = GetPages().GetRootDepth(); i < count; i++)
		{
			PdfDocument2 pageToAdd = new PdfDocument2();
			pageToAdd.SetTemporary(true);
			pageToAdd.Attach(this, i);
			pageToAdd.Attach(String.Format(path, i + startIndex));
			pageToAdd.Dispose2(true);
		}			
	}

	public void EnsureAcroForm()
	{
		// Acts only when nothing is cached. The new form is stored as a reference in the catalog
		// and registered with it, and GetAcroForm then returns it from the cache.
		if (acroForm == null)
		{
			acroForm = new FormDataManager(GetWriter());
			GetCatalog().SetEntry(StringResolver.Decode(-75619215), new ValueReference(acroForm));
			GetCatalog().SetResources(acroForm);
		}
	}

	public EmbeddedFileCollection CreateBookmarks()
	{
		// Replaces any cached collection. EnsureDictionary runs first so that GetDictionary is
		// non-null when the root is set.
		bookmarks = new EmbeddedFileCollection();
		GetCatalog().EnsureDictionary();
		GetCatalog().GetDictionary().SetRoot(bookmarks);
		return bookmarks;
	}

	public TreeItemCollection CreateOutline()
	{
		// Always installs a new empty collection and overwrites the catalog entry, dropping
		// whatever outline was there.
		pageLabels = new TreeItemCollection();
		GetCatalog().SetEntry(StringResolver.Decode(-75568410), new ValueReference(pageLabels));
		return pageLabels;

	}

	private ItemCollection9 CreatePageLabels2()
	{
		pageLabels2 = new ItemCollection9();
		if (GetCatalog().GetDictionary() == null)
			GetCatalog().EnsureDictionary();
		// When the catalog entry is already a reference to a dictionary, the new collection is
		// stored inside that dictionary; otherwise the catalog entry itself points to the
		// collection.
		ValueReference reference = GetCatalog().GetValue(StringResolver.Decode(-75576731)) as ValueReference;

		if (reference != null)
		{
			PropertyBag3 n = reference.GetValue() as PropertyBag3;
			if (n != null)
			{
				n.SetEntry(StringResolver.Decode(-75564449), new ValueReference(pageLabels2));
			}
		}
		else
		{
			GetCatalog().SetEntry(StringResolver.Decode(-75576731), new ValueReference(pageLabels2));
		}
		
		// Marking the catalog dirty makes sure the new entry is written on the next save.
		GetCatalog().MarkDirty();
		return pageLabels2;
	}

	/// <summary>
	/// Writes the document to the output stream.
	/// </summary>
	public override void Save(Stream stream)
	{
		// SetConformance saved the static conformance value; putting it back before FontSubsetter3
		// runs means the subsetter sees that earlier value, and after writing the static is set to
		// None.
		if (forcesPdfA)
		{
			if (documentInfo == null)
				SyncDocumentInfo();
			PdfDocument2.conformance = previousConformance;
			
			FontSubsetter3 pa = new FontSubsetter3();
			pa.ProcessDocument(this);
		}
		
		BufferedWriter2 writer = new BufferedWriter2(stream);
		try
		{
			// When a form exists, its settings are applied whenever isRealPdf is set, or when the
			// load-time override flag is on, the form has changed and a template exists.
			if (GetAcroForm() != null && (isRealPdf || (HasFormOverride() && GetAcroForm().IsChanged() && GetAcroForm().GetSettings() != null && GetAcroForm().GetSettings().GetTemplate() != null)))
			{
				GetAcroForm().GetSettings().Apply(this);
			}
			
			// Any one of the four render flags switches the writer into flushing mode and clears
			// the optimizer caches before writing.
			if ((GetRenderSettings() != null) && ((GetRenderSettings().GetGridVisible()) || (GetRenderSettings().GetHeadersVisible()) ||
				(GetRenderSettings().GetIsCompact()) || (GetRenderSettings().GetSmoothingEnabled())))
			{
				writer.isFlushing = true;
				
				DocumentOptimizer document = new DocumentOptimizer(this);
				document.ClearCaches();
			}
								
			// Every page content stream queued in PageContentStreams is flattened, and object
			// streams are turned off for this save as soon as there is at least one.
			for (int i = 0; i < PageContentStreams.Count; i++)
			{
				GetVersionInfo().SetUseObjectStreams(false);					
				PageFlattener wre = new PageFlattener(PageContentStreams[i]);
				wre.Flatten();
				
				writer.isFlushing = true;
			}
			
			// A locked document with no owner password cannot be saved unless it is in
			// attachments-only mode; the exception is thrown before any output is written.
			if (GetEncryption().IsLocked() && !attachmentsOnly && GetEncryption().GetOwnerPassword() == string.Empty)
			{
				throw new FontException(StringResolver.Decode(-75568340));
			}
			
			if (GetEncryption().isDirty && attachmentsOnly)
			{
				// The four encryption settings are captured, bookmarks and every page renderer are
				// loaded, and the captured values are then put back, so anything those loads
				// change in the encryption settings is undone.
				StandardSecurityHandler encrypt = GetEncryption().GetDictionary();
				bool aesm = GetEncryption().IsLocked();
				EncryptionScope attOnly = GetEncryption().GetMode();
				string pass = GetEncryption().GetOwnerPassword();
				
				GetBookmarks();
				foreach (PageElement mBase in GetPages())
				{
					mBase.GetRenderer();
				}
				
				if (GetEncryption().GetDictionary().GetEncryptMetadata())
					GetVersionInfo().SetUseObjectStreams(false);
				
				GetEncryption().SetOwnerPassword(pass);
				GetEncryption().SetLocked(aesm);
				GetEncryption().SetDictionary(encrypt);
				GetEncryption().SetMode(attOnly);

				// Without an owner password the metadata flag is cleared on the security handler.
				if (GetEncryption().GetDictionary().GetEncryptMetadata() && GetEncryption().GetDictionary().GetOwnerPassword().Length == 0)
					GetEncryption().GetDictionary().SetEncryptMetadata(false);
			}

			bool blPdfA = false;
			// blPdfA is true when the trailer entry resolves to a dictionary that contains the
			// nested key checked here.
			if (GetWriter().GetTrailer() != null && GetWriter().GetTrailer().ContainsKey2(StringResolver.Decode(-75619217)))
				blPdfA = (DocumentWriter2.UnwrapIndirect(GetWriter().GetTrailer().GetValue(StringResolver.Decode(-75619217))) as PropertyBag3).ContainsKey2(StringResolver.Decode(-75619205));

			// The first path is taken only for unencrypted, incremental, non-leaveOpen writers
			// whose encryption is unchanged and not dirty; it appends to whatever the target
			// already holds.
			if (GetEncryption().GetEncryptMetadata() == isEncrypted && GetEncryption().GetUserPassword().Length == 0 && GetEncryption().GetOwnerPassword().Length == 0 && GetVersionInfo().IsIncremental() && !GetWriter().leaveOpen &&
				!GetEncryption().isDirty)
			{
				// When the writer already has content, for example the source stream during an
				// in-place WriteOutput, only the new body is appended at its end. Otherwise the
				// source is copied first and the body then follows, unless skipWrite is set.
				if (writer.GetSize() > 0)
				{
					if (!suppressSavedFlag)
						isSaved = true;
					writer.SetPosition(writer.GetSize());
					this.WriteBody(writer);
				}
				else
				{
					CopySource(writer);
					if (!suppressSavedFlag)
						isSaved = true;
					if (GetCatalog().Dirty())
						SyncDocumentInfo();
					if (!skipWrite)
						this.WriteBody(writer);
				}
			}
			else if (blPdfA && !isLoading)
			{
				CopySource(writer);
				if (!suppressSavedFlag)
					isSaved = true;
				if (!skipWrite)
					this.WriteBody(writer);
			}
			else
			{
				// Full-rewrite path. Example: a document at version 1.2 is raised to 1.4 and
				// isNeeded becomes true, which rules out the copy-source branch below.
				bool isNeeded = false;
				if (GetVersionInfo().GetVersion() <= PdfVersion2.Version1_2)
				{
					GetVersionInfo().SetVersion(PdfVersion2.Version1_4);
					isNeeded = true;
				}
				
				// Document info is captured before the writer is replaced so that it can be
				// re-linked into the new root dictionary.
				DocumentSettings2 streamResource = GetDocumentInfo();

				DocumentWriter2 loc = GetWriter();
				if (GetWriter().leaveOpen)
				{
					// A leaveOpen writer is replaced by one that keeps the old writer's object
					// count, dictionaries and context; the last branch builds one without the
					// context.
					this.Attach(new DocumentWriter2(loc.GetObjectCount(), loc.GetInfoDictionary(), loc.GetTrailer(), loc.GetContext()));
				}
				else if (!isNeeded && GetVersionInfo().IsIncremental() && !GetEncryption().isDirty)
				{
					CopySource(writer);
					if (!suppressSavedFlag)
						isSaved = true;
				}
				else
				{
					this.Attach(new DocumentWriter2(loc.GetObjectCount(), loc.GetInfoDictionary(), loc.GetTrailer()));
				}
				GetWriter().SetDocument(this);
				if (streamResource != null)
					GetWriter().GetRootDictionary()[StringResolver.Decode(-75619286)] = new ValueReference(streamResource);
				
				this.WriteBody(writer);
				// Old-version, unencrypted, form-free documents that were modified after loading
				// are also copied page by page into a new document, which is saved to the same
				// stream when the catalog is dirty.
				if (GetVersionInfo().GetVersion() <= PdfVersion2.Version1_3 && !GetEncryption().GetEncryptMetadata() && GetAcroForm() == null && isModified &&
					!isLoading)
				{
					PdfDocument2 ntd = new PdfDocument2();
					ntd.Attach(this, 0, GetPages().GetRootDepth() - 1);
					if (GetCatalog().Dirty())
						ntd.Save(stream);
					
					ntd.Dispose2(true);
				}
			}
		}
		finally
		{
			((IDisposable)writer).Dispose();
		}
		
		if (forcesPdfA)
			PdfDocument2.conformance = PdfConformance.None;
	}

	private List<FontInfo> CollectFonts()
	{
		// One FontInfo is made per text run on every page, so a font used in several runs appears
		// several times.
		List<FontInfo> list = new List<FontInfo>();
		foreach (PageElement d in GetPages())
		{
			foreach (MeasuredText fa in d.CreateTextRuns())
			{
				list.Add(new FontInfo(fa, d));
			}
		}
		return list;
	}

	internal override void AddFields(PdfDocument3 document, DocumentCanvas page, List<PropertyNode> fieldList)
	{
		// The form is created only when there is at least one field to add and none exists yet.
		if ((fieldList.Count > 0) && (GetAcroForm() == null))
			EnsureAcroForm();
		
		for (int i = 0; i < fieldList.Count; i++)
		{
			PropertyNode field = fieldList[i];
			GetAcroForm().GetFields().AddField(field, page);
		}
	}

	internal override DocumentCanvas AddAnnotations(PdfDocument3 document, DocumentCanvas page, List<ObjectArray2> annotList)
	{
		return GetPages().BuildRotatedItem(document, page, annotList);
	}

	public override DocumentSettings2 GetDocumentInfo()
	{
		// Info comes from the root dictionary entry when it resolves to a dictionary, otherwise
		// from the base class. SyncDocumentInfo then runs once and may replace documentInfo again.
		if (documentInfo == null)
		{
			PropertyBag3 dict = DocumentWriter2.UnwrapIndirect(GetWriter().GetRootDictionary().GetValue(StringResolver.Decode(-75619286))) as PropertyBag3;

			if (dict != null)
			{
				documentInfo = new DocumentSettings2(dict, GetCatalog());
			}
			else
			{
				documentInfo = base.GetDocumentInfo();
			}
			SyncDocumentInfo();
		}
		
		return documentInfo;
	}

	internal override ScriptSession GetContentsStore()
	{
		// Guarantees a form exists, so this never returns null.
		if (GetAcroForm() == null)
			EnsureAcroForm();
		return GetAcroForm();
	}

	/// <summary>
	/// Disposes the document.
	/// </summary>
	public void Dispose()
	{
		// Owners go through Dispose2, which ends in DisposeCore; non-owners go straight to
		// DisposeCore.
		if (IsOwner())
			Dispose2(true);
		else
			DisposeCore(true);
		GC.SuppressFinalize(this);
	}

	private void DisposeCore(bool disposing)
	{
		// isDisposed turns every later call into a no-op.
		if (!isDisposed)
		{
			isDisposed = true;
			if (disposing)
			{
				if (IsOwner())
				{
					// Owner-only cleanup also sets the static sharedStream to null, which every
					// instance shares.
					if (pageLabels != null)
						pageLabels.ClearChildren();
					if (objectIndex != null)
						objectIndex.Clear();
					
					documentInfo = null;
					acroForm = null;
					outputBuffer = null;
					sharedStream = null;
					numberFormat = null;
					numberFormats = null;
					PageContentStreams.Clear();
					if (SourceStream != null)
					{
						// Only sources opened here from a path or a byte array are closed; a
						// stream passed in by the caller is left open.
						if (ownsStream)
						{
							SourceStream.Dispose();
							SourceStream.Close();
						}
					}
					if (outputBuffer != null)
						outputBuffer.Dispose();
					xmpSchema = null;
					if (fonts != null)
						fonts.Clear();
					
				}
			}
			
			if (SourceStream != null)
			{
				if (ownsStream)
				{
					SourceStream.Dispose();
					SourceStream.Close();
				}
			}
			if (outputBuffer != null)
				outputBuffer.Dispose();
			
			// After this point, any method that reads SourceStream, pages or the form has nothing
			// left to work on.
			SourceStream = null;
			pages = null;
			acroForm = null;
			pageLabels = null;
		}
	}

	/// <summary>
	/// Closes document and frees all allocated resources.
	/// </summary>
	public override void Dispose2(bool endpage)
	{
		// Pages are released when an owner ends pages, or while loading is in progress; the node
		// index is always cleared when pages exist.
		if (endpage && pages != null && IsOwner())
		{
			pages.Release(isLoading);
		}
		else
		{
			if (isLoading && pages != null)
			{
				pages.Release(isLoading);
			}
		}
		if (pages != null)
		{
			if (pages.IndexByNode.Count > 0)
				pages.IndexByNode.Clear();
		}
		
		base.Dispose2(endpage);
		
		// Owners and documents still loading finish through DisposeCore; other documents go
		// through Dispose, which for a non-owner also ends in DisposeCore.
		if (IsOwner() || isLoading)
		{
			DisposeCore(endpage);
		
		}
		else
		{
			Dispose();
		}
		GetCache().Clear();
	}

	/// <summary>
	/// Creates shallow copy of the object.
	/// </summary>
	public object Clone()
	{
		// MemberwiseClone copies references, so the clone shares the source stream, writer, caches
		// and handlers with this instance.
		return this.MemberwiseClone();
	}

	internal PdfConformance DetectConformance(PdfConformance pdfVersion)
	{
		// First pass over the catalog's intent array: one name value gives Pdf_A1B; another name
		// gives Pdf_X1A2001 only when a document info property also holds the expected text.
		ObjectArray2 intent = GetCatalog().GetValue(StringResolver.Decode(-75567208)) as ObjectArray2;
		if (intent != null)
		{
			for (int i = 0; i < intent.GetCount(); i++)
			{
				PropertyBag3 arrayItem = intent[i] as PropertyBag3;
				if (arrayItem != null)
				{
					PdfName dict = arrayItem.GetValue(StringResolver.Decode(-75685778)) as PdfName;
					if (dict.GetName() == StringResolver.Decode(-75567605))
					{
						pdfVersion = PdfConformance.Pdf_A1B;
						break;
					}
					else if (dict.GetName() == StringResolver.Decode(-75568915) && GetDocumentInfo().GetProperties().ContainsKey2(StringResolver.Decode(-75568900))
						&& (GetDocumentInfo().GetProperties().GetValue(StringResolver.Decode(-75568900)) as TextValue).GetString() == StringResolver.Decode(-75568998))
					{
						pdfVersion = PdfConformance.Pdf_X1A2001;
						break;
					}
				}
			}
		}

		// The metadata scan runs when there is no intent array or the intent said Pdf_A1B. If the
		// scan finds nothing, the result becomes None, so an intent-only Pdf_A1B is not kept.
		if (intent == null || pdfVersion == PdfConformance.Pdf_A1B)
		{
			XmlElement rdfElm = null;

			string rdfNs = StringResolver.Decode(-75568978);
			string pdftypeNs = StringResolver.Decode(-75568964);
			if (GetDocumentInfo().GetContent().GetDocument().DocumentElement.Name == StringResolver.Decode(-75569083))
				rdfElm = GetDocumentInfo().GetContent().GetRdfDescription();

			bool found = false;
			if (rdfElm != null)
			{
				foreach (XmlNode rdfNode in rdfElm.ChildNodes)
				{
					foreach (XmlNode node in rdfNode.ChildNodes)
					{
						XmlAttribute xmlAtt = node.Attributes[rdfNs];
						XmlAttribute xmlAtt2 = node.Attributes[pdftypeNs];

						if ((xmlAtt != null) && (xmlAtt2 != null))
						{

							// The two attribute values are joined. For example, two one-character
							// values give a two-character key whose first character, '1', '2' or
							// '3', picks the group of candidate strings compared next.
							string attStr = xmlAtt.Value + xmlAtt2.Value;

							if ((attStr) != null)
							{
								switch (attStr.Length)
								{
									case 2:
										{
											switch (attStr[0])
											{
												case '1':
													if ((attStr) == StringResolver.Decode(-75569067))
													{
														pdfVersion = PdfConformance.Pdf_A1A;
														found = true;
													}
													else if ((attStr) == StringResolver.Decode(-75569054))
													{
														pdfVersion = PdfConformance.Pdf_A1B;
														found = true;
													}
													break;
												case '2':
													if ((attStr) == StringResolver.Decode(-75519306))
													{
														pdfVersion = PdfConformance.Pdf_A2A;
														found = true;
													}
													else if ((attStr) == StringResolver.Decode(-75519409))
													{
														pdfVersion = PdfConformance.Pdf_A2B;
														found = true;
													}
													else if ((attStr) == StringResolver.Decode(-75569029))
													{
														pdfVersion = PdfConformance.Pdf_A2U;
														found = true;
													}
													break;
												case '3':
													if ((attStr) == StringResolver.Decode(-75519368))
													{
														pdfVersion = PdfConformance.Pdf_A3A;
														found = true;
													}
													else if ((attStr) == StringResolver.Decode(-75519375))
													{
														pdfVersion = PdfConformance.Pdf_A3B;
														found = true;
													}
													else if ((attStr) == StringResolver.Decode(-75569040))
													{
														pdfVersion = PdfConformance.Pdf_A3U;
														found = true;
													}
													break;
											}

											break;
										}
								}
							}
						}
						// Fallback test on the element contents; a match sets Pdf_A1B and ends the
						// inner loop, and found ends the outer one.
						if ((node.InnerXml.Contains(StringResolver.Decode(-75567188))) && (node[rdfNs].InnerText == StringResolver.Decode(-75684756)) &&
							(node[pdftypeNs].InnerText == StringResolver.Decode(-75685317)))
						{
							pdfVersion = PdfConformance.Pdf_A1B;
							found = true;
							break;
						}
					}
					if (found)
						break;
				}
			}
			if (!found)
				pdfVersion = PdfConformance.None;
		}
		return pdfVersion;
	}

	internal void UpdatePageBoxes()
	{
		// The sub-dictionary is created when missing, and its array entry is always replaced by a
		// new array, so each save rebuilds the list from scratch.
		PropertyBag3 kidsArray = GetCatalog().GetValue(StringResolver.Decode(-75569143)) as PropertyBag3;
		if (kidsArray == null)
		{
			kidsArray = new PropertyBag3();
			GetCatalog()[StringResolver.Decode(-75569143)] = kidsArray;
		}

		ObjectArray2 outputIntentsArray = new ObjectArray2();
		kidsArray[StringResolver.Decode(-75572397)] = outputIntentsArray;

		int structurParentsKey = 0;
		
		Dictionary<int, ListNumberFormat> outputIntentsFonts = null;
		List<int> sortKeys = null;

		PdfObject2 pageTree = GetCatalog().GetValue(StringResolver.Decode(-75619008));
		ObjectArray2 pageArray = (GetWriter().WriteObject(pageTree) as PropertyBag3).GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;

		outputIntentsFonts = new Dictionary<int, ListNumberFormat>();
		sortKeys = new List<int>();

		// Only the first format seen for each level other than -1 is kept. Example: levels 3, -1,
		// 1, 3 keep the keys 1 and 3.
		for (int pi = 0; pi < numberFormats.GetCount(); pi++)
		{
			ListNumberFormat fa = numberFormats[pi];

			if (fa.GetLevel() != -1 && !outputIntentsFonts.ContainsKey(fa.GetLevel()))
			{
				sortKeys.Add(fa.GetLevel());
				outputIntentsFonts.Add(fa.GetLevel(), fa);
			}
		}

		if (sortKeys.Count > 0)
		{
			sortKeys.Sort();

			// Without a level 0, a default entry starting at 1 is put first. With keys 1 and 3 the
			// array becomes 0, default, 1, format, 3, format.
			if (!sortKeys.Contains(0))
			{
				ListNumberFormat faux = new ListNumberFormat();
				faux.SetStartValue(1);
				faux.SetLevel(0);

				outputIntentsArray.Add(new NumericValue(0));
				outputIntentsArray.Add(((ISource)faux).Provide());
			}

			for (int i = 0; i < outputIntentsFonts.Count; i++)
			{
				ListNumberFormat fa = outputIntentsFonts[sortKeys[i]];
				outputIntentsArray.Add(new NumericValue(fa.GetLevel()));
				outputIntentsArray.Add(((ISource)fa).Provide());
			}
			
			sortKeys.Clear();
			outputIntentsFonts.Clear();
		}
		else
		{
			// Without explicit levels, each page that has a format gets a key equal to the running
			// total of its predecessors' array entries. Example: pages holding 2 and 3 entries
			// give the keys 0, 2 and 5. Pages beyond the format count are skipped, and a null
			// format is replaced by a default one.
			for (int i = 0; i < pageArray.GetCount(); i++)
			{
				if (i < numberFormats.GetCount())
				{
					ListNumberFormat fa = numberFormats[i];
					if (fa == null)
						fa = new ListNumberFormat();
					outputIntentsArray.Add(new NumericValue(structurParentsKey));
					
					PropertyBag3 page = DocumentWriter2.UnwrapIndirect(pageArray[i]) as PropertyBag3;
					if (page != null)
					{
						if (page.ContainsKey2(StringResolver.Decode(-75619268)))
						{
							ObjectArray2 mcIDs = DocumentWriter2.UnwrapIndirect(page.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
							if (mcIDs != null)
								structurParentsKey += mcIDs.GetCount();
						}
					}

					outputIntentsArray.Add(((ISource)fa).Provide());
				}
			}
		}
	}

	internal override bool GetIsOpen()
	{
		return isOpen;
	}

	internal override void SetIsOpen(bool value)
	{
		isOpen = value;
	}

	internal override bool GetIsEncrypted()
	{
		return isEncrypted;
	}

	public bool HasEncryption()
	{
		// Same value as GetIsEncrypted; set by LoadDocument from the result of Decrypt.
		return isEncrypted;
	}

	public Dictionary<DocumentCanvas, object> BuildObjectIndex()
	{
		// Maps each destination page to the list of outline nodes that point to it. The index is
		// built once and cached until DisposeCore clears it.
		TreeItemCollection node = GetPageLabels();
		if (objectIndex == null && node != null)
		{
			objectIndex = new Dictionary<DocumentCanvas, object>();
			// Iterative depth-first walk. Each NodeCursor holds a child list and the next index.
			// Example: with root [A, B] where A has child A1, the walk visits A, pushes the root
			// cursor (index 1), visits A1, pops back and visits B.
			Stack<NodeCursor> stack = new Stack<NodeCursor>();
			NodeCursor cursor = new NodeCursor(node.GetChildren());
			do
			{
				while (cursor.Index < cursor.Nodes.Count)
				{
					node = cursor.Nodes[cursor.Index];
					NamedElement3 border = (node as ControlNode).Border();
					if (border != null)
					{
						if (border.Item() != null)
						{
							DocumentCanvas page = border.Item().Destination();
							List<object> entries = objectIndex.ContainsKey(page) ? objectIndex[page] as List<object> : null;
							if (entries == null)
							{
								entries = new List<object>();
								objectIndex[page] = entries;
							}
							entries.Add(node);
						}
					}
					else
					{
						PdfDestination2 destination = null;
						try
						{
							// Exceptions from Content are swallowed, and such a node is simply
							// left out of the index.
							destination = (node as ControlNode).Content();
						}
						catch
						{
						}
						if (destination != null)
						{
							DocumentCanvas page = destination.Destination();
							List<object> entries = objectIndex.ContainsKey(page) ? objectIndex[page] as List<object> : null;
							if (entries == null)
							{
								entries = new List<object>();
								objectIndex[page] = entries;
							}
							entries.Add(node);
						}
					}
					// The index is advanced before descending, so popping this cursor later
					// resumes at the next sibling.
					cursor.Index++;
					if (node.CountChildren() > 0)
					{
						stack.Push(cursor);
						cursor = new NodeCursor(node.GetChildren());
					}
				}
				if (stack.Count > 0)
				{
					cursor = stack.Pop();
					// Exhausted cursors are popped in a row; the outer loop ends once the current
					// cursor is exhausted with nothing left on the stack.
					while (cursor.Index == cursor.Nodes.Count && stack.Count > 0)
						cursor = stack.Pop();
				}
			}
			while (cursor.Index < cursor.Nodes.Count);
		}
		return objectIndex;
	}

	internal ObjectArray2 GetDestinationArray(PdfName name)
	{
		PropertyBag3 parent = GetCatalog().GetParentObject();
		// Looks up the name in the catalog's parent object and resolves the result to a
		// destination array.
		return ResolveDestinationArray(parent[name]);
	}

	internal ObjectArray2 GetDestinationArray(TextValue name)
	{
		NameTree tree = GetCatalog().GetDictionary();
		ObjectArray2 result = null;
		// A null name, or a catalog without a name tree, yields null.
		if (name != null)
		{
			if (GetCatalog().GetDictionary() != null)
			{
				PropertyBag3 names = tree.GetNameDictionary();
				result = ResolveDestinationArray(tree.Lookup(names, name));
			}
		}
		return result;
	}

	private static ObjectArray2 ResolveDestinationArray(PdfObject2 value)
	{
		PropertyBag3 dict = null;
		// Accepts an array, a reference to an array, or a dictionary (direct or referenced) whose
		// entry holds the array; anything else yields null.
		if (value is PropertyBag3)
		{
			dict = value as PropertyBag3;
		}
		else if (value is ValueReference)
		{
			ValueReference reference = value as ValueReference;
			if (reference.GetValue() is PropertyBag3)
				dict = reference.GetValue() as PropertyBag3;
			else if (reference.GetValue() is ObjectArray2)
				value = reference.GetValue();
		}
		ObjectArray2 result = value as ObjectArray2;
		if (dict != null)
		{
			value = DocumentWriter2.UnwrapIndirect(dict.GetValue(StringResolver.Decode(-75684883)));
			result = value as ObjectArray2;
		}
		return result;
	}

	private void LoadDocument(Stream stream)
	{
		// The stream must be readable and seekable, because the writer and later saves reposition
		// it.
		if (!stream.CanRead || !stream.CanSeek)
			throw new ArgumentException(StringResolver.Decode(-75569122), StringResolver.Decode(-75569104));
		SourceStream = stream;
		ObjectList3 objects = new ObjectList3();
		this.Attach(objects);
		try
		{
			DocumentWriter2 writer;
			// Constructor choice in order of priority: error collection, then a retry, then
			// tolerant mode, then the default.
			if (collectErrors)
				writer = new DocumentWriter2(stream, this);
			else if (isRetrying)
				writer = new DocumentWriter2(stream, isTolerant);
			else if (isTolerant)
				writer = new DocumentWriter2(stream, isRetrying, true);
			else
				writer = new DocumentWriter2(stream);

			writer.SetDocument(this);
			if (writer.IsCompressed())
				writer.GetDocument().GetVersionInfo().SetUseObjectStreams(false);
			this.Attach(writer);
			// Decrypt throws when authentication fails, so nothing below runs for an encrypted
			// document unless the password was accepted.
			isEncrypted = this.Decrypt(false);
			if (isEncrypted)
				DecryptInfoStrings();

			AnnotationObject catalog = CreateCatalog();
			// A catalog holding the first key but lacking the second has the second added with the
			// expected name.
			if (catalog != null && catalog.ContainsKey2(StringResolver.Decode(-75619008)) && !catalog.ContainsKey2(StringResolver.Decode(-75527449)))
				catalog.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), new PdfName(StringResolver.Decode(-75568689)));

			if (catalog.ContainsKey2(StringResolver.Decode(-75527449)))
			{
				// A value of the second key that does not contain the expected name is overwritten
				// with it.
				if (!(catalog.GetValue(StringResolver.Decode(-75527449)) as PdfName).GetName().Contains(StringResolver.Decode(-75568689)))
					catalog.SetValue(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75568689)));

				if ((catalog.GetValue(StringResolver.Decode(-75527449)) as PdfName).GetName().Contains(StringResolver.Decode(-75568689)))
				{
					if (catalog.ContainsKey2(StringResolver.Decode(-75619217)))
					{
						// hasConformanceEntry records that the catalog has this entry. A nested
						// dictionary, direct or referenced, whose text value is flagged invalid
						// stops the load.
						hasConformanceEntry = true;
						PropertyBag3 entry = catalog.GetValue(StringResolver.Decode(-75619217)) as PropertyBag3;
						if (entry != null && entry.ContainsKey2(StringResolver.Decode(-75619205)))
						{
							PropertyBag3 details = entry.GetValue(StringResolver.Decode(-75619205)) as PropertyBag3;
							if (details == null && entry.GetValue(StringResolver.Decode(-75619205)) is ValueReference)
								details = (entry.GetValue(StringResolver.Decode(-75619205)) as ValueReference).GetValue() as PropertyBag3;
							if (details != null && details.ContainsKey2(StringResolver.Decode(-75671123)) && !(details.GetValue(StringResolver.Decode(-75671123)) as TextValue).isValid)
								throw new FontException(StringResolver.Decode(-75568679));
						}
					}
					this.Attach(catalog);
				}
				else
				{
					throw new FontException(StringResolver.Decode(-75568766));
				}
			}
			else
			{
				// Thrown when the catalog lacks this key, which after the step above happens only
				// when it also lacked the key checked there.
				throw new FontException(StringResolver.Decode(-75568766));
			}

			bool versionApplied = false;
			// A version name in the catalog, with a fixed prefix added, takes precedence over the
			// version in the file header.
			if (catalog.ContainsKey2(StringResolver.Decode(-75619614)))
			{
				PdfName version = catalog.GetValue(StringResolver.Decode(-75619614)) as PdfName;
				if (version != null)
				{
					ApplyVersion(StringResolver.Decode(-75568708) + version.GetName());
					versionApplied = true;
				}
			}
			if (!versionApplied)
				ReadHeaderVersion();
			ReadViewerPreferences();
		}
		catch (Exception ex)
		{
			// Tolerant loads get exactly one retry; isRetrying then selects the retry constructor
			// and blocks a second retry.
			if (isTolerant && !isRetrying)
			{
				isRetrying = true;
				this.LoadDocument(stream);
			}
			else
			{
				// The source is closed only when the static openedFromFile flag is set, and the
				// flag is cleared first.
				if (stream != null && openedFromFile)
				{
					openedFromFile = false;
					stream.Close();
				}
				// Password failures keep their own exception type and bypass error collection; all
				// other failures are recorded when collecting, otherwise rethrown as FontException
				// with the original message.
				if (ex is LayoutException)
					throw new LayoutException(ex.Message);
				if (collectErrors)
				{
					FontException error = new FontException(ex.Message);
					Errors.Add(error);
				}
				else
				{
					throw new FontException(ex.Message);
				}
			}
		}
	}

	private void ReadViewerPreferences()
	{
		// When the trailer entry resolves to a dictionary holding the flag, its value is copied
		// into the tagged setting.
		PropertyBag3 dict = GetWriter().GetTrailer().GetValue(StringResolver.Decode(-75568821)) as PropertyBag3;
		if (dict != null && dict.ContainsKey2(StringResolver.Decode(-75563635)))
		{
			AnnotationItem item = dict.GetValue(StringResolver.Decode(-75563635)) as AnnotationItem;
			GetVersionInfo().SetTagged(item.IsHidden());
		}
	}

	private void ReadHeaderVersion()
	{
		SeekableStreamReader reader = new SeekableStreamReader(SourceStream);
		// Reads from offset 0; only when the first token starts with the expected prefix is the
		// second token taken as the version.
		reader.SetPosition(0L);
		string token = reader.ReadToken();
		if (token.StartsWith(StringResolver.Decode(-75684130)))
		{
			token = reader.ReadToken();
			if (token != null)
				ApplyVersion(token);
		}
	}

	private void ApplyVersion(string version)
	{
		// Null and unrecognized strings leave the version unchanged. Versions 1.0 to 1.3 also turn
		// off object streams.
		if (version == null)
			return;
		if (version == StringResolver.Decode(-75568806))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_4);
		}
		else if (version == StringResolver.Decode(-75568812))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_0);
			GetVersionInfo().SetUseObjectStreams(false);
		}
		else if (version == StringResolver.Decode(-75568794))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version2_0);
		}
		else if (version == StringResolver.Decode(-75568784))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_1);
			GetVersionInfo().SetUseObjectStreams(false);
		}
		else if (version == StringResolver.Decode(-75568894))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_2);
			GetVersionInfo().SetUseObjectStreams(false);
		}
		else if (version == StringResolver.Decode(-75568868))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_3);
			GetVersionInfo().SetUseObjectStreams(false);
		}
		else if (version == StringResolver.Decode(-75568850))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_5);
		}
		else if (version == StringResolver.Decode(-75568840))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_6);
		}
		else if (version == StringResolver.Decode(-75569462))
		{
			GetVersionInfo().SetVersion(PdfVersion2.Version1_7);
		}
	}

	private AnnotationObject CreateCatalog()
	{
		// The catalog object takes the trailer's place in the object list, so later lookups by
		// that object reach the catalog.
		AnnotationObject catalog = new AnnotationObject(this, GetWriter().GetTrailer());
		GetObjectList().ReplaceItem(GetWriter().GetTrailer(), catalog);
		if (!GetWriter().IsDeferred())
			catalog.Position(-1);
		InspectAcroForm(catalog);
		return catalog;
	}

	private void InspectAcroForm(PropertyBag3 dict)
	{
		// An absent form entry leaves the override flag false. Either key, whether the form is
		// direct or referenced, turns it on.
		if (!dict.ContainsKey2(StringResolver.Decode(-75619215)))
			return;
		ValueReference reference = dict.GetValue(StringResolver.Decode(-75619215)) as ValueReference;
		if (reference != null)
		{
			PropertyBag3 form = reference.GetValue() as PropertyBag3;
			if (form != null && form.ContainsKey2(StringResolver.Decode(-75569468)))
			{
				this.SetFormOverride(true);
				return;
			}
			if (form != null && form.ContainsKey2(StringResolver.Decode(-75619328)))
				this.SetFormOverride(true);
		}
		else
		{
			PropertyBag3 form = dict.GetValue(StringResolver.Decode(-75619215)) as PropertyBag3;
			if (form != null)
			{
				if (form.ContainsKey2(StringResolver.Decode(-75569468)))
				{
					this.SetFormOverride(true);
					return;
				}
				if (form.ContainsKey2(StringResolver.Decode(-75619328)))
					this.SetFormOverride(true);
			}
		}
	}

	private void SyncDocumentInfo()
	{
		// documentInfo is created here only if nothing has created it yet.
		PropertyBag3 info = DocumentWriter2.UnwrapIndirect(GetWriter().GetRootDictionary().GetValue(StringResolver.Decode(-75619286))) as PropertyBag3;
		if (info != null && documentInfo == null)
			documentInfo = new DocumentSettings2(info, GetCatalog());

		IKey key = null;
		if (info != null && GetCatalog().GetMetadata() != null)
		{
			bool infoDirty = info.Dirty();
			PdfaMetadataWriter metadata = GetCatalog().GetMetadata();
			string creatorKey = StringResolver.Decode(-75526550);
			string createdKey = StringResolver.Decode(-75526475);
			string modifiedKey = StringResolver.Decode(-75526568);

			// For encrypted files the info strings are decrypted with the info object's number
			// before any value is compared.
			if (isEncrypted)
			{
				if (GetWriter().GetRootDictionary().GetValue(StringResolver.Decode(-75619286)) is ValueReference)
					key = (GetWriter().GetRootDictionary().GetValue(StringResolver.Decode(-75619286)) as ValueReference).GetKey();
				this.DecryptInfo(info, key);
			}

			if (info.ContainsKey2(creatorKey))
			{
				// With a dirty catalog, values flow from the metadata writer into the info
				// dictionary. Otherwise they flow from the info dictionary into the metadata
				// writer.
				if (GetCatalog().Dirty())
				{
					if (metadata.attributeNamespacesSeen)
					{
						ValueReference reference = info.GetValue(creatorKey) as ValueReference;
						if (reference != null)
							documentInfo.SetCreator((reference.GetValue() as TextValue).GetString());
						else
							documentInfo.SetCreator((info.GetValue(creatorKey) as TextValue).GetString());
					}
					else if (!infoDirty)
					{
						string value = null;
						ValueReference reference = info.GetValue(creatorKey) as ValueReference;
						if (reference != null)
						{
							TextValue text = reference.GetValue() as TextValue;
							if (text != null)
								value = text.GetString();
						}
						else
						{
							TextValue text = info.GetValue(creatorKey) as TextValue;
							if (text != null)
								value = text.GetString();
						}
						// The info creator is overwritten only when the metadata value is
						// non-empty and differs from it.
						if (metadata.GetXmpSchemaWriter() != null && metadata.GetXmpSchemaWriter().GetValue() != string.Empty && metadata.GetXmpSchemaWriter().GetValue() != value)
							info[creatorKey] = new TextValue(metadata.GetXmpSchemaWriter().GetValue());
					}
				}
				else
				{
					ValueReference reference = info.GetValue(creatorKey) as ValueReference;
					if (reference != null)
					{
						TextValue text = reference.GetValue() as TextValue;
						if (text != null && metadata.GetXmpSchemaWriter() != null)
							metadata.GetXmpSchemaWriter().SetValue(text.GetString());
					}
					else
					{
						TextValue text = info.GetValue(creatorKey) as TextValue;
						if (text != null && metadata.GetXmpSchemaWriter() != null)
							metadata.GetXmpSchemaWriter().SetValue(text.GetString());
					}
				}
			}

			if (info.ContainsKey2(createdKey) && metadata.GetXmpSchemaWriter() != null)
			{
				if (GetCatalog().Dirty())
				{
					if (!infoDirty)
					{
						if (isEncrypted && key != null && info.ContainsKey2(createdKey))
							(info.GetValue(createdKey) as TextValue).Write2(GetWriter().GetEncryptor(), key.objectNumber);
						ValueReference reference = info.GetValue(createdKey) as ValueReference;
						if (reference != null)
						{
							TextValue text = reference.GetValue() as TextValue;
							if (text != null)
								info.ParseDate(text);
						}
						else
						{
							TextValue text = info.GetValue(createdKey) as TextValue;
							if (text != null)
								info.ParseDate(text);
						}
					}
				}
				else
				{
					ValueReference reference = info.GetValue(createdKey) as ValueReference;
					string value = string.Empty;
					TextValue text = null;
					if (reference != null)
					{
						text = reference.GetValue() as TextValue;
						if (text != null)
							value = text.GetString();
					}
					else
					{
						text = info.GetValue(createdKey) as TextValue;
						if (text != null)
							value = text.GetString();
					}
					// Dates longer than the format pattern go through ParseDate. Shorter ones use
					// TryParseExact, which on failure sets date to DateTime.MinValue, so the
					// initial DateTime.Now never survives that branch.
					DateTime date = DateTime.Now;
					string format = StringResolver.Decode(-75569435);
					if (value.Length > format.Length)
					{
						PropertyBag3 parser = new PropertyBag3();
						date = parser.ParseDate(text);
					}
					else
					{
						DateTime.TryParseExact(value, StringResolver.Decode(-75569435), DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AllowLeadingWhite, out date);
					}
					if (metadata.GetXmpSchemaWriter() != null)
						metadata.GetXmpSchemaWriter().SetCreated(date);
				}
			}

			if (info.ContainsKey2(modifiedKey) && metadata.GetXmpSchemaWriter() != null)
			{
				if (GetCatalog().Dirty())
				{
					if (!infoDirty)
					{
						if (isEncrypted && key != null && info.ContainsKey2(modifiedKey))
							(info.GetValue(modifiedKey) as TextValue).Write2(GetWriter().GetEncryptor(), key.objectNumber);
						ValueReference reference = info.GetValue(modifiedKey) as ValueReference;
						if (reference != null)
						{
							TextValue text = reference.GetValue() as TextValue;
							if (text != null)
								info.ParseDate(text);
						}
						else
						{
							TextValue text = info.GetValue(modifiedKey) as TextValue;
							if (text != null)
								info.ParseDate(text);
						}
					}
				}
				else
				{
					PdfObject2 entry = info.GetValue(modifiedKey) as ValueReference;
					string value = string.Empty;
					TextValue text;
					if (entry != null)
					{
						entry = (entry as ValueReference).GetValue();
						text = entry as TextValue;
						value = (entry as TextValue).GetString();
					}
					else
					{
						value = (info.GetValue(modifiedKey) as TextValue).GetString();
						text = info.GetValue(modifiedKey) as TextValue;
					}
					// Same date rule as for the creation date: long values through ParseDate,
					// others through TryParseExact, with DateTime.MinValue on failure.
					DateTime date = DateTime.Now;
					string format = StringResolver.Decode(-75569435);
					if (value.Length > format.Length)
					{
						PropertyBag3 parser = new PropertyBag3();
						date = parser.ParseDate(text);
					}
					else
					{
						DateTime.TryParseExact(value, StringResolver.Decode(-75569435), DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AllowLeadingWhite, out date);
					}
					if (metadata.GetXmpSchemaWriter() != null)
						metadata.GetXmpSchemaWriter().SetModified(date);
				}
			}
		}

		// A clean info dictionary stored by reference is replaced in the object list by one
		// freshly provided by a new DocumentSettings2.
		if (info != null && !info.Dirty() && GetWriter().GetRootDictionary().GetValue(StringResolver.Decode(-75619286)) is ValueReference)
		{
			documentInfo = new DocumentSettings2(info, GetCatalog());
			GetObjectList().ReplaceItem(info, ((ISource)documentInfo).Provide());
			((ISource)documentInfo).Provide().Position(-1);
		}
		// Clearing the flag means the next sync treats the metadata namespaces as not yet seen.
		if (GetCatalog().GetMetadata() != null)
			GetCatalog().GetMetadata().attributeNamespacesSeen = false;
	}

	private void DecryptInfoStrings()
	{
		try
		{
			ValueReference reference = GetWriter().GetRootDictionary().GetValue(StringResolver.Decode(-75619286)) as ValueReference;
			// Does nothing without a referenced info dictionary, a key or an encryptor; any
			// exception is swallowed, leaving the strings as they were read.
			if (reference == null || reference.GetKey() == null || GetWriter().GetEncryptor() == null)
				return;
			PropertyBag3 info = reference.GetValue() as PropertyBag3;
			if (info == null)
				return;
			// Iterates over a copy of the values rather than the live collection, and strings
			// already decrypted are skipped.
			foreach (PdfObject2 value in new List<PdfObject2>(info.GetValues()))
			{
				TextValue text = value as TextValue;
				if (text != null && !text.IsDecrypted())
					text.Write2(GetWriter().GetEncryptor(), reference.GetKey().objectNumber);
			}
		}
		catch
		{
		}
	}

	internal bool Decrypt(bool attachmentsOnlyRequested)
	{
		bool encrypted = false;
		PropertyBag3 root = GetWriter().GetRootDictionary();
		PropertyBag3 encryptDict = GetWriter().GetInfoDictionary();
		// A document counts as encrypted exactly when the writer supplies this dictionary;
		// otherwise false is returned and no security state is attached.
		if (encryptDict != null)
		{
			if (userPassword == null)
				userPassword = string.Empty;
			PdfObject2 ids = root.GetValue(StringResolver.Decode(-75526030));
			// A missing ID array is treated as a single empty string, and only the first element
			// is used for authentication.
			if (ids == null)
			{
				ObjectArray2 array = new ObjectArray2();
				array.Add(new TextValue(new byte[0]));
				ids = array;
			}
			TextValue id = (ids as ObjectArray2)[0] as TextValue;
			encrypted = true;
			StandardSecurityHandler handler = new StandardSecurityHandler();
			if (encryptDict != null && encryptDict.ContainsKey2(StringResolver.Decode(-75569477)))
				handler.SetEncryptStrings((encryptDict.GetValue(StringResolver.Decode(-75569477)) as AnnotationItem).IsHidden());
			handler.LoadEncryptionDictionary(encryptDict);
			bool checkMetadata = true;
			// The metadata check is skipped only in a normal load when the handler encrypts
			// metadata; an attachments-only call always keeps it.
			if (!attachmentsOnlyRequested && handler.GetEncryptMetadata())
				checkMetadata = false;
			if (!handler.TryAuthenticatePassword(userPassword, id, checkMetadata))
			{
				// On a wrong password the document is disposed and tolerant mode is switched off,
				// so LoadDocument does not retry and the LayoutException reaches the caller.
				Dispose2(true);
				if (isTolerant)
					isTolerant = false;
				throw new LayoutException(StringResolver.Decode(-75569587));
			}
			encryptDict.SetRaiseEvents(false);
			EncryptionSettings settings = new EncryptionSettings();
			settings.lockFlag = handler.GetEncryptMetadata();
			// attachmentsOnly follows the handler's metadata flag; without it, a handler that does
			// not encrypt strings gets the all-but-metadata scope.
			attachmentsOnly = handler.GetEncryptMetadata();
			if (attachmentsOnly)
				settings.encryptionMode = EncryptionScope.EncryptOnlyAttachments;
			else if (!handler.GetEncryptStrings())
				settings.encryptionMode = EncryptionScope.EncryptAllContentsExceptMetadata;
			settings.SetDictionary(handler);
			this.Attach(settings);
			GetWriter().SetEncryptor(handler);
		}
		return encrypted;
	}

	private PropertyBag3 GetAcroFormDictionary()
	{
		// These three lookups return null when the catalog entry is absent or does not resolve to
		// a dictionary.
		return DocumentWriter2.UnwrapIndirect(GetCatalog().GetValue(StringResolver.Decode(-75619215))) as PropertyBag3;
	}

	private PropertyBag3 GetNamesDictionary()
	{
		return DocumentWriter2.UnwrapIndirect(GetCatalog().GetValue(StringResolver.Decode(-75576731))) as PropertyBag3;
	}

	private PropertyBag3 GetFormDictionary()
	{
		return DocumentWriter2.UnwrapIndirect(GetCatalog().GetValue(StringResolver.Decode(-75569658))) as PropertyBag3;
	}

	private void WriteBody(BufferedWriter2 writer)
	{
		writer.SetPayload(this);
		// Every save rebuilds the number array while formats exist.
		if (hasNumberFormats)
			UpdatePageBoxes();
		// For incremental saves, maxLevel is raised once for each page whose node is dirty.
		if (GetVersionInfo().IsIncremental())
		{
			foreach (DocumentCanvas page in GetPages())
			{
				if (page == null)
					continue;
				PropertyBag3 node = page.GetDocumentNode();
				if (node != null && node.Dirty())
					maxLevel++;
			}
		}
		GetWriter().WriteDocument(writer);
		if (itemChangedHandler != null)
		{
			int count = GetPages().GetRootDepth();
			SampleLayout layout = new SampleLayout(count, count);
			this.Attach(layout);
		}
		// Afterwards the metadata flag is always set to true, whatever it held before the save.
		GetEncryption().SetEncryptMetadata(true);
		ContentEventArgs args = new ContentEventArgs(writer);
		this.Attach(args);
	}

	private void CopySource(BufferedWriter2 writer)
	{
		// Copies the whole source in 8190-byte chunks until Read returns 0, leaving the source
		// positioned at its end.
		SourceStream.Position = 0L;
		byte[] buffer = new byte[8190];
		int bytesRead = SourceStream.Read(buffer, 0, buffer.Length);
		while (bytesRead != 0)
		{
			writer.WriteSegment(buffer, bytesRead);
			bytesRead = SourceStream.Read(buffer, 0, buffer.Length);
		}
	}

	private Stream TrimTrailingZeros(Stream stream)
	{
		// Only a zero last byte triggers the copy. Example: 10 bytes ending in three zeros become
		// a new 7-byte MemoryStream and the original is disposed. The new stream is left at its
		// end, which is why callers reset Position.
		stream.Position = stream.Length - 1L;
		if (stream.ReadByte() == 0)
		{
			byte[] data = new byte[stream.Length];
			stream.Position = 0L;
			stream.Read(data, 0, data.Length);
			int last = data.Length - 1;
			while (data[last] == 0)
				last--;
			byte[] trimmed = new byte[last + 1];
			Array.Copy(data, trimmed, last + 1);
			MemoryStream result = new MemoryStream();
			result.Write(trimmed, 0, trimmed.Length);
			stream.Dispose();
			return result;
		}
		stream.Position = 0L;
		return stream;
	}

	private bool DetectLiveCycle()
	{
		bool result = false;
		long position = 0L;
		SeekableStreamReader reader = new SeekableStreamReader(SourceStream);
		try
		{
			// A failure with the expected message means the marker is absent, and false is
			// returned. Any other exception leaves position at 0, which also gives false.
			position = reader.FindNext(StringResolver.Decode(-75569641));
		}
		catch (Exception ex)
		{
			if (ex.Message.Equals(StringResolver.Decode(-75618656)))
				return result;
		}
		// After the marker, the next token must match a fixed word and the one after it the source
		// length in decimal. Example: a 52000-byte source needs the token "52000".
		if (position != 0L && reader.ReadToken().Equals(StringResolver.Decode(-75685083)))
		{
			if (reader.ReadToken().Equals(SourceStream.Length.ToString()))
				result = true;
		}
		return result;
	}

	public bool ExportAnnotations(string path, AnnotationFormat format)
	{
		return this.ExportAnnotations(path, format, string.Empty);
	}

	public bool ExportAnnotations(string path, AnnotationFormat format, string fileName)
	{
		// The file is created or truncated first. If nothing is exported, it is closed, deleted
		// and false is returned.
		Stream stream = CreateOutputFile(path);
		bool result = true;
		bool exported;
		try
		{
			exported = this.ExportAnnotations(stream, format, fileName);
		}
		catch
		{
			stream.Close();
			throw;
		}
		if (exported)
		{
			stream.Close();
		}
		else
		{
			stream.Close();
			stream.Dispose();
			File.Delete(path);
			result = false;
		}
		return result;
	}

	public bool ExportAnnotations(string path, AnnotationFormat format, ChildCollection items)
	{
		return this.ExportAnnotations(path, format, string.Empty, items);
	}

	public bool ExportAnnotations(string path, AnnotationFormat format, string fileName, ChildCollection items)
	{
		bool result = true;
		// Same create, export and delete-on-failure sequence as above, limited to the given items.
		Stream stream = CreateOutputFile(path);
		bool exported;
		try
		{
			exported = this.ExportAnnotations(stream, format, fileName, items);
		}
		catch
		{
			stream.Close();
			throw;
		}
		if (exported)
		{
			stream.Close();
		}
		else
		{
			stream.Close();
			stream.Dispose();
			File.Delete(path);
			result = false;
		}
		return result;
	}

	public bool ExportAnnotations(Stream stream, AnnotationFormat format)
	{
		return this.ExportAnnotations(stream, format, string.Empty);
	}

	public bool ExportAnnotations(Stream stream, AnnotationFormat format, string fileName)
	{
		bool result = true;
		BufferedWriter2 writer = new BufferedWriter2(stream);
		// Only FDF export can report failure, when no annotation was written; other formats always
		// return true.
		if (format == AnnotationFormat.Fdf)
		{
			if (!this.WriteFdf(writer, fileName, null))
				result = false;
		}
		else
		{
			this.WriteWithExporter(stream, fileName);
		}
		return result;
	}

	public bool ExportAnnotations(Stream stream, AnnotationFormat format, ChildCollection items)
	{
		return this.ExportAnnotations(stream, format, string.Empty, items);
	}

	public bool ExportAnnotations(Stream stream, AnnotationFormat format, string fileName, ChildCollection items)
	{
		bool result = true;
		// A null item list throws ArgumentNullException and an empty one throws ArgumentException,
		// before anything is written.
		if (items == null)
			throw new ArgumentNullException(StringResolver.Decode(-75569658));
		if (items.GetCount() <= 0)
			throw new ArgumentException(StringResolver.Decode(-75569628));
		BufferedWriter2 writer = new BufferedWriter2(stream);
		if (format == AnnotationFormat.Fdf)
		{
			if (!this.WriteFdf(writer, fileName, items))
				result = false;
		}
		else
		{
			this.WriteWithExporter(stream, fileName, items);
		}
		return result;
	}

	private void WriteWithExporter(Stream stream, string fileName)
	{
		DocumentExporter exporter = new DocumentExporter(fileName);
		// The grouped flag is on only for the duration of the write.
		exporter.SetIsGrouped(true);
		exporter.WriteDocumentFrom(stream, this);
		exporter.SetIsGrouped(false);
	}

	private void WriteWithExporter(Stream stream, string fileName, ChildCollection items)
	{
		DocumentExporter exporter = new DocumentExporter(fileName);
		// Same as the whole-document export, except the exporter is restricted to the given items.
		exporter.SetIsGrouped(true);
		exporter.SetItems(items);
		exporter.WriteDocumentFrom(stream, this);
		exporter.SetIsGrouped(false);
	}

	private Stream CreateOutputFile(string path)
	{
		// FileShare.None keeps other handles out of the file while it is being written.
		return new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None);
	}

	private bool WriteFdf(BufferedWriter2 writer, string fileName, ChildCollection items)
	{
		string objectSuffix = StringResolver.Decode(-75569201);
		string rootObject = StringResolver.Decode(-75569211);
		writer.SetLabel(StringResolver.Decode(-75569197) + Environment.NewLine);
		// Object numbering starts at 2. If no WriteTree call advances it, the method returns false
		// after writing only the header.
		int objectNumber = 2;
		List<string> fieldRefs = new List<string>();
		if (items == null)
		{
			for (int pageIndex = 0; pageIndex < GetPdfaValidationCount(); pageIndex++)
			{
				foreach (ContentElement element in (GetPages()[pageIndex] as PageElement).GetRenderer())
				{
					SerializableNode node = element as SerializableNode;
					// Four node types are never exported, in either branch.
					if (node == null || node is LineDashStyle || node is ContextBinding3 || node is DestinationAnnotation || node is BoundTextField)
						continue;
					node.WriteTree(ref writer, ref objectNumber, fieldRefs, pageIndex, node is RubberStampDictionary);
				}
			}
		}
		else
		{
			foreach (SerializableNode node in items)
			{
				if (node != null && !(node is LineDashStyle) && !(node is ContextBinding3) && !(node is DestinationAnnotation) && !(node is BoundTextField))
				{
					// In the item branch the page index comes from each node's owner; nodes whose
					// owner is not among this document's pages are skipped.
					int pageIndex = GetPages().IndexOf((DocumentCanvas)node.GetOwner());
					if (pageIndex >= 0)
						node.WriteTree(ref writer, ref objectNumber, fieldRefs, pageIndex, node is RubberStampDictionary);
				}
			}
		}
		if (objectNumber != 2)
		{
			// The root object is followed by one line per field reference; the last reference
			// carries fileName twice, and the trailer then points to the root.
			string rootReference = StringResolver.Decode(-75684756) + objectSuffix;
			writer.SetLabel(rootReference + StringResolver.Decode(-75569182) + rootObject + StringResolver.Decode(-75566701) + rootObject + StringResolver.Decode(-75569154));
			for (int i = 0; i < fieldRefs.Count - 1; i++)
				writer.SetLabel(fieldRefs[i] + objectSuffix + StringResolver.Decode(-75569272));
			writer.SetLabel(fieldRefs[fieldRefs.Count - 1] + objectSuffix + StringResolver.Decode(-75569279) + fileName + StringResolver.Decode(-75569251) + fileName + StringResolver.Decode(-75569239));
			writer.SetLabel(StringResolver.Decode(-75619044) + rootObject + StringResolver.Decode(-75569332) + rootReference + StringResolver.Decode(-75569320));
			return true;
		}
		return false;
	}

	public void ImportAnnotations(string path, AnnotationFormat format)
	{
		// Opened read-only with shared reading and closed once the import returns.
		using (FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
		{
			ImportAnnotations(stream, format);
		}
	}

	public void ImportAnnotations(Stream stream, AnnotationFormat format)
	{
		if (stream == null)
			throw new ArgumentNullException(StringResolver.Decode(-75569297));
		// A stream that cannot seek or read is rejected with a plain Exception.
		if (!stream.CanSeek || !stream.CanRead)
			throw new Exception(StringResolver.Decode(-75569400));
		if (format == AnnotationFormat.Fdf)
		{
			// FDF data is loaded and its references are resolved against this document; every
			// other format is handed to AnnotationImporter.
			DocumentReader reader = new DocumentReader(stream);
			reader.Load();
			reader.ResolveReferences(this);
			reader.Close();
			return;
		}
		AnnotationImporter importer = new AnnotationImporter(stream, this);
		importer.ImportAnnotations();
	}

	private void DecryptInfo(PropertyBag3 info, IKey key)
	{
		// Decrypts a fixed set of eight info keys, direct or indirect, using the object number of
		// the info reference; non-text values are skipped.
		if (info == null || key == null)
			return;
		int[] keyIds = { -75526470, -75526550, -75526426, -75526413, -75526513, -75526475, -75526568, -75526485 };
		foreach (int keyId in keyIds)
		{
			string name = StringResolver.Decode(keyId);
			if (info.ContainsKey2(name))
			{
				TextValue text = DocumentWriter2.UnwrapIndirect(info.GetValue(name)) as TextValue;
				if (text != null)
					text.Write2(GetWriter().GetEncryptor(), key.objectNumber);
			}
		}
	}

	#region Pdf Document

	/// <summary>
	/// An empty string counts as "no password yet"; GetBookmarks asks the password handler only in
	/// that case, and Decrypt turns null into empty.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal string userPassword;
	/// <summary>
	/// The stream everything was loaded from; Save copies it, WriteOutput may write into it, and
	/// DisposeCore closes it only when ownsStream is set.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal Stream SourceStream;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool isEncrypted;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private FormDataManager acroForm;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private ItemCollection pages;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private TreeItemCollection pageLabels;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private ItemCollection9 pageLabels2;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool loadedFromSource;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool isDisposed;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private DocumentSettings2 documentInfo;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private ColorSpace3 colorMode;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private EmbeddedFileCollection bookmarks;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private string storedPassword;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private ListNumberFormat numberFormat;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private ItemCollection16 numberFormats;
	/// <summary>
	/// Set together with the creation of numberFormats, so a true value means the collection
	/// exists.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool hasNumberFormats;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool needsFormRefresh;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool hasConformanceEntry;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal string sourcePath;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfConformance conformanceLevel;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool isLiveCycle;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool isXfa;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal bool isRealPdf;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private FolderViewState formFields;
	/// <summary>
	/// Static: shared by every instance, and set to null by any owner's disposal.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private static Stream sharedStream;
	/// <summary>
	/// True only for the path and byte-array constructors, which create their stream themselves.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool ownsStream;
	/// <summary>
	/// Makes sure the page linking in GetAcroForm runs at most once.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool formLinked;
	/// <summary>
	/// Chooses the tolerant reader and allows one reload; set to false after a failed password
	/// check.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal bool isTolerant;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private int formFieldCount;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool isRetrying;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal bool skipWrite;
	/// <summary>
	/// Mirrors the security handler's metadata flag; makes GetBookmarks re-run Decrypt and selects
	/// the attachments-only branch of Save.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool attachmentsOnly;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private XmpSchemaBase xmpSchema;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private List<FontInfo> fonts;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private RenderOptions3 renderOptions;
	/// <summary>
	/// Static and shared across instances; set by OpenFileStream and cleared on the first failed
	/// load that closes its stream.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private static bool openedFromFile;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private Dictionary<DocumentCanvas, object> objectIndex;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal bool isModified;
	/// <summary>
	/// Set by SetConformance for Pdf_A1B; Save then restores previousConformance before subsetting
	/// and resets the static conformance afterwards.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal bool forcesPdfA;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfConformance previousConformance;
	/// <summary>
	/// When set, LoadDocument adds failures to Errors instead of throwing, except for password
	/// failures.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal bool collectErrors;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool isImported;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private Document3 owner;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private PasswordRequiredHandler passwordRequired;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private PageSearcher searcher;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private PageLayout2 renderLayout;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool isOpen = true;
	/// <summary>
	/// Receives the full output whenever WriteOutput cannot save in place.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private MemoryStream outputBuffer = new MemoryStream();
	/// <summary>
	/// Lets GetPageLabels2 create the labels collection when the catalog has none.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal bool autoCreateLabels = true;
	/// <summary>
	/// Maps composed font names to substitute details; filled by ResolveMissingFonts, first entry
	/// wins.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal Dictionary<string, string> FontResources = new Dictionary<string, string>();
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal Dictionary<long, MeasuredText> ObjectsByOffset = new Dictionary<long, MeasuredText>();
	/// <summary>
	/// Every page queued here is flattened on the next save, which also turns off object streams.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal List<PageElement> PageContentStreams = new List<PageElement>();
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] internal List<FontException> Errors = new List<FontException>();

	#endregion Pdf Document

	#region Script

	/// <summary>
	/// Records a node list and the position of the next node to visit, so the walk in
	/// BuildObjectIndex can resume a parent list where it left off after finishing a child list.
	/// </summary>
	private sealed class NodeCursor
	{
		public List<TreeItemCollection> Nodes;
		public int Index;
		
		public NodeCursor(List<TreeItemCollection> source) 
		{
			Nodes = source;
			Index = 0;
		}
		
		public NodeCursor(List<TreeItemCollection> source, int sourceIndex) : this(source) 
		{
			Index = sourceIndex;
		}
	}

	#endregion Script

	/// <summary>
	/// Signature for password-request handlers; GetBookmarks reads the text a handler puts into the
	/// args through GetText and uses it as the user password.
	/// </summary>
	public delegate void PasswordRequiredHandler(object sender, LabelText args);
}
