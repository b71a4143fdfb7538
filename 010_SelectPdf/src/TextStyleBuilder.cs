/*
 * Builds a text-state operator string through fluent setters that each return the same builder.
 * The constructor passes Helvetica to jyb and sets a size of 12. BuildDescriptor then formats the
 * current font name, size and color operators into a TextValue.
 */
using System;
using System.Collections.Generic;
using System.Text;

internal sealed partial class TextStyleBuilder
{
    private static readonly IDictionary<StandardFont, string> builtinNames;

    private static readonly IDictionary<FontStyle, string> predefinedCidFontNames;

    private float fontSize;

    private string colorOperators = "0 g";

    private string fontName = "Helvetica";

    public TextStyleBuilder()
    {
        jyb(StandardFont.Helvetica);
        SetSize(12f);
    }

    public TextStyleBuilder SetSize(float fontSize)
    {
        this.fontSize = fontSize;
        return this;
    }

    /// <summary>
    /// SetStyle, SetColor and SetWeight differ only in where the components come from and which
    /// operator name is appended after them.
    /// </summary>
    public TextStyleBuilder SetStyle(RgbColor color)
    {
        this.SetColorOperator(color.GetComponents(), "Type1");
        return this;
    }

    public TextStyleBuilder SetColor(ColorSpec color)
    {
        this.SetColorOperator(color.GetComponents(), "Type0");
        return this;
    }

    public TextStyleBuilder SetWeight(GradientPaint paint)
    {
        this.SetColorOperator(paint.GetComponents(), "Type3");
        return this;
    }

    public TextValue BuildDescriptor()
    {
        // fontName fills {0}, fontSize fills {1} and colorOperators fills {2}.
        string format = "/F{0} {1} Tf {2}";
        object[] args = new object[3];
        args[0] = this.fontName;
        args[1] = this.fontSize;
        args[2] = this.colorOperators;
        return new TextValue(MessageFormatter.abzr(format, args));
    }

    /// <summary>
    /// Replaces colorOperators rather than appending to it. Each component is formatted with the
    /// same StringTable pattern, then the operator name follows, so three components and "Type1"
    /// give the three formatted values followed by Type1. An empty array leaves only the operator
    /// name.
    /// </summary>
    private void SetColorOperator(float[] components, string op)
    {
        StringBuilder builder = new StringBuilder();
        foreach (float component in components)
        {
            builder.Append(MessageFormatter.abzr(StringTable.qdu(-1702976517), new object[] { component }));
        }
        builder.Append(op);
        this.colorOperators = builder.ToString();
    }

    /// <summary>
    /// Rejects only null; an empty name is stored as given.
    /// </summary>
    private void SetFontName(string name)
    {
        if (name == null)
        {
            throw new ArgumentException("name are not valid");
        }
        this.fontName = name;
    }
}
