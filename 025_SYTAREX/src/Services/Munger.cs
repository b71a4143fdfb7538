/*
 * Reflection helpers that read and write an object's members by name, plus a dictionary that pulls
 * named values out of a string. GetObjectData takes a snapshot of an object's public properties
 * and fields as formatted strings. GetValue and SetValue walk dotted paths such as
 * "Customer.Address.City". When a segment is not a member, they fall back to the type's string
 * "Item" indexer. SetPropertySafe converts the incoming value to the member's type before it
 * assigns it. PatternMatcherDictionary turns a "{key}" template into a regex with named groups and
 * refills itself whenever Pattern or Input changes.
 */
using SYTAREX.Extensions;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;

namespace SYTAREX.Services {
  public static class Munger {

    /// <summary>
    /// Null becomes an empty string, and a Color becomes its HTML form. Any text that parses as a
    /// double is rewritten with at most two decimals, so "3.14159" becomes "3.14" and "12.0"
    /// becomes "12".
    /// </summary>
    private static string FormatValue(object value) {
      if (value == null)
        return string.Empty;

      if (value is Color) {
        return ColorTranslator.ToHtml((Color)value);
      }

      string valueString = value.ToString();

      double dval;
      if (double.TryParse(valueString, out dval)) {
        valueString = dval.ToString("0.##");
      }

      return valueString;
    }

    /// <summary>
    /// Only public members are read. Properties are added before fields, so when a name appears
    /// twice the property's value is kept.
    /// </summary>
    public static Dictionary<string, string> GetObjectData(object sourceObject, bool includeProperties = true, bool includeFields = true) {
      var dict = new Dictionary<string, string>();
      Type type = sourceObject.GetType();

      var properties = type.GetProperties();

      foreach (PropertyInfo property in properties) {
        object[] index = null;
        var ix = property.GetIndexParameters().Length;
        // An indexed property gets an array of nulls, one for each index parameter. If reading the
        // value throws, the property is left out of the result.
        if (ix > 0) {
          index = new object[ix];
        }
        try {
          object value = property.GetValue(sourceObject, index);
          if (!dict.ContainsKey(property.Name))
            dict.Add(property.Name, FormatValue(value));
        } catch (Exception)
        // *** So we can see it in the debugger as each exception is thrown
        {
          Console.WriteLine("Unable to get property value: " + property.Name);
        }
      }

      // The parameterless GetFields returns only public fields. Unlike property reads, a failing
      // field read is not caught here.
      FieldInfo[] fields = type.GetFields();
      foreach (FieldInfo field in fields) {
        object value = field.GetValue(sourceObject);

        if (!dict.ContainsKey(field.Name))
          dict.Add(field.Name, FormatValue(value));
      }

      return dict;
    }

    /// <summary>
    /// Returns null for an empty path. Each segment is resolved against the previous result as a
    /// public or non-public parameterless method, property or field. A null anywhere along the way
    /// stops the walk and returns null.
    /// </summary>
    public static object GetValue(object target, string aspectName) {
      if (string.IsNullOrEmpty(aspectName))
        return null;

      var parts = new List<string>();

      // Names are split on every dot, so a member name can never contain one.
      parts = new List<string>(aspectName.Split('.'));

      foreach (string part in parts) {
        if (target == null)
          break;

        try {
          target = target.GetType().InvokeMember(
              part,
              BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.InvokeMethod | BindingFlags.GetProperty | BindingFlags.GetField,
              null,
              target,
              null);
        } catch (MissingMethodException)
        // Retry as a property getter with a string parameter
        {
          try {
            // This fallback lets a path index into a string-keyed collection. For example,
            // "Row.Amount" on a DataRow resolves to row["Amount"].
            target = target.GetType().InvokeMember(
                "Item",
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.GetProperty,
                null,
                target,
                new object[1] { part });
          } catch {
            // On failure this returns an error message as a string rather than throwing, so
            // callers get a string result instead of an exception.
            return string.Format("'{0}' is not a parameter-less method, property or field of type '{1}'", part, target.GetType());
          }
        }
      }
      return target;
    }

    /// <summary>
    /// Matches the name exactly, public or non-public. Both the property branch and the field
    /// branch run, so a property and a field with the same name are both set.
    /// </summary>
    public static void SetPropertySafe(object target, string aspectName, object value) {
      Type type = target.GetType();

      // *** First try for a property
      PropertyInfo rProperty =
        type.GetProperty(
          aspectName,
          BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.SetProperty | BindingFlags.SetField);

      if (rProperty != null) {
        // A null value is set as it is (a value type takes its default); a type with no matching
        // branch is left unchanged without any error.
        if (value == null || rProperty.PropertyType == value.GetType()) {
          // The value is assigned as it is when its type matches exactly. Otherwise the first
          // matching type test below chooses the conversion.
          rProperty.SetValue(target, value);
        } else if (rProperty.PropertyType.IsFloat()) {
          rProperty.SetValue(target, value.ToFloat());
        } else if (rProperty.PropertyType.IsSingle()) {
          rProperty.SetValue(target, value.ToSingle());
        } else if (rProperty.PropertyType.IsDouble()) {
          rProperty.SetValue(target, value.ToDouble());
        } else if (rProperty.PropertyType.IsDecimal()) {
          rProperty.SetValue(target, value.ToDecimal());
        } else if (rProperty.PropertyType.IsInt()) {
          rProperty.SetValue(target, value.ToInt());
        } else if (rProperty.PropertyType.IsShort()) {
          rProperty.SetValue(target, value.ToShort());
        } else if (rProperty.PropertyType.IsLong()) {
          rProperty.SetValue(target, value.ToLong());
        } else if (rProperty.PropertyType.IsBool()) {
          rProperty.SetValue(target, value.ToBool());
        } else if (rProperty.PropertyType.IsString()) {
          rProperty.SetValue(target, SafeDataCaster.ToString(value, ""));
        }
      }

      // *** Then try for a field
      FieldInfo fieldInfo = type.GetField(aspectName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.SetField | BindingFlags.SetProperty | BindingFlags.NonPublic);
      // A field follows the same rules as a property, with one addition: an enum field receives
      // the value converted with ToInt.
      if (fieldInfo != null) {
        if (value == null || fieldInfo.FieldType == value.GetType()) {
          fieldInfo.SetValue(target, value);
        } else if (fieldInfo.FieldType.IsFloat()) {
          fieldInfo.SetValue(target, value.ToFloat());
        } else if (fieldInfo.FieldType.IsDouble()) {
          fieldInfo.SetValue(target, value.ToDouble());
        } else if (fieldInfo.FieldType.IsSingle()) {
          fieldInfo.SetValue(target, value.ToSingle());
        } else if (fieldInfo.FieldType.IsDecimal()) {
          fieldInfo.SetValue(target, value.ToDecimal());
        } else if (fieldInfo.FieldType.IsInt()) {
          fieldInfo.SetValue(target, value.ToInt());
        } else if (fieldInfo.FieldType.IsShort()) {
          fieldInfo.SetValue(target, value.ToShort());
        } else if (fieldInfo.FieldType.IsLong()) {
          fieldInfo.SetValue(target, value.ToLong());
        } else if (fieldInfo.FieldType.IsBool()) {
          fieldInfo.SetValue(target, value.ToBool());
        } else if (fieldInfo.FieldType.IsEnum) {
          fieldInfo.SetValue(target, value.ToInt());
        } else if (fieldInfo.FieldType.IsString()) {
          fieldInfo.SetValue(target, SafeDataCaster.ToString(value, ""));
        }
      }
    }

    /// <summary>
    /// Walks every segment except the last, the same way GetValue does. For example,
    /// "Customer.Address.City" resolves Customer, then Address, and then sets City on the result.
    /// </summary>
    public static void SetValue(object target, string aspectName, object value) {
      if (string.IsNullOrEmpty(aspectName))
        return;

      var parts = new List<string>();

      parts = new List<string>(aspectName.Split('.'));

      // *** traverse the parts to go into leaf objects if necessary
      for (int i = 0; i < parts.Count - 1; i++) {
        if (target == null)
          break;

        try {
          target = target.GetType().InvokeMember(
              parts[i],
              BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.InvokeMethod | BindingFlags.GetProperty | BindingFlags.GetField,
              null,
              target,
              null);
        } catch (MissingMethodException)
        // Retry as a property getter with a string parameter
        {
          try {
            target = target.GetType().InvokeMember(
                "Item",
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.GetProperty,
                null,
                target,
                new object[1] { parts[i] });
          } catch {
            // A segment that is neither a member nor reachable through the string indexer ends the
            // call silently, and nothing is set.
            return;
          }
        }
      }

      // A null anywhere along the path also means nothing is set, and no error is raised.
      if (target == null)
        return;

      string member = parts[parts.Count - 1];
      try {
        // Only MissingMethodException is caught and rethrown with the full path. Other failures,
        // such as a value of the wrong type, pass through unchanged.
        target.GetType().InvokeMember(
            member,
            BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.SetField | BindingFlags.SetProperty,
            null,
            target,
            new object[] { value });
      } catch (MissingMethodException)
      {
        // *** Failed somewhere along the way
        throw new MissingMethodException("Setting " + aspectName + " failed");
      }
    }
  }

  /// <summary>
  /// Pattern "{name}_{id}.txt" becomes the regex "(?&lt;name&gt;.+?)_(?&lt;id&gt;.+?)\.txt".
  /// Matching it against "report_42.txt" gives name = "report" and id = "42".
  /// </summary>
  public class PatternMatcherDictionary : Dictionary<string, string> {
    private string _input;

    private string _pattern;

    /// <summary>
    /// With only a pattern, nothing is parsed until Input is set.
    /// </summary>
    public PatternMatcherDictionary(string pattern) {
      _pattern = pattern;
    }

    public PatternMatcherDictionary(string pattern, string input) {
      _pattern = pattern;
      _input = input;
      BuildKeyValuePairs();
    }

    private void BuildKeyValuePairs() {
      // Rebuilding does not clear the dictionary, so keys left from an earlier pattern stay in
      // place.
      if (string.IsNullOrEmpty(_pattern) || string.IsNullOrEmpty(_input))
        return;

      List<string> pairKeys = new List<string>();

      // extract out the key order from the pattern
      string matchPattern = "(\\{.+?})";         // must be lazy (eg ?)
      Regex re1 = new Regex(matchPattern);
      string outputPattern = string.Empty;
      // The capture group in the split pattern keeps each "{key}" token in the result. For
      // example, "{a}/{b}" splits into "", "{a}", "/", "{b}", "".
      List<string> outputParts = new List<string>(Regex.Split(_pattern, matchPattern));

      // Remove trailing and leading empty strings after Split - we can get right-lazy matches
      if (string.IsNullOrEmpty(outputParts[0])) outputParts.RemoveAt(0);
      int lastIndex = outputParts.Count - 1;
      if (string.IsNullOrEmpty(outputParts[lastIndex])) outputParts.RemoveAt(lastIndex);

      foreach (string part in outputParts) {
        if (re1.IsMatch(part))
        // Last match may not contain the remaining part of the pattern. We need to be greedy
        {
          // The key becomes a regex group name, so it has to be a valid group name.
          string key = part.Substring(1, part.Length - 2);  // Strip off the {} delimiters
          // Last part must be greedy
          if (part == outputParts.Last())
            outputPattern = outputPattern + "(?<" + key + ">.+)";
          else
            outputPattern = outputPattern + "(?<" + key + ">.+?)";

          pairKeys.Add(key);
        } else
          outputPattern = outputPattern + Regex.Escape(part);
      }

      // The match is not anchored, so it can start anywhere in the input. If nothing matches,
      // every key is set to an empty string.
      var m = Regex.Match(_input, outputPattern);
      foreach (string key in pairKeys) {
        this[key] = m.Groups[key].Value;
      }
    }

    public string Input {
      get {
        return _input;
      }
      set {
        _input = value;
        // Each assignment reparses immediately, so setting Pattern and then Input parses twice.
        BuildKeyValuePairs();
      }
    }

    public string Pattern {
      get {
        return _pattern;
      }
      set {
        _pattern = value;
        BuildKeyValuePairs();
      }
    }
  }
}
