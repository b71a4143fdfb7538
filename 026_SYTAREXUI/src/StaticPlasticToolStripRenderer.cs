/*
 * Keeps a single PlasticToolStripRenderer, created on first access to Renderer, and forwards
 * OfficeRendererStyle and ShowButtonAlways to it. Settings made here therefore apply to every tool
 * strip that uses this shared renderer.
 */
using SYTAREX.UI.Toolstrip;
using System.Windows.Forms;

namespace SYTAREX.UI
{
    public static class StaticPlasticToolStripRenderer
    {
        static PlasticToolStripRenderer _renderer;

        public static PlasticToolStripRenderer Renderer
        {
            get 
            {
                if (_renderer == null)
                    _renderer = new PlasticToolStripRenderer();
                return _renderer; 
            }
        }

        public static OfficeRendererStyles OfficeRendererStyle
        {
            get { return Renderer.OfficeRendererStyle; }
            set { Renderer.OfficeRendererStyle = value; }
        }

        public static bool ShowButtonAlways
        {
            get { return Renderer.ShowButtonAlways; }
            set { Renderer.ShowButtonAlways = value; }
        }
    }
}
