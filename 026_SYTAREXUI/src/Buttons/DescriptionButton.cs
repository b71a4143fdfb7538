/*
 * Provides a button-like control that paints a background chosen by its state, an optional glyph,
 * a bold caption and a smaller description line, plus a designer that outlines the control with a
 * dashed border at design time. Mouse enter, leave, down and up only set two flags and repaint.
 * OnPaint combines those flags with Enabled, Checked and ShowBackground to choose the background.
 * Layout is a single pass over a shrinking rectangle: the glyph is drawn and the rectangle moved
 * past it, then the caption is drawn, measured and the rectangle moved below it for the
 * description. CaptionPosition chooses between a side-by-side and a stacked layout.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.Drawing.Drawing2D;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Toolstrip;

namespace SYTAREX.UI.Buttons
{
    [DefaultEvent("Click")]
    [Designer(typeof(sytarexPlasticDescriptionButtonDesigner))]
    public class DescriptionButton : Control, IComponent, IDisposable
    {
        /// <summary>
        /// Right puts the glyph at the left with the text beside it. Bottom centres the glyph
        /// horizontally above centred text.
        /// </summary>
        public enum CaptionPositions
        {
            Right,
            Bottom,
        }

        /// <summary>
        /// Read only by the Right layout. Center centres the glyph vertically in the padded area,
        /// and Top aligns it with the top padding.
        /// </summary>
        public enum ImagePositions
        {
            Top,
            Center,
        }


        /// <summary>
        /// Gap in pixels between the glyph and the text, exposed as CaptionPadding.
        /// </summary>
        private int _glyphOffset = 4;
        private string _strDescription = "Description";
        private bool _blnChecked = false;
        private bool _blnShowBackground;
        private Image _glyph;
        private ImagePositions _imagePosition = ImagePositions.Center;
        private CaptionPositions _CaptionPosition;
        /// <summary>
        /// Set for any mouse button. The pressed look is drawn only while _isMouseOver is also
        /// true.
        /// </summary>
        private bool _isMouseDown = false;
        private bool _isMouseOver = false;

        public DescriptionButton()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);

            // Default settings
            Font = StandardUI.GetStandardFont(FontStyle.Regular, 9);
            ForeColor = Color.FromArgb(64, 64, 64);

            // Default design
            MinimumSize = new Size(24, 22);
            Name = "sytarexPlasticDescriptionButton";
            Size = new Size(24, 22);
        }


        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics graphics = e.Graphics;
            graphics.SmoothingMode = SmoothingMode.AntiAlias;

            Rectangle rec = ClientRectangle;
            // The narrowed rectangle is used for the DrawBox outlines and for the text layout,
            // while the gradient calls use the full ClientRectangle.
            rec.Width--;

            // When enabled, backgrounds are chosen in this order: hovered and pressed (with a
            // separate look when checked), hovered, checked, then ShowBackground. When disabled,
            // only ShowBackground produces a background here.
            if (Enabled)
            {
                if (_isMouseOver)
                {
                    if (_isMouseDown)
                    {
                        if (_blnChecked)
                        {
                            PlasticGradientRenderer.DrawGradientRectangle(graphics, this.ClientRectangle, PlasticGradientRenderer.ColorsCheckPress, ButtonBorders.Full);
                        }
                        else
                        {
                            PlasticGradientRenderer.DrawGradientRectangle(graphics, this.ClientRectangle, PlasticGradientRenderer.ColorsPressed, ButtonBorders.Full);
                        }
                    }
                    else
                    {
                        PlasticGradientRenderer.DrawGradientRectangle(graphics, this.ClientRectangle, PlasticGradientRenderer.ColorsSelected, ButtonBorders.Full);
                    }
                }
                else if (_blnChecked)
                {
                    graphics.DrawBox(rec, Color.FromArgb(255, 248, 181), Color.FromArgb(192, 168, 119), 2f, 1f);
                }
                else if (_blnShowBackground)
                {
                    graphics.DrawBox(rec, Color.FromArgb(249, 249, 249), Color.FromArgb(183, 183, 182), 2f, 1f);
                }
            }
            else if (_blnShowBackground)
            {
                PlasticGradientRenderer.DrawGradientRectangle(graphics, this.ClientRectangle, PlasticGradientRenderer.ColorsDisabled, ButtonBorders.Full);
            }

            // Disabled text is dim grey over a background and silver without one.
            Brush br = Brushes.Black;
            if (!Enabled)
            {
                if (_blnShowBackground)
                {
                    br = Brushes.DimGray;
                }
                else
                {
                    br = Brushes.Silver;
                }
            }

            using (StringFormat format = new StringFormat())
            {
                if (_CaptionPosition == CaptionPositions.Right)
                {
                    // Exceptions thrown while drawing the glyph are caught and ignored, so the
                    // caption and description are still drawn.
                    try
                    {
                        // Four pixels of padding on every side. For the default 24 by 22 size, rec
                        // becomes 15 by 14 at (4,4).
                        rec.Inflate(-4, -4);

                        if (_glyph != null)
                        {
                            int iy;

                            if (_imagePosition == ImagePositions.Center)
                            {
                                // For example, rec.Y 4, height 14 and a 16-pixel glyph give iy = 7
                                // - 8 + 4 = 3, so a glyph taller than rec extends into the
                                // padding.
                                iy = (rec.Height / 2) - (_glyph.Height / 2) + rec.Y;
                            }
                            else
                            {
                                iy = rec.Y;
                            }

                            if (Enabled)
                            {
                                graphics.DrawImage(_glyph, rec.X, iy);
                            }
                            else
                            {
                                ControlPaint.DrawImageDisabled(graphics, _glyph, rec.X, iy, Color.Gray);
                            }

                            // The text starts after the glyph plus the gap. A 16-pixel glyph with
                            // gap 4 moves rec.X right by 20 and reduces its width by 20.
                            rec.X += _glyph.Width + _glyphOffset;
                            rec.Width -= (_glyph.Width + _glyphOffset);
                        }
                    }
                    catch
                    {
                    }

                    // The caption uses the control font one size unit larger and bold. Measuring
                    // it within the same rectangle size gives its wrapped height, so the
                    // description starts right below it.
                    using (Font fntDescription = new Font(Font.Name, Font.Size + 1, FontStyle.Bold))
                    {
                        graphics.DrawString(Text, fntDescription, br, rec, format);

                        // Measure the text height
                        SizeF sz = graphics.MeasureString(Text, fntDescription, rec.Size, format);
                        rec.Y += (int)sz.Height;
                        rec.Height -= (int)sz.Height;
                    }

                    graphics.DrawString(_strDescription, Font, br, rec, format);
                }
                else
                {
                    try
                    {
                        // Only vertical padding is applied, because the glyph and the text are
                        // centred across the full width.
                        rec.Inflate(0, -4);

                        if (_glyph != null)
                        {
                            int iy;
                            iy = rec.Top;

                            // With no caption, the glyph is centred vertically in the whole
                            // control instead of sitting under the top padding.
                            if (string.IsNullOrEmpty(Text))
                            {
                                iy = (Height / 2) - (_glyph.Height / 2);
                            }

                            // Centred on the full control width, not on rec.
                            int ix = (Width / 2) - (_glyph.Width / 2);

                            if (Enabled)
                            {
                                graphics.DrawImage(_glyph, ix, iy);
                            }
                            else
                            {
                                ControlPaint.DrawImageDisabled(graphics, _glyph, ix, iy, Color.Silver);
                            }

                            // The text area moves below the glyph even when the glyph was centred
                            // because the caption is empty.
                            rec.Y += _glyph.Height + _glyphOffset;
                            rec.Height -= (_glyph.Height + _glyphOffset);
                        }
                    }
                    catch
                    {
                    }

                    // In the stacked layout both the caption and the description are centred
                    // horizontally.
                    format.Alignment = StringAlignment.Center;

                    using (Font fntDescription = new Font(Font.Name, Font.Size + 1, FontStyle.Bold))
                    {
                        graphics.DrawString(Text, fntDescription, br, rec, format);

                        // Measure the text height
                        SizeF sz = graphics.MeasureString(Text, fntDescription, rec.Size, format);
                        rec.Y += (int)sz.Height;
                        rec.Height -= (int)sz.Height;
                    }

                    graphics.DrawString(_strDescription, Font, br, rec, format);
                }
            }
        }

        public Image Image
        {
            get
            {
                return _glyph;
            }
            set
            {
                _glyph = value;
                Invalidate();
            }
        }

        public ImagePositions ImagePosition
        {
            get
            {
                return _imagePosition;
            }
            set
            {
                _imagePosition = value;
                Invalidate();
            }
        }

        public string Description
        {
            get
            {
                return _strDescription;
            }
            set
            {
                _strDescription = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Shadows the base Enabled to add a repaint. Code that sets Enabled through a Control
        /// reference calls the base property and skips this Invalidate.
        /// </summary>
        public new bool Enabled
        {
            get
            {
                return base.Enabled;
            }
            set
            {
                base.Enabled = value;
                Invalidate();
            }
        }

        public CaptionPositions CaptionPosition
        {
            get
            {
                return _CaptionPosition;
            }
            set
            {
                _CaptionPosition = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Changed only through this setter. Clicks do not toggle it in this class.
        /// </summary>
        public bool Checked
        {
            get
            {
                return _blnChecked;
            }
            set
            {
                _blnChecked = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Shadows the base Text to add a repaint, with the same limit as Enabled when set through
        /// a Control reference.
        /// </summary>
        public new string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
                Invalidate();
            }
        }

        public bool ShowBackground
        {
            get
            {
                return _blnShowBackground;
            }
            set
            {
                _blnShowBackground = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Sets only the gap between the glyph and the text. The outer padding stays 4 pixels.
        /// </summary>
        public int CaptionPadding
        {
            get
            {
                return _glyphOffset;
            }
            set
            {
                _glyphOffset = value;
                this.Invalidate();
            }
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            this._isMouseOver = true;
            this.Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            this._isMouseOver = false;
            this.Invalidate();
        }

        /// <summary>
        /// Repaints on every press, although the pressed look only appears while the pointer is
        /// over the control.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            this._isMouseDown = true;
            this.Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            this._isMouseDown = false;
            this.Invalidate();
        }

    }

    /// <summary>
    /// Designer that draws a dashed grey outline on the design surface, so the control's bounds
    /// show even when it paints no background.
    /// </summary>
    internal class sytarexPlasticDescriptionButtonDesigner : System.Windows.Forms.Design.ControlDesigner
    {
        /// <summary>
        /// Set by Initialize, and read by OnPaintAdornments for the outline size.
        /// </summary>
        private Control objControl;

        protected override void OnPaintAdornments(PaintEventArgs e)
        {
            base.OnPaintAdornments(e);

            // Exceptions while drawing the outline are caught and ignored.
            try
            {
                Graphics g = e.Graphics;

                using (Pen pen = new Pen(Color.Gray, 1))
                {
                    pen.DashStyle = DashStyle.Dash;
                    // Subtracting one from width and height keeps the one-pixel outline inside the
                    // control's bounds.
                    g.DrawRectangle(pen, 0, 0, objControl.Width - 1, objControl.Height - 1);
                }
            }
            catch
            {
            }
        }

        public override void Initialize(IComponent component)
        {
            base.Initialize(component);
            // The cast relies on the designer being attached to a Control, which the Designer
            // attribute on DescriptionButton provides.
            objControl = (Control)component;
        }
    }
}
