/*
 * Ellipse, arc or circle annotation. LoadShape reads the kind, angles and style from XML. Draw
 * fits the shape inside the padded box, squares it for a circle, rotates the canvas and either
 * strokes an arc or paints an ellipse. The kind starts as Ellipse. A nonzero sweep or start angle
 * turns it into Arc, and the circle attribute, checked last, turns it into Circle even when angles
 * are set.
 */
using System.Drawing;
using System.Xml;

internal sealed class ShapeElement4 : AnnotationBase2
{
    /// <summary>
    /// Both angles are passed unchanged to StrokeArc and are used only when the kind is Arc.
    /// </summary>
    int sweepAngle;
    int startAngle;

    string shapeName = string.Empty;

    ShapeKind3 shapeKind;

    Rotation shapeRotation;

    float firstMeasure;
    float secondMeasure;

    /// <summary>
    /// Initialized here, and SetAppearance ignores null, so GetAppearance never returns null.
    /// </summary>
    ActionSet appearance = new ActionSet();

    public ShapeElement4()
    {

    }

    internal ActionSet GetAppearance()
    {

        return this.appearance;
    }

    internal void SetAppearance(ActionSet value)
    {
        if (value != null)
        {
            appearance = value;
        }

    }

    internal string GetShapeName()
    {

        return this.shapeName;
    }

    /// <summary>
    /// Null is ignored, which keeps the previous name or the initial empty string.
    /// </summary>
    internal void SetShapeName(string value)
    {
        if (value != null)
        {
            shapeName = value;
        }
    }

    internal int GetStartAngle()
    {

        return this.startAngle;
    }

    internal void SetStartAngle(int value)
    {
        this.startAngle = value;
    }

    internal int GetSweepAngle()
    {

        return this.sweepAngle;

    }

    internal void SetSweepAngle(int value)
    {
        this.sweepAngle = value;
    }

    internal ShapeKind3 GetShapeKind()
    {
        return this.shapeKind;
    }

    internal void SetShapeKind(ShapeKind3 value)
    {
        this.shapeKind = value;
    }

    internal Rotation GetShapeRotation()
    {

        return this.shapeRotation;
    }

    internal void SetShapeRotation(Rotation value)
    {
        this.shapeRotation = value;
    }

    internal void SetFirstMeasure(float value)
    {
        this.firstMeasure = value;
    }
    internal float GetFirstMeasure()
    {

        return this.firstMeasure;
    }

    internal void SetSecondMeasure(float value)
    {
        this.secondMeasure = value;
    }
    internal float GetSecondMeasure()
    {
        return this.secondMeasure;
    }

    internal void LoadShape(XmlNode node)
    {
        this.LoadFromXml(node);

        // Reset on every call, so a reload with no angle or circle attributes gives an Ellipse.
        this.SetShapeKind(ShapeKind3.Ellipse);
        if (node[StringResolver.Decode(-75634055)] != null)
        {
            if (node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75695674)] != null)
            {
                XmlNode styles = node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75695674)];
                if (styles.Attributes[StringResolver.Decode(-75951028)] != null)
                {
                    // int.Parse throws on text that is not an integer. A zero value is still
                    // stored but leaves the kind unchanged.
                    this.SetSweepAngle(int.Parse(styles.Attributes[StringResolver.Decode(-75951028)].Value));
                    if (this.GetSweepAngle() != 0)
                    {
                        this.SetShapeKind(ShapeKind3.Arc);
                    }

                }
                if (styles.Attributes[StringResolver.Decode(-75951011)] != null)
                {
                    this.SetStartAngle(int.Parse(styles.Attributes[StringResolver.Decode(-75951011)].Value));
                    if (this.GetStartAngle() != 0)
                    {
                        this.SetShapeKind(ShapeKind3.Arc);
                    }
                }
                if (styles.Attributes[StringResolver.Decode(-75951006)] != null)
                {
                    this.SetShapeKind(ShapeKind3.Circle);
                }
                // The style is loaded only when the named child element exists, though LoadStyle
                // is given the whole styles node.
                if (styles[StringResolver.Decode(-75950979)] != null)
                {
                    if (this.GetAppearance() == null)
                    {
                        this.SetAppearance(new ActionSet());
                    }
                    this.GetAppearance().LoadStyle(styles);
                }
            }
        }

    }


    internal void Draw(PageCanvas canvas, RectangleF widthRect)
    {
        RectangleF rect = new RectangleF();

        SizeF embedSize = this.ComputeSize();

        // Offsets the box by the left and top padding and shrinks the size by both paddings. For
        // example, a computed width of 100 with 5 on each side gives 90.
        rect = new RectangleF(new PointF(widthRect.Location.X + this.GetFormat().GetPaddingLeft(), widthRect.Location.Y + this.GetFormat().GetPaddingTop()),
            new SizeF(embedSize.Width - (this.GetFormat().GetPaddingRight() + this.GetFormat().GetPaddingLeft()), embedSize.Height - (this.GetFormat().GetPaddingTop() + this.GetFormat().GetPaddingBottom())));
        if (this.GetShapeKind() == ShapeKind3.Circle)
        {

            // Keeps a centered square of the shorter side. For example, 120×80 moves X by (200/2 −
            // 80) = 20 and sets the width to 80, which leaves 20 on each side.
            if (rect.Width > rect.Height)
            {
                rect.X = rect.X + ((rect.Height + rect.Width) / 2 - rect.Height);
                rect.Width = rect.Height;
            }
            else
            {
                rect.Y = rect.Y + ((rect.Height + rect.Width) / 2 - rect.Width);
                rect.Height = rect.Width;
            }
        }
        Pen2 outLineStyle = ColorBrushCache2.BlackBrush();
        if (this.GetAppearance() != null)
        {
            DeviceColor borderClr = this.GetAppearance().GetBorderColor();
            // An empty border colour falls back to black. The width always comes from the
            // appearance.
            outLineStyle = new Pen2(borderClr.IsEmpty() ? new DeviceColor(Color.Black) : this.GetAppearance().GetBorderColor(), this.GetAppearance().GetBorderWidth());
        }

        // PushState and PopState keep the origin move and rotation from affecting later drawing.
        canvas.PushState();
        canvas.MoveTo(rect.X, rect.Y);

        canvas.SetLeading((float)-this.GetRotationDegrees());
        RectangleF emptyRct = RectangleF.Empty;
        int degrees = this.GetRotationDegrees();
        // The local box is placed relative to the moved origin for each right angle, with width
        // and height swapped at 90 and 270. Any other rotation leaves it as RectangleF.Empty.
        switch (degrees)
        {
            case 180:
                emptyRct = new RectangleF(-rect.Width, -rect.Height, rect.Width, rect.Height);
                break;
            case 90:
                emptyRct = new RectangleF(-rect.Height, 0, rect.Height, rect.Width);
                break;
            case 270:
                emptyRct = new RectangleF(0, -rect.Width, rect.Height, rect.Width);
                break;
            case 0:
                emptyRct = new RectangleF(0, 0, rect.Width, rect.Height);
                break;
        }
        CloneableNode arsBrsh = this.GetAppearance().CreateBrush(emptyRct);
        // A nonzero owner clears both pen and brush, so the drawing calls receive null for each.
        if (this.GetOwner() != 0)
        {
            outLineStyle = null;
            arsBrsh = null;
        }
        // An arc gets only the pen, while an ellipse gets both pen and brush.
        if (this.GetShapeKind() == ShapeKind3.Arc)
        {
            canvas.StrokeArc(outLineStyle, emptyRct, this.startAngle, this.sweepAngle);
        }
        else
        {
            canvas.PaintEllipse(outLineStyle, arsBrsh, emptyRct);
        }
        canvas.PopState();
    }
}
