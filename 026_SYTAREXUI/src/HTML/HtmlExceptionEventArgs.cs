using System;

namespace SYTAREX.UI.HTML
{
    /// <summary>
    /// Define arguments of <b>Exception</b> event
    /// </summary>
    public class HtmlExceptionEventArgs : EventArgs
    {
        /// <summary>
        /// Occured exception
        /// </summary>
        public Exception ExceptionObject { get; }

        /// <summary>
        /// Name of operation causes the exception
        /// </summary>
        public string Operation { get; }

        /// <summary>
        /// Create event arguments
        /// </summary>
        /// <param name="operation">Name of operation causes the exception</param>
        /// <param name="exception">Exception object</param>
        public HtmlExceptionEventArgs(string operation, Exception exception)
        {
            this.Operation = operation;
            this.ExceptionObject = exception;
        }
    }
}
