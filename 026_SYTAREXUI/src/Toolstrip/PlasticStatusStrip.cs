using System.Windows.Forms;
using System.Drawing;

namespace SYTAREX.UI.Toolstrip
{
    /// <summary>
    /// Summary description for PlasticStatusStrip.
    /// </summary>
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Plastic\Renderer\Resources\ToolboxPlasticStatusStrip.png")]
    public class PlasticStatusStrip : StatusStrip
    {
        /// <summary>
        /// Constructor of PlasticStatusStrip
        /// </summary>
        public PlasticStatusStrip()
            :base()
        {
            Renderer = new PlasticToolStripRenderer();
            // The constructor uses the bold menu font. SetBestUnicodeFont switches to the regular
            // weight at size 9.
            Font = PlasticMenuStrip.BestMenuUnicodeFont();
        }

     
        /// <summary>
        ///Sets the font to the logo style font (based on the following preferences) if available.
        /// </summary>
        /// <remarks>
        /// SegoeUI, Tahoma, Calibri, Arial Unicode MS
        /// </remarks>
        public void SetBestUnicodeFont()
        {
            Font = PlasticToolStrip.BestToolbarUnicodeFont(FontStyle.Regular,9);
        }

		/// <summary>
		/// Gets or sets the rendering style to use to paint the buttons. (Only in Soft Mode)
		/// </summary>
		public OfficeRendererStyles OfficeRendererStyle
		{
			// Both accessors need Renderer to be a PlasticToolStripRenderer, since the cast is not
			// checked here.
			get { return (Renderer as PlasticToolStripRenderer).OfficeRendererStyle; }
			set 
			{ 
				(Renderer as PlasticToolStripRenderer).OfficeRendererStyle = value;  
				Invalidate(); 
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether Buttons  are always shown; rather than just should on mouse over.
		/// </summary>
		public bool ShowButtonAlways
		{
			// cast Renderer to PlasticToolStripRenderer and asign the value
			get 
			{
				// check first if current Renderer is PlasticToolStripRenderer
				return (Renderer is PlasticToolStripRenderer)? (Renderer as PlasticToolStripRenderer).ShowButtonAlways: false;
			}
			set 
			{
				// check first if current Renderer is PlasticToolStripRenderer
				if(Renderer is PlasticToolStripRenderer)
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
				return (Renderer is PlasticToolStripRenderer)? (Renderer as PlasticToolStripRenderer)._blnShowDropButtons: false;
			}
			// ShowDropButtonAlways writes the renderer field directly. If another renderer is set,
			// the write is ignored and the getter returns false.
			set 
			{
				// check first if current Renderer is PlasticToolStripRenderer
				if(Renderer is PlasticToolStripRenderer)
				{
					(Renderer as PlasticToolStripRenderer)._blnShowDropButtons = value;  
					// The strip is repainted so the drop buttons appear or hide at once.
					Invalidate(); 
				}
			}
		}


	}
}
