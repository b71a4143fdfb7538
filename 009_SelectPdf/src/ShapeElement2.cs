/*
 * Holds a framed text box with a size, rotation, frame style, text style and optional label, and
 * can both export itself as XML and draw its frame on a page. WriteXml and Render read the same
 * state. RotatedSize swaps width and height for quarter turns, and GetRotationAngle maps the
 * rotation to the degrees used to turn the canvas before the rectangle is painted.
 */
using System.Drawing;

internal sealed class ShapeElement2 : TextElement3
{
    private Rotation _rotation;
    private string _label;
    private float _width;
    private float _height;
    internal LayoutContainer _container;
    private TextLayoutSettings _style = new TextLayoutSettings();
    /// <summary>
    /// Starts non-null, and SetFrame ignores null, so Frame() never returns null.
    /// </summary>
    private ActionSet _frame = new ActionSet();

    public ShapeElement2(string text, SizeF size)
    {
        SetText(text);
        SetWidth(size.Width);
        SetHeight(size.Height);
    }

    public ShapeElement2(string text, float width, float height)
    {
        SetText(text);
        SetWidth(width);
        SetHeight(height);
    }

    public ActionSet Frame()
    {
        return this._frame;
    }

    public void SetFrame(ActionSet frame)
    {
        if (frame != null)
        {
            this._frame = frame;
        }
    }

    public string Label()
    {
        return this._label;
    }

    /// <summary>
    /// A null label is ignored and the previous one is kept.
    /// </summary>
    public void SetLabel(string label)
    {
        if (label != null)
        {
            this._label = label;
        }
    }

    public TextLayoutSettings Style()
    {
        return this._style;
    }

    public void SetStyle(TextLayoutSettings style)
    {
        this._style = style;
    }

    public Rotation Rotation()
    {
        return this._rotation;
    }

    public void SetRotation(Rotation rotation)
    {
        this._rotation = rotation;
    }

    public void SetWidth(float width)
    {
        this._width = width;
    }

    public float Width()
    {
        return this._width;
    }

    public void SetHeight(float height)
    {
        this._height = height;
    }

    public float Height()
    {
        return this._height;
    }

    /// <summary>
    /// An element with empty text is first given a generated name: the writer's counter is appended
    /// to a fixed prefix and then incremented. With the counter at 3, the text becomes the prefix
    /// plus "3", and the next unnamed element gets 4. The name stays on the element after writing.
    /// </summary>
    internal void WriteXml(XmlDocumentWriter writer)
    {
        if (GetText() == string.Empty)
        {
            int counter = writer.ElementCounter;
            writer.ElementCounter = counter + 1;
            SetText(StringResolver.Decode(-75954676) + counter.ToString());
        }

        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75951933));
        writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), GetText());
        // Height is passed before width.
        writer.WriteSpacing(Height(), Width(), 0f, 0f);
        writer.WriteOrientation(Rotation(), GetOwner(), false);
        // Two nested elements hold the fill, the frame's style contents and the text style. Both
        // are closed before the margins and label are written inside the outer element.
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75634055));
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75563581));
        if (Frame().GetFill() != null)
        {
            writer.WriteBlockContent(Frame().GetFill());
        }
        writer.WriteStyleContents(Frame(), true);
        if (Style() != null)
        {
            writer.WriteBlockFormat(Style());
        }
        writer.CurrentWriter().WriteEndElement();
        writer.CurrentWriter().WriteEndElement();
        writer.WriteMargins(GetFormat());
        if (Label() != null)
        {
            writer.WriteTextRun(Label());
        }
        writer.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// The rotated size is reduced by the format's margins and placed at the corner of bounds,
    /// offset by the left and top margins. With bounds at (10, 20), width 100, height 50, a 90
    /// degree turn and margins of 5, the box is 40 by 90 at (15, 25).
    /// </summary>
    internal void Render(PdfPage4 page, RectangleF bounds)
    {
        SizeF size = RotatedSize();
        PointF location = bounds.Location;
        float left = location.X + GetFormat().GetLeft();
        location = bounds.Location;
        RectangleF box = new RectangleF(
            new PointF(left, location.Y + GetFormat().GetTop()),
            new SizeF(size.Width - (GetFormat().GetRight() + GetFormat().GetLeft()), size.Height - (GetFormat().GetTop() + GetFormat().GetBottom())));

        // Black is only a default; because Frame() is never null, the frame's border color and
        // width always replace it.
        Pen2 pen = ColorBrushCache2.BlackBrush();
        if (Frame() != null)
        {
            pen = new Pen2(Frame().GetBorderColor(), Frame().GetBorderWidth());
        }

        PageCanvas canvas = page.GetCurrentRecord();
        // The state is saved so that the moved origin and the angle set next do not carry over to
        // later drawing.
        canvas.PushState();
        canvas.MoveTo(box.X, box.Y);
        canvas.SetLeading(-GetRotationAngle());

        RectangleF rect = RectangleF.Empty;
        // Each case places a rectangle of the box's size against the moved origin, with width and
        // height swapped for 90 and 270.
        switch (GetRotationAngle())
        {
            case 180:
                rect = new RectangleF(-box.Width, -box.Height, box.Width, box.Height);
                break;
            case 90:
                rect = new RectangleF(-box.Height, 0f, box.Height, box.Width);
                break;
            case 270:
                rect = new RectangleF(0f, -box.Width, box.Height, box.Width);
                break;
            case 0:
                rect = new RectangleF(0f, 0f, box.Width, box.Height);
                break;
        }

        CloneableNode brush = Frame().CreateBrush(rect);
        // A nonzero owner clears both pen and brush before painting.
        if (GetOwner() != 0)
        {
            pen = null;
            brush = null;
        }

        canvas.PaintRectangle(pen, brush, rect);
        canvas.PopState();
    }

    /// <summary>
    /// Returns 0 for the default rotation and for any value other than the three listed turns.
    /// </summary>
    private int GetRotationAngle()
    {
        int angle = 0;
        if (Rotation() != default(Rotation))
        {
            switch (Rotation())
            {
                case global::Rotation.RotateAngle180:
                    angle = 180;
                    break;
                case global::Rotation.RotateAngle270:
                    angle = 270;
                    break;
                case global::Rotation.RotateAngle90:
                    angle = 90;
                    break;
            }
        }
        return angle;
    }

    /// <summary>
    /// Only the 90 and 270 turns swap width and height.
    /// </summary>
    internal SizeF RotatedSize()
    {
        if (Rotation() == global::Rotation.RotateAngle270 || Rotation() == global::Rotation.RotateAngle90)
        {
            return new SizeF(Height(), Width());
        }
        return new SizeF(Width(), Height());
    }

    /// <summary>
    /// MemberwiseClone copies fields shallowly, so the clone shares the frame, style and container
    /// objects with this element.
    /// </summary>
    public object Clone()
    {
        return MemberwiseClone();
    }
}
