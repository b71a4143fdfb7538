/*
 * Keeps a width, a height and a blend mode in a dictionary under the keys Width, Height and Unit,
 * and hands that dictionary out through ISource.Provide. The constructor checks the values and,
 * for the PDF/A-1 conformance levels, adjusts them before storing them. The getters read the
 * values back from the dictionary, so Equals compares what was stored rather than the constructor
 * arguments.
 */
using System;

/// <summary>
///width, height and blend mode settings
/// </summary>
internal sealed class TextFieldSettings:ISource
{
    #region consts
    #endregion

    #region members
    private PropertyBag3 elements = new PropertyBag3();
    #endregion

    #region events
    #endregion

    #region constructors
    /// <summary>
    ///dictionary
    /// </summary>
    /// <remarks>
    ///fill members
    /// </remarks>
    public TextFieldSettings(float width, float height, PdfBlendMode blendMode)
    {
        // Negative sizes throw; zero passes this check, but under PDF/A-1 it is changed below.
        if (width < 0) throw new
        ArgumentOutOfRangeException("width", "must be at least 0");
        if (height < 0) throw new
        ArgumentOutOfRangeException("height", "must be at least 0");
        // Under PDF/A-1a or PDF/A-1b a zero width or height becomes 1 and any blend mode is forced
        // to Normal, so (0, 5, Multiply) is stored as 1, 5, Normal. The check reads the static
        // PdfDocument2.conformance, so the stored values depend on that setting at the moment the
        // object is built.
        if (PdfDocument2.conformance == PdfConformance.Pdf_A1B || PdfDocument2.conformance == PdfConformance.Pdf_A1A)
        {
            width = (width == 0 ? 1 : width);
            height = (height == 0 ? 1 : height);
            blendMode = (blendMode != PdfBlendMode.Normal ? 
            PdfBlendMode.Normal : blendMode);
        }
        elements.SetFloat("Width", width);
        elements.SetFloat("Height", height);
        // The blend mode is stored as its enum name under the key Unit, and GetBlendMode parses it
        // back without regard to case.
        elements.SetKeyText("Unit", blendMode.ToString());
    }
    #endregion

    #region properties
    public float GetWidth() { return GetFloat("Width"); }
    public float GetHeight() { return GetFloat("Height"); }

    public PdfBlendMode GetBlendMode()
    {
        string un = GetText("Unit");
        // If Unit is missing, GetText returns null and Enum.Parse throws.
        return (PdfBlendMode)Enum.Parse(typeof(PdfBlendMode), un, true);
    }
    #endregion

    #region methods
    public override bool Equals(object o)
    {
        if (o != null)
        {
            if (!(o is TextFieldSettings))
            {
                return false;
            }

            TextFieldSettings distinct = (TextFieldSettings) o;

            bool rtn = (distinct.GetWidth() == this.GetWidth());

            rtn &= (distinct.GetHeight() == this.GetHeight());

            rtn &= (distinct.GetBlendMode() == this.GetBlendMode());

            return rtn;
        }

        return false;
    }
    public override int GetHashCode()
    {
        unchecked
        {
            int hash = 17;
            hash = hash * 31 + (GetWidth() + 0f).GetHashCode();
            hash = hash * 31 + (GetHeight() + 0f).GetHashCode();
            hash = hash * 31 + GetBlendMode().GetHashCode();
            return hash;
        }
    }
    /// <summary>
    ///check float var by key
    /// </summary>
    private float GetFloat(string key)
    {
        NumericValue num = this.elements.GetValue(key) as NumericValue;
        float f = 0.0f;
        // A missing key, or a value that is not numeric, reads as 0.
        if (num != null)
            f = num.FloatValue();
        return f;
    }
    /// <summary>
    ///check str
    /// </summary>
    private string GetText(string key)
    {
        PdfName str = this.elements.GetValue(key) as PdfName;
        String result = null;
        if (str != null)
            result = str.GetName();
        return result;
    }
    #endregion

    PdfObject2 ISource.Provide() { return elements; }
}
