/*
 * Loads a font alias table from an embedded CSV resource once, in the static constructor, into
 * sets of known and hidden names. The static lookups only read those sets afterward. AreAllKnown
 * checks a comma-separated list of names, IsHidden checks one name, and NormalizeFileName turns a
 * font file path into a bare lower-case file name.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Text.RegularExpressions;
using System.Web;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

internal sealed class FileTypeRegistry
{
  private static readonly HashSet<string> hiddenNames = new HashSet<string>();
  private static readonly HashSet<string> knownNames = new HashSet<string>();
  private static readonly List<string> allNames;

  static FileTypeRegistry()
  {
    Dictionary<string, string> dictionary = new Dictionary<string, string>();
    string[] strArray;
    using (StreamReader streamReader = new StreamReader(ResourceUtil.OpenResourceStream("Episerver.PDF.dll.Episerver.PDF-FontAliases.csv")))
    {
      string line;
      while ((line = streamReader.ReadLine()) != null)
      {
        // Lines starting with # are comments and are skipped.
        if (!line.StartsWith("#"))
        {
          // Empty fields are dropped before indexing, so later fields shift left and each line
          // needs at least three non-empty fields. Example: Foo;x;x;foo-bold marks Foo as known
          // and hidden and maps the alias foo-bold to Foo.
          strArray = line.Split(new char[1]
          {
            ';'
          }, StringSplitOptions.RemoveEmptyEntries);
          string key = strArray[0];
          if (strArray[1] == "x")
            FileTypeRegistry.knownNames.Add(key);
          if (strArray[2] == "x")
            FileTypeRegistry.hiddenNames.Add(key);
          // Aliases are lowercased before use as keys, and a later line with the same alias
          // overwrites the earlier mapping.
          for (int index = 3; index < strArray.Length; ++index)
            dictionary[strArray[index].ToLower()] = key;
        }
      }
    }
    FileTypeRegistry.allNames = new List<string>((IEnumerable<string>) new HashSet<string>(FileTypeRegistry.knownNames.Concat(dictionary.Values)));
    FileTypeRegistry.allNames.Sort();
  }

  public static IEnumerable<string> GetAllNames()
  {
    return (IEnumerable<string>) FileTypeRegistry.allNames;
  }

  public static bool IsHidden(string name)
  {
    return FileTypeRegistry.hiddenNames.Contains(name);
  }

  /// <summary>
  /// Null returns false. Otherwise every trimmed comma-separated part must match a known name
  /// exactly, case included, and one unknown part returns false.
  /// </summary>
  public static bool AreAllKnown(string names)
  {
    if (names == null)
      return false;
    foreach (string str in names.Split(new char[1]
    {
      ','
    }))
    {
      if (!FileTypeRegistry.knownNames.Contains(str.Trim()))
        return false;
    }
    return true;
  }

  private static string NormalizeFileName(string fileName)
  {
    fileName = fileName.ToLower();
    // Drops the directory and strips one leading word character plus underscore from the stem, so
    // C:\Fonts\B_Serif.TTF becomes serif.ttf.
    return Regex.Replace(Path.GetFileNameWithoutExtension(fileName), "^(\\w)_", string.Empty) + Path.GetExtension(fileName);
  }
}
