/*
 * Holds a PDF document's descriptive metadata as plain get/set properties over private fields,
 * with no validation, conversion or defaults. Every string starts as null and PageCount starts at
 * zero until something assigns them. Each property reads and writes only its own field, so they
 * can be set in any order and no value depends on another. The using directive supplies the
 * DebuggerBrowsable attribute that keeps the fields out of debugger views.
 */
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// This class represents the PDF document information. 
    /// </summary>
    public class DocumentInformation
    {
        /// <summary>
        /// Marked never browsable so a debugger lists each value once, through its public property,
        /// rather than twice; the same attribute is repeated on every field below and has no effect
        /// at run time.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string title;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string subject;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string keywords;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string author;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string creator;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string producer;

        /// <summary>
        /// Both dates are kept as raw strings: nothing here parses them or checks their format, so
        /// whatever text is assigned is returned unchanged, and null or empty text is accepted.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string creationDate;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string lastModifiedDate;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int pageCount;

        /// <summary>
        /// Gets or sets the title of the document.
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

        /// <summary>
        /// Gets or sets the subject of the document.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the keywords associated with this document.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the author of this document.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the creator of this document.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the producer of this document.
        /// </summary>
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
        /// Gets or sets the creation date of this document.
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

        /// <summary>
        /// Gets or sets the last modified date of this document.
        /// </summary>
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

        /// <summary>
        /// Gets or sets the number of pages in the resulted document.
        /// </summary>
        public int PageCount
        {
            get
            {
                return pageCount;
            }
            // Any int is accepted, including zero and negative values; it is stored as given and
            // this class never checks it against anything.
            set
            {
                pageCount = value;
            }
        }
    }
}
