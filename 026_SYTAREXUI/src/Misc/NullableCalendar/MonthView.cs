/*
 * Draws a month grid of whole weeks, with weekday headings across the top and week numbers down
 * the left, and lets a click pick a day. Setting Value stores the date part as both the selected
 * and the shown date. It then rebuilds the day list through RenderCalendar, lays out the cell
 * rectangles in LayoutDays, repaints and raises DateChanged. A mouse-up over a cell sets Value to
 * that cell's date, so clicking a grey day of a neighbouring month moves the grid to that month,
 * and then raises Changed. Mouse down, move and leave only repaint, because OnPaint works out the
 * hover and pressed looks from the cursor position.
 */
using SYTAREX.Extensions;
using SYTAREX.UI.Extensions;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SYTAREX.UI.Misc.NullableCalendar
{
	public class MonthView : Control
	{
		public MonthView()
		{
			SetStyle(ControlStyles.ResizeRedraw |
				ControlStyles.SupportsTransparentBackColor |
				ControlStyles.AllPaintingInWmPaint |
				ControlStyles.OptimizedDoubleBuffer, true);
		}

		public event SimpleEventHandler Changed;

		public event SimpleEventHandler DateChanged;

		/// <summary>
		/// First date in the grid, as set by RenderCalendar.
		/// </summary>
		private DateTime _dateFirstDisplayed = DateTime.Today;

		private DateTime _dateSelected = DateTime.Today;

		/// <summary>
		/// Picks the month the grid covers; the Value setter sets it equal to _dateSelected.
		/// </summary>
		private DateTime _dateShow = DateTime.Today;

		/// <summary>
		/// True between mouse down and mouse up, so the hovered cell paints as pressed.
		/// </summary>
		private bool _isMouseDown;

		private List<MonthViewDay> days = new List<MonthViewDay>();

		private float dayHeight;

		private float dayWidth;

		private const int HEADING_DAY_SIZE = 20;

		private const int HEADING_WEEK_SIZE = 20;

		/// <summary>
		/// Index of the last row, so the grid has _rows + 1 rows; it stays 0 until the first
		/// RenderCalendar.
		/// </summary>
		private int _rows;

		private string[] WEEK_DAYS = new string[] { "Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat" };

		/// <summary>
		/// Tests the point against each cell's region as given and returns the first match, or null
		/// outside every cell, such as over the headings.
		/// </summary>
		private MonthViewDay GetDate(Point location)
		{
			Point location2 = location;
			this.PointToClient(location);
			foreach (MonthViewDay monthViewDay in this.days)
			{
				if (monthViewDay.Region.Contains(location2))
				{
					return monthViewDay;
				}
			}
			return null;
		}

		private void LayoutDays()
		{
			// Before the first render there are no days and no row count, so layout is skipped.
			if (this._rows < 1)
			{
				return;
			}
			// Both sizes use integer division before the cast. Example: 233 by 148 with five rows
			// gives (233 - 20) / 7 = 30 wide and (148 - 1 - 20) / 5 = 25 high.
			this.dayWidth = (float)((this.Width - HEADING_WEEK_SIZE) / 7);
			this.dayHeight = (float)((this.Height - 1 - HEADING_DAY_SIZE) / (this._rows + 1));
			foreach (MonthViewDay monthViewDay in this.days)
			{
				// Cells are shifted right past the week-number column and down past the weekday
				// heading.
				monthViewDay.Region = new RectangleF((float)monthViewDay.X * this.dayWidth + HEADING_WEEK_SIZE, (float)monthViewDay.Y * this.dayHeight + HEADING_DAY_SIZE, this.dayWidth, this.dayHeight);
			}
		}

		/// <summary>
		/// Rebuilds the grid in whole weeks, starting from the Sunday that PreviousSunday gives for
		/// the first of the month. Example: February 2018 starts on Jan 28, its last row ends on
		/// Mar 3, and row ends at 4, which makes five rows.
		/// </summary>
		private void RenderCalendar()
		{
			this.days.Clear();
			int column = 0;
			int row = 0;
			DateTime date = this._dateFirstDisplayed = this._dateShow.FirstDayOfMonth().PreviousSunday();
			for (; ; )
			{
				MonthViewDay item = new MonthViewDay(date, column, row);
				this.days.Add(item);
				date = date.AddDays(1.0);
				column++;
                // A row ends after column 6. The grid stops once the next date falls past the
                // shown month, and the year test catches December, whose next month is January.
                if (column <= 6)
                {
                    continue;
                }
                if (date.Month > _dateShow.Month || date.Year > _dateShow.Year)
                {
                    break;
                }
                column = 0;
                row++;
            }
			this._rows = row;
			this.LayoutDays();
			this.Invalidate();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			this._isMouseDown = true;
			this.Invalidate();
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			this.Invalidate();
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			this.Invalidate();
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			this._isMouseDown = false;
			MonthViewDay date = this.GetDate(e.Location);
			if (date != null)
			{
				this.Value = date.Day;
                if (Changed != null)
                {
                    Changed(this);
                }
            }
			this.Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// The cursor is read here rather than taken from mouse events, which is why those
			// handlers only invalidate.
			Point pt = base.PointToClient(Cursor.Position);
			Graphics graphics = e.Graphics;
            graphics.FillRectangle(Brushes.White, ClientRectangle);

            graphics.SmoothingMode = SmoothingMode.AntiAlias;
			using (StringFormat stringFormat = new StringFormat())
			{
				using (Font standardFont = StandardUI.GetStandardFont(FontStyle.Regular, 9f))
				{
					using (Font font = new Font(standardFont, FontStyle.Bold))
					{
						stringFormat.Alignment = StringAlignment.Center;
						stringFormat.LineAlignment = StringAlignment.Center;
						using (Font smallFont = StandardUI.GetStandardFont(FontStyle.Regular, 8f))
						{
							RectangleF layoutRectangle = new RectangleF(HEADING_WEEK_SIZE, 0f, this.dayWidth, HEADING_DAY_SIZE);
							for (int i = 0; i < 7; i++)
							{
								graphics.DrawString(this.WEEK_DAYS[i], smallFont, Brushes.Black, layoutRectangle, stringFormat);
								layoutRectangle.X += this.dayWidth;
							}
							stringFormat.Alignment = StringAlignment.Far;
							// Six week numbers are always drawn, counting up from the week of the
							// first of the month.
							int weekNumber = new DateTime(this._dateShow.Year, this._dateShow.Month, 1).WeekOfYear();
							layoutRectangle = new RectangleF(-2f, HEADING_DAY_SIZE, HEADING_WEEK_SIZE, this.dayHeight);
							for (int j = 0; j < 6; j++)
							{
								graphics.DrawString(weekNumber.ToString(), smallFont, Brushes.Black, layoutRectangle, stringFormat);
								layoutRectangle.Y += this.dayHeight;
								weekNumber++;
							}
						}
						stringFormat.Alignment = StringAlignment.Center;
						foreach (MonthViewDay monthViewDay in this.days)
						{
							// Weekend cells get a shaded fill, then every cell gets a grey border.
							if (monthViewDay.Day.DayOfWeek == DayOfWeek.Saturday || monthViewDay.Day.DayOfWeek == DayOfWeek.Sunday)
							{
								graphics.FillRectangle(Brushes.WhiteSmoke, monthViewDay.Region.ToRectangle());
							}
                            graphics.DrawRectangle(Pens.LightGray, monthViewDay.Region.ToRectangle());
                        }
						foreach (MonthViewDay monthViewDay2 in this.days)
						{
							// Selection takes priority over hover: the selected cell keeps its
							// look wherever the cursor is, and other cells under the cursor show
							// the pressed or hover look according to _isMouseDown.
							if (monthViewDay2.Day == this._dateSelected)
							{
								graphics.DrawBox(monthViewDay2.Region, StandardColors.ComboFillSelected, StandardColors.ComboBorderMouseOver, 0f, 1f);
							}
							else if (monthViewDay2.Region.Contains(pt))
							{
								if (this._isMouseDown)
								{
									graphics.DrawBox(monthViewDay2.Region, StandardColors.ComboFillPressed, StandardColors.ComboBorderMouseOver, 0f, 1f);
								}
								else
								{
									graphics.DrawBox(monthViewDay2.Region, StandardColors.ComboFillMouseOver, StandardColors.ComboBorderMouseOver, 0f, 1f);
								}
							}
							// Days of the shown month are black, bold when selected and blue when
							// today; days of neighbouring months are silver.
							if (monthViewDay2.Day.Month == this._dateShow.Month)
							{
								if (monthViewDay2.Day == this._dateSelected)
								{
									graphics.DrawString(monthViewDay2.Day.Day.ToString(), font, Brushes.Black, monthViewDay2.Region, stringFormat);
								}
								else if (monthViewDay2.Day == DateTime.Today)
								{
									graphics.DrawString(monthViewDay2.Day.Day.ToString(), standardFont, Brushes.Blue, monthViewDay2.Region, stringFormat);
								}
								else
								{
									graphics.DrawString(monthViewDay2.Day.Day.ToString(), standardFont, Brushes.Black, monthViewDay2.Region, stringFormat);
								}
							}
							else
							{
								graphics.DrawString(monthViewDay2.Day.Day.ToString(), standardFont, Brushes.Silver, monthViewDay2.Region, stringFormat);
							}
						}
					}
				}
			}
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			// Cell sizes follow the control's size, so they are recomputed on every resize.
			this.LayoutDays();
		}

		public DateTime Value
		{
			get
			{
				return this._dateSelected;
			}
			set
			{
				// Dropping the time of day lets the cells' dates compare equal to it in OnPaint.
				// Every set rebuilds the grid and raises DateChanged, even for the same date.
				this._dateSelected = (this._dateShow = value.Date);
				this.RenderCalendar();
                if (DateChanged != null)
                {
                    DateChanged(this);
                }
            }
        }
    }

    internal class MonthViewDay
    {
        public MonthViewDay(DateTime day, int x, int y)
        {
            Day = day;
            X = x;
            Y = y;
        }

        internal DateTime Day;
        /// <summary>
        /// Empty until LayoutDays assigns the cell rectangle.
        /// </summary>
        internal RectangleF Region = new Rectangle();
        /// <summary>
        /// Column 0 to 6 and row index from RenderCalendar, which LayoutDays uses to place the
        /// cell.
        /// </summary>
        internal int X;
        internal int Y;
    }
}
