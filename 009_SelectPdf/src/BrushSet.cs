/*
 * Holds four pens, named back, fore, line and grid, that drawing code reads and replaces one at a
 * time or all together. Each starts as its own solid black pen. AssignBrushes points all four
 * fields at one pen, and AreBrushesEqual reports whether they are in that collapsed state.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO.Compression;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Web;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

internal sealed class BrushSet
{
  private Pen2 backBrush;
  private Pen2 foreBrush;
  private Pen2 lineBrush;
  private Pen2 gridBrush;

  /// <summary>
  /// Four separate Pen2 instances are built rather than one shared pen, so the fields start out not
  /// aliasing each other.
  /// </summary>
  public BrushSet()
  {
    Pen2 pen1 = new Pen2(new DeviceColor((byte) 0, (byte) 0, (byte) 0));
    pen1.DashStyle(DashKind.Solid);
    Pen2 pen2 = new Pen2(new DeviceColor((byte) 0, (byte) 0, (byte) 0));
    pen2.DashStyle(DashKind.Solid);
    Pen2 pen3 = new Pen2(new DeviceColor((byte) 0, (byte) 0, (byte) 0));
    pen3.DashStyle(DashKind.Solid);
    Pen2 pen4 = new Pen2(new DeviceColor((byte) 0, (byte) 0, (byte) 0));
    pen4.DashStyle(DashKind.Solid);
    backBrush = pen1;
    foreBrush = pen2;
    lineBrush = pen3;
    gridBrush = pen4;
  }

  public Pen2 GetBackBrush()
  {
    return backBrush;
  }

  public void SetBackBrush(Pen2 pen)
  {
    backBrush = pen;
  }

  public Pen2 GetForeBrush()
  {
    return foreBrush;
  }

  public void SetForeBrush(Pen2 pen)
  {
    foreBrush = pen;
  }

  public Pen2 GetLineBrush()
  {
    return lineBrush;
  }

  public void SetLineBrush(Pen2 pen)
  {
    lineBrush = pen;
  }

  public Pen2 GetGridBrush()
  {
    return gridBrush;
  }

  public void SetGridBrush(Pen2 pen)
  {
    gridBrush = pen;
  }

  /// <summary>Sets all four pens to the same pen</summary>
  public void AssignBrushes(Pen2 pen)
  {
    gridBrush = pen;
    lineBrush = pen;
    foreBrush = pen;
    backBrush = pen;
  }

  /// <summary>
  /// Returns true only when back matches fore, line and grid under Pen2's equality operators, as it
  /// does right after AssignBrushes. The first mismatch returns false at once.
  /// </summary>
  internal bool AreBrushesEqual()
  {
    if (backBrush != foreBrush)
      return false;
    if (backBrush != lineBrush)
      return false;
    return backBrush == gridBrush;
  }

  public static BrushSet Create()
  {
    return new BrushSet();
  }
}
