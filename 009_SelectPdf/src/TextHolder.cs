/*
 * A mutable holder for one string. GetText returns null until SetText is called, and any value,
 * null included, is stored as given.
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

internal sealed class TextHolder
{
  private string text;

  public string GetText()
  {
    return text;
  }

  public void SetText(string value)
  {
    text = value;
  }
}
