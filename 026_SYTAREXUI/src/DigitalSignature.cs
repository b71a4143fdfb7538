/*
 * Shows a signature in a fixed 250x50 bitmap and keeps a PNG encoding of it in a memory stream,
 * which Blob exposes as bytes. The bitmap can come from a capture dialog, from an image file
 * chosen in a dialog or dropped on the control, or from bytes assigned to Blob. Capture and file
 * import scale their source into a new 250x50 bitmap and re-encode it as PNG. Every replacement
 * goes through SetBitmap, which disposes the previous bitmap, and OnPaint draws whichever bitmap
 * is current. A null _stream marks the control as holding no signature.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using SYTAREX.UI.Misc.Signature;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using SYTAREX.Services;

namespace SYTAREX.UI
{
    public partial class DigitalSignature : UserControl
    {
        #region Local Vars

        /// <summary>
        /// Holds the PNG bytes of the current signature, or the bytes last assigned to Blob. Null
        /// means no signature: Blob's getter then returns null, and a single click opens capture.
        /// </summary>
        private MemoryStream _stream;
        /// <summary>
        /// Starts as a blank 250x50 bitmap so OnPaint always has an image to draw, and is replaced
        /// only through SetBitmap.
        /// </summary>
        private Bitmap _bmpSignature = new Bitmap(250, 50);

        #endregion

        public DigitalSignature()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            InitializeComponent();
            // Disposes whichever bitmap is current when the control goes away; earlier ones were
            // already disposed by SetBitmap.
            Disposed += (s, e) => _bmpSignature.Dispose();
        }

        #region Button Events

        private void cmdCaptureSignature_Click(object sender, EventArgs e)
        {
            // MouseDown subscribers receive null event args from this call.
            OnMouseDown(null);
            using (var _frmSign = new frmSignatureCapture())
            {
                ScreenHelper.CenterFormOnForm(_frmSign, this);
                if (_frmSign.ShowDialog(this) == DialogResult.OK)
                {
                    // alguns calculos para redimencionamento da imagem.
                    SetBitmap(new Bitmap(250, 50));

                    using (Graphics gfx = Graphics.FromImage(_bmpSignature))
                    {
                        gfx.SmoothingMode = SmoothingMode.HighQuality;
                        // Copies the 500x100 top-left region of the capture buffer into 250x50,
                        // halving both axes, so a stroke at (100, 40) in the buffer lands at (50,
                        // 20).
                        gfx.DrawImage(_frmSign._buffer, new Rectangle(0, 0, 250, 50), new Rectangle(0, 0, 500, 100), GraphicsUnit.Pixel);

                        // The new PNG replaces any earlier stream, so from now on Blob returns the
                        // captured image.
                        _stream = new MemoryStream();
                        _bmpSignature.Save(_stream, ImageFormat.Png);
                        Invalidate();
                    }
                }
            }
        }

        private void cmdImportSignature_Click(object sender, EventArgs e)
        {
            OnMouseDown(null);

            using (var _Dialog = new OpenFileDialog())
            {
                _Dialog.Title = "Import Signature";
                _Dialog.Filter = "Image Files(*.BMP;*.JPG;*.GIF;*.PNG)|*.BMP;*.JPG;*.GIF;*.PNG";
                if (_Dialog.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        // Any failure while loading or scaling the file is reported in a warning
                        // box instead of propagating.
                        SaveSignatureByFilename(_Dialog.FileName);
                    }
                    catch (Exception)
                    {
                        MessageBox.Show("Unable to import the specified image.", "Import Image", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
            }
        }

        private void DigitalSignature_Click(object sender, EventArgs e)
        {
            // Only an empty control opens capture on a single click; a double click, wired in the
            // designer, opens it every time.
            if (_stream == null)
                cmdCaptureSignature_Click(sender, e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.FillRectangle(Brushes.White, this.ClientRectangle);
            // The image is drawn at x=30, y=1; the designer places the buttons at x=2 with a width
            // of 24.
            e.Graphics.DrawImage(_bmpSignature, 30, 1);
        }
        #endregion

        #region Properties

        public bool AllowImport
        {
            get { return cmdImportSignature.Visible; }
            set { cmdImportSignature.Visible = value; }
        }

        public byte[] Blob
        {
            get
            {
                if (_stream == null)
                    return null;
                // ToArray copies the whole buffer regardless of the stream position.
                return _stream.ToArray();
            }
            set
            {
                if (value != null)
                {
                    byte[] Bytes = new byte[0];
                    if (value != null)
                        Bytes = value;
                    // An empty array clears the signature and returns without reaching the
                    // Invalidate below.
                    if (Bytes.Length == 0)
                    {
                        Clear();
                        return;
                    }

                    // The stream stays in _stream, and GDI+ needs the source stream to remain open
                    // for the lifetime of a bitmap built from it.
                    _stream = new MemoryStream(Bytes);
                    _stream.Seek(0, SeekOrigin.Begin);

                    try
                    {
                        // A decode failure is swallowed, which leaves the previous bitmap
                        // displayed while Blob returns the assigned bytes.
                        SetBitmap(new Bitmap(_stream));
                    }
                    catch { }
                }
                else
                {
                    _stream = null;
                    SetBitmap(new Bitmap(250, 50));
                }
                Invalidate();
            }
        }


        #endregion

        #region Methods
        public void Clear()
        {
            SetBitmap(new Bitmap(250, 50));
            _stream = null;
        }

        private void SetBitmap(Bitmap bmp)
        {
            // The field is switched before the old bitmap is disposed, so _bmpSignature never
            // points at a disposed image.
            Bitmap old = _bmpSignature;
            _bmpSignature = bmp;
            if (old != null)
                old.Dispose();
        }

        public void Save(string FileName = "")
        {
            // When no name is given, a save dialog proposes Signature.png, and Cancel returns with
            // nothing else done.
            if (string.IsNullOrEmpty(FileName))
            {
                using (var _Dialog = new SaveFileDialog())
                {
                    _Dialog.FileName = "Signature.png";
                    if (_Dialog.ShowDialog() == DialogResult.Cancel)
                        return;

                    FileName = _Dialog.FileName;
                }
            }
        }
        #endregion

        #region Import Image

        private void SaveSignatureByFilename(string filename)
        {
            using (Bitmap BMP = new Bitmap(filename))
            {
                //alguns calculos para redimencionamento da imagem.
                SetBitmap(new Bitmap(250, 50));

                using (Graphics gfx = Graphics.FromImage(_bmpSignature))
                {
                    gfx.SmoothingMode = SmoothingMode.HighQuality;
                    // Stretches the whole source into 250x50 without keeping its aspect ratio, so
                    // a 1000x100 image shrinks four times horizontally and twice vertically.
                    gfx.DrawImage(BMP, new Rectangle(0, 0, 250, 50), new Rectangle(0, 0, BMP.Width, BMP.Height), GraphicsUnit.Pixel);
                    _stream = new MemoryStream();
                    _bmpSignature.Save(_stream, ImageFormat.Png);
                    Invalidate();
                }
            }
        }

        protected override void OnDragEnter(DragEventArgs e)
        {
            base.OnDragEnter(e);

            // Only file drops are accepted; any other data gets the None effect.
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
                e.Effect = DragDropEffects.Copy;
            else
                e.Effect = DragDropEffects.None;
        }
        protected override void OnDragDrop(DragEventArgs e)
        {
            base.OnDragDrop(e);

            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                string[] Files = (string[])e.Data.GetData(DataFormats.FileDrop);

                try
                {
                    // Only the first dropped file is imported, and the rest are ignored.
                    SaveSignatureByFilename(Files[0]);
                }
                catch (Exception)
                {
                    MessageBox.Show("Unable to import the specified image.", "Import Image", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
        }
        #endregion
    }
}
