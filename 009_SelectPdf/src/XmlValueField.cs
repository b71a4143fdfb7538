/*
 * Wraps one XML metadata field whose value can be written as a string, number, date or nested
 * element and read back as a string array. Every SetValue overload goes through ResetValueElement,
 * which swaps the first child of SelectElement for a fresh qualified element and then fills that
 * element. The date overloads format to text and reuse the string path. GetValues inspects the
 * element's inner XML to decide between returning every selected node or only the plain text.
 */
using System;
using System.Xml;

public sealed class XmlValueField : ReportElement
{
    // -------------------------------------------
    // CLASS VARIABLES
    // -------------------------------------------

    private ArrayKind kind;
    // -------------------------------------------
    // CLASS CONSTRUCTORS
    // -------------------------------------------

    internal XmlValueField(PdfaMetadataWriter writer, XmlNode node, string name, string prefix, string namespaceUri, ArrayKind kind) : base(writer, node, name, prefix, namespaceUri)
    {
        // kind is stored before ApplyChanges runs, so Definition already returns it during that
        // call.
        this.kind = kind;
        ApplyChanges();
    }

    // -------------------------------------------
    // GETTERS/SETTERS
    // -------------------------------------------

    public string[] GetValues()
    {
        return ReadValues();
    }

    protected override ArrayKind Definition
    {
        get
        {
            return kind;
        }
    }

    // -------------------------------------------
    // CLASS METHODS
    // -------------------------------------------

    /// <summary>
    /// Sets the value of the field to a string.
    /// </summary>
    /// <param name="value">The new value.</param>
    public void SetValue(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75939951));
        }
        XmlValueHelper.SetValue(ResetValueElement(), value);
    }

    /// <summary>
    /// Sets the value of the field to an integer.
    /// </summary>
    /// <param name="value">The new value.</param>
    public void SetValue(int value)
    {
        XmlValueHelper.SetValue(ResetValueElement(), value);
    }

    /// <summary>
    /// Sets the value of the field to a floating point number.
    /// </summary>
    /// <param name="value">The new value.</param>
    public void SetValue(float value)
    {
        XmlValueHelper.SetValue(ResetValueElement(), value);
    }

    /// <summary>
    /// Sets the value of the field to a date.
    /// </summary>
    /// <param name="value">The new value.</param>
    public void SetValue(DateTime value)
    {
        // Formats with the current culture, then stores the text like any other string value.
        string text = value.ToString(StringResolver.Decode(-75939924));
        SetValue(text);
    }

    /// <summary>
    /// Sets the value of the field to a date formatted according to the custom format string.
    /// </summary>
    /// <param name="value">The new value.</param>
    /// <param name="format">The format string.</param>
    public void SetValue(DateTime value, string format)
    {
        if (format == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75940030));
        }
        // An invalid format makes DateTime.ToString throw FormatException before the field is
        // touched.
        string text = value.ToString(format);
        SetValue(text);
    }

    /// <summary>
    /// Sets the value of the field to an XML element.
    /// </summary>
    /// <param name="value">The element.</param>
    public void SetValue(CachedXmlElement value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75940007));
        }
        XmlElement element = ResetValueElement();
        XmlValueHelper.AppendElement(element, value.GetElement());
        // The adapter is pointed at the new wrapper element, not at the appended child.
        BindNode(element, value);
    }

    /// <summary>
    /// Only the first existing child is removed and any later children stay. Calling SetValue twice
    /// therefore leaves a single fresh element when the field held at most one child.
    /// </summary>
    private XmlElement ResetValueElement()
    {
        if (SelectElement().FirstChild != null)
        {
            SelectElement().RemoveChild(SelectElement().FirstChild);
        }
        XmlElement element = GetDefinition().CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75626599), StringResolver.Decode(-75567233));
        SelectElement().AppendChild(element);
        return element;
    }

    private string[] ReadValues()
    {
        string[] values = new string[1];
        // Checks for the same string that is passed first to CreateQualifiedElement. When it is
        // absent, the field is read as plain text.
        if (GetElement().InnerXml.Contains(StringResolver.Decode(-75567277)))
        {
            XmlNodeList nodes = SelectNodes2();
            if (nodes.Count == 0)
            {
                // A marker with no matching nodes still yields one empty string, so the result is
                // never an empty array.
                values[0] = string.Empty;
            }
            else
            {
                values = new string[nodes.Count];
                for (int index = 0, count = nodes.Count; index < count; index++)
                {
                    XmlNode node = nodes[index];
                    values[index] = node.InnerXml;
                }
            }
        }
        else
        {
            values[0] = GetElement().InnerText;
        }
        return values;
    }

    /// <summary>
    /// Both arguments are required, and the adapter ends up holding node.
    /// </summary>
    private void BindNode(XmlNode node, XmlNodeAdapter adapter)
    {
        XmlNode checkedNode = node;
        if (checkedNode == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75940012));
        }
        XmlNodeAdapter checkedAdapter = adapter;
        if (checkedAdapter == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75939997));
        }
        adapter.SetNode(node);
    }
}
