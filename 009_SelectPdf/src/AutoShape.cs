/*
 * Holds a circle, ellipse or arc with its size, angles, rotation, style and name, and gives two
 * outputs. WriteXml saves the shape as an obj element and generates an id when the text is empty.
 * Draw takes the rotated size minus the format margins, squares that box for kind 0, and then
 * strokes an arc or paints an ellipse on the page's current record inside a saved graphics state.
 * GetSize and GetRotationAngle supply the size and the angle in degrees that depend on rotation,
 * for both outputs.
 */
using System.Drawing;

internal sealed class AutoShape : TextElement3
{
    private int startAngle;

    private int endAngle;

    private ShapeKind3 kind;

    private Rotation rotation;

    private float width;

    private float height;

    internal LayoutContainer layoutContainer;

    private string name = string.Empty;

    /// <summary>
    /// Style starts as an empty ActionSet and its setter ignores null, so Style() is never null.
    /// </summary>
    private ActionSet style = new ActionSet();

    public AutoShape(string a, SizeF c)
    {
        SetText(a);
        Width(c.Width);
        Height(c.Height);
    }

    public AutoShape(string a, float c, float e)
    {
        SetText(a);
        Width(c);
        Height(e);
    }

    public ActionSet Style()
    {
        return style;
    }

    public void Style(ActionSet a)
    {
        if (a != null)
        {
            style = a;
        }
    }

    public string Name()
    {
        return name;
    }

    public void Name(string a)
    {
        // Null is ignored, so the name starts empty and keeps its last non-null value.
        if (a != null)
        {
            name = a;
        }
    }

    public int EndAngle()
    {
        return endAngle;
    }

    public void EndAngle(int a)
    {
        endAngle = a;
    }

    public int StartAngle()
    {
        return startAngle;
    }

    public void StartAngle(int a)
    {
        startAngle = a;
    }

    public ShapeKind3 Kind()
    {
        return kind;
    }

    public void Kind(ShapeKind3 a)
    {
        kind = a;
    }

    public Rotation Rotation()
    {
        return rotation;
    }

    public void Rotation(Rotation a)
    {
        rotation = a;
    }

    public void Width(float a)
    {
        width = a;
    }

    public float Width()
    {
        return width;
    }

    public void Height(float a)
    {
        height = a;
    }

    public float Height()
    {
        return height;
    }

    internal void WriteXml(XmlDocumentWriter a)
    {
        // An empty text gets a generated id from the writer's shared counter. Example: with
        // ShapeCounter 3 the text becomes circle3 and the counter moves to 4.
        if (GetText() == string.Empty || GetText() == string.Empty)
        {
            string text1 = "circle";
            XmlDocumentWriter fnt32 = a;
            int integer1 = a.ShapeCounter;

            fnt32.ShapeCounter = integer1 + 1;

            SetText(text1 + integer1);
        }
        a.CurrentWriter().WriteStartElement("obj");
        a.CurrentWriter().WriteAttributeString("id", GetText());
        a.WriteSpacing(Height(), Width(), 0.0f, 0.0f);
        a.WriteOrientation(Rotation(), GetOwner(), false);
        a.CurrentWriter().WriteStartElement("ownerdocument");
        a.CurrentWriter().WriteStartElement("ellipse");
        // For an arc, the start angle is written under archeight and the end angle under arcwidth;
        // a circle gets only kind="circle", and other kinds add no attribute.
        switch (Kind())
        {
            case ShapeKind3.Arc:
                a.CurrentWriter().WriteAttributeString("archeight", StartAngle().ToString());
                a.CurrentWriter().WriteAttributeString("arcwidth", EndAngle().ToString());
                break;
            case ShapeKind3.Circle:
                a.CurrentWriter().WriteAttributeString("kind", "circle");
                break;
            default:
                break;
        }
        if (Style().GetFill() != null)
        {
            a.WriteCharacterFormat(Style().GetFill());
        }
        if (Style() != null)
        {
            a.WriteStyleContents(Style(), true);
        }
        // These two calls close ellipse and ownerdocument; the margins and the name run then go
        // inside obj, which the last call closes.
        a.CurrentWriter().WriteEndElement();
        a.CurrentWriter().WriteEndElement();
        a.WriteMargins(GetFormat());
        if (Name() != null)
        {
            a.WriteTextRun(Name());
        }
        a.CurrentWriter().WriteEndElement();
    }

    internal void Draw(PdfPage4 a, RectangleF c)
    {
        PointF tlocal1 = c.Location;
        PointF tlocal2 = c.Location;

        SizeF tsizef = GetSize();
        // The box starts from GetSize, so width and height are already swapped for 90 and 270
        // degree rotation. Example: location (10, 20), size 100 by 60 and all margins 5 give a
        // rectangle at (15, 25) of 90 by 50.
        RectangleF trectangle1 = new RectangleF(
                new PointF(tlocal1.X += GetFormat().GetLeft(), tlocal2.Y += GetFormat().GetTop()),
                new SizeF(tsizef.Width - (GetFormat().GetRight() + GetFormat().GetLeft()), tsizef.Height - (GetFormat().GetTop() + GetFormat().GetBottom())));
        // When the kind's value is 0, the box becomes a square of the shorter side, centered along
        // the longer side. Example: 100 by 60 moves X by (60 + 100) / 2 - 60 = 20 and sets the
        // width to 60.
        if (((int)Kind()) == 0)
        {
            if (trectangle1.Width > trectangle1.Height)
            {
                trectangle1.X += (trectangle1.Height + trectangle1.Width) / 2.0f - trectangle1.Height;
                trectangle1.Width = trectangle1.Height;
            }
            else
            {
                trectangle1.Y += (trectangle1.Height + trectangle1.Width) / 2.0f - trectangle1.Width;
                trectangle1.Height = trectangle1.Width;
            }
        }
        Pen2 tbpz54 = ColorBrushCache2.BlackBrush();
        if (Style() != null)
        {
            tbpz54 = new Pen2(Style().GetLineColor(), Style().GetLineWidth());
        }
        PageCanvas hyfval11 = a.GetCurrentRecord();
        hyfval11.PushState();
        // The canvas origin moves to the rectangle's corner and the negated rotation angle goes to
        // SetLeading, so the shape rectangle below is given relative to that origin.
        hyfval11.MoveTo(trectangle1.X, trectangle1.Y);
        hyfval11.SetLeading(-GetRotationAngle());

        RectangleF trectangle2 = RectangleF.Empty;
        // Each angle places the rectangle so that it runs away from the new origin in the matching
        // direction, with width and height swapped for 90 and 270; GetRotationAngle returns only
        // these four values, so the default case does not occur.
        switch (GetRotationAngle())
        {
            case 180:
                trectangle2 = new RectangleF(-trectangle1.Width, -trectangle1.Height, trectangle1.Width, trectangle1.Height);
                break;
            case 90:
                trectangle2 = new RectangleF(-trectangle1.Height, 0.0f, trectangle1.Height, trectangle1.Width);
                break;
            case 270:
                trectangle2 = new RectangleF(0.0f, -trectangle1.Width, trectangle1.Height, trectangle1.Width);
                break;
            case 0:
                trectangle2 = new RectangleF(0.0f, 0.0f, trectangle1.Width, trectangle1.Height);
                break;
            default:
                break;
        }
        CloneableNode tbqd53 = Style().GetFill(trectangle2);
        // When the owner value is non-zero, pen and fill are both set to null before drawing.
        if (((int)GetOwner()) != 0)
        {
            tbpz54 = null;
            tbqd53 = null;
        }
        if (Kind() == ShapeKind3.Arc)
        {
            // The arc receives endAngle before startAngle, in that order.
            hyfval11.StrokeArc(tbpz54, trectangle2, endAngle, startAngle);
        }
        else
        {
            hyfval11.PaintEllipse(tbpz54, tbqd53, trectangle2);
        }
        // PopState restores the state saved by PushState, so the move and the rotation do not
        // carry over to later drawing.
        hyfval11.PopState();
    }

    private int GetRotationAngle()
    {
        int result = 0;
        // Rotation values other than the three named ones map to 0 degrees.
        if (((int)Rotation()) != 0)
        {
            switch (Rotation())
            {
                case global::Rotation.RotateAngle180:
                    result = 180;
                    break;
                case global::Rotation.RotateAngle270:
                    result = 270;
                    break;
                case global::Rotation.RotateAngle90:
                    result = 90;
                    break;
                default:
                    break;
            }
        }
        return result;
    }

    internal SizeF GetSize()
    {
        if (Rotation() == global::Rotation.RotateAngle270 || Rotation() == global::Rotation.RotateAngle90)
        {
            SizeF sizef = new SizeF(Height(), Width());
            return sizef;
        }
        return new SizeF(Width(), Height());
    }

    public object Clone()
    {
        // MemberwiseClone makes a shallow copy, so the clone shares the style ActionSet and the
        // layout container with the original.
        return MemberwiseClone();
    }
}
