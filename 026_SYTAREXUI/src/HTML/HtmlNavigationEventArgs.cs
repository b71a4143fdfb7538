using System;

namespace SYTAREX.UI.HTML
{
    /// <summary>
    /// Define arguments of BeforeNavigate event
    /// </summary>
    public class HtmlNavigationEventArgs : EventArgs
    {
        /// <summary>
        /// Navigation url
        /// </summary>
        public string Url { get; } = string.Empty;

        /// <summary>
        /// Create arguments
        /// </summary>
        /// <param name="url">Navigation url</param>
        public HtmlNavigationEventArgs(string url)
        {
            this.Url = url;
        }

        /// <summary>
        /// Indicate if navigation should be cancelled
        /// </summary>
        public bool Cancel { get; set; }
    }
}
