/*
 * Context menu strip that draws through a PlasticToolStripRenderer and uses the font from
 * PlasticMenuStrip.BestMenuUnicodeFont, set the same way by both constructors; OfficeRendererStyle
 * forwards to that renderer and repaints, so Renderer must stay a PlasticToolStripRenderer.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Toolstrip
{
	public class PlasticContextMenuStrip : ContextMenuStrip
	{
		public PlasticContextMenuStrip()
			: base()
		{
			Renderer = new PlasticToolStripRenderer();
			Font = PlasticMenuStrip.BestMenuUnicodeFont();
		}
  
		public PlasticContextMenuStrip(IContainer container)
			: base(container)
		{
			Renderer = new PlasticToolStripRenderer();
			Font = PlasticMenuStrip.BestMenuUnicodeFont();
		}

		public OfficeRendererStyles OfficeRendererStyle
		{
			set
			{
				(Renderer as PlasticToolStripRenderer).OfficeRendererStyle = value;
				Invalidate();
			}
			get
			{
				return (Renderer as PlasticToolStripRenderer).OfficeRendererStyle;
			}
		}


	}
}
