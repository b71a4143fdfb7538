/*
 * Lays out a container's children from top to bottom. A visible tool strip found by FindToolStrip
 * is pinned at the top, and visible top-docked children are stacked under it. Bottom-docked
 * children then stack upward from the bottom edge, and undocked children flow down the padded
 * area. Each top-docked child advances both running positions, so flowing controls start below the
 * top stack. A parent implementing IStackedLayout can exclude children, and NoLayoutPanel is
 * skipped by the second pass.
 */
using System.Windows.Forms;
using System.Windows.Forms.Layout;
using System.Drawing;

using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Containers
{
    public class StackLayoutEngine : LayoutEngine
    {
        #region Methods

        /// <summary>
        /// Determines whether or not the control should be considered for stacked layout.
        /// </summary>
        bool DoAutoLayout(Control parent, Control control)
	    {
		    // A parent that does not implement IStackedLayout lays out every child; otherwise the
		    // parent decides for each control.
		    return !(parent is IStackedLayout) || (parent as IStackedLayout).DoAutoLayout(control);
	    }

        #endregion

        #region Methods - LayoutEngine

        /// <summary>
        /// Key function of the engine - layout is triggered through this.
        /// </summary>
        public override bool Layout(object container, LayoutEventArgs layoutEventArgs)
        {
            Control parent = container as Control;
            Rectangle DisplayRect = parent.ClientRectangle;
            Point nextControlLoc = new Point(parent.Padding.Left, parent.Padding.Top);
            // The bottom stack starts at the client height with zero height. For example, with a
            // client height of 300, a 25-high bottom-docked control lands at Y 275.
            Rectangle nextBottomControlLoc = new Rectangle(0, DisplayRect.Height, DisplayRect.Width, 0);
            Rectangle nextTopControlLoc = new Rectangle(0, 0, DisplayRect.Width, 0);

            ToolStrip toolStrip = parent.FindToolStrip();
            if (toolStrip != null && toolStrip.Visible)
            {
                toolStrip.Location = new System.Drawing.Point(0, 0);
                toolStrip.Width = DisplayRect.Width + 2;
                nextControlLoc.Y += toolStrip.Bottom;
                nextTopControlLoc.Y += toolStrip.Bottom;
            }

            // Process top docked panels first so they cannot be overlapped by each other
            foreach (Control control in parent.Controls)
            {
                if (control.Dock == DockStyle.Top && control != toolStrip && control.Visible && DoAutoLayout(parent, control))
                {
                    control.Location = nextTopControlLoc.Location;
                    control.Width = nextTopControlLoc.Width;
                    nextTopControlLoc.Y += control.Height;
                    // The flow position moves down with the top stack, so undocked controls never
                    // start inside it.
                    nextControlLoc.Y += control.Height;
                }
            }

            // Process other docklayouts in this layout class
            foreach (Control control in parent.Controls)
            {
                if (control != toolStrip && !(control is INoAutoLayout) && control.Visible && DoAutoLayout(parent, control))
                {
                    switch (control.Dock)
                    {
                        case DockStyle.Bottom:
                            nextBottomControlLoc.Y -= control.Height;
                            control.Location = nextBottomControlLoc.Location;
                            control.Width = nextBottomControlLoc.Width;
                            break;
                        // Handle our layout - no docking.
                        case DockStyle.None:
                            control.Location = nextControlLoc;
                            // Undocked controls fill the width between left and right padding, and
                            // Padding.Bottom becomes the gap between consecutive ones.
                            control.Width = DisplayRect.Width - parent.Padding.Left - parent.Padding.Right;

                            if (control.AutoSize)
                                control.Size = control.GetPreferredSize(DisplayRect.Size);

                            nextControlLoc.Y += control.Height + parent.Padding.Bottom;
                            break;
                    }
                }
            }

            // Returning false tells the parent container that it does not need to perform layout
            // again.
            return false;
        }

        #endregion
    }

    public class NoLayoutPanel : Panel, INoAutoLayout
    {
    }
}
