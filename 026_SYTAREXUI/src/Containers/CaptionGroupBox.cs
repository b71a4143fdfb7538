/*
 * A user control that paints a styled caption header over a child-control area and can shrink to
 * its header bar and grow back. OnPaint picks one drawing routine from Style, reading Caption,
 * ClientColor, Glyph, BarHeight and DrawOptions; each of their setters calls Invalidate so a
 * change is repainted. Collapsed, Collapse, Expand and SetHeight share _intFullHeight and
 * _blnCollapsed to remember the height to restore while the control is shown at BarHeight.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Containers
{
	/// <summary>
	/// ParentControlDesigner lets child controls be dropped onto this control in the Windows Forms
	/// designer.
	/// </summary>
	[Designer(typeof(System.Windows.Forms.Design.ParentControlDesigner))]
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Graphite\GroupBox\GroupBox.toolbox.png")]
	public class CaptionGroupBox : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// Together with FIELD_FONT_SIZE, this sets the fixed bold caption font used only by the
        /// FormPageGroup style, whatever Font is set to.
        /// </summary>
        internal const string FIELD_FONT_NAME = "Tahoma";
        internal const float FIELD_FONT_SIZE = 9;

        private GroupBoxStyles _Style;
        /// <summary>
        /// The caller keeps ownership of this bitmap; Dispose here never releases it.
        /// </summary>
        private Bitmap _bmpGlyph;
        /// <summary>
        /// This is the height to restore on expand. It starts at 0, so Expand before any save sets
        /// Height to 0.
        /// </summary>
        private int _intFullHeight;

        private bool _blnCollapsed;

		/// <summary>
		/// ResizeRedraw repaints the whole control on resize, which the stretched headers need.
		/// OptimizedDoubleBuffer with AllPaintingInWmPaint reduces flicker, and
		/// SupportsTransparentBackColor allows a transparent BackColor.
		/// </summary>
		public CaptionGroupBox()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

            // Style Stuffs
            this.SetStyle ( ControlStyles.ContainerControl | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.SupportsTransparentBackColor | ControlStyles.OptimizedDoubleBuffer, true );
		}

        protected override void OnPaint(PaintEventArgs e)
        {
            // Each branch below draws only for its own style, so a Style value with no branch
            // paints nothing. Any exception is caught and discarded at the end, leaving whatever
            // was drawn before it.
            Graphics g = e.Graphics;
            try
            {
                if ( _Style == GroupBoxStyles.Metal )
                {
                    // western section
                    Bitmap bmpSource = Properties.Resources.MetalGroupBoxBG;
                    // The header is a three-slice image: a 6 px left cap, the 1 px column at
                    // source x=6 stretched to Width-12, and a 6 px right cap taken from source
                    // x=7..12.
                    g.DrawImage ( bmpSource, new Rectangle ( 0, 0, 6, 20 ), new Rectangle ( 0, 0, 6, 20 ), GraphicsUnit.Pixel );

                    // middle section
                    g.DrawImage ( bmpSource, new Rectangle ( 6, 0, Width - 12, 20 ), new Rectangle ( 6, 0, 1, 20 ), GraphicsUnit.Pixel );

                    // eastern section
                    g.DrawImage ( bmpSource, new Rectangle ( this.Width - 6, 0, 6, 20 ), new Rectangle ( 7, 0, 6, 20 ), GraphicsUnit.Pixel );
                    // The resource bitmap is released once the three slices are drawn, so it must
                    // not be used past this point.
                    bmpSource.Dispose();

                    // Paint the background
                    using ( Brush bBackground = new SolidBrush ( mclrBackground ) )
                        g.FillRectangle ( bBackground, 0, 20, Width, Height );
                    // The rectangle is drawn at Width-1 and Height-21 because DrawRectangle covers
                    // one extra pixel right and down. This keeps the border inside the client area
                    // under the 20 px header.
                    using ( Pen penBorder = new Pen ( Color.FromArgb ( 148, 148, 148 ) ) )
                        g.DrawRectangle ( penBorder, 0, 20, Width - 1, Height - 21 );

                    // Display the text
                    using ( SolidBrush brText = new SolidBrush ( ForeColor ) )
                        g.DrawString ( mstrCaption, Font, brText, 5, 4, StringFormat.GenericTypographic );
                }
                else if ( _Style == GroupBoxStyles.UnderlineCaption )
                {
                    // Display the text
                    g.DrawString ( mstrCaption, Font, new SolidBrush ( ForeColor ), 0, 0, StringFormat.GenericTypographic );
                    // The underline starts 4 px left of the caption's measured right edge and 4 px
                    // above its bottom. For example, a 60×14 caption gives a 1 px line from
                    // (56,10) to the right edge.
                    SizeF txSize = g.MeasureString ( mstrCaption, Font );
                    g.FillRectangle ( Brushes.SlateGray, ( txSize.Width - 4 ), txSize.Height - 4, Width, 1 );
                }
                else if ( _Style == GroupBoxStyles.Office2007 )
                {
                    // This is a flat 18 px band with a dark gray rule at y=18 just below it.
                    g.FillRectangle ( new SolidBrush ( Color.FromArgb ( 235, 235, 235 ) ), 0, 0, Width, 18 );
                    g.DrawLine ( Pens.DarkGray, 0, 18, Width, 18 );

                    // Display the text
                    g.DrawString ( mstrCaption, Font, new SolidBrush ( Color.FromArgb ( 76, 83, 92 ) ), 5, 2, StringFormat.GenericTypographic );
                    g.MeasureString ( mstrCaption, Font );
                }
                else if (_Style == GroupBoxStyles.Linked)
                {
                    // The 15 px strip is used both for the top edge and as the rectangle the bold
                    // caption is vertically centred in. Its width is Width-1 so the right edge
                    // lands on the last visible column.
                    Rectangle rect = new Rectangle(0, 0, Width - 1, 15);

                    e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                    
                    // TopStyleLinked only has an effect when DrawTopBorder is also set.
                    // DrawFlags.All does not include TopStyleLinked.
                    if ((_flagsDraw & DrawFlags.DrawTopBorder) == DrawFlags.DrawTopBorder)
                    {
                        if ((_flagsDraw & DrawFlags.TopStyleLinked) == DrawFlags.TopStyleLinked)
                        {
                            // rect.Width/2 is integer division before conversion. For Width 201,
                            // rect.Width is 200 and half is 100, so the V notch runs through x=95,
                            // 100 and 105 and dips 5 px.
                            float intHalfWidth = rect.Width / 2;
                            PointF[] points = { new PointF(rect.Left, rect.Top),
                                                new PointF(intHalfWidth - 5, rect.Top), 
                                                new PointF(intHalfWidth, rect.Top + 5), 
                                                new PointF(intHalfWidth + 5, rect.Top), 
                                                new PointF(rect.Right, rect.Top) };
                            e.Graphics.DrawLines(Pens.DimGray, points);

                            // The same polyline is drawn 1 px lower in white to give the dark edge
                            // a highlight.
                            PointF[] whitePoints = { new PointF(rect.Left, rect.Top + 1),
                                                    new PointF(intHalfWidth - 5, rect.Top + 1), 
                                                    new PointF(intHalfWidth, rect.Top + 5 + 1), 
                                                    new PointF(intHalfWidth + 5, rect.Top + 1), 
                                                    new PointF(rect.Right, rect.Top + 1) };
                            e.Graphics.DrawLines(Pens.White, whitePoints);
                        }
                        else
                        {
                            e.Graphics.DrawLine(Pens.DimGray, rect.Left, rect.Top, rect.Right, rect.Top);
                            e.Graphics.DrawLine(Pens.White, rect.Left, rect.Top + 1, rect.Right, rect.Top + 1);
                        }
                    }

                    // The side borders are always drawn full height in this style, at x=0 and
                    // x=Width-1. Only the top and bottom edges depend on DrawOptions.
                    e.Graphics.DrawLine(Pens.DimGray, 0, 0, 0, Height);
                    e.Graphics.DrawLine(Pens.DimGray, rect.Right, 0, rect.Right, Height);

                    if ((_flagsDraw & DrawFlags.DrawBottomBorder) == DrawFlags.DrawBottomBorder)
                    {
                        e.Graphics.DrawLine(Pens.DimGray, 0, Height - 1, Width, Height - 1);
                    }

                    using (StringFormat stringFormat = new StringFormat())
                    {
                        stringFormat.LineAlignment = StringAlignment.Center;
                        using (Font fntBold = new Font(Font, FontStyle.Bold))
                        using (SolidBrush brText = new SolidBrush(ForeColor))
                        {
                            e.Graphics.DrawString(mstrCaption, fntBold, brText, rect, stringFormat);
                        }
                    }
                }
                else if (_Style == GroupBoxStyles.ToolbarNoBorder)
                {
                    // The gradient bar is BarHeight tall (29 by default), and the caption is
                    // centred vertically within it.
                    Rectangle toolbar = new Rectangle(0, 0, Width, BarHeight);
                    Brush bgBrush = new System.Drawing.Drawing2D.LinearGradientBrush(toolbar, Color.FromArgb(239, 239, 239), Color.Gainsboro, System.Drawing.Drawing2D.LinearGradientMode.Vertical);
                    
                    e.Graphics.FillRectangle(bgBrush, toolbar);

                    if ((_flagsDraw & DrawFlags.DrawToolbarBottom) == DrawFlags.DrawToolbarBottom)
                    {
                        // toolbar.Bottom equals BarHeight, so this rule sits on the first row
                        // below the gradient.
                        e.Graphics.DrawLine(Pens.DimGray, toolbar.Left, toolbar.Bottom, toolbar.Right, toolbar.Bottom);
                    }
                    bgBrush.Dispose();
                    if ((_flagsDraw & DrawFlags.DrawTopBorder) == DrawFlags.DrawTopBorder)
                    {
                        e.Graphics.DrawLine(Pens.DimGray, toolbar.Left, toolbar.Top, toolbar.Right, toolbar.Top);
                    }
                    if ((_flagsDraw & DrawFlags.DrawBottomBorder) == DrawFlags.DrawBottomBorder)
                    {
                        e.Graphics.DrawLine(Pens.DimGray, 0, Height - 1, Width, Height - 1);
                    }

                    if (_bmpGlyph != null)
                    {
                        // The glyph is centred on the bar. For BarHeight 29 and a 16×16 glyph, the
                        // top is 14-8=6. Shifting X moves the caption 6 px past the glyph, to
                        // x=22, without narrowing the rectangle.
                        e.Graphics.DrawImage(_bmpGlyph, 4, (toolbar.Height / 2) - (_bmpGlyph.Height / 2));
                        toolbar.X += _bmpGlyph.Width + 6;
                    }

                    using (StringFormat stringFormat = new StringFormat())
                    {
                        stringFormat.LineAlignment = StringAlignment.Center;
                        using (SolidBrush brText = new SolidBrush(ForeColor))
                            e.Graphics.DrawString(mstrCaption, Font, brText, toolbar, stringFormat);
                    }
                }
                else if ( _Style == GroupBoxStyles.FormPageGroup )
                {
                    // The band starts at y=3 and is BarHeight-10 tall; the default gives 19 px,
                    // spanning y=3..21. A BarHeight below 10 gives a negative height.
                    Rectangle toolbar = new Rectangle(0, 3, Width, BarHeight - 10);

                    using (SolidBrush brBand = new SolidBrush(Color.FromArgb(245, 245, 245)))
                        e.Graphics.FillRectangle(brBand, toolbar);

                    if ((_flagsDraw & DrawFlags.DrawToolbarBottom) == DrawFlags.DrawToolbarBottom)
                    {
                        using (Pen penLine = new Pen(Color.FromArgb(193, 199, 222))) e.Graphics.DrawLine(penLine, toolbar.Left, toolbar.Bottom, toolbar.Right, toolbar.Bottom);
                    }
                    if ((_flagsDraw & DrawFlags.DrawTopBorder) == DrawFlags.DrawTopBorder)
                    {
                        using (Pen penLine = new Pen(Color.FromArgb(193, 199, 222))) e.Graphics.DrawLine(penLine, toolbar.Left, toolbar.Top, toolbar.Right, toolbar.Top);
                    }
                    if ((_flagsDraw & DrawFlags.DrawBottomBorder) == DrawFlags.DrawBottomBorder)
                    {
                        using (Pen penLine = new Pen(Color.FromArgb(193, 199, 222))) e.Graphics.DrawLine(penLine, 0, Height - 1, Width, Height - 1);
                    }

                    if (_bmpGlyph != null)
                    {
                        // Centring uses the band height only, measured from the control top. With
                        // the default band of 19 and a 16 px glyph, the top is 9-8=1.
                        e.Graphics.DrawImage(_bmpGlyph, 4, (toolbar.Height / 2) - (_bmpGlyph.Height / 2));
                        toolbar.X += _bmpGlyph.Width + 6;
                    }

                    using (StringFormat stringFormat = new StringFormat())
                    {
                        stringFormat.LineAlignment = StringAlignment.Center;
                        using (Font fntLabelFont = new Font(FIELD_FONT_NAME, FIELD_FONT_SIZE, FontStyle.Bold))
                        using (SolidBrush brText = new SolidBrush(ForeColor))
                        {
                            // A leading space pads the caption away from the band or glyph edge.
                            e.Graphics.DrawString(" " + mstrCaption, fntLabelFont, brText, toolbar, stringFormat);
                        }
                    }
                }
                else if (_Style == GroupBoxStyles.Plastic || _Style == GroupBoxStyles.Toolbar)
                {
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                    // Shrinking by one pixel keeps the right and bottom edges of the path inside
                    // the client area.
                    Rectangle borderRect = ClientRectangle;
                    borderRect.Width -= 1;
                    borderRect.Height -= 1;
                    // GraphicsHelper.GetRoundedRect is called with 3; the returned path is filled
                    // with ClientColor and then disposed.
                    System.Drawing.Drawing2D.GraphicsPath path = SYTAREX.UI.GraphicsHelper.GetRoundedRect(borderRect, 3);

                    using (SolidBrush brBackground = new SolidBrush(mclrBackground))
                    {
                        g.FillPath(brBackground, path);
                    }
                    path.Dispose();

                    // With an empty caption, only the background fill is drawn: no header, glyph
                    // or border bands. A null caption throws here, and the catch in OnPaint
                    // swallows it, with the same visible result.
                    if (mstrCaption.Length > 0)
                    {
                        if (_Style == GroupBoxStyles.Plastic)
                        {
                            int intX = 5;
                            Bitmap bmpSource = Properties.Resources.GroupCaptionBar;
                            // This three-slice caption bar is 20 px tall. It uses a 1 px left edge
                            // from source x=0, the source column x=1 stretched to Width-3, and a 1
                            // px right edge from source x=3.
                            g.DrawImage(bmpSource, new Rectangle(1, 1, 1, 20), new Rectangle(0, 0, 1, 20), GraphicsUnit.Pixel);
                            g.DrawImage(bmpSource, new Rectangle(2, 1, Width - 3, 20), new Rectangle(1, 0, 1, 20), GraphicsUnit.Pixel);
                            g.DrawImage(bmpSource, new Rectangle(Width - 2, 1, 1, 20), new Rectangle(3, 0, 1, 20), GraphicsUnit.Pixel);
                            bmpSource.Dispose();

                            if (_bmpGlyph != null)
                            {
                                // The glyph is centred on y=10, the middle of the 20 px bar. The
                                // caption then starts 4 px after the glyph instead of at x=5.
                                e.Graphics.DrawImage(_bmpGlyph, 4, 10 - (_bmpGlyph.Height / 2));
                                intX += _bmpGlyph.Width + 4;
                            }

                            // Display the text
                            using (SolidBrush brText = new SolidBrush(ForeColor))
                            {
                                g.DrawString(mstrCaption, Font, brText, intX, 3, StringFormat.GenericTypographic);
                            }
                        }
                        else
                        {
                            // The gradient header is inset 2 px inside the border and is 26 px
                            // tall. The glyph below is centred on y=14, the middle of y=2..28.
                            Rectangle toolbar = new Rectangle(2, 2, Width - 4, 26);
                            Brush bgBrush = new System.Drawing.Drawing2D.LinearGradientBrush(toolbar, Color.FromArgb(239, 239, 239), Color.Gainsboro, System.Drawing.Drawing2D.LinearGradientMode.Vertical);

                            e.Graphics.FillRectangle(bgBrush, toolbar);
                            bgBrush.Dispose();

                            if (_bmpGlyph != null)
                            {
                                e.Graphics.DrawImage(_bmpGlyph, 4, 14 - (_bmpGlyph.Height / 2));
                                toolbar.X += _bmpGlyph.Width + 6;
                            }

                            using (StringFormat stringFormat = new StringFormat())
                            {
                                stringFormat.LineAlignment = StringAlignment.Center;
                                using (SolidBrush brText = new SolidBrush(ForeColor))
                                {
                                    e.Graphics.DrawString(mstrCaption, Font, brText, toolbar, stringFormat);
                                }
                            }
                        }

                        // The border is drawn after the header so it overlaps the header's edges.
                        // First a 3 px light gray band goes one pixel inside, then the thin gray
                        // outline is drawn on the original rectangle on top.
                        borderRect.Inflate(-1, -1);
                        path = SYTAREX.UI.GraphicsHelper.GetRoundedRect(borderRect, 3);
                        using (Pen penBand = new Pen(Color.LightGray, 3))
                        {
                            g.DrawPath(penBand, path);
                        }
                        path.Dispose();

                        // borderRect was inflated for the band, so it is rebuilt from
                        // ClientRectangle to draw the outer outline on the same edge as the fill.
                        borderRect = ClientRectangle;
                        borderRect.Width -= 1;
                        borderRect.Height -= 1;
                        path = SYTAREX.UI.GraphicsHelper.GetRoundedRect(borderRect, 3);
                        g.DrawPath(Pens.Gray, path);
                        path.Dispose();
                    }
                }
                else if (_Style == GroupBoxStyles.Aperature)
                {
                    // Paint the background
                    Rectangle headerRect = new Rectangle(-1, 0, Width + 1, 18);
                    // The header rectangle runs from x=-1 to Width, so the left and right sides of
                    // its outline fall outside the control. Only the top line at y=0 and the
                    // bottom line at y=18 are visible. The 90° angle runs the gradient from top to
                    // bottom.
                    using ( var background = new System.Drawing.Drawing2D.LinearGradientBrush(headerRect, Color.FromArgb ( 240, 240, 240 ), Color.FromArgb ( 193, 193, 193), 90f))
                    {
                        g.FillRectangle(background, headerRect);
                    }
                    g.DrawRectangle(Pens.DimGray, headerRect);

                    // Display the text
                    g.DrawString(mstrCaption, Font, new SolidBrush(Color.FromArgb ( 76, 83, 92)), 5, 3, StringFormat.GenericTypographic);
                    g.MeasureString(mstrCaption, Font);
                }
            }
            catch
            { }
        }

        /// <summary>
        /// While collapsed, the new height is only stored for the next expand, and the control
        /// stays at its bar height. Otherwise the control is resized at once.
        /// </summary>
        public void SetHeight(int Height)
        {
            if (_blnCollapsed)
            {
                _intFullHeight = Height;
            }
            else
            {
                this.Height = Height;
            }

        }

        #region Properties

        /// <summary>
        /// The caption defaults to "Caption".
        /// </summary>
        private string mstrCaption = "Caption";
		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[EditorBrowsable(EditorBrowsableState.Always)]
		public string Caption
		{
			get
			{
				return this.mstrCaption;
			}
			set
			{
				this.mstrCaption = value;
				Invalidate();
			}
		}


		/// <summary>
		/// This is the body colour. Only the Metal, Plastic and Toolbar styles read it.
		/// </summary>
		private System.Drawing.Color mclrBackground = System.Drawing.SystemColors.Control;
		public System.Drawing.Color ClientColor
		{
			get
			{
				return this.mclrBackground;
			}
			set
			{
				this.mclrBackground = value;
                Invalidate();
			}
		}

        /// <summary>
        /// Changing the style repaints but does not resize, so a collapsed control keeps its
        /// current height.
        /// </summary>
        public GroupBoxStyles Style
        {
            get
            {
                return this._Style;
            }
            set
            {
                _Style = value;
                Invalidate();
            }
        }

        public System.Drawing.Bitmap Glyph
        {
            get
            {
                return this._bmpGlyph;
            }
            set
            {
                _bmpGlyph = value;
                Invalidate();
            }
        }

        /// <summary>
        /// BarHeight is the header height for ToolbarNoBorder and FormPageGroup and the height the
        /// control collapses to. No range check is applied.
        /// </summary>
        private int _intBarHeight = 29;
        public int BarHeight
        {
            get
            {
                return this._intBarHeight;
            }
            set
            {
                _intBarHeight = value;
                Invalidate();
            }
        }

        /// <summary>
        /// The flags combine bitwise, and every test in OnPaint checks a single bit. Styles that do
        /// not read a flag ignore it.
        /// </summary>
        [System.Flags]
        public enum DrawFlags
        {
            DrawTopBorder = 1,
            DrawBottomBorder = 2,
            DrawToolbarBottom = 4,
            TopStyleLinked = 8,
            All = DrawTopBorder | DrawBottomBorder | DrawToolbarBottom
        }

        /// <summary>
        /// The default DrawFlags.All draws the top border, bottom border and toolbar rule, without
        /// the linked notch.
        /// </summary>
        private DrawFlags _flagsDraw = DrawFlags.All;

        [Editor(typeof(FlagEnumUIEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public DrawFlags DrawOptions
        {
            get
            {
                return this._flagsDraw;
            }
            set
            {
                _flagsDraw = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Collapse state is kept with the height saved before collapsing.
        /// </summary>
        public bool Collapsed
        {
            get
            {
                return _blnCollapsed;
            }
            set
            {
                // The height is saved only while expanded, so setting true twice keeps the real
                // height. For example, Height 200 set to true saves 200 and shrinks to 29; a
                // second true leaves 200 saved; false restores 200.
                if (!_blnCollapsed)
                {
                    _intFullHeight = Height;
                }

                _blnCollapsed = value;

                if (_blnCollapsed)
                {
                    Height = _intBarHeight;
                }
                else
                {
                    Height = _intFullHeight;
                }
            }
        }

        /// <summary>
        /// Unlike the Collapsed setter, this saves the height unconditionally and leaves the
        /// Collapsed flag false. A second call therefore stores BarHeight as the height to restore,
        /// and SetHeight keeps resizing directly.
        /// </summary>
        public void Collapse()
        {
            _intFullHeight = Height;
            Height = _intBarHeight;
        }
        /// <summary>
        /// This restores the last saved height without changing the Collapsed flag.
        /// </summary>
        public void Expand()
        {
            Height = _intFullHeight;
        }

        #endregion
        #region Designer Controls

        /// <summary>
        /// This is an empty virtual hook, and nothing here calls it; only overrides give it
        /// behaviour.
        /// </summary>
        public virtual void UpdateReadouts()
        {
        }

        #endregion
        #region Component Designer generated code

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only designer components are released here. Glyph and other caller-supplied objects
			// are left alone.
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.SuspendLayout();
            // 
            // GroupBox
            // 
            this.DoubleBuffered = true;
            this.Name = "GroupBox";
            this.ResumeLayout(false);

		}
		#endregion

		#endregion
	}
}
