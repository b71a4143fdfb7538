/*
 * Shows the path from a tree's root to a node as a row of clickable crumbs, optionally with a home
 * icon and per-node glyphs. The crumb list is rebuilt from a TreeNode when the attached TreeView
 * raises AfterSelect or when the TreeNode property is set. Each rebuild recomputes the horizontal
 * render offset and invalidates the control. Painting lays the crumbs out left to right from that
 * offset and records the crumb under the cursor in _ciCurrent. A click then selects that crumb's
 * node in the attached tree, which feeds back into AfterSelect; mouse moves repaint so the hover
 * highlight follows the cursor.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using SYTAREX.UI.Properties;
using System.Windows.Forms;

namespace SYTAREX.UI.Lists
{
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Graphite\AngleSelector\AngleSelector.toolbox.png")]
    public class BreadCrumbBar : Control
    {
        /// <summary>
        /// Horizontal advance in pixels for each divider between crumbs; a divider comes before
        /// every crumb except the first one when no home icon is shown.
        /// </summary>
        private const int SIZE_DIV = 9;
        /// <summary>
        /// Padding on each side of a caption, so a caption box is the text width plus 6.
        /// </summary>
        private const int PAD_CAPTION = 3;
        /// <summary>
        /// Width added to a crumb box for its node glyph, and also the side of the square the glyph
        /// is drawn into.
        /// </summary>
        private const int GLYPH_SIZE = 14;

        /// <summary>
        /// RenderStyle defaults to Grey, the first member, which OnPaint hands to DrawSimple; White
        /// and Blocks draw slices of textured bitmaps.
        /// </summary>
        public enum BreadCrumbBarStyles
        {
            Grey,
            White,
            Blocks
        }

        /// <summary>
        /// One crumb; every place here that builds one stores the source TreeNode in Tag, which
        /// OnMouseClick casts back.
        /// </summary>
        internal class CrumbItem
        {
            internal object Tag;
            internal string Text;
            public CrumbItem(string Text, object Tag)
            {
                this.Text = Text;
                this.Tag = Tag;
            }
        }

        /// <summary>
        /// Crumbs in root-first order; each rebuild replaces it with a new list rather than
        /// clearing it.
        /// </summary>
        private List<CrumbItem> _lstCrumbNames = new List<CrumbItem>();

        /// <summary>
        /// Crumb under the cursor at the last paint, or null; reset at the start of each paint and
        /// read by OnMouseClick.
        /// </summary>
        private CrumbItem _ciCurrent;

        private TreeView _tree;
        private bool _blnShowGlyph;
        private bool _blnShowHome;
        private TreeNode _treeNode;
        private ToolStripItemAlignment _alignment = ToolStripItemAlignment.Right;
        /// <summary>
        /// X position where the first crumb is drawn; may be negative so the end of a long path
        /// stays visible.
        /// </summary>
        private int _renderOffset;
        private BreadCrumbBarStyles _Style;

        /// <summary>
        /// With Left alignment the offset is just the start after the home icon (28) or a 4 px
        /// margin. Otherwise it sums the path width the way the painters lay it out and, if that
        /// exceeds the control width, shifts left so the last crumb ends at the right edge.
        /// Example: Width 200 and a measured total of 260 give an offset of -60; a total of 150
        /// falls back to 4 or 28.
        /// </summary>
        private void CalculateRenderOffset()
        {
            if (_alignment == ToolStripItemAlignment.Left)
            {
                if (_blnShowHome)
                    _renderOffset = 28;
                else
                    _renderOffset = 4;

                return;
            }

            // Starts from the same left margin the painters use, 28 when the home icon occupies
            // the start.
            int iWidth = 4;

            if (_blnShowHome)
                iWidth = 28;

            bool blnFirst = true;
            // Measuring needs a Graphics; reading Handle creates the window handle if it does not
            // exist yet.
            using (Graphics g = Graphics.FromHwnd(this.Handle))
            {
                if (_lstCrumbNames != null)
                {
                    using (var sf = new StringFormat())
                    {
                        sf.LineAlignment = StringAlignment.Center;
                        sf.Alignment = StringAlignment.Center;

                        foreach (var crumb in _lstCrumbNames)
                        {
                            // Mirrors the painters: a divider precedes each crumb except the first
                            // one when no home icon is shown.
                            if (_blnShowHome || !blnFirst)
                                iWidth += SIZE_DIV;

                            var size = g.MeasureString(crumb.Text, this.Font);
                            iWidth += (int)(size.Width + (2 * PAD_CAPTION));

                            // Glyph width is counted whenever glyphs are on and the tag is a
                            // TreeNode, whether or not an image is later found.
                            if ((_blnShowGlyph) && (crumb.Tag is TreeNode))
                            {
                                iWidth += GLYPH_SIZE;
                            }
                            blnFirst = false;
                        }
                    }
                }
            }

            if (iWidth > this.Width)
                _renderOffset = this.Width - iWidth;
            else
            {
                if (_blnShowHome)
                    _renderOffset = 28;
                else
                    _renderOffset = 4;
            }
        }

        public BreadCrumbBar()
        {
            // Same colour value that OnPaint uses for its final fill branch.
            this.BackColor = Color.FromArgb(214, 221, 229);
            // Double buffering with all painting in WM_PAINT keeps the frequent hover repaints
            // from flickering; ResizeRedraw repaints the whole bar on resize.
            SetStyle(
                ControlStyles.ResizeRedraw |
                ControlStyles.SupportsTransparentBackColor |
                ControlStyles.AllPaintingInWmPaint |
                ControlStyles.OptimizedDoubleBuffer, true);

            this.InitializeComponent();
        }

        /// <summary>
        /// Fixes the height at 18 px through the minimum and maximum sizes, matching the 18 px
        /// crumb boxes drawn when painting.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.MaximumSize = new System.Drawing.Size(3000, 18);
            this.MinimumSize = new System.Drawing.Size(30, 18);
            this.Name = "BreadCrumbBar";
            this.Size = new System.Drawing.Size(30, 18);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Walks from the selected node up through Parent, inserting each at index 0 so the list
        /// ends root first. Example: selecting Leaf under Child under Root visits Leaf, Child, Root
        /// and leaves the order Root, Child, Leaf.
        /// </summary>
        private void TreeViewAfterSelect(object sender, TreeViewEventArgs e)
        {
            // Selections that arrive after the bar is disposed are ignored.
            if (this.IsDisposed)
                return;

            _lstCrumbNames = new List<CrumbItem>();

            for (var node = e.Node; node != null; node = node.Parent)
            {
                _lstCrumbNames.Insert(0, new CrumbItem(node.Text, node));
            }

            this.CalculateRenderOffset();
            this.Invalidate();
        }

        /// <summary>
        /// Grey-style painter: a flat WhiteSmoke background with top and bottom border lines, then
        /// each crumb laid out from _renderOffset in a bold 9 pt standard font.
        /// </summary>
        protected void DrawSimple(Graphics g)
        {
            using (var font = StandardUI.GetStandardFont(FontStyle.Bold, 9))
            {
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

                g.FillRectangle(Brushes.WhiteSmoke, ClientRectangle);
                g.DrawLine(Pens.Gainsboro, 0, 0, Width, 0);
                g.DrawLine(Pens.DarkGray, 0, Height - 1, Width, Height - 1);

                int iWidth = _renderOffset;

                bool blnFirst = true;

                Image img;
                // Hover is decided from the cursor position at paint time, not from mouse event
                // arguments.
                Point ptCursor = PointToClient(Cursor.Position);

                if (_blnShowHome)
                {
                    // Home icon drawn at x 4, inside the 28 px start that CalculateRenderOffset
                    // reserves for it.
                    using (Bitmap bmpHome = Resources.BreadCrumbHome)
                        g.DrawImage(bmpHome, 4, 1);
                }

                _ciCurrent = null;
                if (_lstCrumbNames != null)
                {
                    using (var bmpArrow = Resources.BreadCrumbArrow)
                    using (var sf = new StringFormat())
                    {
                        sf.LineAlignment = StringAlignment.Center;
                        sf.Alignment = StringAlignment.Center;

                        foreach (var crumb in _lstCrumbNames)
                        {
                            img = null;
                            if (_blnShowHome || !blnFirst)
                            {
                                g.DrawImage(bmpArrow, iWidth, 6);
                                iWidth += SIZE_DIV;
                            }

                            var size = g.MeasureString(crumb.Text, font);

                            // rect is the hit-test and advance box; rect2 is where the text is
                            // centred, shifted right past the glyph when glyph space is reserved.
                            var rect = new Rectangle(iWidth, 0, (int)(size.Width + (2 * PAD_CAPTION)), 18);

                            var rect2 = rect;

                            if ((_blnShowGlyph) && (crumb.Tag is TreeNode))
                            {
                                TreeNode tn = crumb.Tag as TreeNode;
                                // A node that is not in a tree gets neither a glyph nor reserved
                                // space.
                                if (tn?.TreeView != null)
                                {
                                    // GraphiteTree supplies its own node image; other trees look
                                    // the node's ImageKey up in their ImageList, and either path
                                    // may give null.
                                    if (tn.TreeView is Tree.GraphiteTree)
                                        img = (tn.TreeView as Tree.GraphiteTree).GetNodeImage(tn) as Bitmap;
                                    else
                                        img = tn.TreeView.ImageList?.Images[tn.ImageKey] as Bitmap;

                                    rect.Width += GLYPH_SIZE;
                                    rect2.X += GLYPH_SIZE;
                                }
                            }

                            // Image scaled into a GLYPH_SIZE square inset 2 px from the box
                            // corner.
                            if(img != null)
                                g.DrawImage(
                                    img, 
                                    new Rectangle(rect.X + 2, rect.Y + 2, GLYPH_SIZE, GLYPH_SIZE), 
                                    0, 
                                    0, 
                                    img.Width, 
                                    img.Height, 
                                    GraphicsUnit.Pixel);

                            // Highlighted and recorded as clickable only when a tree is attached,
                            // since a click acts on that tree.
                            if (rect.Contains(ptCursor) && (_tree != null))
                            {
                                g.DrawString(crumb.Text, font, Brushes.Blue, rect2, sf);
                                _ciCurrent = crumb;
                            }
                            else
                                g.DrawString(crumb.Text, font, Brushes.Black, rect2, sf);

                            // Advances by the full box width, glyph space included.
                            iWidth += rect.Width;
                            blnFirst = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Moves the AfterSelect handler from the previous tree to the new one, so only one tree
        /// drives the bar. Setting it does not rebuild the crumbs; they update on the tree's next
        /// AfterSelect or when TreeNode is set.
        /// </summary>
        public TreeView TreeView
        {
            get { return _tree; }
            set
            {
                if (_tree != null)
                    _tree.AfterSelect -= TreeViewAfterSelect;
                _tree = value;
                if (_tree != null)
                {
                    _tree.AfterSelect += TreeViewAfterSelect;
                }
            }
        }

        /// <summary>
        /// Glyph space changes the total width, so the offset is recomputed before repainting.
        /// </summary>
        public bool ShowGlyph
        {
            get { return _blnShowGlyph; }
            set { _blnShowGlyph = value; CalculateRenderOffset(); this.Invalidate(); }
        }

        /// <summary>
        /// The home icon changes both the start margin and whether the first crumb gets a divider.
        /// </summary>
        public bool ShowHome
        {
            get { return _blnShowHome; }
            set { _blnShowHome = value; CalculateRenderOffset(); this.Invalidate(); }
        }

        /// <summary>
        /// Shows the path to a node directly, using the same root-first rebuild as
        /// TreeViewAfterSelect; null gives an empty bar.
        /// </summary>
        public TreeNode TreeNode
        {
            get { return _treeNode; }
            set
            {
                _treeNode = value;

                _lstCrumbNames = new List<CrumbItem>();

                for (var node = _treeNode; node != null; node = node.Parent)
                {
                    _lstCrumbNames.Insert(0, new CrumbItem(node.Text, node));
                }
                CalculateRenderOffset();
                this.Invalidate();
            }
        }

        public ToolStripItemAlignment Alignment
        {
            get { return _alignment; }
            set { _alignment = value; CalculateRenderOffset(); this.Invalidate(); }
        }

        public BreadCrumbBarStyles RenderStyle
        {
            get { return _Style; }
            // Only repaints, because the style does not affect layout width.
            set { _Style = value; this.Invalidate(); }
        }

        /// <summary>
        /// Selects the crumb hovered at the last paint; assigning SelectedNode makes the tree raise
        /// AfterSelect, which rebuilds the bar to end at that node.
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if ((_ciCurrent != null) && (_tree != null))
                _tree.SelectedNode = (TreeNode)_ciCurrent.Tag;
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // The repaint clears the highlight, since the cursor is no longer over a crumb.
            this.Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Each move repaints so the paint pass can find the crumb now under the cursor.
            this.Invalidate();
        }

        /// <summary>
        /// Grey delegates to DrawSimple. The textured styles draw slices of a style bitmap: the
        /// leading area up to the offset, a 9 px slice before each crumb matching SIZE_DIV, a 3 px
        /// slice stretched under each caption box, a fill for the remaining width, and a 5 px slice
        /// after the last crumb. Captions use the control's Font, the same font
        /// CalculateRenderOffset measures with.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            int iWidth = _renderOffset;
            bool blnFirst = true;

            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            if (_Style == BreadCrumbBarStyles.Grey)
            {
                DrawSimple(e.Graphics);
                return;
            }

            // Taken from Resources on each paint and disposed at the end of this method.
            Image bmpTextureBack;

            if (_Style == BreadCrumbBarStyles.White)
                bmpTextureBack = Resources.BreadCrumbBGLight;
            else if (_Style == BreadCrumbBarStyles.Blocks)
                bmpTextureBack = Resources.BreadCrumbBG;
            else
                bmpTextureBack = Resources.BreadCrumbBGSimple;

            if (_blnShowHome)
            {
                // Copies the bitmap's first offset-wide columns as the area before the first
                // crumb.
                e.Graphics.DrawImage(
                    bmpTextureBack,
                    0,
                    0,
                    new Rectangle(0, 0, iWidth, 18),
                    GraphicsUnit.Pixel);
            }
            else
            {
                e.Graphics.DrawImage(
                    bmpTextureBack,
                    0,
                    0,
                    new Rectangle(0, 0, iWidth, 18),
                    GraphicsUnit.Pixel);
            }

            Image img;
            Point ptCursor = PointToClient(Cursor.Position);

            _ciCurrent = null;
            if (_lstCrumbNames != null)
            {
                var sf = new StringFormat();
                try
                {
                    sf.LineAlignment = StringAlignment.Center;
                    sf.Alignment = StringAlignment.Center;

                    foreach (var crumb in _lstCrumbNames)
                    {
                        img = null;
                        if (_blnShowHome || !blnFirst)
                        {
                            e.Graphics.DrawImage(
                                bmpTextureBack,
                                iWidth, 0,
                                new Rectangle(30, 0, 9, 18),
                                GraphicsUnit.Pixel);

                            iWidth += SIZE_DIV;
                        }

                        var size = e.Graphics.MeasureString(crumb.Text, Font);

                        // The extra 6 equals 2 * PAD_CAPTION, as in the offset calculation.
                        var rect = new Rectangle(iWidth, 0, (int)(size.Width + 6), 18);
                        var rect2 = rect;

                        if ((_blnShowGlyph) && (crumb.Tag is TreeNode))
                        {
                            TreeNode tn = crumb.Tag as TreeNode;
                            if (tn?.TreeView != null)
                            {
                                if (tn.TreeView is Tree.GraphiteTree)
                                    img = (tn.TreeView as Tree.GraphiteTree).GetNodeImage(tn) as Bitmap;
                                else
                                    img = tn.TreeView.ImageList?.Images[tn.ImageKey] as Bitmap;

                                rect.Width += GLYPH_SIZE;
                                rect2.X += GLYPH_SIZE;
                            }
                        }

                        e.Graphics.DrawImage(
                            bmpTextureBack, rect,
                            new Rectangle(22, 0, 3, 18), GraphicsUnit.Pixel);

                        if (img != null)
                            e.Graphics.DrawImage(
                                img,
                                new Rectangle(rect.X + 2, rect.Y + 2, GLYPH_SIZE, GLYPH_SIZE),
                                0, 0,
                                img.Width,
                                img.Height,
                                GraphicsUnit.Pixel);

                        if (rect.Contains(ptCursor) && (_tree != null))
                        {
                            e.Graphics.DrawString(crumb.Text, Font, Brushes.Blue, rect2, sf);
                            _ciCurrent = crumb;
                        }
                        else
                            e.Graphics.DrawString(crumb.Text, Font, Brushes.Black, rect2, sf);

                        iWidth += rect.Width;
                        blnFirst = false;
                    }
                }
                finally
                {
                    sf.Dispose();
                }
            }

            // The area right of the last crumb is filled according to the style.
            if (_Style == BreadCrumbBarStyles.White)
            {
                e.Graphics.FillRectangle(
                    Brushes.WhiteSmoke,
                    new Rectangle(iWidth, 0, Width - iWidth, 18));
                e.Graphics.DrawLine(Pens.Gray, iWidth, 17, this.Width, 17);
            }
            else if (_Style == BreadCrumbBarStyles.Blocks)
            {
                e.Graphics.FillRectangle(
                    Brushes.WhiteSmoke,
                    new Rectangle(iWidth, 0, Width - iWidth, 18));
                    e.Graphics.DrawLine(Pens.Gray, iWidth, 17, this.Width, 17);
            }
            else
                e.Graphics.FillRectangle(
                    new SolidBrush(Color.FromArgb(214, 221, 229)),
                    new Rectangle(iWidth, 0, Width - iWidth, 18));

            // Closing slice drawn where the crumbs stop.
            e.Graphics.DrawImage(
                bmpTextureBack,
                iWidth, 0,
                new Rectangle(45, 0, 5, 18),
                GraphicsUnit.Pixel);

            bmpTextureBack.Dispose();
        }

        /// <summary>
        /// The offset depends on Width, so it is recomputed here; ResizeRedraw supplies the
        /// repaint.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            this.CalculateRenderOffset();
        }
    }
}
