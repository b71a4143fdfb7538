/*
 * Holds a single integer window identifier that can be read and written without checks.
 */
using System.Drawing.Drawing2D;
using System.Media;
using System.Resources;

namespace Select.Pdf
{
	internal sealed class WindowTracker
	{
		private int windowId;

		public int WindowId
		{
			get
			{
				return windowId;
			}
			set
			{
				windowId = value;
			}
		}
	}
}
