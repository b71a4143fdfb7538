// Stand-in for the Edge WebView2 WinForms control. A PDF given as Source is shown as its pages,
// rendered by pdftoppm (poppler-utils) at 96 dpi times ZoomFactor, one under the other in a
// scrolling panel; any other source is left blank.
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.Web.WebView2.Core;

namespace Microsoft.Web.WebView2.WinForms
{
    public sealed class CoreWebView2CreationProperties
    {
    }

    public class WebView2 : Control, ISupportInitialize
    {
        private readonly Panel pages = new Panel { Dock = DockStyle.Fill, AutoScroll = true };
        private Uri source;
        private double zoomFactor = 1;

        public WebView2()
        {
            Controls.Add(pages);
            pages.Resize += (sender, e) => PlacePages();
        }

        public event EventHandler<CoreWebView2InitializationCompletedEventArgs> CoreWebView2InitializationCompleted;
        public event EventHandler<EventArgs> ZoomFactorChanged;

        public bool AllowExternalDrop { get; set; }
        public CoreWebView2CreationProperties CreationProperties { get; set; }
        public CoreWebView2 CoreWebView2 { get; private set; }

        public Color DefaultBackgroundColor
        {
            get => pages.BackColor;
            set => pages.BackColor = value;
        }

        public Uri Source
        {
            get => source;
            set
            {
                source = value;
                ShowPages();
            }
        }

        public double ZoomFactor
        {
            get => zoomFactor;
            set
            {
                if (value == zoomFactor) return;
                zoomFactor = value;
                ShowPages();
                ZoomFactorChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public Task EnsureCoreWebView2Async(CoreWebView2Environment environment = null)
        {
            if (CoreWebView2 == null)
            {
                CoreWebView2 = new CoreWebView2(environment);
                CoreWebView2InitializationCompleted?.Invoke(this, new CoreWebView2InitializationCompletedEventArgs(null));
            }
            return Task.CompletedTask;
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        private void ShowPages()
        {
            foreach (var picture in pages.Controls.OfType<PictureBox>().ToArray())
            {
                picture.Image?.Dispose();
                picture.Dispose();
            }
            // A path written with backslashes (file:///C:\... or file:////tmp\...) names the file with slashes here.
            var file = source?.IsFile == true ? source.LocalPath : null;
            if (Path.DirectorySeparatorChar == '/') file = file?.Replace('\\', '/');
            if (file == null || !File.Exists(file) || zoomFactor <= 0) return;

            var folder = Path.Combine(Path.GetTempPath(), "webview2-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                var start = new ProcessStartInfo("pdftoppm", "-png -r " + Math.Round(96 * zoomFactor) + " \"" + file + "\" \"" + Path.Combine(folder, "page") + "\"")
                {
                    UseShellExecute = false,
                    CreateNoWindow = true
                };
                using (var process = Process.Start(start)) process.WaitForExit();
                foreach (var page in Directory.GetFiles(folder, "page-*.png").OrderBy(page => page.Length).ThenBy(page => page, StringComparer.Ordinal))
                {
                    Image image;
                    using (var loaded = Image.FromFile(page)) image = new Bitmap(loaded);
                    pages.Controls.Add(new PictureBox { Image = image, Size = image.Size });
                }
            }
            finally
            {
                Directory.Delete(folder, true);
            }
            PlacePages();
        }

        /// <summary>The pages one under the other, centred in the view.</summary>
        private void PlacePages()
        {
            var top = 8;
            foreach (var picture in pages.Controls.OfType<PictureBox>())
            {
                picture.Location = new Point(Math.Max(8, (pages.ClientSize.Width - picture.Width) / 2) + pages.AutoScrollPosition.X, top + pages.AutoScrollPosition.Y);
                top += picture.Height + 8;
            }
        }
    }
}
