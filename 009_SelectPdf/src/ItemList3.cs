/*
 * A list of ElementSet2 items with two bulk operations. CloneAll builds a new list from each
 * item's Clone and leaves this list untouched. ApplyAll calls ApplyTo with one matrix on every
 * item in place, in list order.
 */
using System.Collections.Generic;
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

internal sealed class ItemList3 : List<ElementSet2>
{
  public ItemList3 CloneAll()
  {
    ItemList3 result = new ItemList3();
    foreach (ElementSet2 item in this)
      result.Add(item.Clone());
    return result;
  }

  public void ApplyAll(AffineMatrix2 matrix)
  {
    foreach (ElementSet2 item in this)
      item.ApplyTo(matrix);
  }
}
