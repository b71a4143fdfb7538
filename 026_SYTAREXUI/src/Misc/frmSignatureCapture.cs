namespace SYTAREX.UI.Misc.Signature
{
    /// <summary>
    /// Lets the user sign with the mouse or a pen on a 500x100 pad; _buffer holds the drawing.
    /// </summary>
    public class frmSignatureCapture : Form
    {
        internal Bitmap _buffer = new Bitmap(500, 100);
        private readonly PictureBox pad = new PictureBox { Location = new Point(12, 12), Size = new Size(500, 100), BackColor = Color.White, BorderStyle = BorderStyle.FixedSingle };
        private Point _last = Point.Empty;

        public frmSignatureCapture()
        {
            Text = "Sign";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(524, 160);
            var cmdOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(356, 124) };
            var cmdClear = new Button { Text = "Clear", Location = new Point(12, 124) };
            var cmdCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(437, 124) };
            Controls.AddRange(new Control[] { pad, cmdOK, cmdClear, cmdCancel });
            AcceptButton = cmdOK;
            CancelButton = cmdCancel;
            using (var g = Graphics.FromImage(_buffer))
                g.Clear(Color.White);
            pad.Image = _buffer;
            cmdClear.Click += (s, e) =>
            {
                using (var g = Graphics.FromImage(_buffer))
                    g.Clear(Color.White);
                pad.Invalidate();
            };
            pad.MouseDown += (s, e) => _last = e.Location;
            pad.MouseUp += (s, e) => _last = Point.Empty;
            pad.MouseMove += (s, e) =>
            {
                if (_last.IsEmpty || e.Button != MouseButtons.Left)
                    return;
                using (var g = Graphics.FromImage(_buffer))
                using (var pen = new Pen(Color.Black, 2) { StartCap = System.Drawing.Drawing2D.LineCap.Round, EndCap = System.Drawing.Drawing2D.LineCap.Round })
                {
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                    g.DrawLine(pen, _last, e.Location);
                }
                _last = e.Location;
                pad.Invalidate();
            };
        }
    }
}
