/*
 * Holds the settings every drawable element carries for tagged output: an optional tag type,
 * alternate text, actual text and an artifact flag. Subclasses supply Render and may override
 * IsFlattened or IsTagRequired, which the page's Add checks to decide how an element is tagged.
 */
namespace SelectPdf
{
    public abstract class PdfPageElement
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfTagType? tagType;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string alternateText;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string actualText;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool artifact;
        internal abstract PdfRenderingResult Render(PdfCanvas canvas);
        /// <summary>
        /// False by default, so an element goes through tag handling unless a subclass overrides
        /// this.
        /// </summary>
        internal virtual bool IsFlattened()
        {
            return false;
        }
        /// <summary>
        /// True by default: on a tagged document, an element with no TagType that is neither an
        /// artifact nor flattened is rejected.
        /// </summary>
        internal virtual bool IsTagRequired()
        {
            return true;
        }
        /// <summary>
        /// Null means no tag type was given; the page then goes on to the IsTagRequired check.
        /// </summary>
        public PdfTagType? TagType
        {
            get
            {
                return tagType;
            }
            set
            {
                tagType = value;
            }
        }
        public string AlternateText
        {
            get
            {
                return alternateText;
            }
            set
            {
                alternateText = value;
            }
        }
        public string ActualText
        {
            get
            {
                return actualText;
            }
            set
            {
                actualText = value;
            }
        }
        /// <summary>
        /// Artifact is checked before TagType, so a tagged artifact is still handled as an
        /// artifact.
        /// </summary>
        public bool Artifact
        {
            get
            {
                return artifact;
            }
            set
            {
                artifact = value;
            }
        }
    }
}
