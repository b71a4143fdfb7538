using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml;


namespace SYTAREX.Extensions
{
    public static class ExtensionMethods
    {
        #region Decimal

        public static decimal Average(params decimal[] values) => ListExtensions.Average(values.ToList());
        #endregion

        #region Dictionary
        /// <summary>
        /// Parses XML written by XML(): a root element named Dictionary.String.String whose child
        /// element names are the keys and whose inner text is the value. A repeated child name
        /// throws from Add, and a missing root makes the loop fail on null.
        /// </summary>
        public static Dictionary<string, string> DictionaryXMLLoad(string XML)
        {
            var dictionary = new Dictionary<string, string>();
            XmlDocument xml = new XmlDocument();

            xml.LoadXml(XML);

            XmlElement xeDictionary = (XmlElement)xml.SelectSingleNode("Dictionary.String.String");

            foreach (XmlElement xe in xeDictionary.ChildNodes)
            {
                dictionary.Add(xe.Name, xe.InnerText);
            }
            return dictionary;
        }

        /// <summary>
        /// A string as you'd read from a file.
        /// </summary>
        public static void LoadFromCSVString(this Dictionary<string, string> dict, string source)
        {
            // Each line is split on the first comma into key and value. A key that appears twice
            // throws from Add, so the dictionary must not already hold any of the keys.
            foreach (string line in source.SplitLines())
            {
                line.ParseKey(out string key, out string value, ",", true);
                dict.Add(key, value);
            }
        }
        /// <summary>
        /// Returns an empty string for a missing key, so a stored empty value and an absent key
        /// look the same to the caller.
        /// </summary>
        public static string SafeGetValue(this Dictionary<string, string> dictionary, string Key)
        {
            if (dictionary.ContainsKey(Key))
                return dictionary[Key];
            return String.Empty;
        }


        /// <summary>
        /// Each key becomes an element name, so keys must be valid XML names. A key with a space or
        /// a leading digit makes CreateElement throw.
        /// </summary>
        public static string XML(this Dictionary<string, string> dictionary)
        {
            var xml = new XmlDocument();
            var element = xml.CreateElement("Dictionary.String.String");
            xml.AppendChild(element);

            foreach (var key in dictionary.Keys)
            {
                var childElement = xml.CreateElement(key);
                childElement.InnerText = dictionary[key];
                element.AppendChild(childElement);
            }
            return xml.InnerXml;
        }
        #endregion


        #region Task / Thread stuff


        /// <summary>
        /// Flattens nested AggregateExceptions depth first, with the innermost exceptions first.
        /// When returnAggregateExceptions is true, each nested aggregate is yielded after its own
        /// children, but the outer exception passed in is never yielded.
        /// </summary>
        public static IEnumerable<Exception> AllInnerExceptions(
                this AggregateException exception, bool returnAggregateExceptions)
        {
            foreach (Exception innerException in exception.InnerExceptions)
            {
                if (innerException is AggregateException aggregateException)
                {
                    foreach (var flattenedException in
                        aggregateException.AllInnerExceptions(returnAggregateExceptions))
                    {
                        yield return flattenedException;
                    }

                    if (returnAggregateExceptions)
                    {
                        yield return innerException;
                    }
                }
                else
                {
                    yield return innerException;
                }
            }
        }



        #endregion



        #region Forms Stuff



        /// <summary>
        /// Returns the first <see cref="Form"/> that is currently open.
        /// <para>Returns null if no form is open.</para>
        /// </summary>
        public static Form FirstForm(this Application application)
        {
            // Reads the static Application.OpenForms list. The instance passed in is not used.
            if (Application.OpenForms.Count > 0)
                return Application.OpenForms[0];
            return null;
        }


        /// <summary>
        /// Returns false instead of throwing when the control has been disposed or has no window
        /// handle yet, as can happen during shutdown. The action is only queued, so a true result
        /// does not mean it has run.
        /// </summary>
        public static bool TryBeginInvoke(this Control control, Action a)
        {
            try
            {
                control.BeginInvoke(a);
            }
            catch (ObjectDisposedException)
            {
                return false;
            }
            catch (InvalidOperationException)
            {
                return false;
            }
            return true;
        }




        #endregion


        #region Drawing


        public static bool IsNaN(this PointF value)
        {
            return (float.IsNaN(value.X) || float.IsNaN(value.Y));
        }

        #endregion

        #region Tyoe/Object









        /// <summary>
        /// Get the Enums Name via its display text from its Data Annotations.
        /// </summary>
        public static string GetDisplayName(this Enum enumValue)
            => enumValue.GetType()
                        .GetMember(enumValue.ToString())
                        .First()
                        .GetCustomAttribute<DisplayAttribute>()
                        .GetName();

        public static string GetProgID(this Type type)
        {
            AssemblyName a = new AssemblyName(type.Assembly.FullName);
            return (type.FullName + ", " + a.Name);
        }

        public static string GetProgID(this object obj)
        {
            return obj.GetType().GetProgID();
        }



        /// <summary>
        /// Only primitive numeric type codes count, so char, bool, a boxed enum and nullable
        /// wrappers all return false. A null obj throws.
        /// </summary>
        public static bool IsNumericType(this object obj)
        {
            switch (Type.GetTypeCode(obj.GetType()))
            {
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.UInt16:
                case TypeCode.UInt32:
                case TypeCode.UInt64:
                case TypeCode.Int16:
                case TypeCode.Int32:
                case TypeCode.Int64:
                case TypeCode.Decimal:
                case TypeCode.Double:
                case TypeCode.Single:
                    return true;
                default:
                    return false;
            }

        }
        #endregion

        #region Data 

        /// <summary>
        /// The first index is written across a line and the second index runs down the lines, so
        /// the output is the array transposed. For a [2,3] array this gives 3 lines of 2 values
        /// each. No separator follows the last value and no newline follows the last line.
        /// </summary>
        public static StringBuilder ToCsvRowColumn<T>(this T[,] array, string seperator = ",", Func<T, string> toString = null)
        {
            StringBuilder sb = new StringBuilder();

            int rows = array.GetLength(0);
            // iterate through each row of the data rows starting at index 0.
            for (int y = 0, cols = array.GetLength(1); y < cols; y++)
            {
                for (int x = 0; x < rows; x++)
                {
                    if (toString == null)
                    {
                        // With no toString delegate, a null element throws here.
                        sb.Append(array[x, y].ToString());
                    }
                    else
                    {
                        sb.Append(toString.Invoke(array[x, y]));
                    }

                    if (x < rows - 1)
                        sb.Append(seperator);
                }

                if (y < cols - 1)
                    sb.AppendLine();
            }

            return sb;
        }
        #endregion

        #region Drag Drop 
        public static Point Location(this DragEventArgs e)
        {
            return new Point(e.X, e.Y);
        }
        #endregion 


    }

}
