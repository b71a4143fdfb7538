using System;

namespace SelectPdf
{
    /// <summary>
    /// The class representing document information.
    /// </summary>
    public class HtmlToPdfDocumentInformation
    {
        /// <summary>
        /// Author
        /// </summary>
        public string Author { get; set; }
        /// <summary>
        /// Creation date.
        /// </summary>
        public DateTime CreationDate { get; set; } = DateTime.MinValue;
        /// <summary>
        /// Keywords
        /// </summary>
        public string Keywords { get; set; }
        /// <summary>
        /// Producer
        /// </summary>
        public string Producer { get; } = ErrorMessages.msu(-1997756498);
        /// <summary>
        /// Subject
        /// </summary>
        public string Subject { get; set; }
        /// <summary>
        /// Title
        /// </summary>
        public string Title { get; set; }
        /// <summary>
        /// Language used in document
        /// </summary>
        public string Language { get; set; }
    }
}
