/*
 * Holds one double together with a conformance value, a colour mode and an enabled flag that
 * starts as true. It writes the double as text through a CompressingWriter.
 */
using System;
using System.Globalization;

[Serializable]
internal sealed class DoubleOperand : PdfObject
{
    public DoubleOperand()
    {
    }

    public DoubleOperand(double a)
    {
        this.scale = a;
    }

    public double GetScale()
    {
        return this.scale;
    }

    public void SetScale(double a)
    {
        // Assigns only when the value changes, so setting the same value has no effect.
        bool flag = a != this.scale;
        if (flag)
        {
            this.scale = a;
        }
    }

    public PdfConformance2 GetPrimary()
    {
        return this.primary;
    }

    public void SetPrimary(PdfConformance2 a)
    {
        this.primary = a;
    }

    public ColorMode2 GetSecondary()
    {
        return this.secondary;
    }

    public void SetSecondary(ColorMode2 a)
    {
        this.secondary = a;
    }

    public bool IsEnabled()
    {
        return this.enabled;
    }

    public void SetEnabled(bool a)
    {
        this.enabled = a;
    }

    /// <summary>
    /// Formats the value with a decoded format string under the invariant culture, so the output
    /// does not depend on the machine's locale. A null writer throws.
    /// </summary>
    public void WriteTo(CompressingWriter a)
    {
        bool flag = a == null;
        if (flag)
        {
            throw new Exception(StringResolver.Decode(-75901133));
        }
        CompressingWriter writer = a;
        double num = this.GetScale();
        writer.WriteString(num.ToString(StringResolver.Decode(-75581628), CultureInfo.InvariantCulture));
    }

    private double scale;

    private PdfConformance2 primary;

    private ColorMode2 secondary;

    private bool enabled = true;
}
