/*
 * Holds one weekday's hours per time type and draws them as a column: a caption cell, one cell per
 * type, then a total. A chart places each day by its DayOfWeek and uses CellAtPoint to map a mouse
 * point to a type. It reads or writes hours through GetValue, SetValue and the CopyFrom overloads.
 * Paint draws and sums the same shifts array.
 */
using SYTAREX.UI.Extensions;
using System;
using System.Drawing;

namespace SYTAREX.UI.Misc
{
    public class HourChartDay
    {
        private const int DAY_WIDTH = 45;
        private const int UNIT_HEIGHT = 22;
        /// <summary>
        /// One entry per TimeTypes name, indexed by casting the enum, so the enum's values must run
        /// from zero without gaps to stay inside the array.
        /// </summary>
        internal float[] shifts;

        public HourChartDay(DayOfWeek dayOfWeek)
        {
            DayOfWeek = dayOfWeek;

            // New days start at 8 ST hours and 0 for OT, DT and TT; any further types stay 0 by
            // array default.
            shifts = new float[Enum.GetNames(typeof(TimeTypes)).Length];
            shifts[(int)TimeTypes.ST] = 8;
            shifts[(int)TimeTypes.OT] = 0;
            shifts[(int)TimeTypes.DT] = 0;
            shifts[(int)TimeTypes.TT] = 0;
        }

        private float SumShifts
        {
            get
            {
                float temp = 0;
                for (int i = 0; i < shifts.Length; i++)
                {
                    temp += shifts[i];
                }

                return temp;
            }
        }

        /// <summary>
        /// Tests cells in array order and returns the first match. On a miss it reports ST with an
        /// empty rectangle, so callers must check the return value.
        /// </summary>
        internal bool CellAtPoint(Point pt, out Rectangle rectCell, out TimeTypes timeType)
        {
            for (int i = 0; i < shifts.Length; i++)
            {
                var rc = GetRect(i);
                if (rc.ContainsValid(pt))
                {
                    timeType = (TimeTypes)i;
                    rectCell = rc;

                    return true;
                }
            }

            timeType = TimeTypes.ST;
            rectCell = Rectangle.Empty;
            return false;
        }
        /// <summary>
        /// Expects source to have at least as many entries, which holds for days built by this
        /// constructor.
        /// </summary>
        internal void CopyFrom(HourChartDay source)
        {
            for (int i = 0; i < shifts.Length; i++)
            {
                shifts[i] = source.shifts[i];
            }
        }
        internal void CopyFrom(HourChartDay source, TimeTypes timeType)
        {
            shifts[(int)timeType] = source.shifts[(int)timeType];
        }
        internal DayOfWeek DayOfWeek { get; set; }
        /// <summary>
        /// Row 0 is the caption, so cell i sits one row lower: cell 0 at Y 22, cell 1 at Y 44.
        /// </summary>
        internal Rectangle GetRect(int shift)
        {
            return new Rectangle(X, UNIT_HEIGHT * (shift + 1), DAY_WIDTH, UNIT_HEIGHT);
        }

        internal float GetValue(TimeTypes timeType)
        {
            return shifts[(int)timeType];
        }

        internal void Paint(Graphics g, Font font, StringFormat format, Point ptMouse,
                            bool isMouseDown)
        {
            //Caption
            var rcDay = RectCaption;
            g.DrawString(DayCaption, font, Brushes.Gray, rcDay, format);

            //Cells
            for (int i = 0; i < shifts.Length; i++)
            {
                var rect = GetRect(i);

                Color cellColor = Color.White;
                if (rect.ContainsValid(ptMouse))
                {
                    if (isMouseDown)
                    {
                        cellColor = StandardColors.ToolFillPressed;
                    }
                    else
                    {
                        cellColor = StandardColors.ToolFillMouseOver;
                    }
                }

                g.DrawBox(rect, cellColor, Color.DarkGray, 0, 1);
                // The 0.# format drops a zero fraction, so 8 shows as 8 and 7.5 as 7.5.
                g.DrawString(shifts[i].ToString("0.#"), font, Brushes.Black, rect, format);
            }

            //Total
            rcDay = GetRect(shifts.Length - 1);
            // Places the total one row below the last cell.
            rcDay.Y += UNIT_HEIGHT;
            // The Font made here is disposed once the total is drawn.
            using (var totalFont = new Font(font, FontStyle.Regular))
            {
                // The total uses default formatting, so it is not held to one decimal like the
                // cells.
                g.DrawString(SumShifts.ToString(), totalFont, Brushes.Gray, rcDay, format);
            }
        }

        internal void SetValue(TimeTypes timeType, float value)
        {
            shifts[(int)timeType] = value;
        }

        internal Rectangle RectCaption
        {
            get
            {
                return new Rectangle(X, 0, DAY_WIDTH, UNIT_HEIGHT);
            }
        }

        internal int X
        {
            get
            {
                // Sunday is 0, so days start one column in: Sunday at X 45, Wednesday at X 180.
                return ((int)DayOfWeek + 1) * DAY_WIDTH;
            }
        }

        public string DayCaption
        {
            get
            {
                // Takes the first three letters of the enum name, e.g. Monday gives Mon.
                return DayOfWeek.ToString().Substring(0, 3);
            }
        }

        public float DT { get => shifts[(int)TimeTypes.DT]; }
        public float OT { get => shifts[(int)TimeTypes.OT]; }
        public float ST { get => shifts[(int)TimeTypes.ST]; }
        public float TT { get => shifts[(int)TimeTypes.TT]; }
    }
}
