/*
 * Converts lengths between measurement units by going through pixels at a chosen resolution. The
 * static constructor reads the display device's resolution and size once. Every instance builds a
 * factor table from one dots-per-inch value. Convert multiplies by the source unit's factor and
 * then divides by the target unit's, and the rectangle, point and size overloads apply that scalar
 * conversion to every component.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO.Compression;
using System.Linq;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Web;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

[SecurityCritical]
internal sealed class DpiConverter
{
  internal static readonly float dpiX;
  internal static readonly float dpiY;
  internal static readonly float screenWidthMm;
  internal static readonly float screenHeightMm;
  internal static readonly float screenWidthPx;
  internal static readonly float screenHeightPx;
  private double[] factors;

  /// <summary>
  /// The 96 defaults are overwritten by whatever GetDeviceCaps returns for the device context,
  /// which is released after all six values are read.
  /// </summary>
  static DpiConverter()
  {
    DpiConverter.dpiX = 96f;
    DpiConverter.dpiY = 96f;
    IntPtr scrDC = GdiNativeMethods.CreateDC((string) null, (string) null, (string) null, IntPtr.Zero);
    DpiConverter.dpiX = GdiNativeMethods.GetDeviceCaps(scrDC, 88);
    DpiConverter.dpiY = GdiNativeMethods.GetDeviceCaps(scrDC, 90);
    DpiConverter.screenWidthMm = GdiNativeMethods.GetDeviceCaps(scrDC, 4);
    DpiConverter.screenHeightMm = GdiNativeMethods.GetDeviceCaps(scrDC, 6);
    DpiConverter.screenWidthPx = GdiNativeMethods.GetDeviceCaps(scrDC, 8);
    DpiConverter.screenHeightPx = GdiNativeMethods.GetDeviceCaps(scrDC, 10);
    GdiNativeMethods.DeleteDC(scrDC);
  }

  /// <summary>
  /// Uses the horizontal screen resolution, since no separate vertical factor is kept.
  /// </summary>
  public DpiConverter()
  {
    this.SetResolution(DpiConverter.dpiX);
  }

  public DpiConverter(float dpi)
  {
    this.SetResolution(dpi);
  }

  public DpiConverter(Graphics graphics)
  {
    // Only the horizontal resolution of the graphics is used.
    if (graphics == null)
      throw new ArgumentNullException((string) null);
    this.SetResolution(graphics.DpiX);
  }

  /// <summary>Convert a value between two measure units.</summary>
  public float Convert(
    float value,
    MeasureUnit2 fromUnit,
    MeasureUnit2 toUnit)
  {
    // Example at 96 dpi: 72 in the unit with factor dpi/72 becomes 96 pixels, and 96 pixels in the
    // unit with factor dpi gives 1.
    return this.FromBase(this.ToBase(value, fromUnit), toUnit);
  }

  /// <summary>        Convert to pixels from arbitrary coordinate space        </summary>
  public float ToBase(float value, MeasureUnit2 unit)
  {
    // The unit's integer value indexes the factor table directly, so any value outside 0 to 6
    // throws IndexOutOfRangeException.
    int index = (int) unit;
    return (float) ((double) value * this.factors[index]);
  }

  /// <summary>        Convert rectangle to pixels from arbitrary coordinate space        </summary>
  public RectangleF ToBase(RectangleF rect, MeasureUnit2 unit)
  {
    float X = this.ToBase(rect.X, unit);
    float Y = this.ToBase(rect.Y, unit);
    float Width = this.ToBase(rect.Width, unit);
    float Height = this.ToBase(rect.Height, unit);
    return new RectangleF(X, Y, Width, Height);
  }

  /// <summary>   Convert point to pixels from arbitrary coordinate space     </summary>
  public PointF ToBase(PointF point, MeasureUnit2 unit)
  {
    float X = this.ToBase(point.X, unit);
    float Y = this.ToBase(point.Y, unit);
    return new PointF(X, Y);
  }

  /// <summary>        Convert size to pixels from arbitrary coordinate space        </summary>
  public SizeF ToBase(SizeF size, MeasureUnit2 unit)
  {
    float width = this.ToBase(size.Width, unit);
    float height = this.ToBase(size.Height, unit);
    return new SizeF(width, height);
  }

  /// <summary>        Convert from pixels to arbitrary coordinate space        </summary>
  public float FromBase(float value, MeasureUnit2 unit)
  {
    int index = (int) unit;
    // Dividing by the same factor inverts ToBase, so a round trip returns the original value up to
    // float rounding.
    return (float) ((double) value / this.factors[index]);
  }

  /// <summary>        Convert rectangle from pixels to arbitrary coordinate space        </summary>
  public RectangleF FromBase(RectangleF rect, MeasureUnit2 unit)
  {
    float X = this.FromBase(rect.X, unit);
    float Y = this.FromBase(rect.Y, unit);
    float Width = this.FromBase(rect.Width, unit);
    float Height = this.FromBase(rect.Height, unit);
    return new RectangleF(X, Y, Width, Height);
  }

  /// <summary>        Convert point from pixels to arbitrary coordinate space        </summary>
  public PointF FromBase(PointF point, MeasureUnit2 unit)
  {
    float X = this.FromBase(point.X, unit);
    float Y = this.FromBase(point.Y, unit);
    return new PointF(X, Y);
  }

  /// <summary>        Convert size from pixels to arbitrary coordinate space        </summary>
  public SizeF FromBase(SizeF size, MeasureUnit2 unit)
  {
    float width = this.FromBase(size.Width, unit);
    float height = this.FromBase(size.Height, unit);
    return new SizeF(width, height);
  }

  /// <summary>        Set up conversions based using the given dots per inch setting        </summary>
  private void SetResolution(float dpi)
  {
    // Each entry is pixels per one unit, in unit order: per centimeter (2.54 to the inch), per
    // sixth of an inch, 1 for pixels, per 1/72-inch point, per inch, per 1/300 inch, and per
    // millimeter. At 96 dpi a millimeter is about 3.78 pixels.
    this.factors = new double[7]
    {
      (double) dpi / 2.54,
      (double) dpi / 6.0,
      1.0,
      (double) dpi / 72.0,
      (double) dpi,
      (double) dpi / 300.0,
      (double) dpi / 25.4
    };
  }
}
