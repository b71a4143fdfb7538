// Stands in for the WebBrowser control where a window shows an HTML page: Mono's WebBrowser has no
// engine and paints nothing. Debian's headless Chromium draws the page into an image, shown at full
// size in a scrolled panel (only the part in view is drawn: Mono paints no large image whole), cut
// below the page's last painted line.
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace HtmlView
{
    public class HtmlViewer : Panel
    {
        const int PageHeight = 8000;
        Bitmap page;

        public HtmlViewer()
        {
            AutoScroll = true;
            BackColor = Color.White;
            DoubleBuffered = true;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (page == null)
                return;
            var source = e.ClipRectangle;
            source.Offset(-AutoScrollPosition.X, -AutoScrollPosition.Y);
            e.Graphics.DrawImage(page, e.ClipRectangle, source, GraphicsUnit.Pixel);
        }

        public string DocumentText
        {
            set
            {
                var folder = Path.Combine(Path.GetTempPath(), "htmlview-" + Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(folder);
                var html = Path.Combine(folder, "page.html");
                var image = Path.Combine(folder, "page.png");
                File.WriteAllText(html, value, Encoding.UTF8);
                var width = Math.Max(ClientSize.Width - SystemInformation.VerticalScrollBarWidth, 600);
                var arguments = "--headless --no-sandbox --disable-gpu --hide-scrollbars --no-first-run --user-data-dir=" + Path.Combine(folder, "profile")
                    + " --window-size=" + width + "," + PageHeight + " --screenshot=" + image + " file://" + html;
                using (var chromium = Process.Start(new ProcessStartInfo("chromium", arguments) { UseShellExecute = false, RedirectStandardError = true }))
                {
                    chromium.StandardError.ReadToEnd();
                    chromium.WaitForExit();
                }
                using (var shot = new Bitmap(image))
                {
                    page?.Dispose();
                    page = shot.Clone(new Rectangle(0, 0, shot.Width, PaintedHeight(shot)), shot.PixelFormat);
                }
                Directory.Delete(folder, true);
                AutoScrollPosition = Point.Empty;
                AutoScrollMinSize = page.Size;
                Invalidate();
            }
        }

        /// <summary>The height down to the last row holding a pixel that is not white.</summary>
        static int PaintedHeight(Bitmap bitmap)
        {
            var data = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
            var pixels = new int[bitmap.Width * bitmap.Height];
            Marshal.Copy(data.Scan0, pixels, 0, pixels.Length);
            bitmap.UnlockBits(data);
            for (int i = pixels.Length - 1; i >= 0; i--)
                if ((pixels[i] & 0xFFFFFF) != 0xFFFFFF)
                    return Math.Min(i / bitmap.Width + 21, bitmap.Height);
            return 1;
        }
    }
}
