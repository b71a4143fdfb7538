/*
 * A plain holder for document metadata and file sizes, with no parsing or checks. Each property
 * reads or writes its own field directly.
 */
namespace SelectPdf.Extras
{
    /// <summary>
    /// Information about a PDF document.
    /// </summary>
    public class PdfDocumentInformation
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string title;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string subject;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string keywords;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string author;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string creator;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string producer;
        /// <summary>
        /// Dates are kept as strings exactly as given; no format is parsed or enforced, so any text
        /// is accepted.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string creationDate;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string lastModifiedDate;
        /// <summary>
        /// No check is applied, so zero or negative counts are stored as they are.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private int pageCount;
        /// <summary>
        /// Sizes use long, so values above int's limit of 2,147,483,647 bytes still fit.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private long initialFileSize;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private long finalFileSize;
        /// <summary>
        /// Until a setter runs, string properties return null and numeric ones return 0.
        /// </summary>
        public string Title
        {
            get 
            { 
                return title;
            }
            set 
            { 
                title = value; 
            }
        }
        public string Subject
        {
            get 
            { 
                return subject; 
            }
            set 
            { 
                subject = value; 
            }
        }
        public string Keywords
        {
            get 
            { 
                return keywords; 
            }
            set 
            { 
                keywords = value; 
            }
        }
        
        public string Author
        {
            get 
            { 
                return author; 
            }
            set 
            { 
                author = value; 
            }
        }
        public string Creator
        {
            get 
            { 
                return creator; 
            }
            set 
            { 
                creator = value; 
            }
        }
        public string Producer
        {
            get 
            { 
                return producer; 
            }
            set 
            { 
                producer = value; 
            }
        }
        /// <summary>
        /// Read back unchanged; the caller must interpret the text.
        /// </summary>
        public string CreationDate
        {
            get 
            { 
                return creationDate; 
            }
            set 
            { 
                creationDate = value; 
            }
        }
        public string LastModifiedDate
        {
            get 
            { 
                return lastModifiedDate; 
            }
            set 
            { 
                lastModifiedDate = value; 
            }
        }
        
        public int PageCount
        {
            get 
            { 
                return pageCount; 
            }
            set 
            { 
                pageCount = value; 
            }
        }
        public long InitialFileSize
        {
            get 
            { 
                return initialFileSize; 
            }
            set 
            { 
                initialFileSize = value; 
            }
        }
        /// <summary>
        /// Nothing links this value to InitialFileSize; both start at 0, so a ratio of the two
        /// divides by zero until both are set.
        /// </summary>
        public long FinalFileSize
        {
            get 
            { 
                return finalFileSize; 
            }
            set 
            { 
                finalFileSize = value; 
            }
        }
        
    }
}
