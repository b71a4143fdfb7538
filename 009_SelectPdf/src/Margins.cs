/*
 * Holds four independent float margins (left, top, right and bottom), all zero after construction.
 * They can be set one by one, all to one value, as a horizontal and vertical pair, or all four at
 * once, and Clone copies them.
 */
using System;

/// <summary>
/// <para>
/// Defines margins for documents and pages.
/// </para>
/// </summary>
public sealed class Margins : ICloneable
{
    #region Fields

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float _left;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float _top;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float _right;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float _bottom;
    
    #endregion

    /// <summary>
    /// <para>
    /// Constructor.
    /// </para>
    /// </summary>
    public Margins()
    {
        ApplyUniform(0f);
    }

    #region Properties

    /// <summary>
    /// <para>
    /// Left margin.
    /// </para>
    /// </summary>
    public float GetLeft()
    {
        return _left;
    }

    public void SetLeft(float value)
    {
        _left = value;
    }

    /// <summary>
    /// <para>
    /// Top margin.
    /// </para>
    /// </summary>
    public float GetTop()
    {
        return _top;
    }

    public void SetTop(float value)
    {
        _top = value;
    }

    /// <summary>
    /// <para>
    /// Right margin.
    /// </para>
    /// </summary>
    public float GetRight()
    {
        return _right;
    }

    public void SetRight(float value)
    {
        _right = value;
    }

    /// <summary>
    /// <para>
    /// Bottom margin.
    /// </para>
    /// </summary>
    public float GetBottom()
    {
        return _bottom;
    }

    public void SetBottom(float value)
    {
        _bottom = value;
    }
    #endregion
    
    /// <summary>
    /// <para>
    /// Uniform margin. Top, bottom, left and right
    /// margins will get the same value.
    /// </para>
    /// </summary>
    public void SetUniform(float value)
    {
        ApplyUniform(value);
    }

    #region Methods

    /// <summary>
    /// The constructor and SetUniform both use this. No range check is done, so negative values are
    /// stored as given.
    /// </summary>
    internal void ApplyUniform(float value)
    {
        _bottom = value;
        _right = value;
        _top = value;
        _left = value;
    }

    /// <summary>
    /// Horizontal goes to left and right, and vertical goes to top and bottom; for example,
    /// SetPair(10, 20) gives left = right = 10 and top = bottom = 20.
    /// </summary>
    internal void SetPair(float horizontal, float vertical)
    {
        _right = horizontal;
        _left = horizontal;
        _bottom = vertical;
        _top = vertical;
    }

    internal void SetAllSides(float left, float top, float right, float bottom)
    {
        _left = left;
        _top = top;
        _right = right;
        _bottom = bottom;
    }

    /// <summary>
    /// <para>
    /// Create a copy of the object.
    /// </para>
    /// </summary>
    public object Clone()
    {
        // MemberwiseClone copies the four floats, so the clone can be changed without affecting
        // this instance.
        return (Margins)MemberwiseClone();
    }

    #endregion
}
