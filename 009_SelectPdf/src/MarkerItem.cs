/*
 * Holds the settings of a captioned check-mark item, writes them out as one XML element, and turns
 * them into a form checkbox placed on a PDF page. The getter and setter pairs only store values.
 * WriteXml reads them back in a fixed order. CreateGraphic combines them with the page bounds, the
 * format's offsets, the caption block in Fill and the rotation, and places a square box of side
 * Size beside the caption. CreateGraphic may write a computed thickness into Fill, so that block
 * is state shared between calls, and Clone copies it to keep clones apart.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// The text, font, border, margins, format, alignment, owner and rotation accessors used below come
/// through TextElement6.
/// </summary>
internal sealed class MarkerItem : TextElement6
{
    private Rotation rotation;

    private string label = string.Empty;

    /// <summary>
    /// Default shape; ToShapeKind maps each value to the checkbox shape of the same name.
    /// </summary>
    private MarkerShape shape = MarkerShape.Circle;

    /// <summary>
    /// Default style; WriteXml writes its enum name in lower case.
    /// </summary>
    private AnchorPosition style = AnchorPosition.Round;

    /// <summary>
    /// False by default; only when set does WriteXml add the counted-text entry for the item's
    /// index.
    /// </summary>
    private bool enabled;

    /// <summary>
    /// Side length of the square box that CreateGraphic places, in the same units as Width and
    /// Height; it is also subtracted from the available space when the caption thickness and the
    /// free offsets are worked out.
    /// </summary>
    private float size = 10f;

    /// <summary>
    /// Starts as an empty block; its BorderSide picks which side of the box the caption sits on,
    /// and its Thickness sets how much room the caption takes.
    /// </summary>
    private TextBlock3 fill = new TextBlock3();

    /// <summary>
    /// Owner consulted by CreateGraphic, which casts it to DataSeries to decide whether the
    /// checkbox is read-only.
    /// </summary>
    internal TextElement3 host;

    /// <summary>
    /// Sets the text before the width and height, through the same setters the other constructor
    /// uses.
    /// </summary>
    public MarkerItem(string text, SizeF dimensions)
    {
        this.SetText(text);
        this.Width(dimensions.Width);
        this.Height(dimensions.Height);
    }

    public MarkerItem(string text, float width, float height)
    {
        this.SetText(text);
        this.Width(width);
        this.Height(height);
    }

    public bool Enabled()
    {
        return this.enabled;
    }

    public void Enabled(bool value)
    {
        this.enabled = value;
    }

    public TextBlock3 Fill()
    {
        return this.fill;
    }

    public void Fill(TextBlock3 value)
    {
        this.fill = value;
    }

    public void Shape(MarkerShape value)
    {
        this.shape = value;
    }

    public MarkerShape Shape()
    {
        return this.shape;
    }

    public void Style(AnchorPosition value)
    {
        this.style = value;
    }

    public AnchorPosition Style()
    {
        return this.style;
    }

    public float Size()
    {
        return this.size;
    }

    public void Size(float value)
    {
        this.size = value;
    }

    /// <summary>
    /// The text attribute has to come straight after the start element, because an XmlWriter
    /// accepts attributes only before any child content. The index is written as text for every
    /// item, and a second time as counted text only when Enabled; the caption content and Fill
    /// follow before the element closes.
    /// </summary>
    internal void WriteXml(XmlDocumentWriter writer, int index)
    {
        AnchorPosition currentStyle = this.Style();
        MarkerShape currentShape = this.Shape();
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75570566));
        // A null text writes no attribute; an empty string still writes one with an empty value.
        bool flag = this.GetText() != null;
        if (flag)
        {
            writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), this.GetText());
        }
        // Height is passed before width, and the two trailing zeros are fixed for this item.
        writer.WriteSpacing(this.Height(), this.Width(), 0f, 0f);
        writer.WriteOrientation(this.Rotation(), this.GetOwner(), this.Wrap());
        Dictionary<string, string> dictionary = new Dictionary<string, string>();
        // Enum names are lower-cased, so Round is written as round and Circle as circle.
        dictionary.Add(StringResolver.Decode(-75618064), currentStyle.ToString().ToLower());
        dictionary.Add(StringResolver.Decode(-75598924), currentShape.ToString().ToLower());
        // float.ToString uses the invariant culture for the number, and a fixed suffix is appended
        // after it.
        dictionary.Add(StringResolver.Decode(-75626709), this.Size().ToString(System.Globalization.CultureInfo.InvariantCulture) + StringResolver.Decode(-75575426));
        writer.WriteElement(StringResolver.Decode(-75950892), dictionary, this.Margins());
        writer.WriteTextElement(index.ToString());
        bool flag2 = this.Enabled();
        if (flag2)
        {
            // The counted form of the index is always written with a zero second argument.
            writer.WriteCountedText(index.ToString(), 0);
        }
        // Caption text and formatting go inside the element before the Fill block.
        this.WriteContent(writer);
        // A Fill set to null is simply skipped here.
        bool flag3 = this.Fill() != null;
        if (flag3)
        {
            this.Fill().WriteXml(writer);
        }
        writer.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes the font with the border colour, then the format's margins, then the caption text
    /// when it is neither null nor empty, and finally the vertical alignment followed by the
    /// horizontal one. WriteXml calls it while its element is still open.
    /// </summary>
    internal void WriteContent(XmlDocumentWriter writer)
    {
        writer.WriteFont(this.Font(), this.Border());
        writer.WriteMargins(this.GetFormat());
        bool flag = this.Text() != null && this.Text() != string.Empty;
        if (flag)
        {
            writer.WriteTextRun(this.Text());
        }
        writer.WriteAlignment(this.VerticalAlignment(), this.HorizontalAlignment());
    }

    /// <summary>
    /// Copies shape, font, read-only state, margins, border and visibility onto a new
    /// CheckableItem, draws Fill on the page, then works out the square box rectangle for the
    /// current rotation and hands it to the item together with the rotation angle. The caption
    /// rectangle and the box rectangle share one variable, so the order of the steps below matters.
    /// </summary>
    internal CheckableItem CreateGraphic(PdfPage4 page, RectangleF bounds)
    {
        CheckableItem item = new CheckableItem(this.GetText());
        // Marks the new item as changed before any property is copied onto it.
        item.Changed = true;
        item.Shape(this.ToShapeKind(this.Shape()));
        bool flag = this.Font() != null;
        if (flag)
        {
            item.sle(this.Font());
        }
        // Any one of these makes the item read-only: Wrap() is true, the owning series is visible,
        // or its axis has oxe set.
        bool flag2 = this.Wrap() || (this.host as DataSeries).Visible() || (this.host as DataSeries).axis.oxe;
        if (flag2)
        {
            item.SetReadOnly(true);
        }
        bool flag3 = this.Margins() != null;
        if (flag3)
        {
            this.Margins().pss((WidgetAnnotation)item);
        }
        // An empty DeviceColor leaves the item's border unset.
        bool flag4 = this.Border() != DeviceColor.GetEmpty();
        if (flag4)
        {
            item.sln(this.Border());
        }
        // An invisible owner hides the annotation, and the Fill drawing further down is skipped in
        // that case too.
        bool flag5 = this.GetOwner() == Visibility.Invisible;
        if (flag5)
        {
            item.sle(AnnotationVisibility.Hidden);
        }
        // The inner rectangle starts at bounds.Location shifted by acfc on X and acfd on Y. It
        // takes RotatedSize minus acfc+acfe in width and minus acfd+acff in height. Example:
        // bounds at (100,200), acfc=2, acfd=3, acfe=4, acff=5 and a rotated size of 60x20 give a
        // rectangle at (102,203) of size 54x12.
        RectangleF rectangleF = default(RectangleF);
        SizeF sizeF = this.RotatedSize();
        PointF location = bounds.Location;
        rectangleF.Location = new PointF(location.X + this.GetFormat().acfc(), location.Y + this.GetFormat().acfd());
        rectangleF.Size = new SizeF(sizeF.Width - (this.GetFormat().acfe() + this.GetFormat().acfc()), sizeF.Height - (this.GetFormat().acfd() + this.GetFormat().acff()));
        // A zero thickness gives Fill all the room the box does not use, along the axis its side
        // lies on, and the value is written back into Fill so later calls keep it. For Top or
        // Bottom this is height minus Size, or width minus Size when rotated by 90 or 270; Left
        // and Right use the other axis. Example: a Left side with no rotation, width 54 and Size
        // 10 gives 44.
        bool flag6 = this.Fill().Thickness() == 0f;
        if (flag6)
        {
            bool flag7 = this.Fill().BorderSide() == Alignment3.Top || this.Fill().BorderSide() == Alignment3.Bottom;
            if (flag7)
            {
                bool flag8 = this.Rotation() == global::Rotation.RotateAngle90 || this.Rotation() == global::Rotation.RotateAngle270;
                if (flag8)
                {
                    this.Fill().Thickness(rectangleF.Width - this.Size());
                }
                else
                {
                    this.Fill().Thickness(rectangleF.Height - this.Size());
                }
            }
            else
            {
                bool flag9 = this.Rotation() == global::Rotation.RotateAngle90 || this.Rotation() == global::Rotation.RotateAngle270;
                if (flag9)
                {
                    this.Fill().Thickness(rectangleF.Height - this.Size());
                }
                else
                {
                    this.Fill().Thickness(rectangleF.Width - this.Size());
                }
            }
        }
        // Fill is drawn over the whole inner rectangle, turned by RotationDegrees, before that
        // rectangle is narrowed down to the box.
        bool flag10 = this.GetOwner() != Visibility.Invisible;
        if (flag10)
        {
            this.Fill().DrawRotated((DocumentCanvas)page, rectangleF, this.RotationDegrees());
        }
        // num and num2 are the horizontal and vertical space left over after Size, the format
        // offsets and the caption thickness are taken from Width and Height. The thickness is
        // subtracted only on the axis where Fill sits. Example continued with Width 60 and Height
        // 20: num = 60 - 44 - (10+2+4) = 0 and num2 = 20 - (10+5+3) = 2.
        float num = 0f;
        float num2 = 0f;
        bool flag11 = this.Fill().BorderSide() == Alignment3.Top || this.Fill().BorderSide() == Alignment3.Bottom;
        if (flag11)
        {
            num = this.Width() - (this.Size() + this.GetFormat().acfc() + this.GetFormat().acfe());
            num2 = this.Height() - this.Fill().Thickness() - (this.Size() + this.GetFormat().acff() + this.GetFormat().acfd());
        }
        else
        {
            num = this.Width() - this.Fill().Thickness() - (this.Size() + this.GetFormat().acfc() + this.GetFormat().acfe());
            num2 = this.Height() - (this.Size() + this.GetFormat().acff() + this.GetFormat().acfd());
        }
        // With no rotation, Left and Top alignment put the box at zero offset, Center halves the
        // free space and any other value keeps all of it. A Top caption pushes the box down by the
        // thickness and a Left caption pushes it right. Example continued with Middle alignment:
        // num2 becomes 1 and the box lands at (102+44+0, 203+1) = (146,204), sized 10x10.
        bool flag12 = this.Rotation() == global::Rotation.RotateAngle0;
        if (flag12)
        {
            bool flag13 = this.Fill().BorderSide() == Alignment3.Top || this.Fill().BorderSide() == Alignment3.Bottom;
            if (flag13)
            {
                bool flag14 = this.HorizontalAlignment() == HorizontalAlign3.Left;
                if (flag14)
                {
                    num = 0f;
                }
                else
                {
                    bool flag15 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                    if (flag15)
                    {
                        num /= 2f;
                    }
                }
                bool flag16 = this.VerticalAlignment() == VerticalAlign.Top;
                if (flag16)
                {
                    num2 = 0f;
                }
                else
                {
                    bool flag17 = this.VerticalAlignment() == VerticalAlign.Middle;
                    if (flag17)
                    {
                        num2 /= 2f;
                    }
                }
                bool flag18 = this.Fill().BorderSide() == Alignment3.Top;
                if (flag18)
                {
                    location = rectangleF.Location;
                    float x = location.X + num;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(x, location.Y + this.Fill().Thickness() + num2), new SizeF(this.Size(), this.Size()));
                }
                else
                {
                    location = rectangleF.Location;
                    float x2 = location.X + num;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(x2, location.Y + num2), new SizeF(this.Size(), this.Size()));
                }
            }
            else
            {
                // A BorderSide outside the four sides leaves rectangleF as the whole inner
                // rectangle.
                bool flag19 = this.Fill().BorderSide() == Alignment3.Left || this.Fill().BorderSide() == Alignment3.Right;
                if (flag19)
                {
                    bool flag20 = this.HorizontalAlignment() == HorizontalAlign3.Left;
                    if (flag20)
                    {
                        num = 0f;
                    }
                    else
                    {
                        bool flag21 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                        if (flag21)
                        {
                            num /= 2f;
                        }
                    }
                    bool flag22 = this.VerticalAlignment() == VerticalAlign.Top;
                    if (flag22)
                    {
                        num2 = 0f;
                    }
                    else
                    {
                        bool flag23 = this.VerticalAlignment() == VerticalAlign.Middle;
                        if (flag23)
                        {
                            num2 /= 2f;
                        }
                    }
                    bool flag24 = this.Fill().BorderSide() == Alignment3.Left;
                    if (flag24)
                    {
                        location = rectangleF.Location;
                        float x3 = location.X + this.Fill().Thickness() + num;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(x3, location.Y + num2), new SizeF(this.Size(), this.Size()));
                    }
                    else
                    {
                        location = rectangleF.Location;
                        float x4 = location.X + num;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(x4, location.Y + num2), new SizeF(this.Size(), this.Size()));
                    }
                }
            }
        }
        else if (this.Rotation() == global::Rotation.RotateAngle180)
        {
            // Upside down, the anchors flip: Right and Bottom alignment give zero offset. The
            // thickness is added on Y for a Bottom caption and on X for a Right caption, the
            // opposite sides from the unrotated case.
            bool flag26 = this.Fill().BorderSide() == Alignment3.Top || this.Fill().BorderSide() == Alignment3.Bottom;
            if (flag26)
            {
                bool flag27 = this.HorizontalAlignment() == HorizontalAlign3.Right;
                if (flag27)
                {
                    num = 0f;
                }
                else
                {
                    bool flag28 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                    if (flag28)
                    {
                        num /= 2f;
                    }
                }
                bool flag29 = this.VerticalAlignment() == VerticalAlign.Bottom;
                if (flag29)
                {
                    num2 = 0f;
                }
                else
                {
                    bool flag30 = this.VerticalAlignment() == VerticalAlign.Middle;
                    if (flag30)
                    {
                        num2 /= 2f;
                    }
                }
                bool flag31 = this.Fill().BorderSide() == Alignment3.Top;
                if (flag31)
                {
                    location = rectangleF.Location;
                    float x5 = location.X + num;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(x5, location.Y + num2), new SizeF(this.Size(), this.Size()));
                }
                else
                {
                    location = rectangleF.Location;
                    float x6 = location.X + num;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(x6, location.Y + this.Fill().Thickness() + num2), new SizeF(this.Size(), this.Size()));
                }
            }
            else
            {
                bool flag32 = this.Fill().BorderSide() == Alignment3.Left || this.Fill().BorderSide() == Alignment3.Right;
                if (flag32)
                {
                    bool flag33 = this.HorizontalAlignment() == HorizontalAlign3.Right;
                    if (flag33)
                    {
                        num = 0f;
                    }
                    else
                    {
                        bool flag34 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                        if (flag34)
                        {
                            num /= 2f;
                        }
                    }
                    bool flag35 = this.VerticalAlignment() == VerticalAlign.Bottom;
                    if (flag35)
                    {
                        num2 = 0f;
                    }
                    else
                    {
                        bool flag36 = this.VerticalAlignment() == VerticalAlign.Middle;
                        if (flag36)
                        {
                            num2 /= 2f;
                        }
                    }
                    bool flag37 = this.Fill().BorderSide() == Alignment3.Left;
                    if (flag37)
                    {
                        location = rectangleF.Location;
                        float x7 = location.X + num;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(x7, location.Y + num2), new SizeF(this.Size(), this.Size()));
                    }
                    else
                    {
                        location = rectangleF.Location;
                        float x8 = location.X + this.Fill().Thickness() + num;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(x8, location.Y + num2), new SizeF(this.Size(), this.Size()));
                    }
                }
            }
        }
        else if (this.Rotation() == global::Rotation.RotateAngle90)
        {
            // At 90 degrees the offsets swap axes: the vertical space num2 moves the box along X,
            // and the horizontal space num moves it along Y. Right and Top alignment give zero
            // offset; a Top caption adds the thickness on X and a Right caption adds it on Y.
            bool flag39 = this.Fill().BorderSide() == Alignment3.Top || this.Fill().BorderSide() == Alignment3.Bottom;
            if (flag39)
            {
                bool flag40 = this.HorizontalAlignment() == HorizontalAlign3.Right;
                if (flag40)
                {
                    num = 0f;
                }
                else
                {
                    bool flag41 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                    if (flag41)
                    {
                        num /= 2f;
                    }
                }
                bool flag42 = this.VerticalAlignment() == VerticalAlign.Top;
                if (flag42)
                {
                    num2 = 0f;
                }
                else
                {
                    bool flag43 = this.VerticalAlignment() == VerticalAlign.Middle;
                    if (flag43)
                    {
                        num2 /= 2f;
                    }
                }
                bool flag44 = this.Fill().BorderSide() == Alignment3.Top;
                if (flag44)
                {
                    location = rectangleF.Location;
                    // The variable named y holds an X coordinate and becomes the point's first
                    // argument.
                    float y = location.X + this.Fill().Thickness() + num2;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(y, location.Y + num), new SizeF(this.Size(), this.Size()));
                }
                else
                {
                    location = rectangleF.Location;
                    float y2 = location.X + num2;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(y2, location.Y + num), new SizeF(this.Size(), this.Size()));
                }
            }
            else
            {
                bool flag45 = this.Fill().BorderSide() == Alignment3.Left || this.Fill().BorderSide() == Alignment3.Right;
                if (flag45)
                {
                    bool flag46 = this.HorizontalAlignment() == HorizontalAlign3.Right;
                    if (flag46)
                    {
                        num = 0f;
                    }
                    else
                    {
                        bool flag47 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                        if (flag47)
                        {
                            num /= 2f;
                        }
                    }
                    bool flag48 = this.VerticalAlignment() == VerticalAlign.Top;
                    if (flag48)
                    {
                        num2 = 0f;
                    }
                    else
                    {
                        bool flag49 = this.VerticalAlignment() == VerticalAlign.Middle;
                        if (flag49)
                        {
                            num2 /= 2f;
                        }
                    }
                    bool flag50 = this.Fill().BorderSide() == Alignment3.Left;
                    if (flag50)
                    {
                        location = rectangleF.Location;
                        float y3 = location.X + num2;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(y3, location.Y + num), new SizeF(this.Size(), this.Size()));
                    }
                    else
                    {
                        location = rectangleF.Location;
                        float y4 = location.X + num2;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(y4, location.Y + num + this.Fill().Thickness()), new SizeF(this.Size(), this.Size()));
                    }
                }
            }
        }
        else if (this.Rotation() == global::Rotation.RotateAngle270)
        {
            // At 270 degrees the axes swap as they do at 90, but the anchors are Left and Bottom.
            // A Bottom caption adds the thickness on X, and a Left caption adds it on Y.
            bool flag52 = this.Fill().BorderSide() == Alignment3.Top || this.Fill().BorderSide() == Alignment3.Bottom;
            if (flag52)
            {
                bool flag53 = this.HorizontalAlignment() == HorizontalAlign3.Left;
                if (flag53)
                {
                    num = 0f;
                }
                else
                {
                    bool flag54 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                    if (flag54)
                    {
                        num /= 2f;
                    }
                }
                bool flag55 = this.VerticalAlignment() == VerticalAlign.Bottom;
                if (flag55)
                {
                    num2 = 0f;
                }
                else
                {
                    bool flag56 = this.VerticalAlignment() == VerticalAlign.Middle;
                    if (flag56)
                    {
                        num2 /= 2f;
                    }
                }
                bool flag57 = this.Fill().BorderSide() == Alignment3.Bottom;
                if (flag57)
                {
                    location = rectangleF.Location;
                    float y5 = location.X + this.Fill().Thickness() + num2;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(y5, location.Y + num), new SizeF(this.Size(), this.Size()));
                }
                else
                {
                    location = rectangleF.Location;
                    float y6 = location.X + num2;
                    location = rectangleF.Location;
                    rectangleF = new RectangleF(new PointF(y6, location.Y + num), new SizeF(this.Size(), this.Size()));
                }
            }
            else
            {
                bool flag58 = this.Fill().BorderSide() == Alignment3.Left || this.Fill().BorderSide() == Alignment3.Right;
                if (flag58)
                {
                    bool flag59 = this.HorizontalAlignment() == HorizontalAlign3.Left;
                    if (flag59)
                    {
                        num = 0f;
                    }
                    else
                    {
                        bool flag60 = this.HorizontalAlignment() == HorizontalAlign3.Center;
                        if (flag60)
                        {
                            num /= 2f;
                        }
                    }
                    bool flag61 = this.VerticalAlignment() == VerticalAlign.Bottom;
                    if (flag61)
                    {
                        num2 = 0f;
                    }
                    else
                    {
                        bool flag62 = this.VerticalAlignment() == VerticalAlign.Middle;
                        if (flag62)
                        {
                            num2 /= 2f;
                        }
                    }
                    bool flag63 = this.Fill().BorderSide() == Alignment3.Right;
                    if (flag63)
                    {
                        location = rectangleF.Location;
                        float y7 = location.X + num2;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(y7, location.Y + num), new SizeF(this.Size(), this.Size()));
                    }
                    else
                    {
                        location = rectangleF.Location;
                        float y8 = location.X + num2;
                        location = rectangleF.Location;
                        rectangleF = new RectangleF(new PointF(y8, location.Y + num + this.Fill().Thickness()), new SizeF(this.Size(), this.Size()));
                    }
                }
            }
        }
        // A Rotation outside the four handled angles arrives here with the whole inner rectangle.
        // The item gets the final rectangle, and its model gets the rotation angle.
        item.SetBounds(rectangleF);
        item.Model().mzx().hip(this.RotationDegrees());
        return item;
    }

    /// <summary>
    /// Maps each MarkerShape to the ShapeKind of the same name; any value not listed, such as a
    /// cast integer, falls back to Check.
    /// </summary>
    private ShapeKind ToShapeKind(MarkerShape markerShape)
    {
        ShapeKind result = ShapeKind.Check;
        if (markerShape != MarkerShape.Circle)
        {
            if (markerShape != MarkerShape.Cross)
            {
                if (markerShape != MarkerShape.Diamond)
                {
                    if (markerShape != MarkerShape.Square)
                    {
                        if (markerShape != MarkerShape.Star)
                        {
                            if (markerShape == MarkerShape.Check)
                            {
                                result = ShapeKind.Check;
                            }
                        }
                        else
                        {
                            result = ShapeKind.Star;
                        }
                    }
                    else
                    {
                        result = ShapeKind.Square;
                    }
                }
                else
                {
                    result = ShapeKind.Diamond;
                }
            }
            else
            {
                result = ShapeKind.Cross;
            }
        }
        else
        {
            result = ShapeKind.Circle;
        }
        return result;
    }

    /// <summary>
    /// MemberwiseClone shares every reference field, host included, so only Fill is replaced by its
    /// own copy. This keeps a thickness that CreateGraphic writes on one copy from reaching the
    /// other.
    /// </summary>
    public object Clone()
    {
        MarkerItem clone = (MarkerItem)this.MemberwiseClone();
        clone.Fill(this.Fill().Clone() as TextBlock3);
        return clone;
    }
}
