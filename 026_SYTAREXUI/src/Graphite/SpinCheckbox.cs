/*
 * Draws a fixed-height checkbox with its caption on the left, an optional bitmap beside the
 * caption, and the box glyph just to the right of the caption area. RectCaption is the one layout
 * source: painting places the glyph at its right edge, and RectCheckBox derives the clickable area
 * from it, so changing the caption width or the image moves both together. The mouse handlers
 * track hover and press over that area only. A press that began inside the box toggles the state
 * on release and raises Changed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;

using SYTAREX.UI;

namespace SYTAREX.UI.Graphite
{
	[DefaultEvent("Changed")]
	public class SpinCheckbox : Control
	{
	
		public delegate void ChangeVaidationHandler(object sender, ValidationEventArgs cancelEventArgs);
		/// <summary>
		/// Carries the old and new values plus a settable Cancel flag, which starts false.
		/// </summary>
		public class ValidationEventArgs
		{
            public ValidationEventArgs(float OldValue, float NewValue)
			{
				_oldValue = OldValue;
				_newValue = NewValue;
                this.Cancel = false;
			}

			private bool _cancel;
			public bool Cancel
			{
				get
				{
					return _cancel;
				}
				set
				{
					_cancel = value;
				}
			}

			private float _newValue;
			public float NewValue
			{
				get
				{
					return _newValue;
				}
			}

			private float _oldValue;
			public float OldValue
			{
				get
				{
					return _oldValue;
				}
			}
		}

		/// <summary>
		/// Left gives near-aligned caption text and shifts the caption past the image; any other
		/// value aligns the caption text to the far edge.
		/// </summary>
		CaptionAlignments _CaptionAlignment;
		private bool _isChecked;
        private bool _mouseOver;
        private bool _mouseDown;
		/// <summary>
		/// Width of the caption area in pixels; with no image the checkbox glyph begins at 3 plus
		/// this width.
		/// </summary>
		private int _intCaptionWidth = 100;
        private Bitmap _bmpImage;

        public SpinCheckbox()
            : base()
		{
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);

            // Equal minimum and maximum heights lock the control at 15 pixels tall while leaving
            // the width free.
            this.MinimumSize = new Size(80, 15);
            this.MaximumSize = new Size(99100, 15);
		}

		/// <summary>
		/// Starts at (3, 0, CaptionWidth, 15) and gives up the image width to the image; with Left
		/// alignment it also moves past the image. Example: width 100 with a 16 pixel image and
		/// Left gives X 19, width 84 and right edge 103, the same right edge as with no image. With
		/// any other alignment the right edge moves in to 87.
		/// </summary>
		private Rectangle RectCaption
		{
			get
			{
                Rectangle r = new Rectangle(3, 0, _intCaptionWidth, 15);
                if (_bmpImage != null)
                {
                    r.Width -= _bmpImage.Width;
                    if (_CaptionAlignment == CaptionAlignments.Left)
                    {
                        r.X += _bmpImage.Width;
                    }
                }
                return r;
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
		
            Rectangle r;
            if (_bmpImage != null)
            {
                int imgX = 0;
                if (_CaptionAlignment == CaptionAlignments.Left)
                {
                    imgX = 0;
                }
                if (Enabled)
                {
                    g.DrawImage(_bmpImage, imgX, 0);
                }
                else
                {
                    ControlPaint.DrawImageDisabled(g, _bmpImage, imgX, 0, Color.Gray);
                }
            }
            // The caption rectangle is taken after the image is drawn and reused below, so the
            // glyph always starts at the caption's right edge.
            r = RectCaption;
            using (StringFormat sf = new StringFormat())
            {
                if (_CaptionAlignment == CaptionAlignments.Left)
                {
                    sf.Alignment = StringAlignment.Near;
                }
                else
                {
                    sf.Alignment = StringAlignment.Far;
                }
                if (Enabled)
                {
                    g.DrawString(Text, this.Font, Brushes.Black, r, sf);
                }
                else
                {
                    g.DrawString(Text, this.Font, Brushes.DimGray, r, sf);
                }
            }
            // Six glyphs cover checked or unchecked crossed with pressed, hovered or idle; pressed
            // wins over hovered.
            if (Checked)
            {
                if (_mouseDown)
                {
                    g.DrawImage(Properties.Resources.CheckBoxCheckedDown, r.Right, r.Top);
                }
                else if (_mouseOver)
                {
                    g.DrawImage(Properties.Resources.CheckBoxCheckedOver, r.Right, r.Top);
                }
                else
                {
                    g.DrawImage(Properties.Resources.CheckBoxChecked, r.Right, r.Top);
                }
            }
            else
            {
                if (_mouseDown)
                {
                    g.DrawImage(Properties.Resources.CheckBoxUnCheckedDown, r.Right, r.Top);
                }
                else if (_mouseOver)
                {
                    g.DrawImage(Properties.Resources.CheckBoxUnCheckedOver, r.Right, r.Top);
                }
                else
                {
                    g.DrawImage(Properties.Resources.CheckBoxUnChecked, r.Right, r.Top);
                }
            }

        }



		/// <summary>
		/// Setting this in code only stores the value and repaints; Changed is raised only by the
		/// mouse toggle in OnMouseUp.
		/// </summary>
		public bool Checked
		{
			get
			{
				return this._isChecked;
			}
			set
			{
				this._isChecked = value;
                this.Invalidate();
			}
		}

		public event EventHandler Changed;

        public Bitmap Image
		{
			get
			{
                return this._bmpImage;
			}
			set
			{
                if (this._bmpImage == value)
				{
					return;
				}
                this._bmpImage = value;
				this.Invalidate();
			}
		}

		public bool FillVisible
		{
			get
			{
				return true;
			}
			set
			{
			}
		}

		 [EditorBrowsable(EditorBrowsableState.Always),
		Browsable(true),
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
		Bindable(true)]
        public override string Text
        {
            get { return base.Text; }
            set
            {
                if (this.Text == value)
                {
                    return;
                }
                base.Text = value;
                this.Invalidate();
            }
        }

		public CaptionAlignments CaptionAlignment
		{
			get
			{
				return this._CaptionAlignment;
			}
			set
			{
				if (this._CaptionAlignment == value)
				{
					return;
				}
				this._CaptionAlignment = value;
				this.Invalidate();
			}
		}

		public int CaptionWidth
		{
			get
			{
				return this._intCaptionWidth;
			}
			set
			{
				if (this._intCaptionWidth == value)
				{
					return;
				}
				this._intCaptionWidth = value;
				this.Invalidate();
			}
		}

        /// <summary>
        /// Hover counts only over the glyph area, and SetMouseOver repaints only when that state
        /// flips, so moving within the caption causes no redraws.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            SetMouseOver(this.RectCheckBox().Contains(e.Location));
        }

        protected override void OnLeave(EventArgs e)
        {
            SetMouseOver(false);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            SetMouseOver(false);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // A press outside the glyph clears the pressed state, so it cannot toggle on release.
            _mouseDown = this.RectCheckBox().Contains(e.Location);
            this.Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // The release point is not rechecked, so a press that started on the glyph toggles
            // even if the pointer left it before release. Changed receives null event arguments.
            if (_mouseDown)
            {
                this._isChecked = !this._isChecked;
                if (this.Changed != null)
                {
                    this.Changed(this, null);
                }
            }
            _mouseDown = false;
            Invalidate();
        }

        private void SetMouseOver(bool mouseOver)
        {
            if (this._mouseOver != mouseOver)
            {
                this._mouseOver = mouseOver;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Hit area at the caption's right edge, as wide as the caption height (15) and 16 tall.
        /// </summary>
        private Rectangle RectCheckBox()
        {
            Rectangle r = RectCaption;
            return new Rectangle(r.Right, r.Top,r.Height,16);
        }

	}
}
