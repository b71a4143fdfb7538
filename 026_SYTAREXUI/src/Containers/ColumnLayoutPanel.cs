/*
 * Arranges visible child controls into a fixed number of equal-width columns, stacking each child
 * vertically in the column it is assigned to. The panel is also an extender provider: each direct
 * child gets a "Column" property stored in _components, with unassigned controls falling into
 * column 1. SetColumn always re-runs layout, while ColumnCount and ColumnPadding changes re-run it
 * only in design mode. The designer calls OnPaintAdornments to draw column guides and
 * AutoSizeHeightToFitContents to shrink or grow the height to fit the children.
 */
using System;
using System.Drawing;
using System.Drawing.Text;
using System.Collections;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using SYTAREX.UI.Extensions;
using System.Collections.Generic;
using SYTAREX.Parameters;


namespace SYTAREX.UI.Containers
{
    [ProvideProperty("Column", typeof(Control))]
    [System.ComponentModel.Designer(typeof(ColumnLayoutPanelDesigner))]
    public class ColumnLayoutPanel : FlowLayoutPanel, IExtenderProvider
	{

        public ColumnLayoutPanel()
        {
        }
        #region Properties
        int _columnCount = 2;
        [DefaultValue(2)]
        [Localizable(true)]
        public int ColumnCount
        {
            get { return _columnCount; }
            // At run time a new count only takes effect on the next layout pass, because
            // PerformLayout is called only in design mode.
            set
            {
                _columnCount = value;
                if (DesignMode)
                    this.PerformLayout();
            }
        }
        int _columnPadding = 2;
        [DefaultValue(2)]
        [Localizable(true)]
        public int ColumnPadding
        {
            get { return _columnPadding; }
            set
            {
                _columnPadding = value;
                if (DesignMode)
                    this.PerformLayout();
            }
        }

        /// <summary>
        /// Getter and setter pass straight through to base.Padding. Padding.Bottom is the vertical
        /// gap OnLayout leaves below each stacked child.
        /// </summary>
        [DefaultValue(typeof(Padding), "0, 2, 0, 2")]
        public new Padding Padding
        {
            get { return base.Padding; }
            set { base.Padding = value; }
        }
        #endregion

        /// <summary>
        /// Replaces the flow placement: base.OnLayout is not called, so every visible child's
        /// Location and Width come from this method.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            // Calculate the width of each column
            int colWidth = (ClientSize.Width - (_columnPadding * (_columnCount - 1))) / _columnCount;

            int x = 0;

            // Keyed 1..ColumnCount. Each rectangle's Height starts at 0 and is used as the running
            // height of that column's stack; with the numbers above, column 1 starts at x 0 and
            // column 2 at x 101.
            Dictionary<int, Rectangle> colBounds = new Dictionary<int, Rectangle>();
            for (int i = 1; i <= _columnCount; i++)
            {
                colBounds.Add(i,
                    new Rectangle(x,
                        0,
                        colWidth,
                        0));
                // Increment our X value by the width we've 
                // used and our spacing value
                x += colWidth + _columnPadding;
            }

            Rectangle colBound;
            foreach (Control c in Controls)
            {
                if (c.Visible)
                {
                    // Get the column for the control and it's bounds
                    int col = GetColumn(c);
                    // A column outside 1..ColumnCount is not a key here, so the indexer throws
                    // KeyNotFoundException.
                    colBound = colBounds[col];

                    // Place the control in the column and bump
                    // the column's height value
                    c.Location = colBound.BL();
                    // The child's own width is overwritten so it fills its column exactly.
                    c.Width = colBound.Width;
                    // Each child adds its height plus Padding.Bottom; children 20 and 30 high with
                    // Padding.Bottom 2 bring the column's Height to 22 and then 54.
                    colBound.Height = colBound.Height + (c.Height + Padding.Bottom);
                    // Put the bounds back in the dictionary since 
                    // we're actually dealing with a value type
                    colBounds[col] = colBound;
                }
            }
        }

        internal void OnPaintAdornments(PaintEventArgs e)
        {
            ColumnLayoutPanel sender = this;
            // A single column has no gap, so nothing is drawn.
            if (_columnCount > 1)
            {
                int colWidth = (ClientSize.Width - (_columnPadding * (_columnCount - 1))) / _columnCount;

                int x = colWidth;

                using(Pen pen = new Pen(Color.DimGray))
                {

                    pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;

                    // Draws two full-height dashed lines per gap, one on each edge of the padding;
                    // width 200, 3 columns, padding 2 gives colWidth 65 and lines at x 65, 67, 132
                    // and 134.
                    for (int i = 1; i <= _columnCount - 1; i++)
                    {
                        e.Graphics.DrawLine(pen, x, 0, x, sender.Height);
                        x += _columnPadding;
                        e.Graphics.DrawLine(pen, x, 0, x, sender.Height);
                        x += colWidth;
                    }
                }
            }
        }

        /// <summary>
        /// Sets the size of the height of the ColumnLayoutPanel to fit contents without allowing scrollable content.
        /// </summary>
        public void AutoSizeHeightToFitContents(bool doLayout = false)
        {
            // Pass true to re-run OnLayout first, so the measurement uses fresh positions rather
            // than the current ones.
            if(doLayout)
                this.PerformLayout();

            int maxBottom = 0;

            ColumnLayoutPanel sender = this;
            //find the deepest bottom of all bottom controls
            foreach(Control ctl in sender.Controls)
            {
                if(ctl.Visible && ctl.Bottom > maxBottom)
                    maxBottom = ctl.Bottom;
            }
            // Bottom-docked visible controls are added on top of the deepest child, each
            // contributing its height, its own top and bottom padding, and the panel's
            // Padding.Bottom.
            foreach(Control ctl in sender.Controls)
            {
                if(ctl.Dock == DockStyle.Bottom && ctl.Visible)
                    maxBottom += ctl.Height + ctl.Padding.Top + ctl.Padding.Bottom + sender.Padding.Bottom;
            }
            

            // Height minus ClientSize.Height is the non-client border size. For example, Height
            // 100, ClientSize.Height 96, maxBottom 80 and Padding.Bottom 2 give 4 + 80 + 2 = 86.
            sender.Height = (sender.Height - sender.ClientSize.Height) + maxBottom + sender.Padding.Bottom;
        }

        #region Column Extender Property
        public bool CanExtend(object extendee)
        {
            Control control = extendee as Control;
            if(control == null)
                return false;

            // Only direct children of this panel are offered the Column property.
            return control.Parent == this;
        }

        [DefaultValue(1)]
        [DisplayName("Column")]
        public int GetColumn(Control control)
        {
            // A control that was never assigned reads as column 1, which matches the DefaultValue
            // attribute above.
            if(_components.Contains(control))
                return (int)_components[control];
            else
                return 1;
        }

        public void SetColumn(Control control, int column)
        {
            if(control == null)
                throw new ArgumentNullException("control");

            // Adds the control or replaces its column, so each control has at most one entry.
            if(!_components.ContainsKey(control))
                _components.Add(control, column);
            else
                _components[control] = column;

            this.PerformLayout();
        }
        #endregion

        /// <summary>
        /// Maps each control instance to its column number, stored as a boxed int.
        /// </summary>
        private Hashtable _components = new Hashtable();
	}
}
