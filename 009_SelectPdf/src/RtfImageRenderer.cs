/*
 * Renders plain or rich text into an image by loading it into an off-screen RichTextBox set to the
 * requested width and having the control draw onto a device context. RenderToImage prepares the
 * control and measures the content height through the ContentsResized handler, which writes into
 * the shared static _rect. RenderImage then picks a metafile or bitmap target, and both paths end
 * in RenderToDevice, which converts the box to the control's units and sends the drawing messages.
 * Every access to _rect happens under a lock on the class's Type object, so concurrent calls run
 * one at a time.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

internal sealed partial class RtfImageRenderer
{
    /// <summary>
    /// Content rectangle last reported by OnContentsResized; every call shares it, so it is only
    /// read or written inside the lock on _type.
    /// </summary>
    private static Rectangle _rect;
    /// <summary>
    /// Lock object for a whole render. OnContentsResized takes the same lock, which works because
    /// the event is raised on the thread that already holds it and Monitor locks are re-entrant.
    /// </summary>
    private readonly static Type _type = typeof(RtfImageRenderer);

    /// <summary>
    /// Returns an image of the text laid out at the given width; a height of zero or less means the
    /// measured content height is used. Width and height are rounded up first, so 120.2 by 0
    /// becomes 121 wide, with the height taken from the content rectangle.
    /// </summary>
    public static Image RenderToImage(string text, float width, float height, ImageFormatKind format)
    {
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621256));
        }
        Image result;
        lock (_type)
        {
            width = (float)Math.Ceiling((double)width);
            height = (float)Math.Ceiling((double)height);
            // Cleared so the emptiness check below can tell whether loading the text raised
            // ContentsResized.
            _rect = Rectangle.Empty;
            RichTextBox richTextBox = new RichTextBox();
            try
            {
                richTextBox.AutoSize = true;
                richTextBox.AcceptsTab = true;
                richTextBox.DetectUrls = false;
                richTextBox.BorderStyle = BorderStyle.FixedSingle;
                richTextBox.BackColor = Color.FromArgb(255, Color.White);
                richTextBox.Rtf = string.Empty;
                richTextBox.ScrollBars = RichTextBoxScrollBars.None;
                richTextBox.ContentsResized += new ContentsResizedEventHandler(RtfImageRenderer.OnContentsResized);
                // A height of 1 keeps the control smaller than any content, so the resize event
                // reports the full height needed at this width.
                richTextBox.Bounds = new Rectangle(0, 0, (int)width, 1);
                RtfImageRenderer.SetContent(richTextBox, text);
                // If no resize event arrived, the content is cleared and loaded again, so the change
                // from empty raises one.
                if (RtfImageRenderer._rect.IsEmpty)
                {
                    RtfImageRenderer.SetContent(richTextBox, string.Empty);
                    RtfImageRenderer.SetContent(richTextBox, text);
                }
                // A zero width becomes 1, so the image frame is never zero wide; a positive height
                // passed by the caller takes precedence over the measured one.
                width = (width == 0f ? 1f : width);
                height = (height <= 0f ? (float)RtfImageRenderer._rect.Height : height);
                GdiNativeMethods.SendMessage(richTextBox.Handle, 1228, new IntPtr(4), new IntPtr(4));
                result = RtfImageRenderer.RenderImage(richTextBox, width, height, format);
            }
            finally
            {
                // The control is disposed only after the image is complete, because rendering sends
                // messages to its handle.
                richTextBox.Dispose();
            }
        }
        return result;
    }

    private static Image RenderImage(RichTextBox richTextBox, float width, float height, ImageFormatKind format)
    {
        if (richTextBox == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621257));
        }
        Image result = null;
        // Every format other than Metafile produces a bitmap.
        if (format == ImageFormatKind.Metafile)
        {
            result = RtfImageRenderer.RenderMetafile(richTextBox, width, height);
        }
        else
        {
            result = RtfImageRenderer.RenderBitmap(richTextBox, width, height);
        }
        return result;
    }

    private static Image RenderMetafile(RichTextBox richTextBox, float width, float height)
    {
        if (richTextBox == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621374));
        }
        MemoryStream memoryStream = new MemoryStream();
        // A reference device context is created for this call only and deleted once drawing ends;
        // the metafile records into the memory stream, framed in pixels.
        IntPtr intPtr = GdiNativeMethods.CreateDC(StringResolver.Decode(-75600190), null, null, IntPtr.Zero);
        RectangleF rect = new RectangleF(0f, 0f, width, height);
        Metafile metafile = new Metafile(memoryStream, intPtr, rect, MetafileFrameUnit.Pixel, EmfType.EmfOnly);
        Graphics graphics = Graphics.FromImage(metafile);
        graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
        IntPtr hdc = graphics.GetHdc();
        RtfImageRenderer.RenderToDevice(richTextBox, hdc, rect);
        // The HDC is released before the Graphics is disposed, which keeps the GetHdc/ReleaseHdc
        // pair intact.
        graphics.ReleaseHdc(hdc);
        graphics.Dispose();
        GdiNativeMethods.DeleteDC(intPtr);
        memoryStream.Close();
        return metafile;
    }

    /// <summary>
    /// Uses the same recording path as RenderMetafile, but first sets the control's right margin 5
    /// units inside the frame, so a 200-wide frame wraps text at 195.
    /// </summary>
    internal static Image RenderDocumentMetafile(FormattedRichTextBox richTextBox, float width, float height)
    {
        if (richTextBox == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621351));
        }
        MemoryStream memoryStream = new MemoryStream();
        IntPtr intPtr = GdiNativeMethods.CreateDC(StringResolver.Decode(-75600190), null, null, IntPtr.Zero);
        richTextBox.RightMargin = (int)width - 5;
        RectangleF rect = new RectangleF(0f, 0f, width, height);
        Metafile metafile = new Metafile(memoryStream, intPtr, rect, MetafileFrameUnit.Pixel, EmfType.EmfOnly);
        Graphics graphics = Graphics.FromImage(metafile);
        graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
        IntPtr hdc = graphics.GetHdc();
        RtfImageRenderer.RenderToDevice(richTextBox, hdc, rect);
        graphics.ReleaseHdc(hdc);
        graphics.Dispose();
        GdiNativeMethods.DeleteDC(intPtr);
        memoryStream.Close();
        return metafile;
    }

    private static Image RenderBitmap(RichTextBox richTextBox, float width, float height)
    {
        if (richTextBox == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621356));
        }
        RectangleF rectangle = new RectangleF(0f, 0f, width, height);
        // Width and height are truncated to whole pixels. Bitmap rejects a zero size, and
        // RenderToImage forces a width of at least 1.
        Bitmap bitmap = new Bitmap((int)width, (int)height);
        Graphics graphics = Graphics.FromImage(bitmap);
        graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
        IntPtr intPtr = graphics.GetHdc();
        RtfImageRenderer.RenderToDevice(richTextBox, intPtr, rectangle);
        graphics.ReleaseHdc(intPtr);
        graphics.Dispose();
        return bitmap;
    }

    /// <summary>
    /// Asks the control to draw its whole text, from character 0 to TextLength, into hdc within
    /// bounds.
    /// </summary>
    private static void RenderToDevice(RichTextBox richTextBox, IntPtr hdc, RectangleF bounds)
    {
        if (richTextBox == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621341));
        }
        BoundsRect box;
        GridCell chrg = default(GridCell);
        chrg.Row = 0;
        chrg.Column = richTextBox.TextLength;
        // Both device-capability values divide the bounds in ScaleRectangle, and ToTwips then
        // multiplies by 1440. For example, bounds 192 wide with a value of 96 give a box 2 × 1440
        // = 2880 units wide.
        float num = (float)GdiNativeMethods.GetDeviceCaps(hdc, 88);
        float num2 = (float)GdiNativeMethods.GetDeviceCaps(hdc, 90);
        RectangleF rectangleF = RtfImageRenderer.ScaleRectangle(bounds, num, num2);
        box.Left = RtfImageRenderer.ToTwips(rectangleF.Left);
        box.Top = RtfImageRenderer.ToTwips(rectangleF.Top);
        // Right and Bottom hold the scaled width and height. These equal the far edges only
        // because Left and Top are always 0 here.
        box.Right = RtfImageRenderer.ToTwips(rectangleF.Width);
        box.Bottom = RtfImageRenderer.ToTwips(rectangleF.Height);
        // The same box is used for both InputBuffer and OutputBuffer, and the drawing DC also
        // serves as the target DC.
        NativeBuffers structure = new NativeBuffers
        {
            CharRange = chrg,
            Hdc = hdc,
            TargetHdc = hdc,
            InputBuffer = box,
            OutputBuffer = box
        };
        IntPtr intPtr = new IntPtr(0);
        IntPtr intPtr2 = new IntPtr(0);
        // Message 1081 is sent three times: first with a zero pointer, then with the marshalled
        // structure, and again with zero after message 1075 has received a copy of the box.
        GdiNativeMethods.SendMessage(richTextBox.Handle, 1081, intPtr, intPtr2);
        // Each unmanaged copy lives only for the one synchronous SendMessage that reads it.
        intPtr2 = Marshal.AllocCoTaskMem(Marshal.SizeOf<NativeBuffers>(structure));
        Marshal.StructureToPtr<NativeBuffers>(structure, intPtr2, false);
        GdiNativeMethods.SendMessage(richTextBox.Handle, 1081, intPtr, intPtr2);
        Marshal.FreeCoTaskMem(intPtr2);
        BoundsRect rect = new BoundsRect(box.Left, box.Top, box.Right, box.Bottom);
        intPtr2 = Marshal.AllocCoTaskMem(Marshal.SizeOf<BoundsRect>(rect));
        Marshal.StructureToPtr<BoundsRect>(rect, intPtr2, false);
        GdiNativeMethods.SendMessage(richTextBox.Handle, 1075, new IntPtr(0), intPtr2);
        Marshal.FreeCoTaskMem(intPtr2);
        intPtr = new IntPtr(0);
        intPtr2 = new IntPtr(0);
        GdiNativeMethods.SendMessage(richTextBox.Handle, 1081, intPtr, intPtr2);
    }

    /// <summary>
    /// Multiplies whole units by 1440; inputs above about 1.49 million go beyond the int range.
    /// </summary>
    private static int ToTwips(int value)
    {
        float num = (float)value;
        return (int)(num * 1440f);
    }

    /// <summary>
    /// Truncates toward zero, so 1.9999 becomes 2879 rather than 2880.
    /// </summary>
    private static int ToTwips(float value)
    {
        float num = value;
        return (int)(num * 1440f);
    }

    /// <summary>
    /// Divides each coordinate by the value for its axis; a zero value gives infinity.
    /// </summary>
    private static RectangleF ScaleRectangle(RectangleF rect, float dpiX, float dpiY)
    {
        float x = rect.X / dpiX;
        float y = rect.Y / dpiY;
        float width = rect.Width / dpiX;
        float height = rect.Height / dpiY;
        return new RectangleF(x, y, width, height);
    }

    private static void SetContent(RichTextBox richTextBox, string text)
    {
        if (richTextBox == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75620918));
        }
        if (text == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75620927));
        }
        // IsRtf decides whether the string is loaded as rich text or as literal characters.
        if (RtfImageRenderer.IsRtf(text))
        {
            richTextBox.Rtf = text;
            return;
        }
        richTextBox.Text = text;
    }

    /// <summary>
    /// Records the content size the control asks for. It runs during SetContent, inside
    /// RenderToImage's lock.
    /// </summary>
    private static void OnContentsResized(object sender, ContentsResizedEventArgs args)
    {
        lock (RtfImageRenderer._type)
        {
            RtfImageRenderer._rect = args.NewRectangle;
        }
    }
}
