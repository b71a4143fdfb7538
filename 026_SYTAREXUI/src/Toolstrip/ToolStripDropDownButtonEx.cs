/*
 * Drop-down button that carries a ShowButtonAlways flag, kept in a plain field without repainting.
 */
using System.Windows.Forms;

namespace SYTAREX.UI.Toolstrip
{
    public class ToolStripDropDownButtonEx:ToolStripDropDownButton
    {
		bool showButtonAlways = false;

		public bool ShowButtonAlways
		{
			get
			{
				return showButtonAlways;
			}

			set
			{
				showButtonAlways = value;
			}
		}
	}
}
