/*
 * Represents a solid fill colour as a node that can be written into page content and cloned. The
 * colour is either supplied directly or built from an options object, whose runtime type and
 * colour space decide how many numeric components make up the DeviceColor. The Apply overloads
 * compare this node with the previously applied one, write a colour operator only when the colour
 * or colour space changes, and return whether anything was written. When the previous node is of
 * another kind, its own Apply(writer) runs first and this colour is written after it.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

internal sealed class ColorStyle : CloneableNode
{
    /// <summary>
    /// The colour that every Apply overload writes.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DeviceColor _Color;

    /// <summary>
    /// Compared with the colour space passed to Apply to decide whether the previous node's colour
    /// still holds.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ColorSpace3 _Base;

    /// <summary>
    /// When true, SetColor throws; only the internal constructor sets it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _ro;

    /// <summary>
    /// The options object the colour was built from; null when the style was built from a
    /// DeviceColor directly.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private OptionsBase _object;
    public ColorStyle(DeviceColor color)
    {
        this._Color = color;
    }

    /// <summary>
    /// Validate runs before anything is read, so invalid options throw before any colour is built.
    /// The byte casts keep only the whole part of a fractional component, so 12.7 becomes 12.
    /// </summary>
    public ColorStyle(OptionsBase options)
    {
        options.Validate();
        this._object = options;
        if (options is RatioSettings)
        {
            RatioSettings ratioSettings = options as RatioSettings;
            this._Color = new DeviceColor((byte)ratioSettings.Brightness(), (byte)ratioSettings.Contrast(), (byte)ratioSettings.Opacity());
            return;
        }
        if (options is Ratio)
        {
            Ratio ratio = options as Ratio;
            // The byte cast drops the fraction, so SetGrayValue then stores the unrounded ratio:
            // 0.5 reaches the constructor as 0 but ends as gray 0.5.
            this._Color = new DeviceColor((float)(byte)ratio.GetRatio());
            this._Color.SetGrayValue(Convert.ToSingle(ratio.GetRatio()));
            return;
        }
        if (options is Dimensions3)
        {
            Dimensions3 dimensions = options as Dimensions3;
            this._Color = new DeviceColor((byte)dimensions.Percentage(), (byte)dimensions.Width(), (byte)dimensions.Height());
            return;
        }
        // Array parameters take their layout from the source's colour space: one gray value, three
        // values, or, depending on the target name, three, one or four. Values() must hold that
        // many entries, or indexing throws.
        if (options is DoubleArrayParameter)
        {
            DoubleArrayParameter parameter = options as DoubleArrayParameter;
            if (parameter.GetSource().GetColorSpace() is Transform)
            {
                this._Color = new DeviceColor((float)(byte)parameter.Values()[0]);
                this._Color.SetGrayValue(Convert.ToSingle(parameter.Values()[0]));
                return;
            }
            if (parameter.GetSource().GetColorSpace() is Transform3)
            {
                this._Color = new DeviceColor((byte)parameter.Values()[0], (byte)parameter.Values()[1], (byte)parameter.Values()[2]);
                return;
            }
            if (parameter.GetSource().GetColorSpace() is ShapeGeometry)
            {
                this._Color = new DeviceColor((byte)parameter.Values()[0], (byte)parameter.Values()[1], (byte)parameter.Values()[2]);
                return;
            }
            // If the target name matches none of the three strings, the constructor returns with
            // _Color left at its default value.
            if (parameter.GetSource().GetColorSpace() is ContextBinding2)
            {
                string str = (parameter.GetSource().GetColorSpace() as ContextBinding2).GetTarget().ToString();
                if (str == StringResolver.Decode(-75501184))
                {
                    this._Color = new DeviceColor((byte)parameter.Values()[0], (byte)parameter.Values()[1], (byte)parameter.Values()[2]);
                    return;
                }
                if (str == StringResolver.Decode(-75501154))
                {
                    this._Color = new DeviceColor((float)(byte)parameter.Values()[0]);
                    this._Color.SetGrayValue(Convert.ToSingle(parameter.Values()[0]));
                    return;
                }
                if (str == StringResolver.Decode(-75501121))
                {
                    // The four-component case passes the values as floats, without the byte cast.
                    this._Color = new DeviceColor((float)parameter.Values()[0], (float)parameter.Values()[1], (float)parameter.Values()[2], (float)parameter.Values()[3]);
                    return;
                }
            }
            else
            {
                // Any other colour space is read as three components.
                this._Color = new DeviceColor((byte)parameter.Values()[0], (byte)parameter.Values()[1], (byte)parameter.Values()[2]);
                return;
            }
        }
        else
        {
            // These two branches change the existing _Color, which nothing earlier in this
            // constructor has assigned; any other options type leaves the colour untouched.
            if (options is ElementScaleOptions)
            {
                ElementScaleOptions scaleOptions = options as ElementScaleOptions;
                this._Color.SetGrayValue((float)scaleOptions.GetElementScale());
                return;
            }
            if (options is ValueHolder)
            {
                ValueHolder holder = options as ValueHolder;
                this._Color.SetGreenByte((byte)holder.GetValue());
            }
            return;
        }
    }

    /// <summary>
    /// Runs the public constructor to store the colour, then records the read-only flag.
    /// </summary>
    internal ColorStyle(DeviceColor color, bool readOnly) : this(color)
    {
        this._ro = readOnly;
    }

    public DeviceColor GetColor()
    {
        return this._Color;
    }

    /// <summary>
    /// Throws ArgumentException when the style was created read-only.
    /// </summary>
    public void SetColor(DeviceColor color)
    {
        if (this._ro)
        {
            throw new ArgumentException(StringResolver.Decode(-75625146), StringResolver.Decode(-75624696));
        }
        this._Color = color;
    }

    internal OptionsBase GetOwner()
    {
        return this._object;
    }

    internal void SetOwner(OptionsBase owner)
    {
        this._object = owner;
    }

    /// <summary>
    /// Writes this colour and returns true in three cases: previous is null, previous is a
    /// ColorStyle whose colour or _Base differs from colorSpace, or both equal the default
    /// ColorSpace3. Returns false when previous is this same node, or an identical ColorStyle in a
    /// non-default colour space.
    /// </summary>
    internal override bool Apply(CloneableNode previous, PdfContentWriter writer, PageCanvas.ContextFactory context, bool isStroke, ColorSpace3 colorSpace)
    {
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625093));
        }
        if (context == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625098));
        }
        bool result = false;
        if (previous == null)
        {
            result = true;
            writer.DrawImage(this._Color, colorSpace, false);
        }
        else if (previous != this)
        {
            ColorStyle other = previous as ColorStyle;
            if (other != null)
            {
                if (other.GetColor() != this.GetColor() || other._Base != colorSpace)
                {
                    result = true;
                    writer.DrawImage(this._Color, colorSpace, false);
                }
                else if (other._Base == colorSpace && colorSpace == default(ColorSpace3))
                {
                    result = true;
                    writer.DrawImage(this._Color, colorSpace, false);
                }
            }
            else
            {
                // A predecessor of another kind is reset through its own Apply(writer) before this
                // colour is written, and the result is then always true.
                previous.Apply(writer);
                writer.DrawImage(this._Color, colorSpace, false);
                result = true;
            }
        }
        return result;
    }

    /// <summary>
    /// Makes the same decision as the first overload but writes through DrawImageFlags. It has no
    /// default-colour-space case, so an identical ColorStyle with the default colour space writes
    /// nothing.
    /// </summary>
    internal override bool Apply(CloneableNode previous, PdfContentWriter writer, PageCanvas.ContextFactory context, bool isStroke, ColorSpace3 colorSpace, bool flag1)
    {
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625203));
        }
        if (context == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625192));
        }
        bool result = false;
        if (previous == null)
        {
            result = true;
            writer.DrawImageFlags(this._Color, colorSpace, false, false);
        }
        else if (previous != this)
        {
            ColorStyle other = previous as ColorStyle;
            if (other != null)
            {
                if (other.GetColor() != this.GetColor() || other._Base != colorSpace)
                {
                    result = true;
                    writer.DrawImageFlags(this._Color, colorSpace, false, false);
                }
            }
            else
            {
                // The reset path writes through DrawImage, not DrawImageFlags.
                previous.Apply(writer);
                writer.DrawImage(this._Color, colorSpace, false);
                result = true;
            }
        }
        return result;
    }

    /// <summary>
    /// Writes through DrawImageMask and keeps the first overload's rewrite for the default colour
    /// space.
    /// </summary>
    internal override bool Apply(CloneableNode previous, PdfContentWriter writer, PageCanvas.ContextFactory context, bool isStroke, ColorSpace3 colorSpace, bool flag1, bool flag2)
    {
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625193));
        }
        if (context == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625182));
        }
        bool result = false;
        if (previous == null)
        {
            result = true;
            writer.DrawImageMask(this._Color, colorSpace, false, false, false);
        }
        else if (previous != this)
        {
            ColorStyle other = previous as ColorStyle;
            if (other != null)
            {
                if (other.GetColor() != this.GetColor() || other._Base != colorSpace)
                {
                    result = true;
                    writer.DrawImageMask(this._Color, colorSpace, false, false, false);
                }
                else if (other._Base == colorSpace && colorSpace == default(ColorSpace3))
                {
                    result = true;
                    writer.DrawImageMask(this._Color, colorSpace, false, false, false);
                }
            }
            else
            {
                // The reset path writes through DrawImage, not DrawImageMask.
                previous.Apply(writer);
                writer.DrawImage(this._Color, colorSpace, false);
                result = true;
            }
        }
        return result;
    }

    /// <summary>
    /// Writes through DrawImageFull and, like the second overload, has no default-colour-space
    /// rewrite.
    /// </summary>
    internal override bool Apply(CloneableNode previous, PdfContentWriter writer, PageCanvas.ContextFactory context, bool isStroke, ColorSpace3 colorSpace, bool flag1, bool flag2, bool flag3)
    {
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625159));
        }
        if (context == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625164));
        }
        bool result = false;
        if (previous == null)
        {
            result = true;
            writer.DrawImageFull(this._Color, colorSpace, false, false, false, false);
        }
        else if (previous != this)
        {
            ColorStyle other = previous as ColorStyle;
            if (other != null)
            {
                if (other.GetColor() != this.GetColor() || other._Base != colorSpace)
                {
                    result = true;
                    writer.DrawImageFull(this._Color, colorSpace, false, false, false, false);
                }
            }
            else
            {
                // The reset path writes through DrawImage, not DrawImageFull.
                previous.Apply(writer);
                writer.DrawImage(this._Color, colorSpace, false);
                result = true;
            }
        }
        return result;
    }

    /// <summary>
    /// Writes black in the RGB colour space, whatever _Color holds.
    /// </summary>
    internal override void Apply(PdfContentWriter writer)
    {
        writer.DrawImage(new DeviceColor((byte)0, (byte)0, (byte)0), ColorSpace3.RGB, false);
    }

    /// <summary>
    /// Makes a shallow copy: the clone shares the options object in _object and keeps the read-only
    /// flag.
    /// </summary>
    public override CloneableNode CloneNode()
    {
        return base.MemberwiseClone() as ColorStyle;
    }
}
