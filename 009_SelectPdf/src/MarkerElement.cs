/*
 * Describes a check box form field that keeps its checked state, mark shape, marker size, anchor
 * appearance and a TextBlock3 caption, and emits itself in two ways. WriteXml serialises the
 * field, its style attributes, its caption and fixed flag and value entries through an
 * XmlDocumentWriter, and first names the field if it has no text. BuildElement creates a CheckBox
 * widget on a PDF page and copies style settings onto it. It draws the caption into the content
 * rectangle, then places a square marker of MarkerSize inside that rectangle according to caption
 * side, rotation and alignment. When the caption's thickness is zero, BuildElement fills it in, so
 * that call changes the decoration this element holds.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

/// <summary>
/// Check box form field element.
/// </summary>
internal sealed class MarkerElement : TextElement6
{
    #region Fields

    /// <summary>
    /// Check mark style.
    /// </summary>
    private MarkerShape markerShape;

    /// <summary>
    /// Marker appearance.
    /// </summary>
    private AnchorPosition appearance;

    /// <summary>
    /// True if is selected by default.
    /// </summary>
    private bool isChecked;

    /// <summary>
    /// Marker size (width and height).
    /// </summary>
    private float markerSize = 10;

    /// <summary>
    /// Decoration drawn beside the marker.
    /// </summary>
    private TextBlock3 decoration = new TextBlock3();

    /// <summary>
    /// Host layout container.
    /// </summary>
    internal LayoutContainer Host;

    #endregion

    #region Constructors

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="name">Field name.</param>
    /// <param name="size">Width and height.</param>
    public MarkerElement(string name, SizeF size)
    {
        // The name becomes the element's text, which WriteXml later emits as the field's name
        // attribute; the checked state stays false unless set.
        Width(size.Width);

        Height(size.Height);

        SetText(name);
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="name">Field name.</param>
    /// <param name="size">Width and height.</param>
    /// <param name="isChecked">True if is selected by default.</param>
    public MarkerElement(string name, SizeF size, bool isChecked)
    {
        // Same as the two-argument form, then sets the default checked state. WriteXml writes that
        // state as the value, and BuildElement applies it to the widget.
        Width(size.Width);

        Height(size.Height);

        SetText(name);

        IsChecked(isChecked);
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="name">Field name.</param>
    /// <param name="width">Width.</param>
    /// <param name="height">Height.</param>
    public MarkerElement(string name, float width, float height)
    {
        // Width and height go to the element's own size. WriteXml writes them via WriteSpacing,
        // and BuildElement uses them to compute the free space left for the marker.
        Width(width);

        Height(height);

        SetText(name);
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="name">Field name.</param>
    /// <param name="width">Width.</param>
    /// <param name="height">Height.</param>
    /// <param name="isChecked">True if is selected by default.</param>
    public MarkerElement(string name, float width, float height, bool isChecked)
    {
        // Float form of the SizeF constructor with the checked state.
        Width(width);

        Height(height);

        SetText(name);

        IsChecked(isChecked);
    }

    #endregion

    #region Properties

    /// <summary>
    /// Get the decoration.
    /// </summary>
    /// <returns>Value.</returns>
    public TextBlock3 Decoration()
    {
        // The caption can be replaced through the setter below; WriteXml skips writing it when it
        // is null.
        return decoration;
    }

    /// <summary>
    /// Set the decoration.
    /// </summary>
    /// <param name="value">Value.</param>
    public void Decoration(TextBlock3 value)
    {
        // The new block is used as given; BuildElement may later set its Thickness when that is
        // zero.
        decoration = value;
    }

    /// <summary>
    /// Get the selected property.
    /// </summary>
    /// <returns>Value.</returns>
    public bool IsChecked()
    {
        return isChecked;
    }

    /// <summary>
    /// Set the selected property.
    /// </summary>
    /// <param name="value">Value.</param>
    public void IsChecked(bool value)
    {
        isChecked = value;
    }

    /// <summary>
    /// Set check mark style.
    /// </summary>
    /// <param name="value">Value.</param>
    public void MarkerShape(MarkerShape value)
    {
        markerShape = value;
    }

    /// <summary>
    /// Get check mark style.
    /// </summary>
    /// <returns>Value.</returns>
    public MarkerShape MarkerShape()
    {
        // ToShapeKind maps this value to the widget's ShapeKind; unmapped values fall back to
        // Check.
        return markerShape;
    }

    /// <summary>
    /// Set the appearance.
    /// </summary>
    /// <param name="value">Value.</param>
    public void Appearance(AnchorPosition value)
    {
        appearance = value;
    }

    /// <summary>
    /// Get the appearance.
    /// </summary>
    /// <returns>Value.</returns>
    public AnchorPosition Appearance()
    {
        // WriteXml writes the lower-cased enum name of this value as an attribute.
        return appearance;
    }

    /// <summary>
    /// Get marker size (width and height).
    /// </summary>
    /// <returns>Value.</returns>
    public float MarkerSize()
    {
        // Defaults to 10. BuildElement subtracts it from the content size when deriving the
        // caption thickness, and uses it as the side of the square marker rectangle.
        return markerSize;
    }

    /// <summary>
    /// Set marker size (width and height).
    /// </summary>
    /// <param name="value">Value.</param>
    public void MarkerSize(float value)
    {
        markerSize = value;
    }

    #endregion

    /// <summary>
    /// Write the element as XML.
    /// </summary>
    /// <param name="writer">XML writer.</param>
    internal void WriteXml(XmlDocumentWriter writer)
    {
        // When the element has no text, a name is built from a fixed prefix and writer.atam. It is
        // stored with SetText, so the element keeps that name after this call returns.
        if (GetText() == String.Empty || GetText() == string.Empty)
            SetText(StringResolver.Decode(-75952220) + writer.atam.ToString());

        // field
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75570566));
        // The field start element opened above stays open until the final WriteEndElement of this
        // method, so everything written in between nests inside it.
        writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), GetText());

        // Passes height before width, followed by two zero arguments.
        writer.WriteSpacing(Height(), Width(), 0, 0);

        // Rotation, owner visibility and Wrap() are written together through WriteOrientation.
        writer.WriteOrientation(Rotation(), GetOwner(), Wrap());

        // The marker's style attributes are gathered into one dictionary and written as a single
        // element together with the margins. Dictionary.Add throws on a duplicate key, so the
        // three keys must differ.
        Dictionary<string, string> attributes = new Dictionary<string, string>();
        attributes.Add(StringResolver.Decode(-75618064), Appearance().ToString().ToLower());
        // Enum names are lower-cased, so MarkerShape.Check is written as check.
        attributes.Add(StringResolver.Decode(-75598924), MarkerShape().ToString().ToLower());
        // The size is formatted with the invariant culture, so a fractional size such as 7.5 is
        // formatted with a period as decimal separator before the suffix is appended.
        attributes.Add(StringResolver.Decode(-75626709), MarkerSize().ToString(CultureInfo.InvariantCulture) + StringResolver.Decode(-75575426));

        writer.WriteElement(StringResolver.Decode(-75950892), attributes, Margins());

        // WriteTo's output lands after the style element and before the caption and flags.
        WriteTo(writer);

        // decoration

        if (Decoration() != null)
            Decoration().WriteXml(writer);

        // flags

        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950945));
        // The flags element holds three item children with fixed text. The first two texts are the
        // same ones the value element below uses for checked and unchecked.
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950933));
        writer.CurrentWriter().WriteString(StringResolver.Decode(-75684756));
        writer.CurrentWriter().WriteEndElement();
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950933));
        writer.CurrentWriter().WriteString(StringResolver.Decode(-75684773));
        writer.CurrentWriter().WriteEndElement();
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950933));
        writer.CurrentWriter().WriteString(StringResolver.Decode(-75684751));
        writer.CurrentWriter().WriteEndElement();
        // Closes the flags element; each item was closed right after its text.
        writer.CurrentWriter().WriteEndElement();

        // value

        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75634055));
        // The value element holds exactly one item, whose text depends on IsChecked.
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950933));
        if (IsChecked())
        {
            writer.CurrentWriter().WriteString(StringResolver.Decode(-75684756));
        }
        else
        {
            writer.CurrentWriter().WriteString(StringResolver.Decode(-75684773));
        }
        writer.CurrentWriter().WriteEndElement();
        // Closes the item, then the value element.
        writer.CurrentWriter().WriteEndElement();

        // Closes the field element opened at the top, completing the nesting.
        writer.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Get form field widget.
    /// </summary>
    /// <param name="page">PDF page.</param>
    /// <param name="bounds">Widget rectangle.</param>
    /// <param name="id">Identifier.</param>
    /// <returns>Widget object.</returns>
    internal PropertyNode BuildElement(PdfPage4 page, RectangleF bounds, string id)
    {
        // Builds the widget in three stages: copy style settings, draw the caption into the
        // content rectangle, then place the square marker and set its bounds and rotation.
        CheckBox element = new CheckBox(page, id);
        // One chained assignment sets both element.Model().rqw().arpk and element.Changed to true.
        element.Model().rqw().arpk = element.Changed = true;

        element.Shape(ToShapeKind(MarkerShape()));

        // SetChecked is only called for a checked element, so an unchecked one keeps the
        // CheckBox's initial state.
        if (IsChecked())
            element.SetChecked(true);

        // An invisible element still yields a widget, marked AnnotationVisibility.Hidden; its
        // caption is not drawn further down.
        if (GetOwner() == Visibility.Invisible)
            element.sle(AnnotationVisibility.Hidden);

        // Host is only dereferenced when Wrap() is false, so in that case Host must be set before
        // this call. Any one of the three conditions makes the widget read-only.
        if (Wrap() || Host.IsKeepTogether() || Host.isMeasured)
            element.SetReadOnly(true);

        // Font, margins and border are each applied only when present; a border equal to
        // DeviceColor.GetEmpty() is skipped.
        if (Font() != null)
            element.sle(Font());
        if (Margins() != null)
            Margins().pss(element);
        if (Border() != DeviceColor.GetEmpty())
            element.sln(Border());

        // content bounds

        RectangleF rect = new RectangleF();
        // The content rectangle starts at bounds.Location shifted by acfc() and acfd(). Its size
        // is RotatedSize() minus acfc()+acfe() across and acfd()+acff() down. Example: size 100 by
        // 20 with acfc = acfe = 2 and acfd = acff = 1 gives 96 by 18, starting at bounds.Location
        // plus (2, 1).
        SizeF size = RotatedSize();

        PointF location = bounds.Location;

        PointF origin = new PointF(
            location.X + GetFormat().acfc(), location.Y + GetFormat().acfd());
        rect.Location = origin;
        rect.Size = new SizeF(
            size.Width - (GetFormat().acfe() + GetFormat().acfc()),
            size.Height - (GetFormat().acfd() + GetFormat().acff()));

        // A zero caption thickness means it is derived: the caption gets the content size along
        // its stacking axis minus MarkerSize. The result is stored on the decoration, so later
        // calls see a non-zero thickness and keep it.
        if (Decoration().Thickness() == 0)
        {
            // A caption above or below stacks vertically, so its thickness comes from the height;
            // with a 90 or 270 rotation the axes swap and the width is used. Example: content 96
            // by 18, MarkerSize 10, caption on top, no rotation gives 18 - 10 = 8.
            if (Decoration().BorderSide() == Alignment3.Top ||
                Decoration().BorderSide() == Alignment3.Bottom)
            {
                if (Rotation() == global::Rotation.RotateAngle90 ||
                    Rotation() == global::Rotation.RotateAngle270)
                {
                    Decoration().Thickness(
                        rect.Width - MarkerSize());
                }
                else
                {
                    Decoration().Thickness(
                        rect.Height - MarkerSize());
                }
            }
            else
            {
                // A caption to the left or right uses the width, or the height when rotated by 90
                // or 270. Example: content 96 by 18, MarkerSize 10, caption on the left, no
                // rotation gives 96 - 10 = 86.
                if (Rotation() == global::Rotation.RotateAngle90 ||
                    Rotation() == global::Rotation.RotateAngle270)
                {
                    Decoration().Thickness(
                        rect.Height - MarkerSize());
                }
                else
                {
                    Decoration().Thickness(
                        rect.Width - MarkerSize());
                }
            }
        }

        // apply appearance
        if (GetOwner() != Visibility.Invisible)
        {
            // The caption is drawn into the whole content rectangle at the element's rotation; the
            // page is cast to DocumentCanvas for this.
            Decoration().DrawRotated((DocumentCanvas)page, rect, RotationDegrees());
        }

        // set widget position

        float offsetX = 0, offsetY = 0;
        // Both offsets start as the free space left for the marker along each axis. That is
        // Width() or Height() minus the marker size, acfc+acfe or acfd+acff, and the caption
        // thickness along its stacking axis. The alignment branches below then keep that space
        // (far edge), halve it (centre) or zero it (near edge).
        if (Decoration().BorderSide() == Alignment3.Top ||
            Decoration().BorderSide() == Alignment3.Bottom)
        {
            offsetX = Width() - (MarkerSize() + GetFormat().acfc() + GetFormat().acfe());
            offsetY = Height() - Decoration().Thickness() - (MarkerSize() + GetFormat().acff() + GetFormat().acfd());
        }
        else
        {
            // Example with the caption on the left: Width 100, Height 20, thickness 86, MarkerSize
            // 10, acfc = acfe = 2, acfd = acff = 1. That gives offsetX = 100 - 86 - 14 = 0 and
            // offsetY = 20 - 12 = 8, and Middle vertical alignment then makes offsetY 4.
            offsetX = Width() - Decoration().Thickness() - (MarkerSize() + GetFormat().acfc() + GetFormat().acfe());
            offsetY = Height() - (MarkerSize() + GetFormat().acff() + GetFormat().acfd());
        }

        // Unrotated, Left and Top alignment are the near edges and zero the offsets; Right and
        // Bottom are not tested and keep the full free space.
        if (Rotation() == global::Rotation.Default)
        {
            if (Decoration().BorderSide() == Alignment3.Top ||
                Decoration().BorderSide() == Alignment3.Bottom)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Left)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Top)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // A caption on top pushes the marker down by the caption thickness; a caption at
                // the bottom leaves the marker at the rectangle's top plus the offset.
                if (Decoration().BorderSide() == Alignment3.Top)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetX,
                        origin.Y + Decoration().Thickness() + offsetY);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetX,
                        origin.Y + offsetY);
                }

                // The marker rectangle replaces the content rectangle as a square of side
                // MarkerSize.
                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
            else if (Decoration().BorderSide() == Alignment3.Left ||
                Decoration().BorderSide() == Alignment3.Right)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Left)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Top)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // A caption on the left pushes the marker right by the caption thickness; one on
                // the right does not.
                if (Decoration().BorderSide() == Alignment3.Left)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + Decoration().Thickness() + offsetX,
                        origin.Y + offsetY);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetX,
                        origin.Y + offsetY);
                }

                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
        }
        else if (Rotation() == global::Rotation.RotateAngle180)
        {
            // At 180 degrees the near edges flip: Right and Bottom alignment zero the offsets, and
            // Left and Top keep the full free space.
            if (Decoration().BorderSide() == Alignment3.Top ||
                Decoration().BorderSide() == Alignment3.Bottom)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Right)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Bottom)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // With the content turned over, the thickness shift belongs to the Bottom caption
                // instead of Top.
                if (Decoration().BorderSide() == Alignment3.Top)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetX,
                        origin.Y + offsetY);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetX,
                        origin.Y + Decoration().Thickness() + offsetY);
                }

                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
            else if (Decoration().BorderSide() == Alignment3.Left ||
                Decoration().BorderSide() == Alignment3.Right)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Right)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Bottom)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // Likewise, the thickness shift moves to the Right caption.
                if (Decoration().BorderSide() == Alignment3.Left)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetX,
                        origin.Y + offsetY);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + Decoration().Thickness() +
                        offsetX,
                        origin.Y + offsetY);
                }

                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
        }
        else if (Rotation() == global::Rotation.RotateAngle90)
        {
            // At 90 degrees the axes swap: offsetX is added to Y and offsetY to X. Right alignment
            // zeroes offsetX, and Top zeroes offsetY.
            if (Decoration().BorderSide() == Alignment3.Top ||
                Decoration().BorderSide() == Alignment3.Bottom)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Right)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Top)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // A top caption shifts the marker along X by the thickness, since the caption's
                // stacking axis is now horizontal.
                if (Decoration().BorderSide() == Alignment3.Top)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + Decoration().Thickness() +
                        offsetY,
                        origin.Y + offsetX);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetY,
                        origin.Y + offsetX);
                }

                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
            else if (Decoration().BorderSide() == Alignment3.Left ||
                Decoration().BorderSide() == Alignment3.Right)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Right)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Top)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // A right caption shifts the marker along Y by the thickness.
                if (Decoration().BorderSide() == Alignment3.Left)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetY,
                        origin.Y + offsetX);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetY,
                        origin.Y + offsetX + Decoration().Thickness());
                }

                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
        }
        else if (Rotation() == global::Rotation.RotateAngle270)
        {
            // At 270 degrees the axes also swap, with Left alignment zeroing offsetX and Bottom
            // zeroing offsetY.
            if (Decoration().BorderSide() == Alignment3.Top ||
                Decoration().BorderSide() == Alignment3.Bottom)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Left)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Bottom)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // Here the thickness shift along X belongs to a bottom caption, the mirror of the
                // 90 degree case.
                if (Decoration().BorderSide() == Alignment3.Bottom)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + Decoration().Thickness() +
                        offsetY,
                        origin.Y + offsetX);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetY,
                        origin.Y + offsetX);
                }

                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
            else if (Decoration().BorderSide() == Alignment3.Left ||
                Decoration().BorderSide() == Alignment3.Right)
            {
                if (HorizontalAlignment() == HorizontalAlign3.Left)
                {
                    offsetX = 0;
                }
                else if (HorizontalAlignment() == HorizontalAlign3.Center)
                {
                    offsetX /= 2;
                }

                if (VerticalAlignment() == VerticalAlign.Bottom)
                {
                    offsetY = 0;
                }
                else if (VerticalAlignment() == VerticalAlign.Middle)
                {
                    offsetY /= 2;
                }

                // The thickness shift along Y belongs to a left caption, mirroring the 90 degree
                // case.
                if (Decoration().BorderSide() == Alignment3.Right)
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetY,
                        origin.Y + offsetX);
                }
                else
                {
                    origin = rect.Location;
                    location = new PointF(origin.X + offsetY,
                        origin.Y + offsetX + Decoration().Thickness());
                }

                rect = new RectangleF(location,
                    new SizeF(MarkerSize(), MarkerSize()));
            }
        }

        // If the caption side matched none of the four sides, rect is still the content rectangle
        // and the widget takes those bounds.
        element.SetBounds(rect);

        // The rotation in degrees is passed to element.Model().mzx().hip only after the bounds are
        // set.
        element.Model().mzx().hip(RotationDegrees());

        return element;
    }

    /// <summary>
    /// Get real PDF representation of check mark style.
    /// </summary>
    /// <param name="shape">Check mark style.</param>
    /// <returns>PDF check mark style.</returns>
    private ShapeKind ToShapeKind(MarkerShape shape)
    {
        // Check is the starting value, so any MarkerShape value not listed below also maps to
        // ShapeKind.Check.
        ShapeKind result = ShapeKind.Check;
        switch (shape)
        {
            case global::MarkerShape.Check:
                result = ShapeKind.Check;
                break;
            case global::MarkerShape.Circle:
                result = ShapeKind.Circle;
                break;
            case global::MarkerShape.Cross:
                result = ShapeKind.Cross;
                break;
            case global::MarkerShape.Diamond:
                result = ShapeKind.Diamond;
                break;
            case global::MarkerShape.Square:
                result = ShapeKind.Square;
                break;
            case global::MarkerShape.Star:
                result = ShapeKind.Star;
                break;
        }

        return result;
    }

    /// <summary>
    /// Create a deep copy of this object.
    /// </summary>
    /// <returns>Deep copy of this object.</returns>
    public object Duplicate()
    {
        // MemberwiseClone copies every field, so the copy shares Host and other references with
        // this element. Only the caption is replaced by its own clone, so BuildElement can set the
        // copy's thickness without touching this one.
        MarkerElement copy = (MarkerElement)MemberwiseClone();
        copy.Decoration(Decoration().Clone() as TextBlock3);
        return copy;
    }
}
