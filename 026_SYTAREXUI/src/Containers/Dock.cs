/*
 * Paints a header-style container control that is docked to the top by default and hosts child
 * controls. Painting draws either a stretched plastic bitmap or a vertical two-color gradient with
 * optional separator lines, then an optional image, a bold title and the Text beneath it. Every
 * appearance property stores its value and calls Invalidate, so OnPaint always reads current field
 * values. LayoutTools is called separately to line up left-anchored ToolButton children from left
 * to right.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Buttons;
using SYTAREX.UI.Properties;
using System.ComponentModel.Design;
using System.ComponentModel;

namespace SYTAREX.UI.Containers
{
    /// <summary>
    /// ParentControlDesigner lets child controls be dropped onto this control in the forms
    /// designer.
    /// </summary>
    [Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design", typeof(IDesigner))]
    public class Dock : Control
    {
        /// <summary>
        /// ContainerControl lets the control hold children, and ResizeRedraw forces a full repaint
        /// after each resize, which the stretched background and gradient need.
        /// </summary>
        public Dock()
        {
            SetStyle(ControlStyles.ContainerControl | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            // default
            InitializeComponent();
        }
        private bool _showTopBorder;



        private bool _blnShowSeperator = true;
        private Color _colorFrom = Color.FromArgb(241, 241, 241);
        private Color _colorTo = Color.FromArgb(241, 241, 241);
        private bool _blnLookPlastic;
        private string _title = string.Empty;
        private Image _image;

        /// <summary>
        /// this.Dock refers to the inherited DockStyle property, not to the class of the same name.
        /// </summary>
        private void InitializeComponent()
        {
            SuspendLayout();
            DoubleBuffered = true;
            Name = "sytarexMetalDock";
            Size = new Size(269, 68);
            this.Dock = DockStyle.Top;
            ResumeLayout(false);
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            try
            {
                var g = e.Graphics;
                Rectangle inner;
                // With the plastic look, the gradient colors, ShowSeperator and TopBorder have no
                // effect.
                if (_blnLookPlastic)
                {
                    var img = Resources.PlasticDockBG;
                    // Only a 1×88 pixel column of the resource is read, and it is stretched to the
                    // full width and height.
                    g.DrawImage(img, new Rectangle(0, 0, Width, Height), new Rectangle(0, 0, 1, 88), GraphicsUnit.Pixel);
                    g.DrawLine(Pens.SlateGray, 0, 0, Width, 0);
                    g.DrawLine(Pens.SlateGray, 0, Height - 1, Width, Height - 1);
                }
                else
                {
                    var outter = new Rectangle(0, 0, Width, Height);
                    // When ColorFrom equals ColorTo, as with both defaults of 241, 241, 241, this
                    // fills a flat color. This brush and the text brushes are disposed after drawing.
                    using var BG = new LinearGradientBrush(outter, _colorFrom, _colorTo, LinearGradientMode.Vertical);
                    e.Graphics.FillRectangle(BG, outter);
                    // Separator lines are drawn only for Top or Bottom docking; with any other
                    // DockStyle, no line is drawn.
                    if (_blnShowSeperator)
                    {
                        if (this.Dock == DockStyle.Top)
                        {
                            g.DrawLine(Pens.Black, 0, outter.Height - 1, outter.Width, outter.Height - 1);
                            if (_showTopBorder)
                                g.DrawLine(Pens.Black, 0, 0, outter.Width, 0);
                        }
                        else if (this.Dock == DockStyle.Bottom)
                            g.DrawLine(Pens.Black, 0, 0, outter.Width, 0);
                    }
                }

                // Content is laid out inside the client area inset by 4 pixels on each side, and
                // each drawn element shrinks this rectangle for the next.
                inner = ClientRectangle;
                inner.Inflate(-4, -4);
                if (Image is not null)
                {
                    g.DrawImage(Image, 2, 2);
                    // The image is drawn at (2,2), and text starts after its width plus 4 pixels.
                    inner = inner.NudgeLeftSide(Image.Width + 4);
                }

                if (!string.IsNullOrEmpty(_title))
                {
                    // The title uses the control font, bold and one point larger; for example, a
                    // 8.25 pt font gives a 9.25 pt title.
                    using (var fnt = new Font(Font.Name, Font.Size + 1, FontStyle.Bold))
                    using (var br = new SolidBrush(ForeColor))
                    {
                        g.DrawString(_title, fnt, br, inner);
                        var sz = g.MeasureString(_title, fnt);
                        // Moving the rectangle down by the measured title height places Text on
                        // the lines below the title.
                        inner = inner.NudgeTopDown((int)sz.Height);
                    }
                }

                if (!string.IsNullOrEmpty(Text))
                    using (var br = new SolidBrush(ForeColor))
                        g.DrawString(Text, Font, br, inner);
            }
            catch
            {
            }
        }
        /// <summary>
        /// Buttons are ordered by their current Left. The first is moved so that its left gap
        /// equals its top gap, and each later one is placed relative to the previous one through
        /// Position. Buttons anchored right are left untouched. Two buttons with the same Left make
        /// SortedList.Add throw.
        /// </summary>
        public void LayoutTools()
        {
            ToolButton last = null;
            ToolButton t;
            var toolButtons = new SortedList<int, ToolButton>();
            foreach (Control c in Controls)
            {
                if (c is ToolButton && (c.Anchor & AnchorStyles.Right) != AnchorStyles.Right)
                {
                    t = (ToolButton)c;
                    toolButtons.Add(t.Left, t);
                }
            }

            foreach (var iT in toolButtons.Values)
            {
                t = iT;
                if (last is null)
                    t.Left = t.Top;
                else
                    t.Position(last);
                last = t;
            }
        }

        public System.Drawing.Color ColorFrom
        {
            get
            {
                return _colorFrom;
            }

            set
            {
                _colorFrom = value;
                Invalidate();
            }
        }

        public bool Plastic
        {
            get
            {
                return _blnLookPlastic;
            }

            set
            {
                _blnLookPlastic = value;
                Invalidate();
            }
        }

        public string Title
        {
            get
            {
                return _title;
            }

            set
            {
                _title = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Overridden so that changing Text repaints the control; the text is drawn beneath the
        /// title.
        /// </summary>
        [DefaultValue("")]
        public override string Text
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

        public System.Drawing.Color ColorTo
        {
            get
            {
                return _colorTo;
            }

            set
            {
                _colorTo = value;
                Invalidate();
            }
        }

        public bool ShowSeperator
        {
            get
            {
                return _blnShowSeperator;
            }

            set
            {
                _blnShowSeperator = value;
                Invalidate();
            }
        }

        public Image Image
        {
            get
            {
                return _image;
            }

            set
            {
                _image = value;
                Invalidate();
            }
        }

        /// <summary>
        /// The top border is drawn only when Plastic is false, ShowSeperator is true and the
        /// control is docked to the top.
        /// </summary>
        public bool TopBorder
        {
            get
            {
                return _showTopBorder;
            }

            set
            {
                _showTopBorder = value;
                Invalidate();
            }
        }
    }
}
