/*
 * Extends the WinForms TreeView so that every node is owner-drawn: OnDrawNode paints the
 * background, the highlight, tree lines, plus/minus images, checkbox and icon glyphs, the text and
 * per-node badges, all placed at the node's level times Indent. Badges on a BadgedTreeNode are
 * hit-tested on mouse down and on mouse up, and a press and release on the same badge raises
 * BadgeClicked. With AutoDragDrop on, dragging a node shows a rendered image of it, and dropping
 * it moves it under the target node. Helper methods move nodes among their siblings, walk nodes in
 * display order, rename a node by key and export the tree as a collapsible HTML list. Native
 * messages set double buffering and the background colour once the window handle exists.
 */
using SYTAREX.UI.Extensions;
using SYTAREX.UI.HTML;
using SYTAREX.UI.Toolstrip;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SYTAREX.UI.Tree
{
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Graphite\Tree\Tree.toolbox.png")]
    public class GraphiteTree : TreeView
    {
        /// <summary>
        /// The native tree-view message numbers are offsets from TV_FIRST. They are sent with
        /// SendMessage, so they can only be used once Handle exists.
        /// </summary>
        private const int TV_FIRST = 4352;
        private const int TVM_SETBKCOLOR = TV_FIRST + 29;
        private const int TVM_SETEXTENDEDSTYLE = TV_FIRST + 44;
        private const int TVS_EX_DOUBLEBUFFER = 4;

        /// <summary>
        /// OnPaint uses these to ask the default window procedure to render the client area into a
        /// device context it supplies.
        /// </summary>
        public const int PRF_CLIENT = 4; // Draw the window's client area.
        public const int WM_PRINTCLIENT = 792;

        /// <summary>
        /// When true, drag enter sets the Move effect, item drags start a drag with a node image,
        /// and drops move the dragged node under the target.
        /// </summary>
        private bool _autoDragDrop;
        /// <summary>
        /// Holds the badge pressed by the last mouse-down, and _rectHilight holds its rectangle.
        /// OnMouseUp compares the released badge with this one, OnDrawNode paints the highlight
        /// from both, and ClearHilight resets both.
        /// </summary>
        private BadgedTreeNodeBadge _badge;
        private IContainer components;
        private ImageList imageListDrag;
        /// <summary>
        /// InitializeComponent fills this from the resource image stream and assigns it to
        /// ImageList, so nodes fall back to its first image.
        /// </summary>
        public ImageList ImageListTree;

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg,
            IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// The control owns these bitmaps and disposes them in Dispose. The checkbox glyph setters
        /// dispose the old bitmap when a new one replaces it.
        /// </summary>
        private Bitmap _bmpGlyphChecked = Properties.Resources.CheckBoxChecked;
        private Bitmap _bmpGlyphUnChecked = Properties.Resources.CheckBoxUnChecked;
        private Bitmap _bmpNodeCollapsed = Properties.Resources.NodeCollapsed;
        private Bitmap _bmpNodeCollapsedWhite = Properties.Resources.NodeCollapsedWhite;
        private Bitmap _bmpNodeExpanded = Properties.Resources.NodeExpanded;
        private Bitmap _bmpNodeExpandedWhite = Properties.Resources.NodeExpandedWhite;
        private Color _clrHilightBackground = Color.RoyalBlue;
        private Color _clrHilightText = Color.White;
        private Rectangle _rectHilight = Rectangle.Empty;
        public GraphiteTree()
        {
            // Painting is kept inside WM_PAINT and buffered. UserPaint is added only when
            // IsWinVista is false, and OnPaint then has the native control render itself through
            // WM_PRINTCLIENT.
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            //On non Windows Vista operating systems you can flicker
            if (!IsWinVista)
                SetStyle(ControlStyles.UserPaint, true);
            InitializeComponent();
            // OwnerDrawAll sends the drawing of every node to OnDrawNode, which also sets
            // DrawDefault to false.
            DrawMode = TreeViewDrawMode.OwnerDrawAll;
        }

        /// <summary>
        /// OnMouseUp raises this with the node and badge under the pointer, but only when the press
        /// and the release land on the same badge.
        /// </summary>
        public delegate void BadgeClickedDelegate(GraphiteTree sender, BadgedTreeNode node, BadgedTreeNodeBadge badge);

        public event BadgeClickedDelegate BadgeClicked;

        /// <summary>
        /// Writes nodes recursively. A node with children becomes a caret span followed by a nested
        /// list that holds its children, and a leaf becomes a plain list item showing its Text.
        /// </summary>
        private void AddHTMLNodes(HTMLBuilder HTML, TreeNodeCollection nodes, int level = 0)
        {
            foreach (TreeNode node in nodes)
            {
                if (node.Nodes.Count > 0)
                {
                    HTML.WriteLine(@"<li><span class=""caret"">{0}</span>", node.Text);
                    HTML.WriteLine(@"<ul class=""nested"">");
                    AddHTMLNodes(HTML, node.Nodes, level + 1);
                    HTML.WriteLine("</ul>");
                }
                else
                {
                    HTML.WriteLine(@"<li>{0}</li>", node.Text);
                }
            }
        }

        /// <summary>
        /// Builds the image lists in designer style. ImageIndex and SelectedImageIndex 0 make the
        /// "Folder" image the default for every node.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            var resources = new
               System.ComponentModel.ComponentResourceManager(typeof(GraphiteTree));
            imageListDrag = new ImageList(components);
            ImageListTree = new ImageList(components);
            SuspendLayout();
            // 
            // imageListDrag
            // 
            imageListDrag.ColorDepth = ColorDepth.Depth32Bit;
            imageListDrag.ImageSize = new Size(16, 16);
            imageListDrag.TransparentColor = Color.Transparent;
            // 
            // ImageListTree
            // 
            ImageListTree.ImageStream = ((ImageListStreamer)(resources.GetObject("ImageListTree.ImageStream")));
            ImageListTree.TransparentColor = Color.Transparent;
            ImageListTree.Images.SetKeyName(0, "Folder");
            // 
            // GraphiteTree
            // 
            Font = new Font("Tahoma", 9.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            ImageIndex = 0;
            ImageList = ImageListTree;
            LineColor = System.Drawing.Color.Black;
            SelectedImageIndex = 0;
            ResumeLayout(false);

        }

        /// <summary>
        /// Called from OnHandleCreated, because SendMessage needs a live handle.
        /// </summary>
        private void UpdateExtendedStyles()
        {
            int exStyle = 0;

            if (DoubleBuffered)
                exStyle |= TVS_EX_DOUBLEBUFFER;

            // wParam carries the mask naming the double-buffer bit and lParam carries its value.
            // When DoubleBuffered is false nothing is sent, so the native extended style stays as
            // it was.
            if (exStyle != 0)
                SendMessage(Handle, TVM_SETEXTENDEDSTYLE,
                    (IntPtr)TVS_EX_DOUBLEBUFFER, (IntPtr)exStyle);

        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) components?.Dispose();
            if (disposing)
            {
                _bmpGlyphChecked?.Dispose();
                _bmpGlyphUnChecked?.Dispose();
                _bmpNodeExpandedWhite?.Dispose();
                _bmpNodeExpanded?.Dispose();
                _bmpNodeCollapsedWhite?.Dispose();
                _bmpNodeCollapsed?.Dispose();
            }
            base.Dispose(disposing);
        }

        private static bool IsWinVista
        {
            get
            {
                var OS = Environment.OSVersion;
                return (OS.Platform == PlatformID.Win32NT) && ((OS.Version.Major >= 6));
            }
        }

        /// <summary>
        /// True for NT major 5 minor 1 and for any major version above 5. OnHandleCreated sends the
        /// background colour only when this is false.
        /// </summary>
        private static bool IsWinXP
        {
            get
            {
                var OS = Environment.OSVersion;
                return (OS.Platform == PlatformID.Win32NT) && (((OS.Version.Major > 5) || ((OS.Version.Major == 5) && (OS.Version.Minor == 1))));
            }
        }

        /// <summary>
        /// Clearing the flag here ends the selection that OnBeforeSelect started.
        /// </summary>
        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            Selecting = false;
        }

        /// <summary>
        /// Selecting guards against a nested selection. A BeforeSelect that arrives while a
        /// selection is still in progress is cancelled. The flag is cleared again if a handler
        /// cancels, or in OnAfterSelect.
        /// </summary>
        protected override void OnBeforeSelect(TreeViewCancelEventArgs e)
        {
            if (Selecting)
            {
                e.Cancel = true;
                return;
            }
            Selecting = true;
            base.OnBeforeSelect(e);
            if (e.Cancel) Selecting = false;
        }

        protected override void OnDragDrop(DragEventArgs e)
        {
            base.OnDragDrop(e);
            if (_autoDragDrop && e.Effect != 0)
            {
                // The dragged object is read using the first format offered. Data that is not a
                // TreeNode gives null, and then nothing is moved.
                var DraggedNode = e.Data.GetData(e.Data.GetFormats()[0]) as TreeNode;
                var NodeAtDropLocation = this.GetNodeAt(PointToClient(new Point(e.X, e.Y)));

                // Refuses a drop onto the node itself and onto its current parent, which would
                // change nothing, and a drop onto one of its own descendants.
                if ((DraggedNode != null) && (NodeAtDropLocation != null) && (DraggedNode.Equals(NodeAtDropLocation) == false) && (NodeAtDropLocation.Equals(DraggedNode.Parent) == false) && !IsAncestorOf(DraggedNode, NodeAtDropLocation))
                {
                    // The node must be removed from its old collection before it is added under
                    // the target, because a TreeNode that still has a parent cannot be added to
                    // another collection.
                    DraggedNode.Remove();
                    NodeAtDropLocation.Nodes.Add(DraggedNode);
                    if (DraggedNode is TreeImageNode)
                    {
                        (DraggedNode as TreeImageNode).SetNodeEdited();
                    }
                    NodeAtDropLocation.Expand();
                }
            }
            // Runs after every drop, whether or not a node moved, so that the drag image is always
            // taken down.
            DragImageHelper.EndDrag();
        }

        /// <summary>
        /// Walks up from node's parent. For a root R with child A and grandchild B, IsAncestorOf(R,
        /// B) checks A and then R and returns true, while IsAncestorOf(B, R) finds no parent and
        /// returns false.
        /// </summary>
        private static bool IsAncestorOf(TreeNode ancestor, TreeNode node)
        {
            for (var n = node.Parent; n != null; n = n.Parent)
                if (n == ancestor) return true;
            return false;
        }

        /// <summary>
        /// Marks a TreeImageNode as edited after a label edit, in the same way as a drop does.
        /// </summary>
        protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnAfterLabelEdit(e);
            if (e.Node is TreeImageNode)
            {
                (e.Node as TreeImageNode).SetNodeEdited();
            }
        }

        protected override void OnDragEnter(DragEventArgs e)
        {
            base.OnDragEnter(e);
            if (_autoDragDrop)
            {
                e.Effect = DragDropEffects.Move;
            }
            // The drag image helper takes the window handle and the screen cursor position.
            DragImageHelper.DragEnter(Handle, Cursor.Position.X, Cursor.Position.Y);
        }

        protected override void OnDragOver(DragEventArgs e)
        {
            base.OnDragOver(e);
            DragImageHelper.DragMove();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            UpdateExtendedStyles();
            // Pushes BackColor to the native control as a Win32 colour value, except when IsWinXP
            // is true.
            if (!(IsWinXP)) SendMessage(Handle, TVM_SETBKCOLOR, IntPtr.Zero, (IntPtr)ColorTranslator.ToWin32(BackColor));
        }

        protected override void OnItemDrag(ItemDragEventArgs e)
        {
            base.OnItemDrag(e);
            if (_autoDragDrop)
            {
                var TreeViewItem = e.Item as TreeNode;
                if (TreeViewItem != null)
                {
                    PointToClient(Cursor.Position);
                    DragImageHelper.BeginDrag(DrawNodeImage(TreeViewItem), 0, -1);
                    // DoDragDrop blocks until the drag ends, so this EndDrag runs after any
                    // OnDragDrop on this control.
                    this.DoDragDrop(TreeViewItem, DragDropEffects.Move);
                    DragImageHelper.EndDrag();
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // With UserPaint set, the native control does not paint itself, so WM_PRINTCLIENT
            // makes the default window procedure draw into this Graphics before the base paint
            // runs.
            if (GetStyle(ControlStyles.UserPaint))
            {
                var m = new Message();
                m.HWnd = Handle;
                m.Msg = WM_PRINTCLIENT;
                m.WParam = e.Graphics.GetHdc();
                m.LParam = (System.IntPtr)PRF_CLIENT;
                DefWndProc(ref m);
                // The HDC taken with GetHdc must be released before the Graphics is used again,
                // which is why this comes straight after DefWndProc and before base.OnPaint.
                e.Graphics.ReleaseHdc(m.WParam);
            }
            base.OnPaint(e);
        }

        protected override void WndProc(ref Message messg)
        {
            // Message 0x14 is rewritten to message number 0 before the base handler runs, so the
            // base TreeView never processes it. Every other message passes through unchanged.
            if (0x14 == messg.Msg) messg.Msg = 0;
            base.WndProc(ref messg);
        }

        /// <summary>
        /// Defaults to SelectedNode and returns false when no node is given and none is selected.
        /// The same holds for CanNodeMoveUp.
        /// </summary>
        public bool CanNodeMoveDown(TreeNode node = null)
        {
            if (node == null) node = SelectedNode;
            if (node == null) return false;

            return node.CanMoveDown();
        }

        public bool CanNodeMoveUp(TreeNode node = null)
        {
            if (node == null) node = SelectedNode;
            if (node == null) return false;

            return node.CanMoveUp();
        }

        public void Clear()
        {
            // Resets Selecting first, so a flag left over from an unfinished selection cannot
            // cancel later selections.
            Selecting = false;
            SelectedNode = null;
            Nodes.Clear();
        }

        /// <summary>
        /// Renders the node's icon and text into a new bitmap, which is used as the drag image. The
        /// caller owns the bitmap. For text measuring 60 pixels and a 16-pixel icon, the bitmap is
        /// 76 pixels wide and as tall as the node's bounds.
        /// </summary>
        public virtual Bitmap DrawNodeImage(TreeNode e)
        {
            var font = e.NodeFont;
            if (font == null)
            {
                font = Font;
            }

            Image icon = GetNodeImage(e);

            var r = new Rectangle(0, 0, e.Bounds.Width, e.Bounds.Height);

            Bitmap bmp;

            using (var g = Graphics.FromHwnd(Handle))
            {
                r.Width = (int)g.MeasureString(e.Text, font).Width;
            }

            if (icon != null)
                r.Width += icon.Width;

            bmp = new Bitmap(r.Width, r.Height);

            using (var i = Graphics.FromImage(bmp))
            {
                using (var sf = new StringFormat())
                {
                    i.SmoothingMode = SmoothingMode.AntiAlias;
                    i.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;

                    i.DrawBox(r, BackColor);

                    if (icon != null)
                    {
                        i.DrawImageCenterLeft(icon, r, 0);
                        r = r.NudgeLeftSide(icon.Width);
                    }

                    sf.LineAlignment = StringAlignment.Center;
                    i.DrawString(e.Text, font, Brushes.Black, r, sf);
                }
            }

            return bmp;
        }

        /// <summary>
        /// Produces a complete HTML page: the tree CSS from resources, a nested list from
        /// AddHTMLNodes, and a script. When a caret is clicked, the script toggles "active" on the
        /// nested list next to it and toggles "caret-down" on the caret itself.
        /// </summary>
        public string GenerateHTML()
        {
            var HTML = new HTMLBuilder();
            HTML.HTMLStart("Tree", true);

            HTML.WriteLine(Properties.Resources.treeCSS);
            HTML.WriteLine(@"<ul id=""myUL"">");
            AddHTMLNodes(HTML, this.Nodes);
            HTML.WriteLine("</ul>");

            HTML.WriteLine("<script>");
            HTML.WriteLine(@"var toggler = document.getElementsByClassName(""caret"");");
            HTML.WriteLine("            var i;");
            HTML.WriteLine("            for (i = 0; i < toggler.length; i++) { ");
            HTML.WriteLine("                toggler[i].addEventListener(\"click\", function() { ");
            HTML.WriteLine("                    this.parentElement.querySelector(\".nested\").classList.toggle(\"active\"); ");
            HTML.WriteLine("                    this.classList.toggle(\"caret-down\"); ");
            HTML.WriteLine("                });");
            HTML.WriteLine("        }");
            HTML.WriteLine("</script >");

            HTML.HTMLEnd();
            return HTML.ToString();
        }

        /// <summary>
        /// Root nodes have no parent, so their siblings are the tree's own Nodes collection.
        /// </summary>
        public TreeNodeCollection GetSiblings(TreeNode node)
        {
            TreeNodeCollection nodes;
            if (node.Parent == null)
                nodes = this.Nodes;
            else
                nodes = node.Parent.Nodes;
            return nodes;
        }

        /// <summary>
        /// Does nothing unless CanMoveDown allows it. For [A,B,C] with B at index 1, newIndex is 2.
        /// Removing B gives [A,C], and inserting at 2 gives [A,C,B]. Selecting the node again keeps
        /// it selected after the remove and re-insert.
        /// </summary>
        public void MoveNodeDown(TreeNode node = null)
        {
            if (node == null) node = SelectedNode;
            if (node == null) return;
            if (!node.CanMoveDown()) return;

            TreeNodeCollection nodes;
            if (node.Parent == null)
                nodes = this.Nodes;
            else
                nodes = node.Parent.Nodes;

            var newIndex = node.Index + 1;
            nodes.Remove(node);
            nodes.Insert(newIndex, node);
            SelectedNode = node;
        }

        /// <summary>
        /// For [A,B,C] with C at index 2, PrevNode B has index 1. Removing C gives [A,B], and
        /// inserting at 1 gives [A,C,B]. The index is read before the removal.
        /// </summary>
        public void MoveNodeUp(TreeNode node = null)
        {
            if (node == null) node = SelectedNode;
            if (node == null) return;
            if (!node.CanMoveUp()) return;

            TreeNodeCollection nodes;
            if (node.Parent == null)
                nodes = this.Nodes;
            else
                nodes = node.Parent.Nodes;

            var newIndex = node.PrevNode.Index;
            nodes.Remove(node);
            nodes.Insert(newIndex, node);
            SelectedNode = node;
        }

        /// <summary>
        /// Finds the first node whose Name equals Key with a case-sensitive comparison, sets its
        /// Text and returns it, or returns null when no node matches. Each collection is scanned in
        /// full before the method descends into the children of each node in order, so a match in a
        /// shallower collection wins over one deeper in an earlier sibling.
        /// </summary>
        public TreeNode UpdateNodeText(string Key, string Text, TreeNodeCollection root = null)
        {
            if (root == null)
            {
                root = this.Nodes;
                return UpdateNodeText(Key, Text, root);
            }
            else
            {
                if (root.Count == 0) return null;
                foreach (TreeNode n in root)
                {
                    if (n.Name == Key)
                    {
                        n.Text = Text;
                        return n;
                    }
                }
                TreeNode node;
                foreach (TreeNode n in root)
                {
                    node = UpdateNodeText(Key, Text, n.Nodes);
                    if (node != null) return node;
                }
            }
            return null;
        }

        /// <summary>
        /// True between OnBeforeSelect and OnAfterSelect. Clear also resets it.
        /// </summary>
        public bool Selecting { get; set; }

        /// <summary>
        /// Returns the next node in pre-order, without regard to whether nodes are expanded: the
        /// first child, else the next sibling, else the next sibling of the nearest ancestor that
        /// has one. Null input gives null.
        /// </summary>
        public TreeNode FindNextNode(TreeNode node)
        {
            if (node == null)
                return node;

            if (node.HasChildren())
                return node.Nodes[0];

            if (node.NextNode != null)
                return node.NextNode;

            var n = node;
            while (n.NextNode == null && n.Parent != null)
                n = n.Parent;

            // At the end of the tree the climb stops at a root with no next sibling, and that root
            // is returned rather than null.
            if (n.NextNode == null)
                return n;
            else
                return n.NextNode;

        }

        /// <summary>
        /// Returns the previous node in pre-order: the parent when the node is a first child, or
        /// null for the first root. Otherwise it returns the deepest last descendant of the
        /// previous sibling, reached through LastNode without regard to expansion.
        /// </summary>
        public TreeNode FindPrevNode(TreeNode node)
        {
            if (node == null)
                return node;

            if (node.PrevNode == null)
                return node.Parent;

            if (node.PrevNode.HasChildren())
            {
                node = node.PrevNode;
                while (node.LastNode != null)
                    node = node.LastNode;
                return node;
            }
            else
                return node.PrevNode;
        }

        /// <summary>
        /// OnDrawNode uses this for the fill behind a selected node, and HilightText for its text.
        /// Setting either one does not repaint.
        /// </summary>
        public Color HilightBackground
        {
            get { return _clrHilightBackground; }
            set { _clrHilightBackground = value; }
        }

        public Color HilightText
        {
            get { return _clrHilightText; }
            set { _clrHilightText = value; }
        }

        public Bitmap GlyphChecked
        {
            get { return _bmpGlyphChecked; }
            // The old bitmap is disposed only when a different one is assigned, so any caller
            // still holding the old bitmap must not use it afterwards.
            set { if (_bmpGlyphChecked != value) _bmpGlyphChecked?.Dispose(); _bmpGlyphChecked = value; }
        }

        public Bitmap GlyphUnChecked
        {
            get { return _bmpGlyphUnChecked; }
            set { if (_bmpGlyphUnChecked != value) _bmpGlyphUnChecked?.Dispose(); _bmpGlyphUnChecked = value; }
        }

        public bool AutoDragDrop
        {
            get { return _autoDragDrop; }
            set
            {
                _autoDragDrop = value;
                // Turning this on also enables AllowDrop. Turning it off leaves AllowDrop
                // unchanged.
                if (_autoDragDrop) AllowDrop = true;
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Rectangle region;
            BadgedTreeNode node;
            // Remembers the badge under the press and repaints so that it is highlighted. A press
            // that is not on a badge leaves the earlier state alone.
            var badge = BadgeHitTest(e.Location, out region, out node);
            if (badge != null)
            {
                _rectHilight = region;
                _badge = badge;
                Invalidate();
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Rectangle region;
            BadgedTreeNode node;
            var badge = BadgeHitTest(e.Location, out region, out node);
            // A release away from any badge gives a null badge and a null node. If no badge was
            // pressed, _badge is also null, so the node check is what stops the event in that
            // case.
            if (badge == _badge && node != null)
            {
                BadgeClicked?.Invoke(this, node, badge);
            }
            ClearHilight();
            Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            // Drops the highlight when the pointer leaves, so a later release elsewhere cannot
            // match a stale badge.
            ClearHilight();
            Invalidate();
            base.OnMouseLeave(e);
        }

        private void ClearHilight()
        {
            _rectHilight = Rectangle.Empty;
            _badge = null;
        }

        /// <summary>
        /// Lays the badges out from the end of the node's measured text, each one 2 pixels past the
        /// previous right edge. Badges with CanSelect false still take up space but are never
        /// returned.
        /// </summary>
        private BadgedTreeNodeBadge BadgeHitTest(Point Location, out Rectangle Region, out BadgedTreeNode Node)
        {
            Region = Rectangle.Empty;
            Node = null;

            var hit = HitTest(Location);
            if (hit.Node == null) return null;

            var badgedNode = hit.Node as BadgedTreeNode;
            if (badgedNode != null && badgedNode.Badges.Count > 0)
            {
                var bounds = badgedNode.Bounds;
                var font = badgedNode.NodeFont;
                if (font == null) font = Font;

                using (var g = Graphics.FromHwnd(Handle))
                {
                    bounds.Width = (int)g.MeasureString(badgedNode.Text, font).Width;
                }

                foreach (BadgedTreeNodeBadge badge in badgedNode.Badges.Values)
                {
                    // For bounds starting at X 40 with text 50 pixels wide, the right edge is 90.
                    // A 16-pixel badge then spans 92 to 108, and the next one starts at 110.
                    bounds.X = bounds.Right + 2;
                    bounds.Width = badge.Glyph.Width;
                    if (badge.CanSelect && bounds.Contains(Location))
                    {
                        Region = bounds;
                        Node = badgedNode;
                        return badge;
                    }
                }
            }
            return null;
        }

        protected override void OnDrawNode(DrawTreeNodeEventArgs e)
        {
            e.DrawDefault = false;
            // Zero-height bounds come from nodes that are not visible, so there is nothing to
            // draw.
            if (e.Bounds.Height == 0) return;

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            using (var backBrush = new SolidBrush(BackColor))
                e.Graphics.FillRectangle(backBrush, e.Bounds);

            var nodeRect = e.Bounds;
            // The content starts at Level times Indent, plus one more Indent with root lines. With
            // Indent 19 at level 2 and ShowRootLines on, that is 57 pixels past e.Bounds.X.
            nodeRect.X += e.Node.Level * Indent;
            if (ShowRootLines) nodeRect.X += Indent;

            var font = e.Node.NodeFont;
            if (font == null) font = Font;

            var textSize = e.Graphics.MeasureString(e.Node.Text, font);
            nodeRect.Width = (int)textSize.Width;

            var textRect = nodeRect;
            if (ImageList != null)
            {
                // The icon takes its width plus 7 pixels and a checkbox takes 16 more. Text
                // therefore starts after both, and nodeRect covers icon, checkbox and text, which
                // sizes the rounded highlight.
                textRect.X += ImageList.ImageSize.Width + 7;
                nodeRect.Width += ImageList.ImageSize.Width + 7;
            }
            if (CheckBoxes)
            {
                textRect.X += 16;
                nodeRect.Width += 16;
            }

            if ((e.State & TreeNodeStates.Selected) == TreeNodeStates.Selected)
            {
                // With full-row select the fill goes first and the lines are drawn over it.
                // Otherwise the lines go first and the rounded highlight covers only the node's
                // own content.
                if (FullRowSelect)
                {
                    using (var brush = new SolidBrush(_clrHilightBackground))
                        e.Graphics.FillRectangle(brush, e.Bounds);
                    DrawTreeLines(e);
                }
                else
                {
                    DrawTreeLines(e);
                    using (var path = GetRoundRect(nodeRect.X, nodeRect.Y, nodeRect.Width, nodeRect.Height, 1f))
                    using (var brush = new SolidBrush(_clrHilightBackground))
                        e.Graphics.FillPath(brush, path);
                }
                DrawGlyph(e);
                using (var textBrush = new SolidBrush(_clrHilightText))
                    e.Graphics.DrawString(e.Node.Text, font, textBrush, Rectangle.Inflate(textRect, 2, 0));
            }
            else if ((e.State & TreeNodeStates.Hot) == TreeNodeStates.Hot)
            {
                if (FullRowSelect)
                {
                    using (var brush = new SolidBrush(StandardColors.ComboFillMouseOver))
                        e.Graphics.FillRectangle(brush, e.Bounds);
                    DrawTreeLines(e);
                }
                else
                {
                    DrawTreeLines(e);
                    using (var path = GetRoundRect(nodeRect.X, nodeRect.Y, nodeRect.Width, nodeRect.Height, 1f))
                    using (var brush = new SolidBrush(StandardColors.ComboFillMouseOver))
                        e.Graphics.FillPath(brush, path);
                }
                DrawGlyph(e);
                e.Graphics.DrawString(e.Node.Text, font, Brushes.Black, Rectangle.Inflate(textRect, 2, 0));
            }
            else
            {
                DrawTreeLines(e);
                DrawGlyph(e);
                if (e.Node.ForeColor != Color.Empty)
                    using (var textBrush = new SolidBrush(e.Node.ForeColor))
                        e.Graphics.DrawString(e.Node.Text, font, textBrush, Rectangle.Inflate(textRect, 2, 0));
                else
                    e.Graphics.DrawString(e.Node.Text, font, Brushes.Black, Rectangle.Inflate(textRect, 2, 0));
            }

            if (CheckBoxes)
            {
                Bitmap glyph = e.Node.Checked ? GlyphChecked : GlyphUnChecked;
                // Uses the same offset as DrawGlyph, without the 16-pixel checkbox shift, so the
                // checkbox sits just before the icon.
                int offset = e.Node.Level * Indent + 3;
                if (ShowRootLines) offset += Indent;
                e.Graphics.DrawImage(glyph, e.Bounds.Left + offset, e.Bounds.Y);
            }

            if (e.Node is BadgedTreeNode)
            {
                // Paints the pressed badge with a button-style background and redraws its glyph on
                // top, using the rectangle stored by OnMouseDown.
                if (!_rectHilight.IsEmpty)
                {
                    var hilight = _rectHilight;
                    hilight.X++;
                    hilight.Inflate(2, 0);
                    PlasticGradientRenderer.PaintBackground(e.Graphics, hilight, true, false, true, false, ButtonBorders.Full, null);
                    e.Graphics.DrawImage(_badge.Glyph, hilight.X + 2, hilight.Y);
                }

                // Badges start 2 pixels past nodeRect and are spaced by each glyph's width plus 2.
                var location = new Point(nodeRect.Right + 2, nodeRect.Y);
                foreach (BadgedTreeNodeBadge badge in (e.Node as BadgedTreeNode).Badges.Values)
                {
                    e.Graphics.DrawImage(badge.Glyph, location);
                    location.X += badge.Glyph.Width + 2;
                }
            }
        }

        /// <summary>
        /// Builds a rounded rectangle from four lines and four corner arcs of the given radius. The
        /// lower arcs are raised by 1 pixel. The caller must dispose the returned path.
        /// </summary>
        public GraphicsPath GetRoundRect(float x, float y, float width, float height, float radius)
        {
            var path = new GraphicsPath();
            var diameter = radius * 2f;
            path.AddLine(x + radius, y, x + width - diameter, y);
            path.AddArc(x + width - diameter, y, diameter, diameter, 270f, 90f);
            path.AddLine(x + width, y + radius, x + width, y + height - diameter);
            path.AddArc(x + width - diameter, y + height - diameter - 1f, diameter, diameter, 0f, 90f);
            path.AddLine(x + width - diameter, y + height, x + radius, y + height);
            path.AddArc(x, y + height - diameter - 1f, diameter, diameter, 90f, 90f);
            path.AddLine(x, y + height - diameter, x, y + radius);
            path.AddArc(x, y, diameter, diameter, 180f, 90f);
            path.CloseFigure();
            return path;
        }

        private void DrawTreeLines(DrawTreeNodeEventArgs e)
        {
            int midY = e.Bounds.Top + e.Bounds.Height / 2;
            // This is the X of the connector column, half an Indent before the node's content.
            // With Indent 20 at level 2 and root lines on: 20 + 10 + 20 = 50.
            int offset = (e.Node.Level - 1) * Indent + Indent / 2;
            if (ShowRootLines) offset += Indent;

            int lineX = offset + e.Bounds.Left;
            TreeNode current = e.Node;

            if (ShowLines)
            {
                using (var pen = new Pen(Color.Gainsboro, 1f))
                {
                    e.Graphics.DrawLine(pen, lineX, midY, lineX + 8, midY);
                    // Walks from the node up through its ancestors, one Indent to the left per
                    // level. The node's own column is drawn half height, ending at the stub, when
                    // it is the last sibling. An ancestor's column is drawn full height only if
                    // that ancestor has a next sibling, so finished branches leave their columns
                    // empty.
                    for (int level = e.Node.Level; level > 0; level--)
                    {
                        if (e.Node.NextNode == null && level == e.Node.Level)
                            e.Graphics.DrawLine(pen, lineX, e.Bounds.Top, lineX, midY);
                        else if (current.NextNode != null)
                            e.Graphics.DrawLine(pen, lineX, e.Bounds.Top, lineX, e.Bounds.Bottom);

                        current = current.Parent;
                        lineX -= Indent;
                    }
                }
            }

            if (e.Node.FirstNode != null && ShowPlusMinus)
            {
                // The white expander images are used on the full-row selection fill, where the
                // normal ones would not stand out.
                bool white = e.Node.IsSelected && FullRowSelect;
                if (e.Node.IsExpanded)
                {
                    if (white)
                        e.Graphics.DrawImage(_bmpNodeExpandedWhite, offset - 5 + e.Bounds.Left, midY - 5);
                    else
                        e.Graphics.DrawImage(_bmpNodeExpanded, offset - 4 + e.Bounds.Left, midY - 4);
                }
                else
                {
                    if (white)
                        e.Graphics.DrawImage(_bmpNodeCollapsedWhite, offset - 4 + e.Bounds.Left, midY - 5);
                    else
                        e.Graphics.DrawImage(_bmpNodeCollapsed, offset - 4 + e.Bounds.Left, midY - 4);
                }
            }
        }

        /// <summary>
        /// Places the icon after the indent and after the checkbox when one is shown. It does
        /// nothing when GetNodeImage finds no image.
        /// </summary>
        private void DrawGlyph(DrawTreeNodeEventArgs e)
        {
            if (GetNodeImage(e.Node) == null) return;

            int offset = e.Node.Level * Indent + 3;
            if (ShowRootLines) offset += Indent;
            if (CheckBoxes) offset += 16;

            e.Graphics.DrawImage(GetNodeImage(e.Node), e.Bounds.Left + offset, e.Bounds.Y);
        }

        /// <summary>
        /// Resolves a node's image in order: its own Image when it is an image node, then ImageKey,
        /// then ImageIndex, then the first image in the list. Null is returned only when there is
        /// no ImageList.
        /// </summary>
        public Image GetNodeImage(TreeNode node)
        {
            if (node is ITreeImageNode && (node as TreeImageNode).Image != null)
                return (node as TreeImageNode).Image;

            if (ImageList == null) return null;

            try
            {
                if (node.ImageKey.Length > 0)
                {
                    var keyed = ImageList.Images[node.ImageKey];
                    if (keyed != null) return keyed;
                }
                if (node.ImageIndex > -1)
                {
                    var indexed = ImageList.Images[node.ImageIndex];
                    if (indexed != null) return indexed;
                }
                return ImageList.Images[0];
            }
            catch (Exception)
            {
                // Any failure while reading the list, for example an empty list, gives a blank 16
                // by 16 bitmap.
                return new Bitmap(16, 16);
            }
        }
    }
}
