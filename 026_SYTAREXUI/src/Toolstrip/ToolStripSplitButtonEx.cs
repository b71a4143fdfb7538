/*
 * Split button with its own checked state and ShowButtonAlways flag, both plain fields. Setting
 * either invalidates the item so it repaints with the new state.
 */
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;

namespace SYTAREX.UI.Toolstrip
{
    public class ToolStripSplitButtonEx : ToolStripSplitButton
    {
        bool _checked;                  // holds checked state
        bool _showButtonAlways = false;
        public bool Checked
        {
            get { return _checked; }
            set { _checked = value; Invalidate(); }
        }

        public bool ShowButtonAlways
        {
            get
            {
                return _showButtonAlways;
            }

            set
            {
                _showButtonAlways = value;
                Invalidate();
            }
        }
    }
}
