/*
 * Defines two menu items that differ from ToolStripMenuItem only by the image set in their
 * constructors, one from the Recent resource and one from Favorite. The attribute offers them in
 * the designer when a ContextMenuStrip is being edited.
 */
using System.Windows.Forms;

namespace SYTAREX.UI
{
    [System.Windows.Forms.Design.ToolStripItemDesignerAvailabilityAttribute(
        System.Windows.Forms.Design.ToolStripItemDesignerAvailability.ContextMenuStrip)]
    public class ToolStripMenuRecentItem:ToolStripMenuItem
    {
        public ToolStripMenuRecentItem()
        {
            this.Image = SYTAREX.UI.Properties.Resources.Recent;
        }
    }

    [System.Windows.Forms.Design.ToolStripItemDesignerAvailabilityAttribute(
        System.Windows.Forms.Design.ToolStripItemDesignerAvailability.ContextMenuStrip)]
    public class ToolStripMenuFavoriteItem:ToolStripMenuItem
    {
        public ToolStripMenuFavoriteItem()
        {
            this.Image = SYTAREX.UI.Properties.Resources.Favorite;
        }
    }
}
