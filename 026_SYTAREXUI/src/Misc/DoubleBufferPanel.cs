/*
 * Panel that paints everything in WM_PAINT through an off-screen buffer, reducing flicker when
 * redrawn.
 */
using System.Windows.Forms;

namespace SYTAREX.UI.Misc
{
    class DoubleBufferPanel : Panel
    {
        public DoubleBufferPanel()
        {
            this.SetStyle(
           ControlStyles.UserPaint |
           ControlStyles.AllPaintingInWmPaint |
           ControlStyles.DoubleBuffer, true);
        }
    }
}
