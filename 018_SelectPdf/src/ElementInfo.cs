/*
 * Describes a drawn element by the bounds, label and depth set in the constructor, plus an order
 * and a location that are filled in later through setters. Every value stays changeable
 * afterwards.
 */
using System.Drawing;

#nullable enable

internal sealed class ElementInfo
{
    #region 字段

    private System.Drawing.RectangleF bounds = System.Drawing.RectangleF.Empty;
    /// <summary>
    /// Order stays -1 and location stays at PointF.Empty until their setters run, since the
    /// constructor sets neither.
    /// </summary>
    private int order = -1;

    private System.Drawing.PointF location = System.Drawing.PointF.Empty;
    private string label;
    /// <summary>
    /// Depth is stored as given, with no range check.
    /// </summary>
    private int depth;

    #endregion

    #region 构造函数

    public ElementInfo(System.Drawing.RectangleF bounds, string label, int depth)
    {
        this.bounds = bounds;
        this.label = label;
        this.depth = depth;
    }

    #endregion

    #region 属性

    public string Label()
    {
        return this.label;
    }
    public void Label(string label)
    {
        this.label = label;
    }
    public System.Drawing.RectangleF Bounds()
    {
        return this.bounds;
    }
    public void Bounds(System.Drawing.RectangleF bounds)
    {
        this.bounds = bounds;
    }
    public int Order()
    {
        return this.order;
    }
    public void Order(int order)
    {
        this.order = order;
    }
    public System.Drawing.PointF Location()
    {
        return this.location;
    }
    public void Location(System.Drawing.PointF location)
    {
        this.location = location;
    }
    public int Depth()
    {
        return this.depth;
    }
    public void Depth(int depth)
    {
        this.depth = depth;
    }
    #endregion

}
