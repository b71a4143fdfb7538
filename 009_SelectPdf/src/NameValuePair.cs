/*
 * A mutable pair of key and value strings. The constructor takes the key first, and either part
 * can be replaced later through its setter without checks, so null is stored as given.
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

internal sealed class NameValuePair
{
  private string value;
  private string key;

  public NameValuePair(string key, string value)
  {
    this.key = key;
    this.value = value;
  }

  public string GetValue()
  {
    return value;
  }

  public void SetValue(string newValue)
  {
    value = newValue;
  }

  public string GetKey()
  {
    return key;
  }

  public void SetKey(string newKey)
  {
    key = newKey;
  }
}
