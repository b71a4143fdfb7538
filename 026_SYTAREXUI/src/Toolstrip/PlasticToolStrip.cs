using System;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Toolstrip
{
    /// <summary>
    /// Summary description for PlasticToolStrip.
    /// </summary>
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Plastic\Renderer\Resources\ToolboxPlasticToolStrip.png")]
        public class PlasticToolStrip : ToolStrip
    {
        private bool suppressHighlighting;
        internal bool _OverrideBackground;
        private bool clickThrough = true;
        /// <summary>
        /// These constants are shared with PlasticMenuStrip's WndProc.
        /// </summary>
        public class WinConst
        {
            // From winuser.h
            public const uint
                        MA_ACTIVATE = 1,
                        MA_ACTIVATEANDEAT = 2,
                        MA_NOACTIVATE = 3,
                        MA_NOACTIVATEANDEAT = 4,
                        WM_MOUSEACTIVATE = 0x21,
                        WM_MOUSEMOVE = 0x0200;
        }

        /// <summary>
        /// Constructor for PlasticToolStrip instances.
        /// </summary>
        public PlasticToolStrip()
            : base()
        {
            Renderer = new PlasticToolStripRenderer();
            // AutoSize must be off before the height is set, or layout would replace the fixed
            // height of 30.
            this.AutoSize = false;
            this.Size = new Size(this.Size.Width, 30); //force the size to 30 to fit 16x16 icons into new bigger buttons

            Font = BestToolbarUnicodeFont(FontStyle.Regular, 9);

            // With the grip hidden, the strip cannot be dragged by its grip.
            this.GripStyle = ToolStripGripStyle.Hidden; //dont draw grip pad
        }


        /// <summary>
        /// Process Window Messages
        /// </summary>
        /// <param name="m"></param>
        protected override void WndProc(ref Message m)
        {
            try
            {
                // Same suppression as in PlasticMenuStrip: the base never sees the move, so
                // nothing is highlighted while the window lacks focus.
                if (m.Msg == PlasticToolStrip.WinConst.WM_MOUSEMOVE && suppressHighlighting &&
                    !TopLevelControl.ContainsFocus)
                    return;

                base.WndProc(ref m);
            } catch(Exception)
            {
            }
            // This runs outside the try, so the click-through rewrite still applies when
            // base.WndProc threw. Exceptions here are discarded without notice.
            if (m.Msg == PlasticToolStrip.WinConst.WM_MOUSEACTIVATE)
            {
                // get result from mouse
                // m.Result as return code to windows
                if (clickThrough && m.Result == (IntPtr)PlasticToolStrip.WinConst.MA_ACTIVATEANDEAT)
                    m.Result = (IntPtr)PlasticToolStrip.WinConst.MA_ACTIVATE;
            }
        }


        /// <summary>
        /// Selects the best unicode type font that is available on the system.
        /// </summary>
        /// <param name="fontStyle">The font style.</param>
        /// <param name="fontSize">Size of the font.</param>
        /// <returns></returns>
        public static Font BestToolbarUnicodeFont(FontStyle fontStyle = FontStyle.Regular, float fontSize = 9)
        {
            
            // The order of this array is the order of preference. If a family is not installed,
            // new Font substitutes another family, so its Name no longer matches the requested
            // one. For example, with Segoe UI missing and Tahoma present, Tahoma is returned.
            string[] ToolbarFonts =
            { "Segoe UI", "Tahoma", "Calibri", "Arial Unicode MS"}; //these are listed in my order of visual preference

            Font BestFont = null;

            for (int i = 0; i < ToolbarFonts.Length; i++)
            {
                BestFont = new Font(ToolbarFonts[i], fontSize, fontStyle);
               
                //did we select the one we wanted, or did we just substitute another available font?
                if (BestFont.Name == ToolbarFonts[i])
                    break;
                if (i < ToolbarFonts.Length - 1)
                    BestFont.Dispose();
            }

            // The result is never null, because the array is not empty. If no family matches, the
            // font built for the last entry is returned, whatever family was substituted.
            return BestFont;

        }

        /// <summary>
        ///Sets the logo font.
        /// </summary>
        public void SetBestUnicodeFont()
        {
            Font = BestToolbarUnicodeFont(FontStyle.Regular, 9);
        }

        /// <summary>
        /// Gets or sets a value indicating whether move this form to front when user click it.
        /// </summary>
        public bool ClickThrough
        {
            get 
            {
                return this.clickThrough; 
            }
            set 
            {
                clickThrough = value; 
            }
        }
       
        /// <summary>
        /// Gets or sets the rendering style to use to paint the buttons.
        /// </summary>
        public OfficeRendererStyles OfficeRendererStyle
        {
            get
            {
                return (Renderer as PlasticToolStripRenderer).OfficeRendererStyle;
            }
            set
            {
                // If the renderer is not a PlasticToolStripRenderer, the value is dropped and the
                // strip still repaints.
                try
                {
                    (Renderer as PlasticToolStripRenderer).OfficeRendererStyle = value;
                }
                catch { }
                Invalidate();
            }
        }

        #region  OverrideBackground

        /// <summary>
        /// Gets or sets a value indicating whether the background is overridden.
        /// </summary>
        public bool OverrideBackground
        {
            get { return _OverrideBackground; }
            set { _OverrideBackground = value; }
        }
        #endregion

        /// <summary>
        /// Gets or sets a value indicating whether buttons are always shown; rather than just should on mouse over.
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
                if (Renderer is PlasticToolStripRenderer)
                {
                    (Renderer as PlasticToolStripRenderer).ShowButtonAlways = value;
                    Invalidate();
                }
            }            
        }

        /// <summary>
        /// Gets or sets a value indicating whether Drop Buttons are always shown; rather than just should on mouse over.
        /// </summary>
        public bool ShowDropButtonAlways
        {
            // cast Renderer to PlasticToolStripRenderer and asign the value
            get
            {
                // check first if current Renderer is PlasticToolStripRenderer
                return (Renderer is PlasticToolStripRenderer) ? (Renderer as PlasticToolStripRenderer)._blnShowDropButtons : false;
            }
            set
            {
                // check first if current Renderer is PlasticToolStripRenderer
                if (Renderer is PlasticToolStripRenderer)
                {
                    (Renderer as PlasticToolStripRenderer)._blnShowDropButtons = value;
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

	/// <summary>
	/// Toolstrip menu item with a progress graphic and a loading state.
	/// </summary>
    public class ToolStripMenuWaitItem : ToolStripMenuItem
    {
		public ToolStripMenuWaitItem()
		{
			try
			{
				// Text is set before Image so that, if loading the resource fails, the item still
				// shows its loading text.
				Text = "Loading...";
				Image = Properties.Resources.Hourglass;
			}
			catch { }
		}
    }
}
