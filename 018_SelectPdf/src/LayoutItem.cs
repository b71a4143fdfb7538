/*
 * Records a laid-out item's index and bounds, both fixed at construction, plus a visibility flag
 * that starts false. The flag is the only value that can change afterwards, since the other two
 * have no setter.
 */
using System;
using System.Drawing;

#nullable enable

internal sealed class LayoutItem
{
    #region 字段

    private bool isVisible;
    private System.Drawing.RectangleF bounds = System.Drawing.RectangleF.Empty;
    private int index = -1;

    #endregion

    #region 构造函数

    public LayoutItem(int index, System.Drawing.RectangleF bounds)
    {
        this.index = index;
        this.bounds = bounds;
    }

    #endregion

    #region 属性

    public bool IsVisible()
    {
        return this.isVisible;
    }

    public void IsVisible(bool value)
    {
        this.isVisible = value;
    }
    public System.Drawing.RectangleF Bounds()
    {
        return this.bounds;
    }
    public int Index()
    {
        return this.index;
    }

    #endregion
}
