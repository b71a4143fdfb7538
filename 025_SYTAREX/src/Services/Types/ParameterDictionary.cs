/*
 * Two string containers with text conversions. KeyList holds keys and renders them either as a
 * quoted, parenthesised SQL IN list or as a plain comma-joined string that can also be parsed
 * back. ParameterDictionary maps names to string values and round-trips through XML: each entry
 * becomes an attribute of a single element named by NodeName. NodeName must match on both sides
 * for LoadXml to read back what Xml wrote.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;

namespace SYTAREX.Services.Types
{
    public class KeyList : List<string>
    {
        public string SQLIN()
        {
            var keys = new StringBuilder();
            foreach (var item in this)
            {
                if (keys.Length > 0)
                {
                    keys.Append(",");
                }

                // Single quotes are doubled and null items become empty strings, so an item
                // O'Brien is emitted as 'O''Brien'.
                keys.Append("'" + (item ?? string.Empty).Replace("'", "''") + "'");
            }
            // An empty list yields "()".
            return String.Format("({0})", keys);
        }

        public string KeyListString
        {
            get
            {
                return string.Join(",", this);
            }
            set
            {
                this.Clear();

                if (value == null)
                {
                    return;
                }

                // Empty segments are dropped, so "a,,b" gives two keys; a key that itself contains
                // a comma will not survive a round trip through this property.
                foreach (var key in value.Split(','))
                {
                    if (key.Length > 0)
                    {
                        this.Add(key);
                    }
                }
            }
        }
    }

    public class ParameterDictionary : Dictionary<string, string>
    {
        public string NodeName = "ParameterDictionary";

        public ParameterDictionary() { }
        public ParameterDictionary(string xml)
        {
            LoadXml(xml);
        }

        public string GetParameterValue(string Name)
        {
            return GetParameterValue(Name, String.Empty);
        }

        public string GetParameterValue(string Name, string Default = "")
        {
            if (this.ContainsKey(Name))
            {
                return this[Name];
            }
            else
            {
                return Default;
            }
        }

        public bool GetParameterValuesBool(string Name, bool Default = true)
        {
            var val = this.GetParameterValue(Name);
            // A missing key and an empty stored value both return Default; any other value goes to
            // SafeDataCaster.ToBool with false as its fallback.
            if (val.Length == 0)
            {
                return Default;
            }

            return SafeDataCaster.ToBool(val, false);
        }

        public void LoadXml(string Xml)
        {
            this.Clear();

            // The Contains test is a cheap text check that skips parsing when the element name
            // cannot appear; loading always starts from an empty dictionary.
            if (Xml.Length > 0 && Xml.Contains(NodeName))
            {
                try
                {
                    var doc = new XmlDocument();
                    // A null resolver stops the parser from fetching external DTDs or entities.
                    doc.XmlResolver = null;
                    doc.LoadXml(Xml);
                    // A path evaluated from the document node matches only a root element with
                    // this name; otherwise nothing is loaded.
                    var node = (XmlElement)doc.SelectSingleNode(NodeName);
                    if (node == null)
                    {
                        return;
                    }

                    foreach (XmlAttribute att in node.Attributes)
                    {
                        this.Add(att.Name, att.Value);
                    }
                }
                catch
                {
                }
            }
        }

        public string Xml
        {
            get
            {
                var doc = new XmlDocument();
                var node = doc.CreateElement(this.NodeName);
                doc.AppendChild(node);

                foreach (var key in this.Keys)
                {
                    // Keys must be valid XML attribute names, e.g. {a:"1"} produces
                    // <ParameterDictionary a="1" />.
                    node.SetAttribute(key, this[key]);
                }

                return doc.OuterXml;
            }
        }
    }
}
