/*
 * Shows a GalleryList as a toolstrip drop-down by wrapping it in a ToolStripControlHost and
 * relaying its item clicks. A click in the list first closes the drop-down, then raises this
 * class's ItemClicked with the list's sender and key. ResizeContents keeps list, host and
 * drop-down the same size, and it runs on construction, on every opening and when ItemWidth
 * changes. Items, item lookup, adding and clearing all go straight to the wrapped list.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.Services;

namespace SYTAREX.UI.Lists
{
    public class GalleryDropDown : ToolStripDropDown
    {
        public GalleryList List = new GalleryList();

        public GalleryDropDown()
        {
            Init();
        }

        public GalleryDropDown(ItemClickedHandler ItemClicked)
        {
            Init();
            if (ItemClicked != null)
            {
                this.ItemClicked += ItemClicked;
            }
        }

        private ToolStripControlHost _host;
        /// <summary>
        /// Declared with new, hiding ToolStripDropDown.ItemClicked. Code that holds this object as
        /// a ToolStripDropDown subscribes to the base event and never sees these clicks.
        /// </summary>
        public new event ItemClickedHandler ItemClicked;

        private void Init()
        {
            this.List.BorderStyle = BorderStyle.FixedSingle;
            this.List.Size = new Size(400, 400);
            this.List.ItemClicked += ListItemClicked;
            this._host = new ToolStripControlHost(List);
            Padding noPadding;
            // Zero padding and margin on host and drop-down keep the drop-down exactly the list's
            // size, with no gap around it.
            _host.Padding = _host.Margin = noPadding = Padding.Empty;
            this.Margin = this.Padding = noPadding;
            ResizeContents();
            // When the list is disposed, the drop-down drops its reference and disposes itself, so
            // the two go away together.
            List.Disposed += (a, b) =>
            {
                List = null;
                this.Dispose(true);
            };
        }

        protected override void OnOpening(System.ComponentModel.CancelEventArgs e)
        {
            base.OnOpening(e);
            // Resized on every opening because the list height may have changed with its items.
            ResizeContents();
        }

        private void ListItemClicked(object Sender, string Key)
        {
            this.Close();
            OnItemClicked(Sender, Key);
        }

        protected virtual void OnItemClicked(object Sender, string Key)
        {
            ItemClicked?.Invoke(Sender, Key);
        }

        /// <summary>
        /// Mirrors the list's Region, so a shaped list gives a shaped drop-down. The old region is
        /// disposed first, and with no list region the drop-down stays rectangular.
        /// </summary>
        protected void UpdateRegion()
        {
            if (this.Region != null)
            {
                Region.Dispose();
                Region = null;
            }
            if (List.Region != null)
            {
                Region = List.Region.Clone();
            }
        }

        public void ResizeContents()
        {
            // The host is taken out while sizes change and added back afterwards. Height is the
            // list's own height capped by ScreenHelper.MinScreenHeight(), so a list height of 900
            // against a cap of 768 gives 400 x 768 at the default width.
            base.Items.Remove(this._host);
            int h = List.ListHeight;
            if (h > ScreenHelper.MinScreenHeight())
            {
                h = ScreenHelper.MinScreenHeight();
            }

            // Minimum, maximum and current size are set equal, which holds the list at exactly
            // this size.
            List.MaximumSize = List.MinimumSize = List.Size = new Size(_intItemWidth, h);
            _host.Size = List.Size;
            this.Size = List.Size;
            List.Location = Point.Empty;
            base.Items.Add(this._host);
            UpdateRegion();
            this.Size = List.Size;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new Collection<GalleryItem> Items
        {
            get
            {
                return List._colItems;
            }
        }

        // Returns the data item for the associated key
        public GalleryItem Item(string Key)
        {
            // Linear search with string.Compare, which is case-sensitive and culture-aware. The
            // first match wins, and null is returned when none matches.
            foreach (GalleryItem objItem in List._colItems)
            {
                if (string.Compare(objItem.Key, Key) == 0)
                {
                    return objItem;
                }
            }
            return null;
        }

        public bool AlternatingBackground
        {
            get
            {
                return List._blnAlternatingBackground;
            }
            set
            {
                List._blnAlternatingBackground = value;
            }
        }

        /// <summary>
        /// Width given to the list on every resize, replacing the 400 x 400 size set in Init.
        /// </summary>
        private int _intItemWidth = 400;
        public int ItemWidth
        {
            get { return _intItemWidth; }
            set
            {
                _intItemWidth = value;
                ResizeContents();
            }
        }

        public bool ShowScrollBar
        {
            get { return List.ShowScrollBar; }
            set { List.ShowScrollBar = value; }
        }

        public Size ImagePadding { get { return List.ImagePadding; } set { List.ImagePadding = value; } }

        // Layout the items and refresh the list display
        public void LayoutList()
        {
            List.LayoutList();
        }

        // Clears all items and reset the layout
        public void ClearItems()
        {
            this.List.Clear();
        }

        public virtual GalleryItem AddItem(string Key, string Caption, string Descrtiption, Image Image = null, bool Active = true, EventHandler OnClick = null, Object Tag = null)
        {
            return List.AddItem(Key, Caption, Descrtiption, Image, Active, Tag, OnClick);
        }

        public void AddItem(GalleryItem item)
        {
            List.AddItem(item);
        }
    }
}
