/*
 * Toolstrip button that shows a date as yyyy-MM-dd and lets the user pick it from a month calendar
 * in a popup. The stored date is pushed into the calendar each time the drop-down opens. The
 * calendar's Changed event copies its value back, closes the popup, refreshes the text and then
 * raises this item's Changed. Painting and preferred width are custom, with the text drawn in
 * bold.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Toolstrip
{
	public class ToolStripDropDownCalendar : ToolStripDropDownButtonEx
	{
		/// <summary>
		/// Holds only the date part, since the Value setter strips any time through .Date.
		/// </summary>
		DateTime _value = DateTime.Now.Date;
		SYTAREX.UI.Misc.NullableCalendar.MonthViewDropDown calendar;
		public ToolStripDropDownCalendar()
		{
			calendar = new SYTAREX.UI.Misc.NullableCalendar.MonthViewDropDown();
			calendar.Font = new System.Drawing.Font("Tahoma", 9f);
			calendar.Changed += Calendar_DateSelected;
			calendar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			calendar.ShowClear = false;
			DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
			ShowButtonAlways = true;
			Image = SYTAREX.UI.Properties.Resources.Calendar;
			// force creation of calendar's handle - prevents delay when showing first time.
			var h = calendar.Handle;
			// The popup wraps the calendar, and Dispose disposes it when disposing is true.
			DropDown = new SYTAREX.UI.Popups.Popup(calendar);
			UpdateDisplay();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				DropDown.Dispose();
			base.Dispose(disposing);
		}

		public event SimpleEventHandler Changed;
		/// <summary>
		/// The date is stored before the text is updated and before Changed is raised, so handlers
		/// read the new value.
		/// </summary>
		private void Calendar_DateSelected(object sender)
		{
			_value = calendar.Value;
			this.HideDropDown();
			UpdateDisplay();
			Changed?.Invoke(this);
		}
		private void UpdateDisplay()
		{
			Image = SYTAREX.UI.Properties.Resources.Calendar;
			DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
			Text = _value.ToString("yyyy-MM-dd");
		}
		protected override void OnDropDownShow(EventArgs e)
		{
			base.OnDropDownShow(e);
			// Resets the calendar to the stored date on every opening, so the calendar starts from
			// the current Value.
			calendar.Value = _value;

		}
		protected override void OnPaint(PaintEventArgs e)
		{
			// Draws the whole item in one of four colour sets (pressed, hovered, normal,
			// disabled), always with bold text.
			using (var boldFont = new Font(Font, FontStyle.Bold))
			if (this.Enabled)
			{
				if (Pressed)
				{
					ControlRenderHelper.DrawCombo(e.Graphics, new Rectangle(Point.Empty, Size), Color.Orange, StandardColors.ComboBorderMouseOver, Image, Text, boldFont, true, false);
				}
				else if (Selected)
				{
					ControlRenderHelper.DrawCombo(e.Graphics, new Rectangle(Point.Empty, Size), StandardColors.ComboFillMouseOver, StandardColors.ComboBorderMouseOver, Image, Text, boldFont, true, false);
				}
				else
				{
					ControlRenderHelper.DrawCombo(e.Graphics, new Rectangle(Point.Empty, Size), Color.WhiteSmoke, Color.DimGray, Image, Text, boldFont, true, false);
				}
			}
			else
			{
				ControlRenderHelper.DrawCombo(e.Graphics, new Rectangle(Point.Empty, Size), StandardColors.ComboFillDisabled, Color.DimGray, Image, Text, boldFont, true, false);
			}

		}
		public override Size GetPreferredSize(Size constrainingSize)
		{
			var s = base.GetPreferredSize(constrainingSize);
			// Width is 16, plus image width and 4, plus the bold text width; a 16-pixel image and
			// 70-pixel text give 106. The base height is kept.
			var width = 16;
			if (Image != null)
			{
				width += Image.Width + 4;
			}
			using (var bmp = new Bitmap(1, 1))
			{
				using (var g = Graphics.FromImage(bmp))
				using (var boldFont = new Font(Font, FontStyle.Bold))
				{
					var f = g.MeasureString(this.Text, boldFont);
					width += (int)f.Width;
				}
			}
			s.Width = width;
			return s;
		}
		public DateTime Value
		{
			set
			{
				_value = value.Date;
				UpdateDisplay();
			}
			get
			{
				return _value;
			}
		}
	}
}
