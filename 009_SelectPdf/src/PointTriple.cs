/*
 * A path item holding three points: start, middle and end. Clone copies all three into a new item.
 * Visit replaces each point with its image under an affine matrix.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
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

internal sealed class PointTriple : PathItem
{
  private PointD startPoint;
  private PointD midPoint;
  private PointD endPoint;

  public PointD GetStartPoint()
  {
    return startPoint;
  }

  public void SetStartPoint(PointD point)
  {
    startPoint = point;
  }

  public PointD GetMidPoint()
  {
    return midPoint;
  }

  public void SetMidPoint(PointD point)
  {
    midPoint = point;
  }

  public PointD GetEndPoint()
  {
    return endPoint;
  }

  public void SetEndPoint(PointD point)
  {
    endPoint = point;
  }

  public override PathItem Clone()
  {
    PointTriple copy = new PointTriple();
    copy.SetStartPoint(this.GetStartPoint());
    copy.SetMidPoint(this.GetMidPoint());
    copy.SetEndPoint(this.GetEndPoint());
    return copy;
  }

  /// <summary>
  /// Transforms in place, each point independently. The stored points change and no new item is
  /// made, so clone first to keep the original.
  /// </summary>
  public override void Visit(AffineMatrix2 matrix)
  {
    this.SetStartPoint(matrix.Transform(this.GetStartPoint()));
    this.SetMidPoint(matrix.Transform(this.GetMidPoint()));
    this.SetEndPoint(matrix.Transform(this.GetEndPoint()));
  }
}
