/*
 * Toolbar toggle button that exposes its checked state as a bindable Value, converting incoming
 * values with SafeDataCaster.ToBool and false as fallback. BoundPropertyChanged fires on
 * check-state changes except those made through its own Checked setter, so values written by a
 * binder don't echo back.
 */
using System;
using System.Drawing.Design;
using System.Windows.Forms;
using SYTAREX.Services;
using SYTAREX.UI.Services;

namespace SYTAREX.UI.Toolstrip
{
	public class ToolStripButtonEx : ToolStripButton, IObjectBinderColumn, IObjectBinderChangeNotification
	{
		private bool _inSetter;

		public event SimpleEventHandler BoundPropertyChanged;

		protected override void OnCheckStateChanged(EventArgs e)
		{
			base.OnCheckStateChanged(e);

			if (_inSetter)
			{
				return;
			}
			if (BoundPropertyChanged != null)
			{
				BoundPropertyChanged(this);
			}
		}

		new public bool Checked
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

		public bool ShowButtonAlways { get; set; }

		public object Value
		{
			get { return Checked; }
			set { Checked = SafeDataCaster.ToBool(value, false); }
		}

	}
}
