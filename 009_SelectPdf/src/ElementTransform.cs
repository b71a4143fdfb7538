/*
 * Pairs a diagram element with an origin point and separate horizontal and vertical scale factors.
 * Every constructor and the element setter reject a null element, so GetElement never returns
 * null; origin starts at PointF.Empty and both scales at 1 unless given.
 */
using System;
using System.Drawing;

internal sealed class ElementTransform
{
    /// <summary>Constructor.</summary>
    public ElementTransform(DiagramElement element, PointF origin)
    {
        if (element == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592525));
        }

        _element = element;
        this._origin = origin;
    }

    /// <summary>Constructor.</summary>
    public ElementTransform(DiagramElement element, PointF origin, float scaleX, float scaleY)
    {
        if (element == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592626));
        }

        _element = element;
        this._origin = origin;
        _scaleX = scaleX;
        _scaleY = scaleY;
    }

    /// <summary>Copying constructor.</summary>
    public ElementTransform(ElementTransform source)
    {
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592635));
        }

        // The element reference is shared with source, while the PointF origin and the float
        // scales are copied by value, so later setter calls on either object affect the other only
        // through the shared element.
        _element = source.GetElement();
        this._origin = source.GetOrigin();
        _scaleX = source.GetScaleX();
        _scaleY = source.GetScaleY();
    }

    public PointF GetOrigin()
    {
        return _origin;
    }

    public void SetOrigin(PointF value)
    {
        this._origin = value;
    }

    public DiagramElement GetElement()
    {
        return _element;
    }

    public void SetElement(DiagramElement value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592624));
        }

        _element = value;
    }

    public float GetScaleX()
    {
        return _scaleX;
    }

    /// <summary>
    /// Scale values are stored as given; zero or negative factors are not rejected.
    /// </summary>
    public void SetScaleX(float value)
    {
        this._scaleX = value;
    }

    public float GetScaleY()
    {
        return _scaleY;
    }

    public void SetScaleY(float value)
    {
        _scaleY = value;
    }

    private DiagramElement _element;
    private PointF _origin = PointF.Empty;
    private float _scaleX = 1f;
    private float _scaleY = 1f;
}
