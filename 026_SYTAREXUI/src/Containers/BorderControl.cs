using System;
using System.Windows.Forms;

using System.Drawing;

namespace SYTAREX.UI.Containers
{
	/// <summary>
	/// Wraps a control for easy border drawing.
	/// </summary>
	internal class BorderControl : UserControl
	{
		private Control _userControl;
		/// <summary>
		/// This must stay equal to twice _borderWidth, since it is subtracted once per axis when
		/// sizing the child.
		/// </summary>
		int _borderDoubleWidth = 6;
		int _borderWidth = 3;

		/// <summary>
		/// Create a new instance of the BorderControl.
		/// </summary>
		/// <param name="userControl">The control to wrap.</param>
		public BorderControl(Control userControl)
		{
			_userControl = userControl;
			Controls.Add(_userControl);
		}

		/// <summary>
		/// Width of the border.
		/// </summary>
		public int BorderWidth
		{
			get { return _borderWidth; }
			set
			{
				if (_borderWidth != value)
				{
					_borderWidth = value;
					_borderDoubleWidth = _borderWidth + _borderWidth;
					OnResize(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// OnResize, position the usercontrol within the margins.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			// This can be null if a resize happens before the constructor assigns the wrapped
			// control.
			if (_userControl != null)
			{
				Size size = Size;
				_userControl.Location = new Point(_borderWidth, _borderWidth);
				// For example, a 100×50 wrapper with a border of 3 places the child at (3,3) with
				// size 94×44.
				_userControl.Size = new Size(size.Width - _borderDoubleWidth, size.Height - _borderDoubleWidth);
			}
			base.OnResize(e);
		}
	}
}
