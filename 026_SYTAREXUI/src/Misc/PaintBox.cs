/*
 * A user control for sketching over an optional background image. Mouse events on the docked
 * picture box either draw pen strokes or erase circles in a transparent overlay bitmap, and the
 * Paint handler draws the background first and then the overlay. The mouse handlers share the
 * overlay _image and _ptMouseLast: MouseDown records the start point, MouseMove draws from that
 * point and then advances it, and MouseUp clears it. Two toolbar buttons switch between draw and
 * erase. CompositImage flattens both layers into one bitmap, and ImageData moves the overlay in
 * and out as PNG bytes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;

namespace SYTAREX.UI.Misc
{
    public class PaintBox : UserControl
    {
        private bool _autosizeToBackground = true;
        private Image _backgroundImage;
        private Image _image;
        private byte[] _origionalData;
        /// <summary>
        /// Last pointer position of the current stroke. Point.Empty means no button is held; it is
        /// the initial value and MouseUp restores it.
        /// </summary>
        private Point _ptMouseLast = Point.Empty;
        private IContainer components;
        private Toolstrip.PlasticToolStrip toolbar;
        private System.Windows.Forms.ToolStripButton cmdDraw;
        private System.Windows.Forms.ToolStripButton cmdErase;
        private Style.StyleColor penColor;
        private Style.StyleLineWeight penWeight;
        private System.Windows.Forms.PictureBox surface;

        public PaintBox()
        {
            InitializeComponent();
            // Runs after InitializeComponent because ClearImage reads Width, Height and
            // toolbar.Height. With the designer sizes this gives a 362x227 overlay (257 minus the
            // 30-pixel toolbar).
            ClearImage();
        }

        private void cmdDraw_Click( object sender, EventArgs e )
        {
            OnMouseDown( null );
            // The two buttons act as a radio pair. The surface handlers test only
            // cmdErase.Checked, so any state that is not erase draws.
            cmdDraw.Checked = true;
            cmdErase.Checked = false;
        }

        private void cmdErase_Click( object sender, EventArgs e )
        {
            OnMouseDown( null );
            cmdDraw.Checked = false;
            cmdErase.Checked = true;
        }

        private void DoAutosizeToBackground()
        {
            if ( _autosizeToBackground && _backgroundImage != null )
                Size = new Size( _backgroundImage.Width, _backgroundImage.Height + toolbar.Height );
        }

        private void ErasePoint( Point pt )
        {
            if ( _image == null )
                ClearImage();
            using ( Graphics g = Graphics.FromImage( _image ) )
            {
                g.SmoothingMode = SmoothingMode.AntiAlias;
                using ( GraphicsPath gp = new GraphicsPath() )
                {
                    // The circle has a 20-pixel diameter centred on pt. For pt (50,40) its bounds
                    // span x 40 to 60 and y 30 to 50.
                    gp.AddEllipse( pt.X - 10, pt.Y - 10, 20, 20 );
                    // Clearing only inside the clip makes that circle fully transparent, so the
                    // background shows through there. ResetClip restores the whole image before
                    // the Graphics is disposed.
                    g.SetClip( gp );
                    g.Clear( Color.Transparent );
                    g.ResetClip();
                }
            }
            surface.Invalidate();
        }

        private void penColor_Click( object sender, EventArgs e )
        {
            OnMouseDown( null );
        }

        private void penWeight_Click( object sender, EventArgs e )
        {
            OnMouseDown( null );
        }

        private void surface_MouseDown( object sender, MouseEventArgs e )
        {
            _ptMouseLast = e.Location;
            if ( cmdErase.Checked )
                ErasePoint( e.Location );
        }

        private void surface_MouseMove( object sender, MouseEventArgs e )
        {
            if ( _ptMouseLast.IsEmpty )
                return;
            if ( cmdErase.Checked )
            {
                ErasePoint( e.Location );
                return;
            }
            // Draw...
            if ( _image == null )
                ClearImage();
            using ( Graphics g = Graphics.FromImage( _image ) )
            {
                g.SmoothingMode = SmoothingMode.AntiAlias;
                // Colour and weight are read from the style controls on every move, so a change
                // takes effect on the next segment.
                using ( Pen pen = new Pen( penColor.Color, penWeight.LineWeight ) )
                    g.DrawLine( pen, _ptMouseLast, e.Location );
            }
            // Advancing the start point chains the short segments into one continuous stroke.
            _ptMouseLast = e.Location;
            surface.Invalidate();
        }

        private void surface_MouseUp( object sender, MouseEventArgs e )
        {
            _ptMouseLast = Point.Empty;
        }

        private void surface_Paint( object sender, PaintEventArgs e )
        {
            // The background is drawn first, so the overlay's transparent pixels reveal it.
            if ( _backgroundImage != null )
                e.Graphics.DrawImage( _backgroundImage, 0, 0, _backgroundImage.Width, _backgroundImage.Height );
            if ( _image != null )
                e.Graphics.DrawImage( _image, 0, 0 );
        }

        public void ClearImage()
        {
            // A new Bitmap starts fully transparent. It matches the background's size, or
            // otherwise the area below the toolbar.
            if ( _backgroundImage != null )
                _image = new Bitmap( _backgroundImage.Width, _backgroundImage.Height );
            else
                Image = new Bitmap( Width, Height - toolbar.Height );
        }

        public Bitmap CompositImage()
        {
            Bitmap bmp = null;
            if ( _backgroundImage != null )
            {
                // Starts from a copy of the background, or from a blank bitmap the size of the
                // overlay. Returns null when neither layer exists.
                bmp = new Bitmap( _backgroundImage );
            }
            else if ( _image != null )
            {
                bmp = new Bitmap( _image.Width, _image.Height );
            }
            else return null;
            using ( Graphics g = Graphics.FromImage( bmp ) )
            {
                if ( _backgroundImage != null )
                    g.DrawImage( _backgroundImage, 0, 0, _backgroundImage.Width, _backgroundImage.Height );
                if ( _image != null )
                    g.DrawImage( _image, 0, 0 );
            }
            return bmp;
        }

        public bool AutosizeToBackground
        {
            get { return _autosizeToBackground; }
            set
            {
                _autosizeToBackground = value;
                // Resizes immediately, for example a 400x300 background with a 30-pixel toolbar
                // gives a 400x330 control.
                DoAutosizeToBackground();
            }
        }

        public override Image BackgroundImage
        {
            get { return _backgroundImage; }
            set
            {
                // ClearImage runs first, so the old strokes are discarded and the new overlay
                // matches the new background before the control resizes.
                _backgroundImage = value;
                ClearImage();
                DoAutosizeToBackground();
                surface.Invalidate();
            }
        }

        public Image Image
        {
            get { return _image; }
            set { _image = value; }
        }

        public byte[] ImageData
        {
            get
            {
                if ( _image == null ) return null;
                // Removes the metadata property items from the live overlay itself, not just from
                // the saved copy.
                foreach ( int pid in _image.PropertyIdList )
                    _image.RemovePropertyItem( pid );
                MemoryStream ms = new MemoryStream();
                _image.Save( ms, ImageFormat.Png );
                return ms.ToArray();
            }
            set
            {
                _image = null;
                if ( value == null )
                    return;
                _origionalData = value;
                // The stream is left open because Image.FromStream needs its stream for the
                // lifetime of the image.
                MemoryStream ms = new MemoryStream( value );
                _image = Image.FromStream( ms );
                foreach ( int pid in _image.PropertyIdList )
                    _image.RemovePropertyItem( pid );
                surface.Invalidate();
            }
        }

        public Color LineColor
        {
            get { return penColor.Color; }
            set { penColor.Color = value; }
        }

        public float LineWeight
        {
            get { return penWeight.LineWeight; }
            set { penWeight.LineWeight = value; }
        }

        protected override void Dispose( bool disposing )
        {
            if ( disposing && components != null )
                components.Dispose();
            base.Dispose( disposing );
        }

        /// <summary>
        /// Lays out the toolbar at the top with draw checked, and places the red, weight-3 pen
        /// pickers over its right end, anchored top-right. The surface fills the remaining area.
        /// </summary>
        private void InitializeComponent()
        {
            this.toolbar = new Toolstrip.PlasticToolStrip();
            this.cmdDraw = new System.Windows.Forms.ToolStripButton();
            this.cmdErase = new System.Windows.Forms.ToolStripButton();
            this.penColor = new Style.StyleColor();
            this.penWeight = new Style.StyleLineWeight();
            this.surface = new System.Windows.Forms.PictureBox();
            ( (System.ComponentModel.ISupportInitialize)( this.surface ) ).BeginInit();
            this.toolbar.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolbar
            // 
            this.toolbar.AutoSize = false;
            this.toolbar.ClickThrough = true;
            this.toolbar.Font = new System.Drawing.Font( "Calibri", 10F );
            this.toolbar.GripMargin = new System.Windows.Forms.Padding( 0, 0, 2, 0 );
            this.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolbar.Items.AddRange( new System.Windows.Forms.ToolStripItem[] {
            this.cmdDraw,
            this.cmdErase} );
            this.toolbar.Location = new System.Drawing.Point( 0, 0 );
            this.toolbar.Name = "toolbar";
            this.toolbar.OfficeRendererStyle = SYTAREX.UI.Toolstrip.OfficeRendererStyles.Office2010;
            this.toolbar.OverrideBackground = false;
            this.toolbar.Padding = new System.Windows.Forms.Padding( 3, 3, 3, 2 );
            this.toolbar.ShowButtonAlways = true;
            this.toolbar.ShowDropButtonAlways = false;
            this.toolbar.Size = new System.Drawing.Size( 362, 30 );
            this.toolbar.SuppressHighlighting = false;
            this.toolbar.TabIndex = 0;
            this.toolbar.Text = "plasticToolStrip1";
            // 
            // cmdDraw
            // 
            this.cmdDraw.Checked = true;
            this.cmdDraw.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cmdDraw.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.cmdDraw.Image = global::SYTAREX.UI.Properties.Resources.Pencil;
            this.cmdDraw.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.cmdDraw.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.cmdDraw.Name = "cmdDraw";
            this.cmdDraw.Size = new System.Drawing.Size( 23, 22 );
            this.cmdDraw.Text = "toolStripButton1";
            this.cmdDraw.Click += new System.EventHandler( this.cmdDraw_Click );
            // 
            // cmdErase
            // 
            this.cmdErase.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.cmdErase.Image = global::SYTAREX.UI.Properties.Resources.EditClear;
            this.cmdErase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.cmdErase.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.cmdErase.Name = "cmdErase";
            this.cmdErase.Size = new System.Drawing.Size( 23, 22 );
            this.cmdErase.Text = "toolStripButton2";
            this.cmdErase.Click += new System.EventHandler( this.cmdErase_Click );
            // 
            // penColor
            // 
            this.penColor.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.penColor.Color = System.Drawing.Color.Red;
            this.penColor.Glyph = null;
            this.penColor.Location = new System.Drawing.Point( 228, 7 );
            this.penColor.MaximumSize = new System.Drawing.Size( 200, 16 );
            this.penColor.MinimumSize = new System.Drawing.Size( 18, 16 );
            this.penColor.Name = "penColor";
            this.penColor.PreviewStyle = SYTAREX.UI.Style.StyleColor.ColorPreviewStyles.Solid;
            this.penColor.ShowAlpha = false;
            this.penColor.ShowNone = false;
            this.penColor.Size = new System.Drawing.Size( 60, 16 );
            this.penColor.TabIndex = 2;
            this.penColor.Text = "styleColor1";
            this.penColor.Click += new System.EventHandler( this.penColor_Click );
            // 
            // penWeight
            // 
            this.penWeight.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.penWeight.Glyph = null;
            this.penWeight.LineWeight = 3F;
            this.penWeight.Location = new System.Drawing.Point( 294, 7 );
            this.penWeight.MaximumSize = new System.Drawing.Size( 200, 16 );
            this.penWeight.MinimumSize = new System.Drawing.Size( 18, 16 );
            this.penWeight.Name = "penWeight";
            this.penWeight.Size = new System.Drawing.Size( 60, 16 );
            this.penWeight.TabIndex = 3;
            this.penWeight.Text = "styleLineWeight1";
            this.penWeight.Click += new System.EventHandler( this.penWeight_Click );
            // 
            // surface
            // 
            this.surface.Dock = System.Windows.Forms.DockStyle.Fill;
            this.surface.Location = new System.Drawing.Point( 0, 30 );
            this.surface.Name = "surface";
            this.surface.Size = new System.Drawing.Size( 362, 227 );
            this.surface.TabIndex = 4;
            this.surface.TabStop = false;
            this.surface.Paint += new System.Windows.Forms.PaintEventHandler( this.surface_Paint );
            this.surface.MouseDown += new System.Windows.Forms.MouseEventHandler( this.surface_MouseDown );
            this.surface.MouseMove += new System.Windows.Forms.MouseEventHandler( this.surface_MouseMove );
            this.surface.MouseUp += new System.Windows.Forms.MouseEventHandler( this.surface_MouseUp );
            // 
            // PaintBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add( this.surface );
            this.Controls.Add( this.penWeight );
            this.Controls.Add( this.penColor );
            this.Controls.Add( this.toolbar );
            this.Name = "PaintBox";
            this.Size = new System.Drawing.Size( 362, 257 );
            ( (System.ComponentModel.ISupportInitialize)( this.surface ) ).EndInit();
            this.toolbar.ResumeLayout( false );
            this.toolbar.PerformLayout();
            this.ResumeLayout( false );

        }
    }
}
