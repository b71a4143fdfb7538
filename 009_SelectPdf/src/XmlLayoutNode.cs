/*
 * Line annotation loaded from XML: it reads an optional border and draws a diagonal line across
 * the given bounds.
 */
using System.Xml;

internal sealed class XmlLayoutNode : AnnotationBase2
{
    private BorderFormat border;

    internal void LoadXml(XmlNode node)
    {
        Node = node;
        LoadFromXml(node);

        // The XmlNode indexer returns null for a missing child, so each level is checked before
        // the border is read.
        if (node["square"] != null && node["square"]["vertices"] != null && node["square"]["vertices"]["rectangle"] != null)
        {
            border = new BorderFormat();
            border.ReadFrom(node["square"]["vertices"]["rectangle"], border);

            // stroke width
            if (GetHeight() == 0)
            {
                SetHeight(border.LineWidth());
            }
        }
    }

    internal void Draw(PageCanvas canvas, System.Drawing.RectangleF bounds)
    {
        Pen2 pen = null;

        if (border != null)
        {
            pen = new Pen2(border.Color(), border.LineWidth());
        }

        // The line runs corner to corner: bounds (10, 20, 100, 50) draw from (10, 20) to (110,
        // 70).
        canvas.DrawLine(pen, bounds.Location, new System.Drawing.PointF(bounds.Width + bounds.X, bounds.Height + bounds.Y));
    }
}
