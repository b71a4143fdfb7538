using System.Collections.ObjectModel;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Lists
{
    /// <summary>
    /// One line of a FlowList: its items in display order.
    /// </summary>
    public class FlowListRow
    {
        public List<FlowListItem> Items { get; } = new List<FlowListItem>();

        public void Clear() => Items.Clear();
    }

    public class CheckedListBoxItem
    {
        public string Text;
        public bool Checked;

        /// <summary>
        /// Where the item lies in the list's layout, set by its DoLayout.
        /// </summary>
        internal Rectangle region;
    }

    /// <summary>
    /// An entry of a GalleryList: image, caption and description, found by Key.
    /// </summary>
    public class GalleryItem
    {
        public GalleryItem() { }

        public GalleryItem(string key, string caption, string description, Image image = null, bool active = true, object tag = null, EventHandler onClick = null)
        {
            Key = key;
            Caption = caption;
            Description = description;
            Image = image;
            Active = active;
            Tag = tag;
            OnClick = onClick;
        }

        public string Key { get; set; }
        public string Caption { get; set; }
        public string Description { get; set; }
        public Image Image { get; set; }

        /// <summary>
        /// Inactive items are drawn grey and cannot be clicked.
        /// </summary>
        public bool Active { get; set; } = true;

        public object Tag { get; set; }

        /// <summary>
        /// Called with the item as sender when it is clicked.
        /// </summary>
        public EventHandler OnClick { get; set; }

        internal Rectangle region;
    }

    /// <summary>
    /// A scrolling list of gallery items, each an image with a bold caption and a description.
    /// </summary>
    public class GalleryList : UserControl
    {
        internal Collection<GalleryItem> _colItems = new Collection<GalleryItem>();
        internal bool _blnAlternatingBackground;
        private readonly VScrollBar _scroll = new VScrollBar { Dock = DockStyle.Right, Visible = false };
        private GalleryItem _itemOver;
        private bool _showScrollBar = true;

        public event ItemClickedHandler ItemClicked;

        public GalleryList()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            Controls.Add(_scroll);
            _scroll.ValueChanged += (s, e) => Invalidate();
        }

        public Size ImagePadding { get; set; } = new Size(4, 4);

        public bool ShowScrollBar
        {
            get => _showScrollBar;
            set { _showScrollBar = value; LayoutList(); }
        }

        /// <summary>
        /// The height all items need.
        /// </summary>
        public int ListHeight => _colItems.Sum(item => ItemHeight(item)) + 2;

        int ItemHeight(GalleryItem item) => Math.Max(Font.Height * 2 + 6, (item.Image?.Height ?? 0) + ImagePadding.Height * 2);

        public GalleryItem AddItem(string key, string caption, string description, Image image, bool active, object tag, EventHandler onClick)
        {
            var item = new GalleryItem(key, caption, description, image, active, tag, onClick);
            AddItem(item);
            return item;
        }

        public void AddItem(GalleryItem item)
        {
            _colItems.Add(item);
            LayoutList();
        }

        public void Clear()
        {
            _colItems.Clear();
            LayoutList();
        }

        public void LayoutList()
        {
            int y = 0;
            foreach (var item in _colItems)
            {
                int h = ItemHeight(item);
                item.region = new Rectangle(0, y, ClientSize.Width, h);
                y += h;
            }
            _scroll.Visible = _showScrollBar && y > ClientSize.Height;
            if (_scroll.Visible)
            {
                _scroll.Maximum = y;
                _scroll.LargeChange = Math.Max(1, ClientSize.Height);
                foreach (var item in _colItems)
                    item.region.Width -= _scroll.Width;
            }
            else
                _scroll.Value = 0;
            Invalidate();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            LayoutList();
        }

        GalleryItem ItemAt(Point pt)
        {
            pt.Y += _scroll.Value;
            return _colItems.FirstOrDefault(item => item.region.Contains(pt));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var item = ItemAt(e.Location);
            if (item != _itemOver)
            {
                _itemOver = item;
                Invalidate();
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _itemOver = null;
            Invalidate();
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            var item = ItemAt(e.Location);
            if (item == null || !item.Active)
                return;
            item.OnClick?.Invoke(item, EventArgs.Empty);
            ItemClicked?.Invoke(this, item.Key);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            g.TranslateTransform(0, -_scroll.Value);
            int i = 0;
            foreach (var item in _colItems)
            {
                var r = item.region;
                if (item == _itemOver && item.Active)
                    PlasticGradientRenderer.DrawGradientRectangle(g, r, PlasticGradientRenderer.ColorsSelected, ButtonBorders.Full);
                else if (_blnAlternatingBackground && i % 2 == 1)
                    g.FillRectangle(Brushes.WhiteSmoke, r);
                if (item.Image != null)
                {
                    g.DrawImageCenterLeft(item.Image, r, ImagePadding.Width);
                    r = r.NudgeLeftSide(item.Image.Width + ImagePadding.Width * 2);
                }
                else
                    r = r.NudgeLeftSide(ImagePadding.Width);
                var color = item.Active ? ForeColor : SystemColors.GrayText;
                using (var bold = new Font(Font, FontStyle.Bold))
                {
                    var top = new Rectangle(r.X, r.Y + 3, r.Width, bold.Height);
                    TextRenderer.DrawText(g, item.Caption, bold, top, color, TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
                    TextRenderer.DrawText(g, item.Description, Font, new Rectangle(r.X, top.Bottom, r.Width, r.Bottom - top.Bottom), color, TextFormatFlags.Left | TextFormatFlags.WordBreak | TextFormatFlags.EndEllipsis);
                }
                i++;
            }
        }
    }
}
