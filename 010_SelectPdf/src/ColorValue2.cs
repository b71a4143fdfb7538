/*
 * Holds a color as a color space plus an array of float components, builds the matching color
 * subclass for a given space, and converts between RGB and CMYK. Create checks the space's runtime
 * type and passes one, three or four components, or the whole array, to the matching subclass. A
 * null array gives that subclass's default color. Equality and hashing use the space's name and
 * the component values together.
 */
using System;
using System.Linq;
using System.Text;

public class ColorValue2
{
    protected internal ObjectFactory colorSpace;

    protected internal float[] components;

    protected internal ColorValue2(ObjectFactory space, float[] values)
    {
        colorSpace = space;
        // A null array becomes a zero-filled array whose length is space.GetPriority(), so
        // components is never null after construction.
        if (values == null)
            components = (new float[space.GetPriority()]);
        else
            components = values;
    }

    public static ColorValue2 CreateDefault(ObjectFactory space)
    {
        return Create(space, null);
    }

    public static ColorValue2 Create(ObjectFactory space, float[] values)
    {
        ColorValue2 color = null;
        bool invalidColorSpace = false;

        // The tests go from an outer family to a concrete type. A space that matches a family but
        // none of its listed types is rejected, and so is a space that matches no family. Each
        // branch reads only the entries it needs, so a shorter array throws an index error and
        // extra entries are ignored.
        if (space is FalseFlagBase)
        {
            if (space is FalseFlagBase.RawConverter)
            {
                color = (values != null) ? new GradientPaint(values[0])
                    : new GradientPaint();
            }
            else if (space is FalseFlagBase.ContentTypeInfo)
            {
                color = (values != null) ? new RgbColor(values[0], values[1],
                    values[2]) : new RgbColor();
            }
            else if (space is FalseFlagBase.ConditionalStyle)
            {
                color = (values != null) ? new ColorSpec(values[0], values[1],
                    values[2], values[3]) : new ColorSpec();
            }
            else
            {
                invalidColorSpace = true;
            }
        }
        else if (space is ValueConverters)
        {
            if (space is ValueConverters.ItemReader)
            {
                ValueConverters.ItemReader rgbSpace = (ValueConverters.ItemReader)space;
                color = (values != null) ? new ReaderColor(rgbSpace, values[0])
                    : new ReaderColor(rgbSpace);
            }
            else if (space is ValueConverters.ItemWriter)
            {
                ValueConverters.ItemWriter labSpace = (ValueConverters.ItemWriter)space;
                color = (values != null) ? new WriterColor(labSpace, values)
                    : new WriterColor(labSpace);
            }
            else if (space is ValueConverters.TaggedWriter)
            {
                ValueConverters.TaggedWriter xyzSpace = (ValueConverters.TaggedWriter)space;
                color = (values != null) ? new TaggedWriterColor(xyzSpace, values)
                    : new TaggedWriterColor(xyzSpace);
            }
            else if (space is ValueConverters.TaggedReader)
            {
                ValueConverters.TaggedReader sRgbSpace = (ValueConverters.TaggedReader)space;
                color = (values != null) ? new TaggedReaderColor(sRgbSpace, values)
                    : new TaggedReaderColor(sRgbSpace);
            }
            else
            {
                invalidColorSpace = true;
            }
        }
        else if (space is ElementBase)
        {
            if (space is ElementBase.IdHandler)
            {
                ElementBase.IdHandler calSpace = (ElementBase.IdHandler)space;
                color = (values != null) ? new IdColor(calSpace, values[0])
                    : new IdColor(calSpace);
            }
            else if (space is ElementBase.ChildElement)
            {
                ElementBase.ChildElement calSpace = (ElementBase.ChildElement)space;
                color = (values != null) ? new ChildElementColor(calSpace, values)
                    : new ChildElementColor(calSpace);
            }
            else if (space is ElementBase.GroupHandler)
            {
                // The int cast truncates toward zero, so 2.7 becomes 2.
                color = (values != null) ? new GroupColor(space,(int)values[0])
                    : new GroupColor(space);
            }
            else
            {
                invalidColorSpace = true;
            }

        }
        else if (space is ElementBase.DefaultHandler)
        {
            // Only this case builds the base class itself, keeping values as given, or the
            // zero-filled default when values is null.
            color = new ColorValue2(space, values);
        }
        else
        {
            invalidColorSpace = true;
        }

        if (invalidColorSpace)
        {
            throw new CryptoException4(
                StringTable.GetString(-1702978834));
        }

        return color;
    }

    public static RgbColor CmykToRgb(ColorSpec color)
    {
        // Each channel is inverted first, so a component of 0.2 becomes 0.8.
        float cyan = 1.0f - color.GetComponents()[0];
        float magenta = 1.0f - color.GetComponents()[1];
        float yellow = 1.0f - color.GetComponents()[2];
        float black = 1.0f - color.GetComponents()[3];

        // The constructor gets the products from cyan, magenta and yellow in that order, so the
        // second position holds the magenta product and the third the yellow one. CMYK (0, 0.5, 1,
        // 0.2) gives 0.8, 0.4 and 0.
        float red = ((cyan * black));
        float blue = ((magenta * black));
        float green = ((yellow * black));
        RgbColor gColor = new RgbColor(red, blue, green);

        return gColor;
    }

    public static ColorSpec RgbToCmyk(RgbColor color)
    {
        float red = color.GetComponents()[0];
        float green = color.GetComponents()[1];
        float blue = color.GetComponents()[2];

        // Black is one minus the brightest channel, so RGB (1, 0.5, 0) gives black 0.
        float black = 1.0f - Math.Max(Math.Max(red, green), blue);
        // All channels at 0 give black 1, and returning here avoids dividing by 1 - black = 0.
        if (black >= 1.0f)
        {
            return new ColorSpec(0.0f, 0.0f, 0.0f, black);
        }
        // Continuing the example: cyan (1 - 1 - 0) / 1 = 0, magenta 0.5, yellow 1, so the result
        // is (0, 0.5, 1, 0).
        float cyan = ((1.0f - red - black) / (1.0f - black));
        float magenta = ((1.0f - green - black) / (1.0f - black));
        float yellow = ((1.0f - blue - black) / (1.0f - black));
        return new ColorSpec(cyan, magenta, yellow, black);
    }

    /// <summary>
    /// The number of components.
    /// </summary>
    /// <returns>int</returns>
    public virtual int GetComponentCount()
    {
        return components.Length;
    }

    /// <summary>
    /// Gets the color space.
    /// </summary>
    /// <returns></returns>
    public virtual ObjectFactory GetColorSpace()
    {
        return colorSpace;
    }

    /// <summary>
    /// Gets an array of color values.
    /// </summary>
    /// <returns></returns>
    public virtual float[] GetComponents()
    {
        return components;
    }

    /// <summary>
    /// Set new float values
    /// </summary>
    /// <param name="values"></param>
    public virtual void SetComponents(float[] values)
    {
        // Only an array of the same length is accepted. The array itself is stored, so later
        // changes the caller makes to it show through.
        if (components.Length != values.Length)
        {
            throw new CryptoException4(
                StringTable.GetString(-1702978933), this);
        }

        components = values;
        return;
    }

    /**
     * {@inheritDoc}
     */
    public override bool  Equals(Object o)
    {
        if (this == o)
        {
            return true;
        }
        // The exact runtime type must match, so two different subclasses are never equal, even
        // with the same space and values.
        if (o == null || GetType() != o.GetType())
        {
            return false;
        }

        ColorValue2 csv = (ColorValue2)o;

        // Color spaces are compared by name, not by reference.
        return (colorSpace != null ? (colorSpace.GetName().Equals(csv.colorSpace.GetName()))
            : csv.colorSpace == null) && DataHelper.ArrayEquals(components, csv.components);
    }

    /**
     * {@inheritDoc}
     */
    public override int GetHashCode()
    {
        // Uses the same two parts that Equals compares, so equal colors get equal hash codes.
        int result = colorSpace != null ? colorSpace.GetName().GetHashCode() : 0;
        result = 31 * result + (components != null ? DataHelper.ArrayHashCode(components) : 0);
        return result;
    }
}
