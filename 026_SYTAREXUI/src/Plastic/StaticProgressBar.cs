/*
 * ProgressBar that paints itself: the themed empty bar, then a forest green fill inset 2 pixels
 * and sized by Value over Maximum.
 */
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Plastic
{
	public class StaticProgressBar : ProgressBar
	{
		public StaticProgressBar()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer, true);
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle rect = ClientRectangle;
			// For example, width 104 at 50 of 100 gives 52 minus 4, a 48-pixel fill.
			rect.Width = (int)(rect.Width * ((double)Value / Maximum)) - 4;
			ProgressBarRenderer.DrawHorizontalBar(e.Graphics, ClientRectangle);
			rect.Height = Height - 4;
			e.Graphics.FillRectangle(Brushes.ForestGreen, 2, 2, rect.Width, rect.Height);
		}
	}
}
