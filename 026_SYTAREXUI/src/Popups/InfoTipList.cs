/*
 * Draws a list of InfoTipItem rows as popup content: caption on the left, value right-aligned in
 * its own column, unit at the right edge, and a copy button in the bottom-right corner. Callers
 * add items and then call DoLayout, which measures the text and fixes the control's size. Painting
 * relies on the column widths DoLayout stores, so rows added later may be clipped until DoLayout
 * runs again. Mouse handlers track hover and press over the copy button, and a release over it
 * copies every row to the clipboard.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Text;
using SYTAREX.Services;
using SYTAREX.UI.Toolstrip;
using SYTAREX.UI.Services;
using SYTAREX.UI.Properties;


namespace SYTAREX.UI.Popups
{

    public class InfoTipList : PopupContentControl
    {
        /// <summary>
        /// Height of each row, and also the side length of the square copy button.
        /// </summary>
        private const int CELL_HEIGHT = 20;
        private const int PAD = 2;
        /// <summary>
        /// Fixed width of the unit column at the right edge.
        /// </summary>
        private const int UNIT_WIDTH = 40;
        Bitmap bmpCopy = Resources.EditCopy;
        /// <summary>
        /// The caption and value column widths are set by DoLayout and read by OnPaint.
        /// </summary>
        int _captionWidth;
        bool _isMouseDown;
        /// <summary>
        /// Point.Empty (0,0) stands for "not hovering": the copy button sits at the bottom-right
        /// corner, so the origin lies outside it at any size DoLayout produces.
        /// </summary>
        Point _ptMouse = Point.Empty;
        int _valueWidth;
        List<InfoTipItem> items = new List<InfoTipItem>();

        public InfoTipList()
        {
            // Owner-drawn and double-buffered; ResizeRedraw repaints the whole control whenever
            // its size changes.
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw | ControlStyles.DoubleBuffer | ControlStyles.SupportsTransparentBackColor, true);

            Font = StandardUI.GetStandardFont(FontStyle.Bold, 10f);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && bmpCopy != null)
            {
                bmpCopy.Dispose();
                bmpCopy = null;
            }
            base.Dispose(disposing);
        }

        public void AddItem(string Caption, string Value, Bitmap Image = null)
        {
            items.Add(new InfoTipItem(Caption, Value, Image));
        }

        public void AddItem(string Caption, float Value, UnitModes Units, UnitsSystems System = UnitsSystems.Metric, Bitmap Image = null)
        {
            items.Add(new InfoTipItem(Caption, Value, Units, System, Image));
        }

        public void Clear()
        {
            items.Clear();
        }

        /// <summary>
        /// Each column starts at a minimum width, is widened to fit its widest measured text, and
        /// then gets 8 px of padding. The height adds 26 px below the rows for the copy button. For
        /// example, 3 rows with a widest caption of 90 px and all values narrower than 70 px give a
        /// width of 98+78+40+4 = 220 and a height of 3*20+26 = 86.
        /// </summary>
        public void DoLayout()
        {
            _captionWidth = 50;
            _valueWidth = 70;

            int w, h;
            // Reading Handle creates the window handle if it does not exist yet, so this can run
            // before the control is shown.
            using (Graphics g = Graphics.FromHwnd(Handle))
            {
                foreach (InfoTipItem itm in items)
                {
                    SizeF sz = g.MeasureString(itm.Caption, Font);
                    if (sz.Width > _captionWidth)
                    {
                        _captionWidth = (int) sz.Width;
                    }

                    sz = g.MeasureString(itm.ValueString, Font);
                    if (sz.Width > _valueWidth)
                    {
                        _valueWidth = (int) sz.Width;
                    }
                }

                _captionWidth += 8;
                _valueWidth += 8;

                w = _captionWidth + _valueWidth + UNIT_WIDTH + 4;
                h = items.Count * CELL_HEIGHT + 26;

                // Pinning minimum and maximum to the same size keeps the host from resizing the
                // control.
                MinimumSize = MaximumSize = new Size(w, h);

                Size = new Size(w, h);
            }
        }

        /// <summary>
        /// Writes one "caption = value unit" line per row. A string row's null unit concatenates as
        /// empty, leaving a trailing space.
        /// </summary>
        private void CopyTipToClipboard()
        {
            StringBuilder text = new StringBuilder();
            foreach (InfoTipItem itm in items)
            {
                text.AppendLine(itm.Caption + " = " + itm.ValueString + " " + itm.UnitString);
            }
            Clipboard.Clear();
            Clipboard.SetText(text.ToString());
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            // The pressed look is armed only when the press starts on the copy button.
            if (RectCopyButton().Contains(e.Location))
            {
                _isMouseDown = true;
                Invalidate();
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _ptMouse = Point.Empty;
            _isMouseDown = false;
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            _ptMouse = e.Location;
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // Copying depends only on where the button is released, not on where the press began.
            _isMouseDown = false;
            if (RectCopyButton().Contains(e.Location))
            {
                CopyTipToClipboard();
            }
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;

            g.FillRectangle(Brushes.White, ClientRectangle);

            // The row rectangle starts PAD pixels in from the corner and spans the interior width.
            RectangleF rc = new Rectangle(PAD, PAD, Width - 4, CELL_HEIGHT);
            using (StringFormat sf = new StringFormat())
            {
                sf.LineAlignment = StringAlignment.Center;
                foreach (InfoTipItem itm in items)
                {
                    sf.Alignment = StringAlignment.Near;
                    g.DrawString(itm.Caption, Font, Brushes.DimGray, rc, sf);

                    // The unit is drawn in the last UNIT_WIDTH pixels of the row, still
                    // left-aligned because the alignment is switched to Far only after this call.
                    RectangleF rc2 = new RectangleF(rc.Right - UNIT_WIDTH, rc.Y, UNIT_WIDTH, CELL_HEIGHT);
                    g.DrawString(itm.UnitString, Font, Brushes.DimGray, rc2, sf);
                    sf.Alignment = StringAlignment.Far;

                    // The value column begins right after the caption column and is right-aligned.
                    rc2 = new RectangleF(rc.X + _captionWidth, rc.Y, _valueWidth, CELL_HEIGHT);
                    g.DrawString(itm.ValueString, Font, Brushes.Black, rc2, sf);

                    // The vertical separator at the value column's left edge reaches PAD pixels
                    // above the row so it meets the previous row's line.
                    g.DrawLine(Pens.Gray, rc2.X, rc2.Y - PAD, rc2.X, rc2.Bottom);
                    g.DrawLine(Pens.Gainsboro, 0, rc.Bottom, rc.Right + PAD, rc.Bottom);

                    rc.Y += CELL_HEIGHT;
                }

                // bottom line
                g.DrawLine(Pens.Gray, 0, rc.Y, rc.Right, rc.Y);
            }

            Rectangle rcButton = RectCopyButton();
            // The button is highlighted only while the mouse is over it; the pressed colours also
            // need a press that began on the button.
            if (rcButton.Contains(_ptMouse))
            {
                if (_isMouseDown)
                {
                    PlasticGradientRenderer.DrawGradientRectangle(g, rcButton, PlasticGradientRenderer.ColorsPressed, ButtonBorders.Full);
                }
                else
                {
                    PlasticGradientRenderer.DrawGradientRectangle(g, rcButton, PlasticGradientRenderer.ColorsSelected, ButtonBorders.Full);
                }
            }
            // The icon is always drawn, whether or not the button is highlighted, inset by PAD.
            g.DrawImage(bmpCopy, rcButton.X + PAD, rcButton.Y + PAD);

            // Borders

            g.DrawRectangle(Pens.Black, 0, 0, Width - 1, Height - 1);
        }

        private Rectangle RectCopyButton()
        {
            // Computed from the current Width and Height, so the 20x20 square stays PAD pixels
            // from the bottom-right corner after any resize.
            return new Rectangle(Width - CELL_HEIGHT - PAD, Height - CELL_HEIGHT - PAD, CELL_HEIGHT, CELL_HEIGHT);
        }
    }
}
