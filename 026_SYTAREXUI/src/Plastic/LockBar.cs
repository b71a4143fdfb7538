/*
 * Draws a dark gray bracket with a lock glyph centered vertically on its left or right edge, and
 * toggles a checked state when the glyph is clicked. A press records whether it began on the
 * glyph; the release toggles Checked, raises Changed and redraws only if it also ends on the
 * glyph. Mouse movement tracks hover so painting can pick the matching sprite row, and the same
 * LockPosition rectangle drives both drawing and hit testing.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SYTAREX.UI.Properties;

namespace SYTAREX.UI.Plastic
{
	[ToolboxBitmap("P:\\SYTAREX\\Library\\UI\\Plastic\\LockBar\\LockBar.toolBox.png"), DefaultEvent("Changed")]

	public class LockBar : UserControl
	{
		private const int BMP_HEIGHT = 15;
		private const int BMP_WIDTH = 14;
		/// <summary>
		/// Vertical inset of the bracket's horizontal lines, which are drawn at 4 plus this value
		/// from the top and bottom edges.
		/// </summary>
		private int _intOffset = 7;

		private bool _blnChecked;
		private double _lockRatio = 1.0d;
		private bool _blnMouseOver;
		private bool _isMouseDownOnLock;
		private LockSides _LockSide;

		public LockBar()
		{
			InitializeComponent();
		}

		public event EventHandler Changed;

		private void sytarexLockBar_MouseDown(object sender, MouseEventArgs e)
		{
			_isMouseDownOnLock = MouseOverLock(e);
		}

		private void sytarexLockBar_MouseEnter(object sender, EventArgs e)
		{
		}

		private void sytarexLockBar_MouseLeave(object sender, EventArgs e)
		{
			_blnMouseOver = false;
			Invalidate();
		}

		private void sytarexLockBar_MouseMove(object sender, MouseEventArgs e)
		{
			var b = MouseOverLock(e);
			// Redraws only when the hover state flips, not on every move.
			if (b != _blnMouseOver)
			{
				_blnMouseOver = b;
				Invalidate();
			}
		}

		private void sytarexLockBar_MouseUp(object sender, MouseEventArgs e)
		{
			if (_isMouseDownOnLock)
			{
				if (MouseOverLock(e))
				{
					_blnChecked = !_blnChecked;
					if (Changed != null)
						Changed(this, null);
					Invalidate();
				}
			}
		}

		private void sytarexLockBar_Paint(object sender, PaintEventArgs e)
		{
			var g = e.Graphics;
			using (var p = new Pen(Color.DarkGray, 4))
			{
				var path = new GraphicsPath();
				// The bracket runs from x=0 to Width-7, down the right side, then back to x=0; at
				// 90 by 109 with offset 7 its lines sit at y=11 and y=98 and its side at x=83.
				path.AddLines(new[] {
					new Point(0, 4 + _intOffset),
					new Point(Width - 7, 4 + _intOffset),
					new Point(Width - 7, Height - 4 - _intOffset),
					new Point(0, Height - 4 - _intOffset)
				});
				g.DrawPath(p, path);
				path.Dispose();
				// Picks a 15-pixel row of the LockButton strip: 0 idle, 1 hovered, 3 checked, 2
				// checked and hovered; for example, checked and hovered reads source rectangle (0,
				// 30, 14, 15).
				int y = 0;
				if (_blnChecked && _blnMouseOver)
				{
					y = 2;
				}
				else if (_blnChecked)
				{
					y = 3;
				}
				else if (_blnMouseOver)
				{
					y = 1;
				}
				using (var lockButton = Resources.LockButton)
					g.DrawImage(lockButton, LockPosition(), new Rectangle(0, y * BMP_HEIGHT, BMP_WIDTH, BMP_HEIGHT), GraphicsUnit.Pixel);
			}
		}

		private Rectangle LockPosition()
		{
			Rectangle r;
			if (_LockSide == LockSides.Right)
			{
				// The glyph is 14 by 15 with its top at half the height minus 7; at 90 by 109 on
				// the right side it sits at (76, 47).
				r = new Rectangle(Width - BMP_WIDTH, (Height / 2) - 7, BMP_WIDTH, BMP_HEIGHT);
			}
			else
			{
				r = new Rectangle(0, (Height / 2) - 7, BMP_WIDTH, BMP_HEIGHT);
			}
			return r;
		}
		private bool MouseOverLock(MouseEventArgs e)
		{
			Rectangle r = LockPosition();
			// Edges count as inside, including the Right and Bottom coordinates.
			return e.X >= r.Left && e.X <= r.Right && e.Y >= r.Top && e.Y <= r.Bottom;
		}

		public int OffsetPad
		{
			get { return _intOffset; }
			set
			{
				_intOffset = value;
				Invalidate();
			}
		}


		public LockSides LockSide
		{
			get { return _LockSide; }
			set
			{
				_LockSide = value;
				Invalidate();
			}
		}

		public bool Checked
		{
			get { return _blnChecked; }
			set
			{
				// Setting Checked from code redraws but does not raise Changed; only a click on
				// the glyph does.
				_blnChecked = value;
				Invalidate();
			}
		}

		public double LockRatio
		{
			get
			{
				return _lockRatio;
			}
			set
			{
				_lockRatio = value;
			}
		}
		public enum LockSides
		{
			Right,
			Left
		}

		#region  Designer generated code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		private void InitializeComponent()
		{
			SuspendLayout();
			//sytarexLockBar
			//
			AutoScaleMode = AutoScaleMode.None;
			DoubleBuffered = true;
			Name = "sytarexLockBar";
			Size = new Size(90, 109);
			MouseLeave += sytarexLockBar_MouseLeave;
			Paint += sytarexLockBar_Paint;
			MouseMove += sytarexLockBar_MouseMove;
			MouseDown += sytarexLockBar_MouseDown;
			MouseUp += sytarexLockBar_MouseUp;
			MouseEnter += sytarexLockBar_MouseEnter;
			ResumeLayout(false);
		}

		#endregion
	}
}
