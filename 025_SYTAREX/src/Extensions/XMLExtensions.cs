/*
 * Reads and writes typed values as XML attributes, and builds or clears element trees, using
 * System.Xml. Writers turn numbers, colors, points, sizes, booleans and dates into strings. The
 * matching readers parse them back and return the caller's Default when the node is null (where
 * that is checked), the attribute is missing or empty, or parsing fails. Numbers on both sides go
 * through the shared DoubleNumberFormat, so files read the same under any current culture.
 * SerializeObject and DeSerializeObject use reflection to apply the same helpers to every writable
 * public property, steered by the XMLDoNotSerialize and XMLSerializeName attributes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Xml;
using System.Reflection;

using SYTAREX.Services;

namespace SYTAREX.Extensions
{
  public static class XMLExtensions
  {
		/// <summary>
		/// Casts to XmlElement, so passing any other kind of node, such as a text node, throws
		/// InvalidCastException.
		/// </summary>
		public static bool AttributeExists(this XmlNode Parent, string Name)
		{
			return ((XmlElement)Parent).HasAttribute(Name);
		}

		public static bool AttributeExists(this XmlElement Parent, string Name)
    {
      return Parent.HasAttribute(Name);
    }

    /// <summary>
    /// Returns the first direct child element whose name matches Name ignoring case, or null;
    /// grandchildren are not searched.
    /// </summary>
    public static XmlElement FindNode(this XmlNode Parent, string Name)
    {
      // Children that are not elements, such as text, comment or whitespace nodes, are skipped.
      foreach (var Child in Parent.ChildNodes)
      {
        XmlElement Element = Child as XmlElement;
        if (Element != null && string.Compare(Name, Element.Name, true) == 0)
          return Element;
      }
      return null;
    }

    public static void RemoveAllChildren(this XmlElement parent)
    {
      // ChildNodes is a live list, so the children are copied first; removing them inside the
      // first loop would change the list while it is being enumerated.
      List<XmlNode> Remove = new List<XmlNode>();
      foreach (XmlNode childNode in parent.ChildNodes)
      {
        Remove.Add(childNode);
      }
      foreach (XmlNode Node in Remove)
      {
        Node.ParentNode.RemoveChild(Node);
      }
    }

    /// <summary>
    /// Created on the first read of DoubleNumberFormat and then shared by every writer and reader
    /// in this class.
    /// </summary>
    static NumberFormatInfo _DoubleNumberFormat;
    /// <summary>
    /// Fixes '.' as the decimal separator and ',' as the group separator whatever the current
    /// culture, so 1234.5 is written as "1234.5" and read back the same on any machine.
    /// </summary>
    public static NumberFormatInfo DoubleNumberFormat
    {
      get
      {
        if (_DoubleNumberFormat == null)
        {
          _DoubleNumberFormat = new NumberFormatInfo();
          _DoubleNumberFormat.NumberDecimalSeparator = ".";
          _DoubleNumberFormat.NumberGroupSeparator = ",";
          _DoubleNumberFormat.NegativeSign = "-";
          _DoubleNumberFormat.PositiveSign = "+";
          _DoubleNumberFormat.NumberDecimalDigits = 99;
        }
        return _DoubleNumberFormat;
      }
    }

    #region XmlElement Add

    /// <summary>
    /// Sets Name to Value, appending the attribute if it is absent; an existing attribute keeps its
    /// place and only its value changes. The other AddAttribute overloads convert their value to a
    /// string and end here.
    /// </summary>
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, string Value)
    {
      XmlAttribute Attribute = Parent.Attributes[Name];
      if (Attribute == null)
      {
        Attribute = Parent.OwnerDocument.CreateAttribute(Name);
        Parent.SetAttributeNode(Attribute);
      }
      Attribute.Value = Value;
      return Attribute;
    }

    /// <summary>
    /// Works like AddAttribute, but a newly created attribute is inserted before the current first
    /// one; an existing attribute is updated where it stands.
    /// </summary>
    public static XmlAttribute AddFirstAttribute(this XmlElement Parent, string Name, string Value)
    {
      XmlAttribute Attribute = Parent.Attributes[Name];
      if (Attribute == null)
      {
        Attribute = Parent.OwnerDocument.CreateAttribute(Name);
        if (Parent.Attributes.Count > 0)
          Parent.Attributes.InsertBefore(Attribute, Parent.Attributes[0]);
        else
          Parent.Attributes.Append(Attribute);
      }
      Attribute.Value = Value;
      return Attribute;
    }
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, int Value)
    {
      return (AddAttribute(Parent, Name, Value.ToString()));
    }
    /// <summary>
    /// Writes "1" or "0"; GetAttributeBool reads these as well as "true" and "false".
    /// </summary>
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, bool Value)
    {
      string _Value = Value ? "1" : "0";
      return (AddAttribute(Parent, Name, _Value));
    }
    /// <summary>
    /// Uses the general format with DoubleNumberFormat, so -2.5 becomes "-2.5"; GetAttributeDouble
    /// parses it back with the same format.
    /// </summary>
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, double Value)
    {
      return (AddAttribute(Parent, Name, Value.ToString(DoubleNumberFormat)));
    }
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, decimal Value)
    {
      return (AddAttribute(Parent, Name, Value.ToString(DoubleNumberFormat)));
    }
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, float Value)
    {
      return (AddAttribute(Parent, Name, Value.ToString(DoubleNumberFormat)));
    }
    /// <summary>
    /// Stores the packed ARGB value as a signed decimal integer, so opaque red is written as
    /// -65536; GetAttributeColor reverses this with Color.FromArgb.
    /// </summary>
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, Color Value)
    {
      return (AddAttribute(Parent, Name, Value.ToArgb().ToString()));
    }
    /// <summary>
    /// Written as "X,Y", so (10, 20) becomes "10,20", which PointParse splits on the comma.
    /// </summary>
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, Point Value)
    {
      return AddAttribute(Parent, Name, PointFormat(Value));
    }
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, Size Value)
    {
      return AddAttribute(Parent, Name, SizeFormat(Value));
    }
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, SizeF Value)
    {
      return AddAttribute(Parent, Name, SizeFormat(Value));
    }

    /// <summary>
    /// A null value writes an empty attribute, which GetAttributeDate treats as missing and answers
    /// with its Default. Any other value goes through Date and is formatted as yyyyMMdd, the first
    /// form GetAttributeDate tries.
    /// </summary>
    public static XmlAttribute AddAttribute(this XmlElement Parent, string Name, DateTime? Value)
    {
			if (!Value.HasValue)
				return AddAttribute(Parent, Name, string.Empty);

			Date D = new Date(Value);
      return AddAttribute(Parent, Name, D.ToString("yyyyMMdd"));
    }

    #endregion

    #region XmlElement Get

    /// <summary>
    /// Missing and empty attributes both return Default, because XmlElement.GetAttribute yields an
    /// empty string for a missing name. The node must be an XmlElement or the cast throws.
    /// </summary>
    public static string GetAttributeString(this XmlNode Parent, string Name, string Default = "")
    { 
      if (Parent == null)
        return Default;
			string Tmp = ((XmlElement)Parent).GetAttribute(Name);
			if (string.IsNullOrEmpty(Tmp))
        return Default;
			return Tmp;
    }

    public static DateTime? GetAttributeDate(this XmlNode Parent, string Name, DateTime? Default = null)
		{
			if (Parent == null)
        return Default;
      DateTime Val;
      // The compact form written by AddAttribute is tried first, then the current culture. A value
      // that does not parse returns Default.
      string Tmp = GetAttributeString(Parent, Name, "");
      if (DateTime.TryParseExact(Tmp, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out Val) == true)
        return Val;
      if (DateTime.TryParse(Tmp, out Val) == true)
        return Val;
      else
        return Default;
		}

    /// <summary>
    /// Gives the same result as GetAttributeString for every input: a null node, a missing
    /// attribute and an empty attribute all return Default.
    /// </summary>
    public static string GetAttribute(this XmlNode Parent, string Name, string Default = "")
    {
			if (Parent == null)
				return Default;
			string Tmp = ((XmlElement)Parent).GetAttribute(Name);
      if (Tmp.Length == 0)
        return Default;
      return Tmp;
    }

    /// <summary>
    /// Accepts "true" or "false" in any case, and "1" or "0"; anything else, such as "yes" or an
    /// empty value, returns Default.
    /// </summary>
    public static bool GetAttributeBool(this XmlNode Parent, string Name, bool Default = false)
		{
      if (Parent == null)
        return Default;
			string Result = ((XmlElement)Parent).GetAttribute(Name);

			if (string.Compare(Result, "true", true) == 0 || Result == "1")
        return (true);
      if (string.Compare(Result, "false", true) == 0 || Result == "0")
        return (false);

			return Default;
		}


		/// <summary>
		/// Throws ArgumentException when T is not an enum. Enum.TryParse is case-sensitive here and
		/// also accepts numeric strings, so "2" yields the value 2 of T.
		/// </summary>
		public static T GetAttributeEnum<T>(this XmlNode Parent, string Name, T Default)  where T : struct, IConvertible
		{
			if (!typeof(T).IsEnum)
				throw new System.ArgumentException("T must be enum");

			string Result = GetAttributeString(Parent, Name, string.Empty);
			if (Result == string.Empty)
				return Default;

			T Val;
			if (Enum.TryParse(Result, out Val))
				return Val;
			return Default;
		}

		/// <summary>
		/// Returns Default for a missing attribute, an empty one, or text that int.TryParse rejects
		/// under the current culture, such as "12a" or "99999999999".
		/// </summary>
		public static int GetAttributeInt(this XmlNode Parent, string Name, int Default = 0)
    {
			if (Parent == null)
				return Default;

			if (!Parent.AttributeExists(Name))
        return Default;

      string TmpValue = ((XmlElement)Parent).GetAttribute(Name);
			if (string.IsNullOrEmpty(TmpValue))
        return Default;

      int Val;
      if (!int.TryParse(TmpValue, out Val))
        return Default;

			return Val;
		}

		/// <summary>
		/// No emptiness check is needed because a missing attribute reads as an empty string, which
		/// short.TryParse rejects. Values outside -32768..32767 also return Default.
		/// </summary>
		public static short GetAttributeShort(this XmlNode Parent, string Name, short Default = 0)
		{
			if (Parent == null)
				return Default;

			short Val;
			if (!short.TryParse(((XmlElement)Parent).GetAttribute(Name), out Val))
				return Default;

			return Val;
		}

		/// <summary>
		/// Parses with the current culture; empty, missing or out-of-range text returns Default.
		/// </summary>
		public static long GetAttributeLong(this XmlNode Parent, string Name, long Default = 0)
		{
			if (Parent == null)
				return Default;

			long Val;
			if (!long.TryParse(((XmlElement)Parent).GetAttribute(Name), out Val))
				return Default;

			return Val;
		}

    /// <summary>
    /// Same as GetAttributeInt without the separate AttributeExists test; the result matches, since
    /// a missing attribute reads as empty.
    /// </summary>
    public static int GetAttributeInt32(this XmlNode Parent, string Name, int Default = 0)
    {
      if (Parent == null)
        return Default;

			string TmpValue = ((XmlElement)Parent).GetAttribute(Name);
			if (string.IsNullOrEmpty(TmpValue))
        return Default;

      int Val;
      if (!int.TryParse(TmpValue, out Val))
        return Default;

      return Val;
    }

    /// <summary>
    /// AllowThousands, together with ',' as the group separator, means "1,234.5" reads as 1234.5.
    /// </summary>
    public static float GetAttributeFloat(this XmlNode Parent, string Name, float Default = 0)
    {
			if (Parent == null)
				return Default;

			string TmpValue = ((XmlElement)Parent).GetAttribute(Name);

			if (string.IsNullOrEmpty(TmpValue))
        return Default;

      float Val;
      // Parsed with DoubleNumberFormat to match what AddAttribute(float) writes.
      if (!float.TryParse(TmpValue, NumberStyles.Float | NumberStyles.AllowThousands, DoubleNumberFormat, out Val))
        return Default;
      return Val;
    }

    /// <summary>
    /// double.Parse with only a provider accepts floating-point and thousands syntax, as in
    /// "1.5E3"; any exception from parsing is swallowed and Default is returned.
    /// </summary>
    public static double GetAttributeDouble(this XmlNode Parent, string Name, double Default = 0)
    {
			if (Parent == null)
				return Default;

			string TmpValue = ((XmlElement)Parent).GetAttribute(Name);
			if (string.IsNullOrEmpty(TmpValue))
        return Default;

      try
			{
        return double.Parse(TmpValue, DoubleNumberFormat);
      }
      catch
      {
      }

      return Default;
    }

		/// <summary>
		/// NumberStyles.Number allows a sign, thousands separators and a decimal point but no
		/// exponent, so "1E3" returns Default; a missing or empty attribute fails TryParse the same
		/// way.
		/// </summary>
		public static decimal GetAttributeDecimal(this XmlNode Parent, string Name, decimal Default = 0)
		{
			if (Parent == null)
				return Default;

			decimal Val;
			// Parsed with DoubleNumberFormat to match what AddAttribute(decimal) writes.
			if (!decimal.TryParse(((XmlElement)Parent).GetAttribute(Name), NumberStyles.Number, DoubleNumberFormat, out Val))
				return Default;
			return Val;
		}

		/// <summary>
		/// An absent or unreadable value gives Color.Empty.
		/// </summary>
		public static Color GetAttributeColor(this XmlNode Parent, string Name)
    {
      return GetAttributeColor(Parent, Name, Color.Empty);
    }

    /// <summary>
    /// Reads the integer written by AddAttribute(Color); text that int.Parse rejects leaves Result
    /// at Default. A null node is not checked, so the cast throws.
    /// </summary>
    public static Color GetAttributeColor(this XmlNode Parent, string Name, Color Default)
    {
      Color Result = Default;

			string Tmp = ((XmlElement)Parent).GetAttribute(Name);
			if (string.IsNullOrEmpty(Tmp))
        return Default;

      if (Tmp.Length > 0)
      {
        try
        {
          Result = Color.FromArgb(int.Parse(Tmp));
        }
        catch
        {
        }
      }
      return Result;
    }

    /// <summary>
    /// Val starts as Default, so text without exactly one comma leaves it unchanged. A non-numeric
    /// part throws inside PointParse and is caught, which also returns Default.
    /// </summary>
    public static Point GetAttributePoint(this XmlNode Parent, string Name, Point Default)
    {
      string Ret = ((XmlElement)Parent).GetAttribute(Name);
      if (string.IsNullOrEmpty(Ret))
        return Default;

      try
      {
        Point Val = Default;
        PointParse(Ret, ref Val);
        return (Val);
      }
      catch
      {
      }

      return Default;
    }

    /// <summary>
    /// Follows the same pattern as GetAttributePoint, reading "Width,Height".
    /// </summary>
    public static Size GetAttributeSize(this XmlNode Parent, string Name, Size Default)
    {
      string Ret = ((XmlElement)Parent).GetAttribute(Name);
      if (string.IsNullOrEmpty(Ret))
        return Default;

      try
      {
        Size Val = Default;
        SizeParse(Ret, ref Val);
        return (Val);
      }
      catch
      {
      }
      return Default;
    }

		/// <summary>
		/// Only the very first child is examined; if it is text, whitespace or a comment, the
		/// result is null even when an element follows.
		/// </summary>
		public static XmlElement GetFirstChild(this XmlNode Parent)
		{
			return Parent.FirstChild as XmlElement;
		}
    /// <summary>
    /// A missing or unreadable value gives an empty SizeF (0, 0).
    /// </summary>
    public static SizeF GetAttributeSizeF(this XmlNode Parent, string Name)
    {
      return GetAttributeSizeF(Parent, Name, new SizeF());
    }

    public static SizeF GetAttributeSizeF(this XmlNode Parent, string Name, SizeF Default)
    {
      string Ret = ((XmlElement)Parent).GetAttribute(Name);
      if (string.IsNullOrEmpty(Ret))
        return Default;

      try
      {
        SizeF Val = Default;
        SizeParse(Ret, ref Val);
        return (Val);
      }
      catch
      {
      }
      return Default;
    }
    public static string SizeFormat(Size size)
    {
      return size.Width.ToString(DoubleNumberFormat) + "," + size.Height.ToString(DoubleNumberFormat);
    }
    public static string SizeFormat(SizeF size)
    {
      return size.Width.ToString(DoubleNumberFormat) + "," + size.Height.ToString(DoubleNumberFormat);
    }

    public static string PointFormat(Point Location)
    {
      return Location.X.ToString(DoubleNumberFormat) + "," + Location.Y.ToString(DoubleNumberFormat);
    }

    /// <summary>
    /// Floats use the general format, so (1.5, 2) becomes "1.5,2".
    /// </summary>
    public static string PointFormat(PointF Location)
    {
      return Location.X.ToString(DoubleNumberFormat) + "," + Location.Y.ToString(DoubleNumberFormat);
    }

    public static string PointFormat(int X, int Y)
    {
      return X.ToString(DoubleNumberFormat) + "," + Y.ToString(DoubleNumberFormat);
    }

    public static string PointFormat(float X, float Y)
    {
      return X.ToString(DoubleNumberFormat) + "," + Y.ToString(DoubleNumberFormat);
    }

    /// <summary>
    /// Copies the fields into locals because a struct property cannot be passed by ref; the parsed
    /// values are written back only after PointParse returns.
    /// </summary>
    public static void SizeParse(string PointString, ref Size size)
    {
      int Width = size.Width;
      int Height = size.Height;
      PointParse(PointString, ref Width, ref Height);
      size.Width = Width;
      size.Height = Height;
    }

    public static void SizeParse(string PointString, ref SizeF size)
    {
      float Width = size.Width;
      float Height = size.Height;
      PointParse(PointString, ref Width, ref Height);
      size.Width = Width;
      size.Height = Height;
    }
    public static void PointParse(string PointString, ref Point Location)
    {
      int X = Location.X;
      int Y = Location.Y;
      PointParse(PointString, ref X, ref Y);
      Location.X = X;
      Location.Y = Y;
    }

    public static void PointParse(string PointString, ref PointF Location)
    {
      float X = Location.X;
      float Y = Location.Y;
      PointParse(PointString, ref X, ref Y);
      Location.X = X;
      Location.Y = Y;
    }

    /// <summary>
    /// Needs exactly two comma-separated parts: "10,20" sets 10 and 20, while "10" or "1,2,3"
    /// leaves X and Y untouched. A non-numeric part throws FormatException to the caller; if only
    /// the second part fails, X has already been assigned.
    /// </summary>
    public static void PointParse(string PointString, ref int X, ref int Y)
    {
      string[] Pos = PointString.Split(',');
      if (Pos.Length == 2)
      {
        X = int.Parse(Pos[0], DoubleNumberFormat);
        Y = int.Parse(Pos[1], DoubleNumberFormat);
      }
    }

    /// <summary>
    /// Float form of the same rule, so "1.5,-2" gives 1.5 and -2.
    /// </summary>
    public static void PointParse(string PointString, ref float X, ref float Y)
    {
      string[] Pos = PointString.Split(',');
      if (Pos.Length == 2)
      {
        X = float.Parse(Pos[0], DoubleNumberFormat);
        Y = float.Parse(Pos[1], DoubleNumberFormat);
      }
    }

		#endregion

		/// <summary>
		/// An XmlDocument has no OwnerDocument, so it creates the element itself; any other node
		/// uses its owner document. The new element is appended as the last child.
		/// </summary>
		public static XmlElement AddElement(this XmlNode Parent, string Name)
    {
      XmlElement Element;
      if (Parent is XmlDocument)
        Element = ((XmlDocument)Parent).CreateElement(Name);
      else
        Element = Parent.OwnerDocument.CreateElement(Name);
      Parent.AppendChild(Element);
      return Element;
    }

    /// <summary>
    /// An empty Text leaves the element without any text node rather than adding an empty one.
    /// </summary>
    public static XmlElement AddElement(this XmlNode Parent, string Name, string Text)
    {
      XmlElement Element = AddElement(Parent, Name);
      if (Text.Length > 0)
        Element.InnerText = Text;
      return Element;
    }

    /// <summary>
    /// Attribs holds name/value pairs read two at a time, so ("id", "7", "kind", "a") sets id="7"
    /// and kind="a"; the count must be even.
    /// </summary>
    public static XmlElement AddElement(this XmlNode Parent, string Name, string Text, params string[] Attribs)
    {
      XmlElement Element = AddElement(Parent, Name, Text);
      for (int iAttrib = 0; iAttrib < Attribs.Length; iAttrib += 2)
        AddAttribute(Element, Attribs[iAttrib], Attribs[iAttrib + 1]);
      return Element;
    }


    /// <summary>
    /// Only properties with a setter are written, the same set DeSerializeObject reads back. Each
    /// attribute name comes from XMLSerializeName when present, otherwise from the property name.
    /// </summary>
    public static void SerializeObject(this XmlElement node, object sourceObject)
    {
      try
      {
        List<PropertyInfo> Properties = new List<PropertyInfo>(sourceObject.GetType().GetProperties());

        foreach (var thisProp in Properties)
        {
          if (thisProp.CanWrite)
          {
            if (!thisProp.HasAttribute(typeof(XMLDoNotSerialize)))
            {
              string NameValue = thisProp.Name;

              XMLSerializeName XMLName = thisProp.GetAttribute(typeof(XMLSerializeName)) as XMLSerializeName;
              if (XMLName != null)
                NameValue = XMLName.Name;

							// Values that are not IFormattable use ToString, so a bool is written
							// "True" or "False", which GetAttributeBool accepts in any case.
							object PropValue = thisProp.GetValue(sourceObject);
              // Null values are skipped, leaving any existing attribute as it was. Numbers are
              // written with DoubleNumberFormat, as the readers parse them.
              if (PropValue != null)
                node.SetAttribute(NameValue, PropValue is IFormattable Formattable ? Formattable.ToString("", DoubleNumberFormat) : PropValue.ToString());
            }
          }
        }
      }
      catch (Exception err)
      {

        throw err;
      }
    }

    /// <summary>
    /// Every writable property not marked XMLDoNotSerialize is assigned, so a missing attribute
    /// resets it to 0, false or an empty string instead of keeping its current value. A null
    /// destObject returns without doing anything.
    /// </summary>
    public static void DeSerializeObject(this XmlElement node, object destObject)
    {
      if (destObject == null)
        return;
      try
      {
        List<PropertyInfo> Properties = new List<PropertyInfo>(destObject.GetType().GetProperties());

        foreach (var thisProp in Properties)
        {
          if (thisProp.CanWrite)
          {
            if (!thisProp.HasAttribute(typeof(XMLDoNotSerialize)))
            {
              string NameValue = thisProp.Name;

              XMLSerializeName XMLName = thisProp.GetAttribute(typeof(XMLSerializeName)) as XMLSerializeName;
              if (XMLName != null)
                NameValue = XMLName.Name;
              // The type tests run in this order and the first match picks the reader; a type that
              // matches none of them is given the attribute's string.
              if (thisProp.PropertyType.IsInt())
              {
                thisProp.SetValue(destObject, node.GetAttributeInt(NameValue, 0));
              }
              else if (thisProp.PropertyType.IsFloat())
              {
                thisProp.SetValue(destObject, node.GetAttributeFloat(NameValue, 0));
              }
              else if (thisProp.PropertyType.IsDouble())
              {
                thisProp.SetValue(destObject, node.GetAttributeDouble(NameValue, 0));
              }
              else if (thisProp.PropertyType.IsDecimal())
              {
                thisProp.SetValue(destObject, node.GetAttributeDecimal(NameValue, 0));
              }
              else if (thisProp.PropertyType.IsShort())
              {
                thisProp.SetValue(destObject, node.GetAttributeShort(NameValue, 0));
              }
              else if (thisProp.PropertyType.IsLong())
              {
                thisProp.SetValue(destObject, node.GetAttributeLong(NameValue, 0));
              }
              else if (thisProp.PropertyType.IsBool())
              {
                thisProp.SetValue(destObject, node.GetAttributeBool(NameValue, false));
              }
              else
              {
                thisProp.SetValue(destObject, node.GetAttributeString(NameValue, ""));
              }
            }
          }
        }
      }
      catch (Exception err)
      {
        throw err;
      }
    }
    /// <summary>
    /// Matches the exact attribute type only, not subclasses. When nothing matches, it returns a
    /// boxed false rather than null, which the as casts in the serializers turn into null.
    /// </summary>
    public static object GetAttribute(this PropertyInfo property, Type attribute)
    {
      foreach (Attribute MyAttribute in property.GetCustomAttributes())
      {
        if (MyAttribute.GetType() == attribute)
          return MyAttribute;
      }
      return false;
    }
    /// <summary>
    /// Uses the same exact-type comparison as GetAttribute above.
    /// </summary>
    public static bool HasAttribute(this PropertyInfo property, Type attribute)
    {
      foreach (Attribute MyAttribute in property.GetCustomAttributes())
      {
        if (MyAttribute.GetType() == attribute)
          return true;
      }
      return false;
    }
  }
}
