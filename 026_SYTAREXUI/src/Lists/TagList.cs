/*
 * A FieldList subclass whose SelectedTags always returns an empty string.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SYTAREX.UI.Lists
{
    public class TagList : FieldList
    {
        public string SelectedTags
        {
            get { return string.Empty; }
        }

        public TagList()
        {

        }
    }
}
