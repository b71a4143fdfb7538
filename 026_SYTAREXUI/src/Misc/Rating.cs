/*
 * A five-position rating control that draws the Star string for each position up to Value and the
 * Dot string for the rest. Each position fills a cell sized to the larger of the two strings'
 * measured sizes, cached in _sizeMax. The size is remeasured when the handle is created, when the
 * font changes after that, and whenever Dot, Star or Value is set. Pressing or dragging with the
 * left button sets Value from the pointer's x position.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Misc
{
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Misc\Rating\Rating.toolbox.png")]

    public class Rating : UserControl
    {
        private string _chrDot = "\x0096";
        private int _intValue;
        private string _chrStar = "\x00ea";
        private SizeF _sizeMax;
        private System.ComponentModel.IContainer components;

        public Rating()
            : base()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.OptimizedDoubleBuffer, true);
            InitializeComponent();
        }

        /// <summary>
        /// Width and height are each taken as the larger of the two strings' values, so either
        /// glyph fits a cell.
        /// </summary>
        private void UpdateMaxCharSize()
        {
            using (Graphics g = CreateGraphics())
            {
                SizeF szStar = g.MeasureString(_chrStar, Font);
                SizeF szDot = g.MeasureString(_chrDot, Font);
                _sizeMax = szStar;
                if (szDot.Width > _sizeMax.Width)
                {
                    _sizeMax.Width = szDot.Width;
                }
                if (szDot.Height > _sizeMax.Height)
                {
                    _sizeMax.Height = szDot.Height;
                }
            }
            Invalidate();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            UpdateMaxCharSize();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            // CreateGraphics needs a window handle, so before one exists the measuring is left to
            // OnHandleCreated.
            if (IsHandleCreated)
            {
                UpdateMaxCharSize();
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            SetValueAt(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            SetValueAt(e);
        }

        private void SetValueAt(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                // Position n is reached once the pointer is a quarter of the way into cell n. With
                // a 20-pixel cell, x = 4 gives (4 + 15) / 20 = 0, x = 5 gives 1 and x = 25 gives
                // 2. Points right of the fifth cell give values above 5.
                _intValue = (int)((e.X + _sizeMax.Width * 0.75f) / _sizeMax.Width);
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics gfx = e.Graphics;
            string strElement;

            using (StringFormat fmt = new StringFormat())
            using (SolidBrush brush = new SolidBrush(ForeColor))
            {
                fmt.Alignment = StringAlignment.Center;
                for (int i = 1; i < 6; i++)
                {
                    if (_intValue >= i)
                    {
                        strElement = _chrStar;
                    }
                    else
                    {
                        strElement = _chrDot;
                    }
                    // The x passed is the cell centre, (i - 1) * width + width / 2, which the
                    // Center alignment turns into a glyph centred in its cell.
                    gfx.DrawString(strElement,
                        Font,
                        brush,
                        (i - 1) * _sizeMax.Width + _sizeMax.Width / 2,
                        0,
                        fmt);
                }
            }
        }

        public string Dot
        {
            get
            {
                return _chrDot;
            }
            set
            {
                _chrDot = value;
                UpdateMaxCharSize();
            }
        }

        public string Star
        {
            get
            {
                return _chrStar;
            }
            set
            {
                _chrStar = value;
                UpdateMaxCharSize();
            }
        }

        public int Value
        {
            get
            {
                return _intValue;
            }
            set
            {
                // Stored without clamping: 5 or more shows five stars, and 0 or less shows only
                // dots.
                _intValue = value;
                UpdateMaxCharSize();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The default Font is a symbol font, so the Dot and Star strings are drawn as that font's
        /// glyphs.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // Rating
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Wingdings 2", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(2)));
            this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.Name = "Rating";
            this.Size = new System.Drawing.Size(288, 42);
            this.ResumeLayout(false);

        }
    }
}
