/*
 * Menu-strip drop-down button whose drop-down is a GalleryDropDown. The constructor hands the
 * drop-down GalleryItemClicked, which re-raises ItemClicked with the button as sender. When
 * RefreshOnSelect is set, it also copies the chosen item's image and caption onto the button
 * through SelectItem.
 */
using System.Drawing;
using System.Windows.Forms.Design;
using SYTAREX.UI.Toolstrip;

namespace SYTAREX.UI.Lists
{
    [ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.MenuStrip)]
    public class GalleryDropDownButton : ToolStripDropDownButtonEx
    {
        public GalleryDropDownButton()
        {
            base.DropDown = new GalleryDropDown(this.GalleryItemClicked);
        }

        public event ItemClickedHandler ItemClicked;

        private void GalleryItemClicked(object Sender, string Key)
        {

            var List = this.DropDown;
            if (this.DropDown != null)
            {

                List.Item(Key);
                ItemClicked?.Invoke(this, Key);

                if (_doRefreshOnSelect)
                {
                    SelectItem(Key);
                }
            }
        }

        // Returns the data item for the associated key
        public SYTAREX.UI.Lists.GalleryItem GalleryItem(string key)
        {
            var List = this.DropDown;
            if (this.DropDown != null)
            {
                return List.Item(key);
            }
            return null;
        }

        /// <summary>
        /// An unknown key leaves the button's image and text as they are.
        /// </summary>
        public void SelectItem(string key)
        {
            var item = this.GalleryItem(key);
            if (item != null)
            {
                Image = item.Image;
                base.Text = item.Caption;
            }
        }

        /// <summary>
        /// Null when the base drop-down has been replaced by something that isn't a
        /// GalleryDropDown; click handling and GalleryItem then do nothing or return null.
        /// </summary>
        public new SYTAREX.UI.Lists.GalleryDropDown DropDown
        {
            get
            {
                // Return the drop down with a cast
                return base.DropDown as GalleryDropDown;
            }
        }

        private bool _doRefreshOnSelect;
        public bool RefreshOnSelect
        {
            get { return _doRefreshOnSelect; }
            set { _doRefreshOnSelect = value; }
        }
    }
}
