/*
 * Holds the CSS selectors of page elements to leave out of the PDF as one array property with no
 * copying or checks: the array assigned is the very one returned, and it stays null until set.
 */
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// This class represents a list of hidden web elements that will not be rendered to pdf document. 
    /// </summary>
    public class HiddenWebElements
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string[] cssSelectors;

        /// <summary>
        /// Gets or sets an array of css selectors for web elements that will not be rendered to pdf document.
        /// </summary>
        public string[] CssSelectors
        {
            get
            {
                return cssSelectors;
            }
            set
            {
                cssSelectors = value;
            }
        }
    }
}
