/*
 * A Panel that turns on optimized double buffering in its constructor to reduce flicker.
 */
using System.Windows.Forms;

namespace SYTAREX.UI.Containers
{
    public class DoubleBufferedPanel : Panel
    {
        public DoubleBufferedPanel()
        {
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
        }
    }
}
