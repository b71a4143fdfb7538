using System;

namespace SYTAREX.UI.HTML
{
    /// <summary>
    /// Causes when operation failed
    /// </summary>
    public class HtmlEditorException : ApplicationException
    {
        /// <summary>
        /// Name of operation causes the exception
        /// </summary>
        public string Operation { get; set; }

        /// <summary>
        /// Create instance of exception
        /// </summary>
        public HtmlEditorException() : base()
        {
            this.Operation = string.Empty;
        }
        /// <summary>
        /// Create instance of exception
        /// </summary>
        /// <param name="message">Exception message</param>
        public HtmlEditorException(string message)
            : base(message)
        {
            this.Operation = string.Empty;
        }
        /// <summary>
        /// Create instance of exception
        /// </summary>
        /// <param name="message">Exception message</param>
        /// <param name="inner">Inner exception</param>
        public HtmlEditorException(string message, System.Exception inner)
            : base(message, inner)
        {
            this.Operation = string.Empty;
        }
        /// <summary>
        /// Create instance of exception
        /// </summary>
        /// <param name="message">Exception message</param>
        /// <param name="operation">Name of operation causes the exception</param>
        public HtmlEditorException(string message, string operation)
            : base(message)
        {
            this.Operation = operation;
        }
        /// <summary>
        /// Create instance of exception
        /// </summary>
        /// <param name="message">Exception message</param>
        /// <param name="operation">Name of operation causes the exception</param>
        /// <param name="inner">Inner exception</param>
        public HtmlEditorException(string message, string operation, System.Exception inner)
            : base(message, inner)
        {
            this.Operation = operation;
        }

    }
}
