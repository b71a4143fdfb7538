/*
 * A form text field whose value lives in a nested dictionary reached through one key of its
 * property bag. Reading resolves that entry through the writer and decodes its text value as
 * UTF-8. Writing stores new text there and marks the bag dirty, but only when the text differs
 * from the last value set through this object.
 */
using System;
using System.Drawing;
using System.Text;

internal class BoundTextField : Annotation3
{
    /// <summary>
    /// Null text throws ArgumentNullException before rqx and the text helper are called.
    /// </summary>
    internal BoundTextField(PropertyBag3 properties, DocumentWriter2 writer, RectangleF bounds, string text) : base(properties, writer)
    {
        bool isMissing = text == null;
        if (isMissing)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75563723));
        }
        this.rqx(properties);
        this.writer = writer;
        this.__n7baff8b3f8efde746a3d1825(text);
    }

    public string ReadText()
    {
        return this.LoadText();
    }

    /// <summary>
    /// Null throws ArgumentNullException and an empty string throws ArgumentException. When the bag
    /// lacks the key, only the cached text changes and nothing is marked dirty.
    /// </summary>
    public void WriteText(string value)
    {
        bool isMissing = value == null;
        if (isMissing)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75564352));
        }
        bool isEmpty = value.Length == 0;
        if (isEmpty)
        {
            throw new ArgumentException(StringResolver.Decode(-75564322));
        }
        // Compares against the cached field, not against the text stored in the dictionary.
        bool changed = this.text != value;
        if (changed)
        {
            this.text = value;
            this.GetProperties();
            bool hasKey = this.GetProperties().ContainsKey2(StringResolver.Decode(-75685348));
            if (hasKey)
            {
                (this.writer.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3).SetText(StringResolver.Decode(-75563713), this.text);
                this.GetProperties().MarkDirty();
            }
        }
    }

    /// <summary>
    /// Returns an empty string when the property bag has no entry for the key.
    /// </summary>
    private string LoadText()
    {
        string result = string.Empty;
        bool hasKey = this.GetProperties().ContainsKey2(StringResolver.Decode(-75685348));
        if (hasKey)
        {
            TextValue value = (this.writer.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3).GetValue(StringResolver.Decode(-75563713)) as TextValue;
            result = Encoding.UTF8.GetString(value.acle(), 0, value.acle().Length);
        }
        return result;
    }

    private DocumentWriter2 writer;

    private string text;
}
