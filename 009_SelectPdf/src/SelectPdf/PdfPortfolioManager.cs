/*
 * Wraps the library's internal document objects in a public portfolio API. A PdfPortfolioFile
 * starts detached, holding a file name, optional bytes or a stream, and metadata in its own
 * fields. When PdfPortfolioFilesCollection.Add runs, GetOrCreateFileSpec turns those into a
 * DataCompressor and stores it in the document's EmbeddedFileCollection. The file is then rebound
 * to the stored entry, and from then on every property reads and writes that entry instead of the
 * fields. PdfPortfolioManager creates the collection lazily, and EnsureDocument guarantees that a
 * document, a GetBookmarks collection and a GetFormFields view state exist before view mode or
 * startup file are touched.
 */
using System;
using System.IO;
using System.Linq;

namespace SelectPdf
{
    /// <summary>
    /// A PDF file that can be embedded in a PDF document portfolio (attachment).
    /// </summary>
    public class PdfPortfolioFile
    {
        /// <summary>
        /// Document the file belongs to once added; set by Add or by the internal constructor,
        /// otherwise null.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        internal PdfDocument3 InternalDocument;

        /// <summary>
        /// Stored entry backing this file; null means detached, and every property then uses the
        /// private fields below instead.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        internal DataCompressor internalFile;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        string fileName;

        /// <summary>
        /// Content sources for a detached file; GetOrCreateFileSpec prefers fileBytes over
        /// fileStream, and uses the file name alone when both are null.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        byte[] fileBytes;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        Stream fileStream;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        string name;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        string description;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        string title;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        DateTime creationDate = DateTime.MinValue;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        DateTime modificationDate = DateTime.MinValue;

        /// <summary>
        /// Creates a portfolio file object by using a file name. The file will be loaded from this name.
        /// </summary>
        /// <param name="fileName">The name of the file to load. Can contain absolute path or relative path.
        /// Make sure that you the necessary read/write permissions to the indicated folder.</param>
        public PdfPortfolioFile(string fileName)
        {
            // The name must contain a fixed text from MessageCatalog, otherwise construction fails
            // with PdfDocumentException; a null name throws from Contains before this check can
            // run.
            if (!fileName.Contains(MessageCatalog.Decode(-75678977)))
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75912576));
            }            
            this.fileName = fileName;
        }

        /// <summary>
        /// Creates a portfolio file object by using a file name and a PDF document bytes. The file will be loaded from PDF document bytes.
        /// </summary>
        /// <param name="fileName">The name of the file to load. Can contain absolute path or relative path.
        /// Make sure that you the necessary read/write permissions to the indicated folder.</param>
        /// <param name="fileBytes">The PDF content of the document.</param>
        public PdfPortfolioFile(string fileName, byte[] fileBytes)
        {
            if (!fileName.Contains(MessageCatalog.Decode(-75678977)))
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75912576));
            }
            this.fileName = fileName;
            // The array reference is stored as is and is read only when GetOrCreateFileSpec runs
            // during Add.
            this.fileBytes = fileBytes;
        }

        /// <summary>
        /// Creates a portfolio file object by using a file name and a PDF document stream. The file will be loaded from PDF document stream
        /// </summary>
        /// <param name="fileName">The name of the file to load. Can contain absolute path or relative path.
        /// Make sure that you the necessary read/write permissions to the indicated folder.</param>
        /// <param name="fileStream">The Stream that can be used to read the PDF document.</param>
        public PdfPortfolioFile(string fileName, Stream fileStream)
        {
            if (!fileName.Contains(MessageCatalog.Decode(-75678977)))
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75912576));
            }
            this.fileName = fileName;
            // The stream is only stored here and handed to DataCompressor when GetOrCreateFileSpec
            // runs during Add.
            this.fileStream = fileStream;
        }

        /// <summary>
        /// Used for entries already in a document: the file is attached from the start, so its
        /// properties go straight to the entry.
        /// </summary>
        internal PdfPortfolioFile(PdfDocument3 doc, DataCompressor file)
        {
            InternalDocument = doc;
            internalFile = file;
        }

        /// <summary>
        /// Builds a fresh entry for a detached file from whichever content source is set; an
        /// attached file returns its existing internalFile unchanged.
        /// </summary>
        internal DataCompressor GetOrCreateFileSpec()
        {
            if (internalFile == null)
            {
                DataCompressor fileSpec;
                // create the embedded file
                if (fileBytes != null)
                {
                    fileSpec = new DataCompressor(fileName, fileBytes);
                }
                else if (fileStream != null)
                {
                    fileSpec = new DataCompressor(fileName, fileStream);
                }
                else
                {
                    fileSpec = new DataCompressor(fileName);
                }
                // Every newly built entry is marked hidden before any metadata is applied.
                fileSpec.SetHidden(true);
                // see if description, name and dates are set and assign them to the embedded file
                if (name != null)
                {
                    // The Name property's value is applied through SetPath, the same call the Name
                    // setter uses on attached files.
                    fileSpec.SetPath(name);
                }
                if (description != null)
                {
                    fileSpec.SetDescription(description);
                }
                if (title != null)
                {
                    fileSpec.SetTitle(title);
                }
                // Dates are copied only when not MinValue; for example, a file whose CreationDate
                // was never set gets no SetCreated call at all.
                if (creationDate != DateTime.MinValue)
                {
                    fileSpec.SetCreated(creationDate);
                }
                if (modificationDate != DateTime.MinValue)
                {
                    fileSpec.SetModified(modificationDate);
                }
                // return embedded file
                return fileSpec;
            }
            return internalFile;
        }

        /// <summary>
        /// Gets or sets the name of the file.
        /// </summary>
        public string Name
        {
            // Reads the private field until the file is added, then the entry's Path.
            get 
            {
                if (internalFile == null)
                {
                    return name;
                }
                else
                {
                    return internalFile.Path();
                }
            }
            set 
            {
                // Same check as the constructors: the new name must contain the fixed
                // MessageCatalog text, or PdfDocumentException is thrown and the name is left
                // unchanged.
                if (!value.Contains(MessageCatalog.Decode(-75678977)))
                {
                    throw new PdfDocumentException(MessageCatalog.Decode(-75912576));
                }
                if (internalFile == null)
                {
                    name = value;
                }
                else
                {
                    internalFile.SetPath(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the description of the file.
        /// </summary>
        public string Description
        {
            get
            {
                if (internalFile == null)
                {
                    return description;
                }
                else
                {
                    return internalFile.GetDescription();
                }
            }
            set
            {
                // Detached files keep the value for GetOrCreateFileSpec; attached files write
                // straight to the entry, so a change made after Add is visible in the document.
                if (internalFile == null)
                {
                    description = value;
                    return;
                }
                internalFile.SetDescription(value);
            }
        }

        /// <summary>
        /// Gets or sets the creation date of the file.
        /// </summary>
        public DateTime CreationDate
        {
            get
            {
                if (internalFile == null)
                {
                    return creationDate;
                }
                else
                {
                    return internalFile.GetCreated();
                }
            }
            set
            {
                // Setting DateTime.MinValue on a detached file is the same as leaving the date
                // unset.
                if (internalFile == null)
                {
                    creationDate = value;
                    return;
                }
                internalFile.SetCreated(value);
            }
        }

        /// <summary>
        /// Gets or sets the modification date of the file.
        /// </summary>
        public DateTime ModificationDate
        {
            get
            {
                if (internalFile == null)
                {
                    return modificationDate;
                }
                else
                {
                    return internalFile.GetModified();
                }
            }
            set
            {
                if (internalFile == null)
                {
                    modificationDate = value;
                    return;
                }
                internalFile.SetModified(value);
            }
        }

        /// <summary>
        /// Gets the content (bytes) of the file.
        /// </summary>
        public byte[] Content
        {
            get 
            {
                // A detached file returns null here even if it was built from bytes or a stream;
                // content is readable only after Add.
                if (internalFile == null)
                {
                    return null;
                }
                return internalFile.GetData();
            }
        }        

        /// <summary>
        /// Gets the content of the file as a stream.
        /// </summary>
        public Stream ContentAsStream
        {
            get 
            {
                // GetData is called once for the null check and again for the stream; a null
                // result gives a null stream rather than an empty one.
                if (internalFile == null || internalFile.GetData() == null)
                {
                    return null;
                }
                // Each read returns a new MemoryStream over the data, so a caller can dispose it
                // without affecting later reads.
                return new MemoryStream(internalFile.GetData());
            }
        }        
    }

    /// <summary>
    /// Represents a collection of PdfPortfolioFile objects.
    /// </summary>
    public class PdfPortfolioFilesCollection
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        PdfDocument3 internalDoc;

        /// <summary>
        /// The document's embedded file list, taken from GetBookmarks; Count treats null as empty.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        EmbeddedFileCollection files;

        // Internal constructor.
        internal PdfPortfolioFilesCollection(PdfDocument3 doc, EmbeddedFileCollection files)
        {
            internalDoc = doc;
            this.files = files;
        }

        // Private method that converts internal object to PdfPortfolioFile object.
        private PdfPortfolioFile CreatePortfolioFile(DataCompressor file)
        {
            // Null entries map to null instead of a wrapper.
            if (file == null)
            {
                return null;
            }
            // A new wrapper is created on every index access, so two reads of the same index give
            // different objects bound to the same entry.
            return new PdfPortfolioFile(internalDoc, file);
        }

        /// <summary>
        /// Adds a new PDF file in the collection.
        /// </summary>
        /// <param name="file">The PDF file that must be added.</param>
        public void Add(PdfPortfolioFile file)
        {
            try
            {
                // AddEntry returns the position of the stored entry; the file is then rebound to
                // the object at that position rather than the one it built, so later property
                // changes reach the document.
                int index = files.AddEntry(file.GetOrCreateFileSpec());
                file.internalFile = files[index];
                file.InternalDocument = internalDoc;
            }
            catch (Exception ex)
            {
                // Any failure, including a null file, is rethrown as PdfDocumentException whose
                // message is a fixed MessageCatalog text followed by the inner message; the
                // original exception is not attached as inner exception.
                throw new PdfDocumentException(MessageCatalog.Decode(-75912526) + ex.Message);
            }
        }

        /// <summary>
        /// Remove the portfolio file from a given index in the collection of attachments.
        /// </summary>
        /// <param name="index">The index to remove.</param>
        public void Remove(int index)
        {
            try
            {
                // Any exception from RemoveEntryAt is rethrown below as PdfDocumentException with
                // a fixed prefix and the inner message.
                files.RemoveEntryAt(index);            
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75912592) + ex.Message);
            }
        }

        /// <summary>
        /// The number of portfolios in the collection. Read-only.
        /// </summary>
        public int Count
        {
            get 
            {
                if (files == null)
                {
                    return 0;
                }
                return files.GetCount();
            }
        }

        /// <summary>
        /// Gets the PdfPortfolio at a given index. Read-only.
        /// </summary>
        public PdfPortfolioFile this[int index]
        {
            get 
            {
                DataCompressor file;
                try
                {
                    // If the indexer throws for any reason, null is returned instead of the
                    // exception, so callers must check the result.
                    file = files[index];
                }
                catch
                {
                    return null;
                }
                return CreatePortfolioFile(file);
            }
        }
    }

    /// <summary>
    /// Represents the Pdf portolio manager.
    /// </summary>
    public class PdfPortfolioManager : PdfManager
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        PdfPortfolioFilesCollection pdfPortfolioFilesCollection;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public PdfPortfolioManager()
        {
            // Marks this manager as the portfolio kind for the PdfManager base.
            internalManagerType = PdfManagerType.PORTFOLIO;
        }

        /// <summary>
        /// The attached files in the portfolio.
        /// </summary>
        public PdfPortfolioFilesCollection Files
        {
            get 
            {
                // Built once, on first access; EnsureDocument runs first so internalDoc and its
                // GetBookmarks collection are not null when passed in.
                if (pdfPortfolioFilesCollection == null)
                {
                    EnsureDocument();
                    pdfPortfolioFilesCollection = new PdfPortfolioFilesCollection(internalDoc, internalDoc.GetBookmarks());
                }
                return pdfPortfolioFilesCollection;
            }
        }

        /// <summary>
        /// View mode of the portfolio.
        /// Set to PdfPortfolioViewMode.Tile to view the embedded files in Tile view.
        /// Set to PdfPortfolioViewMode.Details to view the embedded files in Details view.
        /// </summary>
        public PdfPortfolioViewMode ViewMode
        {
            get 
            {
                EnsureDocument();
                // Any state other than Tile, including Hidden, reads back as Details.
                if (internalDoc.GetFormFields().ViewMode() == PortfolioViewState.Tile)
                {
                    return PdfPortfolioViewMode.Tile;
                }
                return PdfPortfolioViewMode.Details;
            }
            set 
            {
                EnsureDocument();
                switch (value)
                {
                    case PdfPortfolioViewMode.Details:
                        internalDoc.GetFormFields().ViewMode(PortfolioViewState.Details);
                        break;
                    case PdfPortfolioViewMode.Tile:
                        internalDoc.GetFormFields().ViewMode(PortfolioViewState.Tile);
                        break;
                    // Values outside the two named members set Hidden, which the getter then
                    // reports as Details.
                    default:
                        internalDoc.GetFormFields().ViewMode(PortfolioViewState.Hidden);
                        break;
                }
            }
        }

        /// <summary>
        /// Gets or sets the name of the file to be opened when the portfolio is opened. Can be a relative path. Default is empty string which means no file will be opened.
        /// </summary>
        public string StartupFileName
        {
            get
            {
                EnsureDocument();
                // The startup entry is held through IconSize; when there is none, an empty string
                // is returned.
                DataCompressor startupFile = internalDoc.GetFormFields().IconSize();
                if (startupFile == null)
                {
                    return string.Empty;
                }
                // A failure while reading the entry's path also gives an empty string.
                try
                {
                    return startupFile.Path();
                }
                catch
                {
                    return string.Empty;
                }
            }
            set
            {
                EnsureDocument();
                DataCompressor startupFile = null;

                try
                {
                    // Linear search by exact, case-sensitive path over the document's entries; the
                    // first match wins, so with duplicate paths the lowest index is chosen. Any
                    // exception during the search is swallowed.
                    int i = 0;
                    while (i < internalDoc.GetBookmarks().GetCount())
                    {
                        DataCompressor candidate = internalDoc.GetBookmarks()[i];
                        if (candidate.Path() == value)
                        {
                            startupFile = candidate;
                            break;
                        }
                        i++;
                    }
                }
                catch
                {
                }

                // When no entry matches, the previous startup file is left as it was and no error
                // is raised; errors from IconSize are swallowed too.
                if (startupFile != null)
                {
                    try
                    {
                        internalDoc.GetFormFields().IconSize(startupFile);
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Creates object to work with. If no PDF is loaded then create a blank one.
        /// </summary>
        private void EnsureDocument()
        {
            if (internalDoc == null)
            {
                // A blank one-page document is built, saved and reloaded as a PdfDocument3, and
                // the temporary PdfDocument is closed afterwards.
                PdfDocument document = new PdfDocument();
                document.AddPage();
                internalDoc = new PdfDocument3(document.Save());
                document.Close();
            }
            // Missing parts are created independently, so a loaded document that lacks only the
            // embedded files or only the view state gets just the missing one.
            if (internalDoc.GetBookmarks() == null)
            {
                internalDoc.CreateBookmarks();
            }
            if (internalDoc.GetFormFields() == null)
            {
                // advu attaches a new FolderViewState so that GetFormFields is non-null for
                // ViewMode and StartupFileName.
                internalDoc.advu(new FolderViewState());
            }
        }
    }
}
