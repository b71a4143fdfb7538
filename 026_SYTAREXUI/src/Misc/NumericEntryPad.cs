/*
 * On-screen keypad that draws fourteen buttons in a three-column, five-row grid and turns clicks
 * into keystrokes through SendKeys. InitButtons rebuilds the grid from the current size, both at
 * construction and on every resize. A press stores its location so OnPaint highlights the button
 * under it in orange. The release sends the key code of the button under the release point and
 * clears the highlight.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Misc
{
	public class NumericEntryPad : Control
	{
        /// <summary>
        /// Caption is the text drawn on the button and keyCode is the SendKeys string sent for it;
        /// the two differ only for Del and Enter.
        /// </summary>
        private struct Button
        {
            internal string Caption;
            internal string keyCode;
            internal RectangleF rect;
            public Button(string Caption, string key, RectangleF rectangle)
            {
                this.Caption = Caption;
                this.rect = rectangle;
                this.keyCode = key;
            }
        }
        private List<Button> _Buttons = new List<Button>();
        internal Control _SendKeysTo;

        public NumericEntryPad()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            InitButtons();
        }

        private void InitButtons()
        {
            _Buttons.Clear();
            // Width and Height are ints, so the division truncates before the result becomes
            // float: a Width of 152 gives cells 50 pixels wide.
            float width = (Width - 2) / 3; //Three per row
            float height = (Height - 2) / 5;//Five per column
            _Buttons.Add(new Button("7", "7", new RectangleF(0, 0, width, height)));
            _Buttons.Add(new Button("8", "8", new RectangleF(width, 0, width, height)));
            _Buttons.Add(new Button("9", "9", new RectangleF(width * 2, 0, width, height)));
            _Buttons.Add(new Button("4", "4", new RectangleF(0, height, width, height)));
            _Buttons.Add(new Button("5", "5", new RectangleF(width, height, width, height)));
            _Buttons.Add(new Button("6", "6", new RectangleF(width * 2, height, width, height)));
            _Buttons.Add(new Button("1", "1", new RectangleF(0, height * 2, width, height)));
            _Buttons.Add(new Button("2", "2", new RectangleF(width, height * 2, width, height)));
            _Buttons.Add(new Button("3", "3", new RectangleF(width * 2, height * 2, width, height)));
            _Buttons.Add(new Button("-", "-", new RectangleF(0, height * 3, width, height)));
            _Buttons.Add(new Button("0", "0", new RectangleF(width, height * 3, width, height)));
            _Buttons.Add(new Button(".", ".", new RectangleF(width * 2, height * 3, width, height)));
            // The bottom row splits the full width into two halves, Del and Enter, instead of
            // three cells.
            _Buttons.Add(new Button("Del", "{BACKSPACE}", new RectangleF(0, height * 4, Width / 2, height)));
            _Buttons.Add(new Button("Enter", "{Enter}", new RectangleF(Width / 2, height * 4, (Width / 2) - 1, height)));
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            _mouseDown = e.Location;
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            foreach (var button in _Buttons)
            {
                // SendKeys delivers to the active application, so the key reaches whichever
                // control has focus; a release over no button sends nothing.
                if (button.rect.Contains(e.Location))
                    SendKeys.Send(button.keyCode);
            }
            _mouseDown = Point.Empty;
            Invalidate();
        }

        /// <summary>
        /// Point.Empty marks that no press is in progress, and OnPaint checks IsEmpty before hit
        /// testing.
        /// </summary>
        private Point _mouseDown = Point.Empty;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            using (Font f = new Font("Tahoma", 16, FontStyle.Bold))
            using (StringFormat format = new StringFormat())
            {
                format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Center;

                foreach (var button in _Buttons)
                {
                    if (!_mouseDown.IsEmpty && button.rect.Contains(_mouseDown))
                        e.Graphics.DrawBox(button.rect, Color.Orange, Color.DimGray, 4, 2);
                    else
                        e.Graphics.DrawBox(button.rect, Color.WhiteSmoke, Color.DimGray, 4, 2);

                    e.Graphics.DrawString(button.Caption, f, Brushes.Black, button.rect, format);
                }
            }
        }

        protected override void OnResize(EventArgs e)
        {
            // The grid is rebuilt before the base handler runs, so the repaint from ResizeRedraw
            // uses the new cell sizes.
            InitButtons();
            base.OnResize(e);
        }

        public Control SendKeysTo
        {
            get { return _SendKeysTo; }
            set { _SendKeysTo = value; }
        }
    }
}
