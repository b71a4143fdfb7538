/*
 * Acts as a layout event argument that also carries an InputState. The base constructor receives
 * every other argument in the same order. The extra style is only stored here and handed back
 * unchanged by GetStyle.
 */
using System.Diagnostics;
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

internal sealed class StyledElement : LayoutEventArgs
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  private InputState style;

  internal StyledElement(PageCanvas canvas, int first, int second, RectangleF bounds, string text, InputState style, bool flag)
    : base(canvas, first, second, bounds, text, flag)
  {
    this.style = style;
  }

  public InputState GetStyle()
  {
    return this.style;
  }
}
