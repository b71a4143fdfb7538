/*
 * Wraps a private list of objects that derived classes fill through GetItems, and exposes count,
 * enumeration, clearing and copying into an ISource array.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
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

public class ObjectCollection2 : IEnumerable
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  private List<object> items;

  public ObjectCollection2()
  {
    items = new List<object>();
  }

  public int GetCount()
  {
    return items.Count;
  }

  protected List<object> GetItems()
  {
    return items;
  }

  /// <summary>
  /// Checks the array and start index before List.CopyTo. CopyTo then throws if fewer than GetCount
  /// slots remain after index. Because the ISource array is filled through object-array covariance,
  /// any stored item that is not an ISource makes the copy fail.
  /// </summary>
  internal void CopyItems(ISource[] array, int index)
  {
    if (array == null)
      throw new ArgumentNullException((string) null);
    if (index < 0)
      throw new ArgumentOutOfRangeException((string) null);
    items.CopyTo(array, index);
  }

  public IEnumerator GetEnumerator()
  {
    return items.GetEnumerator();
  }

  internal void ClearItems()
  {
    GetItems().Clear();
  }
}
