/*
 * Keeps a font's name, style, size and spacing settings. It converts the spacing, which is stored
 * in thousandths of the font size, to the same units as the size. Every measure goes through
 * GetScale, which shrinks the size for superscript and subscript text. Clone gives a copy that has
 * its own duplicated container.
 */
using System;
using System.Diagnostics;

internal sealed class FontProperties2 : ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float leftSpacingUnits;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float rightSpacingUnits;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public string fontName;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public string fontStyleName;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float fontSize;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float lineHeight;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int weight;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int stretch;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int topSpacingUnits;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float tracking;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public float kerning;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CloneableCursor container;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isEnabled;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool isDirty;

    /// <summary>
    /// With leftSpacingUnits 250 and fontSize 12 this gives 250 × 0.001 × 12 = 3; in superscript
    /// the scale drops to 8 and the result drops to 2.
    /// </summary>
    public float MeasureLeft(Paragraph2 layoutElement)
    {
        return this.leftSpacingUnits * 0.001f * this.GetScale(layoutElement);
    }

    public float MeasureRight(Paragraph2 layoutElement)
    {
        return this.rightSpacingUnits * 0.001f * this.GetScale(layoutElement);
    }

    public float MeasureTop(Paragraph2 layoutElement)
    {
        return this.topSpacingUnits * 0.001f * this.GetScale(layoutElement);
    }

    public float MeasureTotal(Paragraph2 layoutElement)
    {
        float spacing;
        // A negative right spacing is subtracted, which adds its size: left 2, right -1 and top
        // 0.5 give 3.5, the same total as a right spacing of 1.
        if (this.MeasureRight(layoutElement) < 0f)
        {
            spacing = this.MeasureLeft(layoutElement) - this.MeasureRight(layoutElement) + this.MeasureTop(layoutElement);
        }
        else
        {
            spacing = this.MeasureLeft(layoutElement) + this.MeasureRight(layoutElement) + this.MeasureTop(layoutElement);
        }

        return spacing;
    }

    public float GetScale(Paragraph2 layoutElement)
    {
        float acrossSize = this.fontSize;
        if (layoutElement != null)
        {
            ScriptPosition sb = layoutElement.GetEffect();
            switch (sb)
            {
                case ScriptPosition.SuperScript:
                    acrossSize = acrossSize / 1.5f;
                    break;
                case ScriptPosition.SubScript:
                    acrossSize = acrossSize / 1.5f;
                    break;
            }
        }

        return acrossSize;
    }

    public object Clone()
    {
        // MemberwiseClone shares the container reference, so it is replaced with a duplicate; the
        // container must be set first, or the Duplicate call throws a NullReferenceException.
        FontProperties2 ss = this.MemberwiseClone() as FontProperties2;
        ss.SetContainer(this.GetContainer().Duplicate());
        return ss;
    }

    public CloneableCursor GetContainer()
    {
        return this.container;
    }

    public void SetContainer(CloneableCursor value)
    {
        this.container = value;
    }
}
