/*
 * Gives a shape element two node collections, one per axis, each built on first request and cached
 * in the inherited handleA and handleB fields. Later calls return that same instance. The two
 * overrides only forward to the base class.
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

internal sealed class AxisPair : ShapeElement3
{
  public NodeCollection GetHorizontalAxis()
  {
    // Reuses the cached collection; the true flag passed on creation is what marks this one as
    // horizontal, where the vertical axis passes false.
    if (handleA != null)
      return handleA;
    NodeCollection axis = new NodeCollection(this, true);
    handleA = axis;
    return axis;
  }

  public NodeCollection GetVerticalAxis()
  {
    if (handleB != null)
      return handleB;
    NodeCollection axis = new NodeCollection(this, false);
    handleB = axis;
    return axis;
  }

  protected override void __n7baff8b3f8efde746a3d1825()
  {
    base.__n7baff8b3f8efde746a3d1825();
  }

  protected override void Draw()
  {
    base.Draw();
  }
}
