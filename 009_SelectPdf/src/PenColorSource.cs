/*
 * Turns a single tint value into a color by running it through a tint transform and passing the
 * transformed values to an alternate color space. Load must run before Parse, because it fills
 * both the alternate space (from entry 2 of the array) and the transform (from the whole array).
 * The string overloads of Parse go from strings to doubles, through the transform, back to strings
 * through the alternate space, and into that space's own Parse. The byte overload reads the color
 * straight from the buffer through ColorParser.FromBytes.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

/// <summary>
///color source with an alternate color space and a tint transform
/// </summary>
internal sealed class PenColorSource : ColorParser
{
    #region consts
    #endregion

    #region members
    private ColorParser alternateSpace = null;//alternate color space
    private RangeMapper tintTransform = null;//tint transform
    #endregion

    #region events
    #endregion

    #region constructors
    #endregion

    #region properties
    internal ColorParser GetAlternateSpace() { return alternateSpace; }
    internal void SetAlternateSpace(ColorParser alternateSpace) { this.alternateSpace = alternateSpace; } 
    internal RangeMapper GetTintTransform() { return tintTransform; }
    internal void SetTintTransform(RangeMapper tintTransform) { this.tintTransform = tintTransform; } 
    #endregion

    #region methods

    /// <summary>
    /// Reports one component, the tint, however many components the alternate space itself takes.
    /// </summary>
    internal override int GetCount()
    {
        return 1;
    }

    internal override Color Parse(string[] colcomps)
    {
        // Both the alternate space and the transform must already be set, by Load or by the
        // setters, or this line throws a NullReferenceException.
        return alternateSpace.Parse(GetAlternateSpace().ToStrings(GetTintTransform().Apply(ToDoubles(colcomps))));
    }

    internal override Color Parse(byte[] buf, int index)
    {
        return ColorParser.FromBytes(buf, index);
    }
    /// <summary>
    ///get brush from colcomps
    /// </summary>
    internal override Brush Parse(string[] colcomps, PropertyBag gstate)
    {
        // Wraps the resolved color in a Pen and returns that pen's brush; the graphics state
        // argument is not read.
        using (Pen pen = new Pen(this.Parse(colcomps)))
        {
            return pen.Brush;
        }
    }

    /// <summary>
    ///load alternate space and tint transform from the array
    /// </summary>
    internal void Load(ObjectArray2 eReport)
    {
        alternateSpace = ParseAlternateSpace(eReport);
        tintTransform = RangeMapper.Create(eReport);
    }

    /// <summary>
    ///get alternate color space
    /// </summary>
    private ColorParser ParseAlternateSpace(ObjectArray2 report)
    {
        // Entry 2 of the array holds the alternate space, either as a name resolved through
        // CreateByName or as a reference to an array whose first entry is the space's name and
        // which is passed on whole.
        PdfName spaceName = report[2] as PdfName;
        if (spaceName != null)
        {
            return ColorParser.CreateByName(spaceName.GetName());
        }
        ValueReference spaceRef = report[2] as ValueReference;
        if (spaceRef != null)
        {
            ObjectArray2 t = spaceRef.GetValue() as ObjectArray2;
            if (t != null)
                return ColorParser.CreateBound((t[0] as PdfName).GetName(), t);
        }
        // Any other form, including a reference that does not resolve to an array, falls back to a
        // ColorBrushProvider.
        return new ColorBrushProvider();
    }

    private static double[] ToDoubles(string[] str)
    {
        float[] f = new float[str.Length];
        double[] num = new double[str.Length];
        for (int i = 0; i < str.Length; i++)
        {
            // An entry that does not parse as a float stays 0, so "abc" becomes 0.0, and every
            // value passes through float precision before it is widened to double.
            Single.TryParse(str[i], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out f[i]);
            num[i] = f[i];
        }
        return num;
    }
    #endregion
}
