/*
 * Two base classes, one deriving from Control and one from UserControl, let popup content reach
 * its hosting Popup through the internal _popup field so it can resize or close that popup.
 */
using System.Drawing;
using System.Windows.Forms;


namespace SYTAREX.UI.Popups
{
    public class PopupContentControl : Control
    {
        internal Popup _popup;


        protected void ResizePopup(Size newSize)
        {
            // _popup must already be set, since it is used without a null check.
            _popup.ResizeContents(newSize);
        }


        public void ClosePopup()
        {
            // Does nothing when the content is not attached to a popup.
            _popup?.Close();
        }
    }


    public class PopupContentUserControl : UserControl
    {
        internal Popup _popup;


        protected void ResizePopup(Size newSize)
        {
            _popup.ResizeContents(newSize);
        }


        public void ClosePopup()
        {
            _popup?.Close();
        }
    }
}
