/*
 * Menu item usable as a bound column: Value maps to Checked, converting assigned objects with
 * SafeDataCaster.ToBool and falling back to false. BoundPropertyChanged fires on every checked
 * change except one made through the Checked or Value setter, which raises _inSetter around the
 * assignment.
 */
using SYTAREX.UI.Misc;
using SYTAREX.UI.Services;
using System;
using System.Windows.Forms;

namespace SYTAREX.UI.Toolstrip
{
	public class ToolStripMenuItemEx : ToolStripMenuItem, SYTAREX.UI.Services.IObjectBinderColumn, IObjectBinderChangeNotification
	{
		bool _inSetter = false;
		public event SimpleEventHandler BoundPropertyChanged;

		protected override void OnCheckedChanged(EventArgs e)
		{
			base.OnCheckedChanged(e);
			if (_inSetter)
				return;
			BoundPropertyChanged?.Invoke(this);
		}
		public new bool Checked
		{
			get
			{
				return base.Checked;
			}
			set
			{
				_inSetter = true;
				base.Checked = value;
				_inSetter = false;
			}
		}

        public object Value { get => Checked; set => Checked = SYTAREX.Services.SafeDataCaster.ToBool(value, false); }
    }
}
