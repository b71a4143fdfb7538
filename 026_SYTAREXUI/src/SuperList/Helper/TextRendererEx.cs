/*
 * Draws text through TextRenderer after shifting the rectangle by the Graphics transform's
 * translation, so text drawn into a translated Graphics lands at the translated position. Only
 * translation is applied, and an offset of 10.7 moves the text by 10.
 */
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.SuperList.Helper
{
    public static class TextRendererEx
    {
        public static void DrawText(
            IDeviceContext dc,
            string text,
            Font font,
            Rectangle rc,
            Color foreColor,
            TextFormatFlags flags)
        {
            if (dc is Graphics g)
            {
                using (var m = g.Transform)
                {
                    rc.X += (int)m.OffsetX;
                    rc.Y += (int)m.OffsetY;
                }
            }
            TextRenderer.DrawText(dc, text, font, rc, foreColor, flags);
        }
    }
}
