/*
 * Holds three page-level types that sit between the public API and a native page layer. An image
 * element loads or copies a picture once, at construction, and keeps a clone plus image data built
 * from it. When drawn, it works out any missing width or height from that data and sends either
 * the data or the image with an alpha mask to the native resources. A margins wrapper stores its
 * four values in an element locator and offers one lazily created shared empty instance. A page
 * wrapper forwards orientation, rotation, headers, footers, margins and size to its native page,
 * and sends added elements down a hidden, direct or structure-tagged path.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO.Compression;
using System.Net.Http;
using System.Net.NetworkInformation;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Permissions;
using System.Security.Principal;
using System.Security;
using System.Web;
using System.Web.SessionState;
using SelectPdf;
using Microsoft.Extensions.Logging;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;

namespace SelectPdf
{
/// <summary>
/// Image element whose constructors turn every load, clone or decode failure into an
/// HtmlToPdfException, so a constructed instance holds a cloned image and the image data made from
/// that clone.
/// </summary>
public class PdfImageSection : PdfSectionElement
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float x;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float y;
    /// <summary>
    /// DrawContent treats a width or height of zero or less as automatic and derives it from the
    /// image data.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float width = -1f;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float height = -1f;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Drawing.Image image;
    /// <summary>
    /// Passed to the render properties on every draw.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool renderFlag;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ImageData imageData;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int transparency = 100;
    /// <summary>
    /// Loads from a file path, then keeps a clone and builds image data from that clone.
    /// </summary>
    public PdfImageSection(float x, float y, float width, float height, string fileName)
    {
      this.x = x;
      this.y = y;
      this.width = width;
      this.height = height;
      System.Drawing.Image loadedImage = (System.Drawing.Image) null;
      try
      {
        loadedImage = System.Drawing.Image.FromFile(fileName);
      }
      catch (Exception ex)
      {
        // A missing or unreadable file surfaces here as an HtmlToPdfException carrying the
        // original message.
        throw new HtmlToPdfException(string.Format(ErrorMessages.msu(-1997786488), (object) ex.Message));
      }
      try
      {
        this.image = (System.Drawing.Image) loadedImage.Clone();
      }
      catch (Exception ex)
      {
        throw new HtmlToPdfException(string.Format(ErrorMessages.msu(-1997783738), (object) ex.Message));
      }
      finally
      {
        // Runs whether or not cloning succeeded, so the image loaded from the file is always
        // disposed and only the clone is kept.
        loadedImage.Dispose();
      }
      try
      {
        this.imageData = ImageDataFactory.mnm(this.image);
      }
      catch (Exception ex)
      {
        throw new HtmlToPdfException(string.Format(ErrorMessages.msu(-1997786271), (object) ex.Message));
      }
    }

    /// <summary>
    /// Stores a clone of the caller's image rather than the object itself, then builds image data
    /// from the clone as the file constructor does.
    /// </summary>
    public PdfImageSection(float x, float y, float width, float height, System.Drawing.Image imageObj)
    {
      this.x = x;
      this.y = y;
      this.width = width;
      this.height = height;
      try
      {
        this.image = (System.Drawing.Image) imageObj.Clone();
      }
      catch (Exception ex)
      {
        throw new HtmlToPdfException(string.Format(ErrorMessages.msu(-1997783738), (object) ex.Message));
      }
      try
      {
        this.imageData = ImageDataFactory.mnm(this.image);
      }
      catch (Exception ex)
      {
        throw new HtmlToPdfException(string.Format(ErrorMessages.msu(-1997786271), (object) ex.Message));
      }
    }

    internal ImageData GetImageData()
    {
      return this.imageData;
    }

    public float X
    {
      get
      {
        return this.x;
      }
      set
      {
        this.x = value;
      }
    }

    public float Y
    {
      get
      {
        return this.y;
      }
      set
      {
        this.y = value;
      }
    }

    public float Width
    {
      get
      {
        return this.width;
      }
      set
      {
        this.width = value;
      }
    }

    public float Height
    {
      get
      {
        return this.height;
      }
      set
      {
        this.height = value;
      }
    }

    public System.Drawing.Image Image
    {
      get
      {
        return this.image;
      }
    }

    public int Transparency
    {
      get
      {
        return this.transparency;
      }
      set
      {
        this.transparency = value;
      }
    }

    /// <summary>
    /// Draws only when the target is NativeResources and silently does nothing for any other
    /// target. It sets the render properties, resolves the size, picks the mask path or the image
    /// data path, and then makes two closing calls on the properties.
    /// </summary>
    internal override void DrawContent(object target, object state)
    {
      NativeResources resources = target as NativeResources;
      if (resources == null)
        return;
      if (this.image == null)
        throw new HtmlToPdfException(ErrorMessages.msu(-1997786296));
      IRenderProperties properties = resources.__n838acbffa2b5b1f9fe97948d();
      properties.__n15e62b9c3ae1740858bca5fb(true);
      properties.__nfd56778517f135d8601eec9c(true);
      properties.__n6cbc237876b2f8d8e4c4a358(this.renderFlag);
      properties.__n2fe9f7cbf4e8bcb113ecd264(true);
      properties.__n2fe9f7cbf4e8bcb113ecd264(TextBreakMode.Cropping);
      float drawWidth = this.width;
      float drawHeight = this.height;
      System.Drawing.PointF location = new System.Drawing.PointF(this.x, this.y);
      // Automatic width is the smaller of the space right of x and the image's natural width: the
      // ratio of two image-data values times 72. With values 600 and 150 that is 4 × 72 = 288; a
      // resource width of 595 with x = 50 leaves 545, so 288 is used.
      if ((double) this.width <= 0.0)
      {
        drawWidth = resources.__n7345105b0ed53b25316b846b().Width - this.x;
        float naturalWidth = (float) ((double) this.imageData.__nda2d51986b07572a2b52d3e7() / (double) this.imageData.__n09959f0856d010f48a2e1c6e() * 72.0);
        if ((double) naturalWidth < (double) drawWidth)
          drawWidth = naturalWidth;
      }
      // Automatic height keeps the aspect ratio from the image data and scales from whichever
      // width was chosen. With ratios of 4 and 3 and a width of 288, the height is 288 × 3 / 4 =
      // 216. An explicit width with an automatic height scales the same way.
      if ((double) this.height <= 0.0)
      {
        float widthInches = (float) this.imageData.__nda2d51986b07572a2b52d3e7() / (float) this.imageData.__n09959f0856d010f48a2e1c6e();
        float heightInches = (float) this.imageData.__nbbcfbc51edd8e0770a2f3d77() / (float) this.imageData.__nafd6f8d6b7e190babd52c239();
        drawHeight = drawWidth * heightInches / widthInches;
      }
      System.Drawing.SizeF size = new System.Drawing.SizeF(drawWidth, drawHeight);
      // Images whose pixel format carries alpha go through the mask path with the cloned image
      // itself. All other images use the image data built at construction, passed with -1
      // placeholders and an empty rectangle.
      bool hasAlpha = this.image != null && System.Drawing.Image.IsAlphaPixelFormat(this.image.PixelFormat);
      try
      {
        if (hasAlpha)
        {
          System.Drawing.Image alphaMask = this.CreateAlphaMask(this.image);
          resources.__n71592853261032bf2417619d(location, new System.Drawing.SizeF(size.Width, size.Height), this.image, alphaMask, properties);
        }
        else
          resources.__n71592853261032bf2417619d(location, this.imageData, size, -1f, -1f, properties, System.Drawing.RectangleF.Empty);
      }
      catch (Exception ex)
      {
        throw new HtmlToPdfException(string.Format(ErrorMessages.msu(-1997786309), (object) ex.Message));
      }
      // Reached only after a successful draw, since the catch above rethrows.
      properties.__ncff99c66594e95fa39abf325();
      properties.__nbc0dfa3b24c94deca34a37a1();
    }

    /// <summary>
    /// Builds an 8-bit indexed image the same size as the source, in which each pixel's byte is the
    /// source pixel's alpha. It reads the source through GetPixel as a Bitmap and writes the bytes
    /// straight into the mask's locked memory.
    /// </summary>
    [SecuritySafeCritical]
    private System.Drawing.Image CreateAlphaMask(System.Drawing.Image source)
    {
      System.Drawing.Bitmap sourceBitmap = source as System.Drawing.Bitmap;
      int width = source.Width;
      int height = source.Height;
      Bitmap mask = new Bitmap(width, height, PixelFormat.Format8bppIndexed);
      ColorPalette palette = this.CreatePalette(256U);
      for (uint index = 0; index < 256U; ++index)
      {
        // index × 255 / 255 equals index, so palette entry i is opaque gray (i, i, i) and each
        // stored byte maps directly to that gray level.
        uint level = index * (uint) byte.MaxValue / (uint) byte.MaxValue;
        palette.Entries[(int) index] = Color.FromArgb((int) byte.MaxValue, (int) level, (int) level, (int) level);
      }
      mask.Palette = palette;
      // Rows in locked bitmap memory can be wider than the image, because GDI+ pads each row to a
      // multiple of 4 bytes. That is why the write offset is advanced by the stride rather than
      // the width.
      BitmapData bitmapData = mask.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, mask.PixelFormat);
      int offset = 0;
      int stride = bitmapData.Stride;
      // With one byte per pixel, the padding is stride minus width. For example, a 10-pixel-wide
      // mask with a stride of 12 skips 2 bytes after each row.
      int padding = stride - mask.Width;
      for (int row = 0; row < height; ++row)
      {
        for (int column = 0; column < width; ++column)
        {
          byte alpha = sourceBitmap.GetPixel(column, row).A;
          // Only nonzero alpha values are written; zero entries keep whatever the new bitmap
          // already holds.
          if ((int) alpha != 0)
            Marshal.WriteByte(bitmapData.Scan0, offset, alpha);
          ++offset;
        }
        if (stride != width)
          offset += padding;
      }
      // The bits must be unlocked before the mask is returned and handed to the drawing call.
      mask.UnlockBits(bitmapData);
      return (System.Drawing.Image) mask;
    }

    /// <summary>
    /// ColorPalette has no public constructor, so a palette is taken from a throwaway 1×1 indexed
    /// bitmap. Counts up to 2 give 1bpp, up to 16 give 4bpp, and anything larger gives 8bpp; the
    /// 256 asked for above yields a 256-entry palette.
    /// </summary>
    private ColorPalette CreatePalette(uint numColors)
    {
      PixelFormat format = PixelFormat.Format1bppIndexed;
      if ((long) numColors > 2L)
        format = PixelFormat.Format4bppIndexed;
      if ((long) numColors > 16L)
        format = PixelFormat.Format8bppIndexed;
      Bitmap bitmap = new Bitmap(1, 1, format);
      ColorPalette palette = bitmap.Palette;
      bitmap.Dispose();
      return palette;
    }
}

/// <summary>
/// Margin values live in an element locator. The public constructor takes left, right, top, bottom
/// but passes them to the locator as left, top, right, bottom, and each property reads or writes
/// its own locator accessor.
/// </summary>
public class PdfMargins
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal ElementLocator values;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static PdfMargins emptyMargins;

    public PdfMargins(float left, float right, float top, float bottom)
    {
      try
      {
        this.values = new ElementLocator(left, top, right, bottom);
      }
      catch (Exception ex)
      {
        throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997786133), (object) ex.Message));
      }
    }

    internal PdfMargins(ElementLocator values)
    {
      this.values = values;
    }

    /// <summary>
    /// Created on first read and cached in a static field, so every caller gets the same instance
    /// and changing its properties changes what later callers see.
    /// </summary>
    public static PdfMargins Empty
    {
      get
      {
        if (PdfMargins.emptyMargins == null)
        {
          try
          {
            PdfMargins pdfMargins = new PdfMargins(ElementLocator.hmn());
            PdfMargins.emptyMargins = pdfMargins;
          }
          catch (Exception ex)
          {
            throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997786150), (object) ex.Message));
          }
        }
        return PdfMargins.emptyMargins;
      }
    }

    public float Left
    {
      get
      {
        return this.values.hmg();
      }
      set
      {
        this.values.hmg(value);
      }
    }

    public float Right
    {
      get
      {
        return this.values.hmh();
      }
      set
      {
        this.values.hmh(value);
      }
    }

    public float Bottom
    {
      get
      {
        return this.values.hmi();
      }
      set
      {
        this.values.hmi(value);
      }
    }

    public float Top
    {
      get
      {
        return this.values.hmj();
      }
      set
      {
        this.values.hmj(value);
      }
    }
}

/// <summary>
/// Page wrapper that draws onto the native canvas taken from its native page and reads and writes
/// page settings through that native page.
/// </summary>
public class PdfPage : PdfCanvas
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal NativePage pageObject;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfDocument document;

    /// <summary>
    /// Sets the document, the native page and the canvas together; the members below read the
    /// native page and the canvas without checking for null.
    /// </summary>
    internal static PdfPage Wrap(PdfDocument document, NativePage pageObject)
    {
      return new PdfPage()
      {
        document = document,
        pageObject = pageObject,
        nativeCanvas = pageObject.__nbefedc2feae81c287effdb60()
      };
    }

    public PdfPageOrientation Orientation
    {
      get
      {
        // Converts between the native and the public enum in both directions.
        return NativeEnumConverter.ToLibraryPageOrientation(this.pageObject.__na1827828c297143c6372e523());
      }
      set
      {
        this.pageObject.__n32ab540a463c794f55123bf3(NativeEnumConverter.FromLibraryPageOrientation(value));
      }
    }

    public PdfPageRotation Rotation
    {
      get
      {
        return NativeEnumConverter.ToLibraryPageRotation(this.pageObject.__n7954b25f7d42dbb351909a87());
      }
      set
      {
        this.pageObject.__n32ab540a463c794f55123bf3(NativeEnumConverter.FromLibraryPageRotation(value));
      }
    }

    public PdfTemplate CustomHeader
    {
      get
      {
        // Returns null when the native page has no header template; otherwise it wraps the native
        // template in a new PdfTemplate on every read.
        return this.pageObject.__n07d3aeebc5b42d3ca64ec267() == null ? (PdfTemplate) null : PdfTemplate.FromNative(this.pageObject.__n07d3aeebc5b42d3ca64ec267());
      }
      set
      {
        try
        {
          this.pageObject.__n32ab540a463c794f55123bf3(value.NativeHandle);
        }
        catch (Exception ex)
        {
          throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997786240), (object) ex.Message));
        }
      }
    }

    public PdfTemplate CustomFooter
    {
      get
      {
        // Same as CustomHeader, applied to the footer template.
        return this.pageObject.__n8054c42eff6cfb2ec5a26130() == null ? (PdfTemplate) null : PdfTemplate.FromNative(this.pageObject.__n8054c42eff6cfb2ec5a26130());
      }
      set
      {
        try
        {
          this.pageObject.__na1ae07b9a84da0b9f147f4cd(value.NativeHandle);
        }
        catch (Exception ex)
        {
          throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997786035), (object) ex.Message));
        }
      }
    }

    public bool DisplayHeader
    {
      get
      {
        // The native flag has the opposite meaning of this property, so it is negated on both read
        // and write.
        return !this.pageObject.__n2c3587b98f29575a4bc2f008();
      }
      set
      {
        this.pageObject.__n32ab540a463c794f55123bf3(!value);
      }
    }

    public bool DisplayFooter
    {
      get
      {
        return !this.pageObject.__nb8a81d686f787216b686cba7();
      }
      set
      {
        this.pageObject.__na1ae07b9a84da0b9f147f4cd(!value);
      }
    }

    public PdfMargins Margins
    {
      get
      {
        // Builds a new PdfMargins around the native margin values on every read.
        return new PdfMargins(this.pageObject.__n134d2708d03dccf4e07de546());
      }
    }

    public PdfCustomPageSize PageSize
    {
      get
      {
        // Copies the native width and height into a new PdfCustomPageSize.
        System.Drawing.SizeF sizeF = this.pageObject.__na7761d132d7a6bacfa1d945d();
        return new PdfCustomPageSize(sizeF.Width, this.pageObject.__na7761d132d7a6bacfa1d945d().Height);
      }
    }

    /// <summary>
    /// Renders directly unless there is a document and its engine check passes. In that case hidden
    /// elements are rendered between two canvas calls, and elements that need the canvas are
    /// rendered directly. Elements with a position are wrapped in a structure tag, and the rest
    /// throw if printable. Non-printable untagged elements fall through to the plain render below.
    /// </summary>
    public override PdfRenderingResult Add(PdfPageElement element)
    {
      if (this.document != null && this.document.CheckEngineFlag())
      {
        if (element.IsHidden())
        {
          this.nativeCanvas.__nc839f51320d507d15507601d();
          PdfRenderingResult pdfRenderingResult = element.Render((PdfCanvas) this);
          this.nativeCanvas.__n96c9d2c4d29568ba65dd743f();
          return pdfRenderingResult;
        }
        if (element.NeedsCanvas())
          return element.Render((PdfCanvas) this);
        if (element.GetPosition().HasValue)
        {
          // The tag name comes from the element's position. The canvas returns a number for the
          // opened tag, and after rendering and closing the tag, that number is registered with
          // the engine together with the page, tag name, label and description.
          string s = NativeEnumConverter.GetStructureTagName(element.GetPosition().Value);
          int num = this.nativeCanvas.__n71592853261032bf2417619d(s);
          PdfRenderingResult pdfRenderingResult = element.Render((PdfCanvas) this);
          this.nativeCanvas.__nced4ed49796eb7fb9d9d72e3();
          this.document.Engine.owm(this.pageObject, num, s, element.GetLabel(), element.GetDescription());
          return pdfRenderingResult;
        }
        if (element.IsPrintable())
          throw new PdfDocumentException(ErrorMessages.msu(-1997786102) + element.GetType().Name + ErrorMessages.msu(-1997786082));
      }
      return element.Render((PdfCanvas) this);
    }

    public PdfDocument Document
    {
      get
      {
        return this.document;
      }
    }

    public int PageIndex
    {
      get
      {
        // Looked up by searching the document's page collection on every read, so the value
        // follows pages being inserted or removed.
        return this.Document.Pages.IndexOf(this);
      }
    }
}
}
