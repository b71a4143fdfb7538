/*
 * Describes a straight line between two points, with a line width and a border color, which it can
 * write as an XML element or draw onto a page. WriteXml derives the element's size from the
 * absolute deltas and a direction marker from their signs. Draw strokes from the top-left corner
 * of the bounds it is given to their bottom-right corner.
 */
using System;
using System.Drawing;


internal sealed class LineAnnotation2 : TextElement3
{

    internal PointF start;
    internal PointF end;

    private DeviceColor border;

    internal LayoutContainer content;

    private float lineWidth = 1f;

    public LineAnnotation2(PointF start, PointF end, float lineWidth)
    {
        this.start = start;
        this.end = end;
        this.lineWidth = lineWidth;
    }

    public DeviceColor Border()
    {
        return border;
    }

    public void Border(DeviceColor value)
    {
        border = value;
    }

    public float LineWidth()
    {
        return lineWidth;
    }

    public void LineWidth(float value)
    {
        lineWidth = value;
    }

    internal void WriteXml(XmlDocumentWriter writer)
    {
        float dx = end.X - start.X;
        float dy = end.Y - start.Y;
        string direction = string.Empty;
        // The marker is set only when exactly one delta is negative: (0,0) to (10,-5) gets it,
        // while (0,0) to (-10,-5) or to (10,5) leaves it empty.
        if (dx < 0f || dy < 0f)
        {
            direction = StringResolver.Decode(-75671065);
        }
        if (dx < 0f && dy < 0f)
        {
            direction = string.Empty;
        }
        writer.CurrentWriter().WriteStartElement(StringResolver.Decode(-75951933));
        // The id joins a fixed prefix with the writer's counter, which is then incremented, so
        // each line written through the same writer gets a distinct id.
        writer.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), StringResolver.Decode(-75731133) + writer.atam++);
        writer.WriteOrientation(Rotation.RotateAngle0, GetOwner(), false);
        writer.WriteSpacing(Math.Abs(dy), Math.Abs(dx), 0f, 0f);
        writer.WriteBorder(lineWidth, direction, Border().GetRedByte() + StringResolver.Decode(-75670775) + Border().GetGreenByte() + StringResolver.Decode(-75670775) + Border().GetBlueByte());
        writer.CurrentWriter().WriteEndElement();
    }

    internal void Draw(PdfPage4 page, RectangleF bounds)
    {
        Pen2 pen = null;
        // With no border color a new black pen is made; otherwise a new pen in the border color.
        pen = ((Border() == DeviceColor.GetEmpty()) ? new Pen2(Color.Black) : new Pen2(Border()));
        pen.DashScale(LineWidth());
        page.GetCurrentRecord().aonl(pen, bounds.Location, new PointF(bounds.Width + bounds.X, bounds.Height + bounds.Y));
    }

    /// <summary>
    /// Width and height are signed deltas, negative when the end has a smaller X or Y than the
    /// start.
    /// </summary>
    internal SizeF Size()
    {
        return new SizeF(end.X - start.X, end.Y - start.Y);
    }

    /// <summary>
    /// MemberwiseClone copies the points and numbers, while reference-type fields stay shared with
    /// the original.
    /// </summary>
    public object Clone()
    {
        return MemberwiseClone();
    }
}
