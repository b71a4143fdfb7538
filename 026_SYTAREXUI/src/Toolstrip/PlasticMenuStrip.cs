using System;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Toolstrip
{
    /// <summary>
    /// PlasticMenuStrip is a ToolStrip that shows its DropDown items in a Soft Style.
    /// </summary>
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Plastic\Renderer\Resources\ToolboxPlasticMenuStrip.png")]
    public class PlasticMenuStrip : MenuStrip
    {
        private bool suppressHighlighting; 
        /// <summary>
        /// Click-through is on by default.
        /// </summary>
        private bool clickThrough = true;

        /// <summary>
        /// Constructor of PlasticMenuStrip
        /// </summary>
        public PlasticMenuStrip()
            : base()
        {
            // ShowButtonAlways reads false and ignores writes unless Renderer is a
            // PlasticToolStripRenderer, so replacing the renderer turns it off.
            Renderer = new PlasticToolStripRenderer();
            Font = BestMenuUnicodeFont();
        }

        #region Fields

        /// <summary>
        /// Dispose the instance
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                // dispose the image first otherwise it does not get cleaned up
                System.Drawing.Image i;
                // Only the top-level Items are covered here. Each image is taken off its item
                // before it is disposed, so the item no longer refers to a disposed image.
                foreach (ToolStripItem itm3 in this.Items)
                {
                    i = itm3.Image;
                    itm3.Image = null;
                    if (i != null)
                        i.Dispose();
                }
            }
        }


        #endregion Fields

        #region Methods (2)

        /// <summary>
        /// Process WndProc of ToolStrip
        /// </summary>
        /// <param name="m"></param>
        protected override void WndProc(ref Message m)
        {
            try
            {
                // Mouse moves are dropped before the base class sees them, so no item hot-tracks
                // while SuppressHighlighting is on and the window has no focus. Other messages
                // still pass through.
                if (m.Msg == PlasticToolStrip.WinConst.WM_MOUSEMOVE && suppressHighlighting &&
                    !TopLevelControl.ContainsFocus)                        
                     return;                
                base.WndProc(ref m);
                // This check must come after base.WndProc, because the base call fills in
                // m.Result. Changing "activate and eat" to "activate" lets the same click both
                // activate the window and reach the item.
                if (m.Msg == PlasticToolStrip.WinConst.WM_MOUSEACTIVATE)
                {
                    // get result from mouse
                    // m.Result as return code to windows
                    if (clickThrough && m.Result == (IntPtr)PlasticToolStrip.WinConst.MA_ACTIVATEANDEAT)
                        m.Result = (IntPtr)PlasticToolStrip.WinConst.MA_ACTIVATE;
               }

            }
            catch (System.Exception ex)
            {
                // Any exception raised while handling a message is shown in an error dialog and
                // does not propagate out of WndProc.
                SYTAREX.UI.Dialogs.ErrorMessage.ShowException(ex, "", "support@vendor.example");
            }
        }

        #endregion Methods
        /// <summary>
        /// Selects the best unicode type font that is available on the system. If no current best font is available, returns ToolStripManager.DefaultFont
        /// </summary>
        /// <returns></returns>
        public static Font BestMenuUnicodeFont()
        {
            // Menus use the bold weight at the default size of 9.
            return PlasticToolStrip.BestToolbarUnicodeFont(FontStyle.Bold);
        }


        /// <summary>
        ///>Sets the font to the logo style font (based on the following preferences), if available.
        /// </summary>
        public void SetBestUnicodeFont()
        {
            Font = BestMenuUnicodeFont();
        }

        /// <summary>
        /// Gets or sets a value indicating whether move this form to front when user click it.
        /// </summary>
        public bool ClickThrough
        {
            get { return clickThrough; }
            set { clickThrough = value; }
        }


        /// <summary>
        /// Gets or sets a value indicating whether all buttons are always shown; rather than just should on mouse over.
        /// </summary>
        public bool ShowButtonAlways
        {
            // cast Renderer to PlasticToolStripRenderer and asign the value
            get
            {
                // check first if current Renderer is PlasticToolStripRenderer
                return (Renderer is PlasticToolStripRenderer) ? (Renderer as PlasticToolStripRenderer).ShowButtonAlways : false;
            }
            set
            {
                // check first if current Renderer is PlasticToolStripRenderer
                if(Renderer is PlasticToolStripRenderer)
                {
                    (Renderer as PlasticToolStripRenderer).ShowButtonAlways = value;
                    // The strip is repainted so the renderer change shows at once.
                    Invalidate();
                }
            }            
        }

        /// <summary>
        /// Gets or sets a value indicating whether highlighting effect is suppressed.
        /// </summary>
        public bool SuppressHighlighting
        {
            get { return suppressHighlighting; }
            set { suppressHighlighting = value; }
        }
    }
}
