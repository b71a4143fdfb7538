/*
 * Abstract event data holding the row, column, area, label and source canvas of an element, all
 * fixed at construction and exposed through getter methods.
 */
using System;
using System.Drawing;

internal abstract class ElementEventArgs : EventArgs
{
    private int row;
    private int column;
    private string label;
    private RectangleF area;
    private PageCanvas source;

    /// <summary>
    /// Only source is checked and a null throws ArgumentNullException. Label may be null, and row
    /// and column are stored without any range check, so negative values pass through.
    /// </summary>
    internal ElementEventArgs(PageCanvas source, int row, int column, RectangleF area, string label)
    {
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75931253));
        }
        this.row = row;
        this.column = column;
        this.label = label;
        this.area = area;
        this.source = source;
    }

    public int Row()
    {
        return this.row;
    }

    public int Column()
    {
        return this.column;
    }

    public string Label()
    {
        return this.label;
    }

    public RectangleF Area()
    {
        return this.area;
    }

    public PageCanvas Source()
    {
        return this.source;
    }
}
