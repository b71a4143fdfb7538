/*
 * Holds the border and background settings of one box: page side, visibility, one box-wide color,
 * line style and width, up to four per-side borders, and a fill that is solid (ValueHolder2),
 * linear (SessionLink) or radial (EndpointPair). ReadXml or FromXml fill an instance from an XML
 * element's attributes and border children, and ReadFillXml reads the fill; WriteXml writes the
 * same values back into an element. Draw paints the fill and outline through CreatePen and
 * CreateFillBrush, then draws each per-side line. ApplyTo copies color, style, width and
 * background onto a form field's WidgetAnnotation.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;

public sealed class ActionSet
{
    private PageSide pageSide;
    private Visibility visibility;
    /// <summary>
    /// Per-side borders. When the XML has several border elements they are filled in the order
    /// left, right, top, bottom; null means that side has no line of its own.
    /// </summary>
    private BorderFormat leftBorder;
    private BorderFormat rightBorder;
    private BorderFormat bottomBorder;
    private BorderFormat topBorder;
    private DeviceColor color;
    private LineStyle lineStyle;
    /// <summary>
    /// Starts at 0.5 and is the fallback width for any side border whose own width is not positive.
    /// </summary>
    private float lineWidth = 0.5f;
    /// <summary>
    /// Raw visibility attribute text as read, kept so WriteXml rewrites the attribute only when the
    /// current Visibility no longer matches it.
    /// </summary>
    private string visibilityText;
    /// <summary>
    /// Null means no background; CreateFillBrush then returns null and ApplyTo clears the
    /// annotation background.
    /// </summary>
    private Fill2 fill;

    public ActionSet()
    {
    }

    public ActionSet(DeviceColor color)
    {
        SetColor(color);
    }

    public Fill2 GetFill()
    {
        return this.fill;
    }

    public void SetFill(Fill2 value)
    {
        // A null argument is ignored, so this setter can never clear an existing fill.
        if (value != null) { fill = value; }
    }

    public PageSide GetPageSide()
    {
        return this.pageSide;
    }

    public void SetPageSide(PageSide value)
    {
        this.pageSide = value;
    }

    public Visibility GetVisibility()
    {
        return this.visibility;
    }

    public void SetVisibility(Visibility value)
    {
        this.visibility = value;
    }

    public BorderFormat GetLeftBorder()
    {
        return this.leftBorder;
    }

    public void SetLeftBorder(BorderFormat value)
    {
        // A null argument is ignored, so a side border once set stays set; the other side setters
        // behave the same way.
        if (value != null) { this.leftBorder = value; }
    }

    public BorderFormat GetRightBorder()
    {
        return this.rightBorder;
    }

    public void SetRightBorder(BorderFormat value)
    {
        if (value != null) { this.rightBorder = value; }
    }

    public BorderFormat GetTopBorder()
    {
        return this.topBorder;
    }

    public void SetTopBorder(BorderFormat value)
    {
        if (value != null) { topBorder = value; }
    }

    public BorderFormat GetBottomBorder()
    {
        return this.bottomBorder;
    }

    public void SetBottomBorder(BorderFormat value)
    {
        if (value != null) { bottomBorder = value; }
    }

    public DeviceColor GetColor()
    {
        return color;
    }

    public void SetColor(DeviceColor value)
    {
        color = value;
    }

    public float GetLineWidth()
    {
        return lineWidth;
    }

    public void SetLineWidth(float value)
    {
        lineWidth = value;
    }

    public LineStyle GetLineStyle()
    {
        return lineStyle;
    }

    public void SetLineStyle(LineStyle value)
    {
        this.lineStyle = value;
    }

    /// <summary>
    /// Paints the box first and the per-side lines after, so the side lines are drawn over the fill
    /// and outline.
    /// </summary>
    internal void Draw(PageCanvas canvas, RectangleF bounds)
    {
        // Fill and outline are skipped only for Hidden. The pen from CreatePen or the brush from
        // CreateFillBrush may be null when there is no color or no fill.
        if (GetVisibility() != Visibility.Hidden)
        {
            Pen2 pen = CreatePen();
            CloneableNode brush = CreateFillBrush(bounds);
            canvas.PaintRectangle(pen, brush, bounds);
        }
        // Side lines are drawn only when both left and right borders exist; top and bottom are
        // checked again on their own.
        if (GetLeftBorder() != null && GetRightBorder() != null)
        {
            // Starts from a new black pen and replaces it with a pen in the border's own
            // color when that color is not empty.
            Pen2 pen = new Pen2(Color.Black);
            if (GetLeftBorder().Visibility() != Visibility.Hidden)
            {
                if (!GetLeftBorder().Color().IsEmpty())
                {
                    pen = new Pen2(GetLeftBorder().Color());
                }
                // A positive border width wins; otherwise the box-wide width, 0.5 by default, is
                // passed to DashScale.
                if (GetLeftBorder().LineWidth() > 0)
                {
                    pen.DashScale(GetLeftBorder().LineWidth());
                }
                else
                {
                    pen.DashScale(GetLineWidth());
                }
                // For bounds (10, 20, 100, 50) the left line runs from (10, 20) to (10, 70) and
                // the right line from (110, 20) to (110, 70).
                DrawBorderLine(canvas, pen, bounds.Location, new PointF(bounds.X, bounds.Y + bounds.Height));
            }
            if (GetRightBorder().Visibility() != Visibility.Hidden)
            {
                pen = new Pen2(Color.Black);
                if (!GetRightBorder().Color().IsEmpty())
                {
                    pen = new Pen2(GetRightBorder().Color());
                }
                if (GetRightBorder().LineWidth() > 0)
                {
                    pen.DashScale(GetRightBorder().LineWidth());
                }
                else
                {
                    pen.DashScale(GetLineWidth());
                }
                DrawBorderLine(canvas, pen, new PointF(bounds.X + bounds.Width, bounds.Y), new PointF(bounds.X + bounds.Width, bounds.Y + bounds.Height));
            }
            if (GetTopBorder() != null && GetTopBorder().Visibility() != Visibility.Hidden)
            {
                pen = new Pen2(Color.Black);
                if (!GetTopBorder().Color().IsEmpty())
                {
                    pen = new Pen2(GetTopBorder().Color());
                }
                if (GetTopBorder().LineWidth() > 0)
                {
                    pen.DashScale(GetTopBorder().LineWidth());
                }
                else
                {
                    pen.DashScale(GetLineWidth());
                }
                // With the same bounds the top line runs from (10, 20) to (110, 20).
                DrawBorderLine(canvas, pen, new PointF(bounds.X, bounds.Y), new PointF(bounds.X + bounds.Width, bounds.Y));
            }
            if (GetBottomBorder() != null && GetBottomBorder().Visibility() != Visibility.Hidden)
            {
                // As for the other sides, the bottom pen falls back to black when the bottom
                // border's color is empty.
                pen = new Pen2(Color.Black);
                if (!GetBottomBorder().Color().IsEmpty())
                {
                    pen = new Pen2(GetBottomBorder().Color());
                }
                if (GetBottomBorder().LineWidth() > 0)
                {
                    pen.DashScale(GetBottomBorder().LineWidth());
                }
                else
                {
                    pen.DashScale(GetLineWidth());
                }
                // With the same bounds the bottom line runs from (10, 70) to (110, 70).
                DrawBorderLine(canvas, pen, new PointF(bounds.X, bounds.Y + bounds.Height), new PointF(bounds.X + bounds.Width, bounds.Y + bounds.Height));
            }
        }
    }

    private void DrawBorderLine(PageCanvas canvas, Pen2 pen, PointF start, PointF end)
    {
        // Saving and restoring the canvas state around each line keeps whatever the line drawing
        // changes from carrying over to later drawing.
        canvas.PushState();
        canvas.DrawLine(pen, start, end);
        canvas.PopState();
    }

    /// <summary>
    /// All four dash and dot styles map to Dashed and Embossed maps to Beveled. Any other style,
    /// None included, falls back to Solid.
    /// </summary>
    internal BorderStyle2 GetBorderStyle()
    {
        BorderStyle2 style = BorderStyle2.Solid;
        switch (GetLineStyle())
        {
            case LineStyle.Dashed:
            case LineStyle.Dotted:
            case LineStyle.DashDot:
            case LineStyle.DashDotDot:
                style = BorderStyle2.Dashed;
                break;
            case LineStyle.Embossed:
                style = BorderStyle2.Beveled;
                break;
            case LineStyle.Solid:
                style = BorderStyle2.Solid;
                break;
        }
        return style;
    }

    internal void ApplyTo(WidgetAnnotation annotation)
    {
        // The border color is copied only when it is not empty and not pure black; an all-zero RGB
        // such as (0, 0, 0) leaves the annotation's border color unchanged.
        if (GetColor() != DeviceColor.GetEmpty())
        {
            if (GetColor().GetRedByte() != 0 || GetColor().GetGreenByte() != 0 || GetColor().GetBlueByte() != 0)
            {
                annotation.SetBorderColor(GetColor());
            }
        }
        // Uses the same mapping as GetBorderStyle, except that None leaves the annotation's style
        // untouched instead of forcing Solid.
        switch (GetLineStyle())
        {
            case LineStyle.Dashed:
            case LineStyle.Dotted:
            case LineStyle.DashDot:
            case LineStyle.DashDotDot:
                annotation.SetBorderStyle(BorderStyle2.Dashed);
                break;
            case LineStyle.Embossed:
                annotation.SetBorderStyle(BorderStyle2.Beveled);
                break;
            case LineStyle.Solid:
                annotation.SetBorderStyle(BorderStyle2.Solid);
                break;
            case LineStyle.None:
                break;
        }
        // Only widths above 1 are applied, truncated to int: 2.7 becomes 2, while the default 0.5
        // and exactly 1 leave the annotation width as it is.
        if (GetLineWidth() != 0.0f && GetLineWidth() > 1)
        {
            annotation.SetBorderWidth((int)GetLineWidth());
        }
        // Only a solid fill gives a background color; a gradient fill or no fill sets the empty
        // color.
        if (GetFill() != null && GetFill() is ValueHolder2)
        {
            annotation.SetBackgroundColor(((ValueHolder2)GetFill()).GetValue());
        }
        else
        {
            annotation.SetBackgroundColor(DeviceColor.GetEmpty());
        }
    }

    /// <summary>
    /// Builds the brush for the current fill. A fill of any other type, or no fill, yields null.
    /// </summary>
    internal CloneableNode CreateFillBrush(RectangleF bounds)
    {
        CloneableNode brush = null;
        if (GetFill() != null)
        {
            if (GetFill() is ValueHolder2)
            {
                brush = new ColorStyle(((ValueHolder2)GetFill()).GetValue());
                return brush;
            }
            else if (GetFill() is SessionLink)
            {
                GradientDirection direction = GradientDirection.Horizontal;
                SessionLink gradient = GetFill() as SessionLink;
                // Left-to-right and right-to-left give a horizontal gradient, top-to-bottom and
                // bottom-to-top a vertical one.
                switch (gradient.GetToken())
                {
                    case ContextToken.LeftToRight:
                    case ContextToken.RightToLeft:
                        direction = GradientDirection.Horizontal;
                        break;
                    case ContextToken.TopToBottom:
                    case ContextToken.BottomToTop:
                        direction = GradientDirection.Vertical;
                        break;
                }
                // The token also decides the color order: for RightToLeft and BottomToTop the
                // primary color is passed first, otherwise the secondary color is.
                if (gradient.GetToken() == ContextToken.RightToLeft || gradient.GetToken() == ContextToken.BottomToTop)
                {
                    brush = new GradientBrush2(bounds, gradient.GetPrimary(), gradient.GetSecondary(), direction);
                }
                else
                {
                    brush = new GradientBrush2(bounds, gradient.GetSecondary(), gradient.GetPrimary(), direction);
                }
            }
            else if (GetFill() is EndpointPair)
            {
                EndpointPair radial = GetFill() as EndpointPair;
                // The radius is the larger side, so bounds (10, 20, 100, 50) give radius 100 and
                // center (60, 45).
                float radius = bounds.Height > bounds.Width ? bounds.Height : bounds.Width;
                PointF center = new PointF(bounds.Location.X + (float)(bounds.Width / 2f), bounds.Location.Y + (float)(bounds.Height / 2f));
                // Both circles share the center. An anchor of 0 gives an inner radius of 0 growing
                // to the full radius; any other anchor swaps the two radii and keeps the color
                // order.
                if (radial.Anchor() == 0)
                {
                    brush = new PathShape(center, 0, center, radius, radial.First(), radial.Second());
                }
                else
                {
                    brush = new PathShape(center, radius, center, 0, radial.First(), radial.Second());
                }
            }
        }
        return brush;
    }

    /// <summary>
    /// Returns the outline pen, or null when there should be no outline.
    /// </summary>
    internal Pen2 CreatePen()
    {
        Pen2 pen = null;
        // A non-empty box color gives a pen in that color at the box width. With no color but a
        // fill and a positive width, the pen is black; with neither, the pen stays null.
        if (!GetColor().IsEmpty())
        {
            pen = new Pen2(GetColor(), GetLineWidth());
        }
        else if (GetFill() != null && GetLineWidth() > 0)
        {
            pen = new Pen2(new DeviceColor(Color.Black), GetLineWidth());
        }
        // When only the left border is set, it replaces the box pen entirely: its color is used if
        // non-empty and not Hidden or Invisible, with width from the border, then the box, and
        // null if neither is positive.
        if (GetLeftBorder() != null && GetRightBorder() == null && GetTopBorder() == null && GetBottomBorder() == null)
        {
            if (!GetLeftBorder().Color().IsEmpty() && GetLeftBorder().Visibility() != Visibility.Hidden && GetLeftBorder().Visibility() != Visibility.Invisible)
            {
                if (GetLeftBorder().LineWidth() > 0)
                {
                    pen = new Pen2(GetLeftBorder().Color(), GetLeftBorder().LineWidth());
                }
                else if (GetLineWidth() > 0)
                {
                    pen = new Pen2(GetLeftBorder().Color(), GetLineWidth());
                }
                else
                {
                    pen = null;
                }
            }
            else
            {
                pen = null;
            }
        }
        return pen;
    }

    /// <summary>
    /// Returns a pen at default width in the box color, or null when the color is empty.
    /// </summary>
    internal Pen2 CreateColorPen()
    {
        if (GetColor() != DeviceColor.GetEmpty())
        {
            return new Pen2(GetColor());
        }
        return null;
    }

    /// <summary>
    /// Fills this instance from an element: attributes set the page side and visibility, border
    /// children set either the box-wide line or the per-side borders, then the fill is read.
    /// </summary>
    internal void ReadXml(System.Xml.XmlNode node)
    {
        System.Xml.XmlAttributeCollection attributes;
        if (node.Attributes != null)
        {
            attributes = node.Attributes;
            // Only three values are recognised for the side; an unknown value leaves pageSide as
            // it was.
            if (attributes[StringResolver.Decode(-75952523)] != null)
            {
                string side = attributes[StringResolver.Decode(-75952523)].Value;
                if (side == StringResolver.Decode(-75621011))
                {
                    pageSide = PageSide.Left;
                }
                else if (side == StringResolver.Decode(-75621039))
                {
                    pageSide = PageSide.Right;
                }
                else if (side == StringResolver.Decode(-75952640))
                {
                    pageSide = PageSide.Even;
                }
            }
            if (attributes[StringResolver.Decode(-75951712)] != null)
            {
                // The raw text is stored before matching, so an unrecognised value is still kept
                // even though visibility stays unchanged.
                visibilityText = attributes[StringResolver.Decode(-75951712)].Value;
                if (visibilityText == StringResolver.Decode(-75632809))
                {
                    visibility = Visibility.Hidden;
                }
                else if (visibilityText == StringResolver.Decode(-75951693))
                {
                    visibility = Visibility.Visible;
                }
                else if (visibilityText == StringResolver.Decode(-75592506))
                {
                    visibility = Visibility.Invisible;
                }
                else if (visibilityText == StringResolver.Decode(-75951795))
                {
                    visibility = Visibility.Inactive;
                }
            }
        }
        System.Xml.XmlNodeList children = node.ChildNodes;
        bool bordersRead = false;
        if (children != null)
        {
            // One border child with attributes or text describes the whole box, so its values go
            // to the box-wide color, style, width and visibility instead of a side slot.
            if (children.Count == 1 && children[0].Name == StringResolver.Decode(-75951938))
            {
                if (children[0].Attributes.Count != 0 || children[0].InnerText != string.Empty)
                {
                    BorderFormat border = new BorderFormat();
                    // The width is preset to 0 before reading. Any non-zero line style then forces
                    // the width to 1, replacing any width that was read.
                    border.LineWidth(0f);
                    border.ReadFrom(children[0], border);
                    if (border.LineStyle() != 0) border.LineWidth(1f);
                    SetColor(border.Color());
                    SetLineStyle(border.LineStyle());
                    SetLineWidth(border.LineWidth());
                    SetVisibility(border.Visibility());
                    bordersRead = true;
                }
            }
            else if (children.Count > 1)
            {
                // The flag is set for any multi-child element, even if no child has the border
                // name, so the defaults further down are skipped.
                bordersRead = true;
                foreach (System.Xml.XmlNode child in children)
                {
                    if (child.Name == StringResolver.Decode(-75951938))
                    {
                        BorderFormat border = new BorderFormat();
                        border.LineWidth(0f);
                        border.ReadFrom(child, border);
                        if (border.LineStyle() != 0) border.LineWidth(1f);
                        // Each border child goes into the first empty slot in the order left,
                        // right, top, bottom; a fifth or later border element is ignored.
                        if (this.GetLeftBorder() == null)
                        {
                            // Each slot gets its own clone of the parsed border.
                            this.SetLeftBorder(border.Clone() as BorderFormat);
                        }
                        else if (this.GetRightBorder() == null)
                        {
                            this.SetRightBorder(border.Clone() as BorderFormat);
                        }
                        else if (this.GetTopBorder() == null)
                        {
                            this.SetTopBorder(border.Clone() as BorderFormat);
                        }
                        else if (this.GetBottomBorder() == null)
                        {
                            this.SetBottomBorder(border.Clone() as BorderFormat);
                        }
                    }
                }
            }
        }
        // The fill is read after the borders, whatever the border outcome.
        ReadFillXml(node);
        // With no border child read (no children, or a single child that is empty or has another
        // name), the values of a new BorderFormat replace the box-wide color, style and width,
        // including any color given to the constructor.
        if (!bordersRead)
        {
            BorderFormat defaults = new BorderFormat();
            SetColor(defaults.Color());
            SetLineStyle(defaults.LineStyle());
            SetLineWidth(defaults.LineWidth());
        }
    }

    /// <summary>
    /// Reads the fill element. A gradient child makes it a linear or radial fill with two colors;
    /// otherwise the color child's comma-separated value makes a solid fill.
    /// </summary>
    internal void ReadFillXml(System.Xml.XmlNode node)
    {
        if (node[StringResolver.Decode(-75950979)] != null)
        {
            System.Xml.XmlNode fillNode = node[StringResolver.Decode(-75950979)];
            if (fillNode[StringResolver.Decode(-75626721)] != null)
            {
                // The gradient branch always returns at its end, so it never falls through to the
                // solid-color case.
                if (fillNode[StringResolver.Decode(-75952609)] != null || fillNode[StringResolver.Decode(-75952600)] != null)
                {
                    DeviceColor startColor = DeviceColor.GetEmpty();
                    ContextToken direction;
                    DeviceColor endColor = DeviceColor.GetEmpty();
                    if (fillNode[StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)] != null)
                    {
                        // Color values are split on commas and parsed as red, green, blue bytes:
                        // "255,128,0" gives (255, 128, 0). Fewer than three parts throws
                        // IndexOutOfRangeException, and a part outside 0 to 255 or not numeric
                        // makes byte.Parse throw.
                        string[] startParts = fillNode[StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)].Value.Split(',');
                        // When the values fail AreAbsoluteValues, the start color stays empty but
                        // the gradient is still built.
                        if (AreAbsoluteValues(startParts))
                        {
                            startColor = new DeviceColor(byte.Parse(startParts[0]), byte.Parse(startParts[1]), byte.Parse(startParts[2]));
                        }
                    }
                    if (fillNode[StringResolver.Decode(-75952609)] != null)
                    {
                        // Left-to-right is the direction when the linear element has no direction
                        // attribute.
                        direction = ContextToken.LeftToRight;
                        if (fillNode[StringResolver.Decode(-75952609)].Attributes[StringResolver.Decode(-75525295)] != null)
                        {
                            string directionText = fillNode[StringResolver.Decode(-75952609)].Attributes[StringResolver.Decode(-75525295)].Value;
                            direction = ParseDirection(directionText);
                        }
                        if (fillNode[StringResolver.Decode(-75952609)][StringResolver.Decode(-75626721)] != null)
                        {
                            string[] endParts = fillNode[StringResolver.Decode(-75952609)][StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)].Value.Split(',');
                            // An end color that fails the check returns at once and leaves the
                            // fill unchanged.
                            if (!AreAbsoluteValues(endParts))
                                return;
                            endColor = new DeviceColor(byte.Parse(endParts[0], CultureInfo.InvariantCulture), byte.Parse(endParts[1], CultureInfo.InvariantCulture), byte.Parse(endParts[2], CultureInfo.InvariantCulture));
                            // The end color is passed first and the start color second.
                            SetFill(new SessionLink(endColor, startColor, direction));
                        }
                        else
                        {
                            // A linear gradient with no end color element ends in black.
                            SetFill(new SessionLink(new DeviceColor(Color.Black), startColor, direction));
                        }
                    }
                    else if (fillNode[StringResolver.Decode(-75952600)] != null)
                    {
                        // Center-to-edge is the alignment when the radial element has no alignment
                        // attribute.
                        Alignment2 alignment = Alignment2.CenterToEdge;
                        if (fillNode[StringResolver.Decode(-75952600)].Attributes[StringResolver.Decode(-75525295)] != null)
                        {
                            string alignmentText = fillNode[StringResolver.Decode(-75952600)].Attributes[StringResolver.Decode(-75525295)].Value;
                            alignment = ParseAlignment(alignmentText);
                        }
                        if (fillNode[StringResolver.Decode(-75952600)][StringResolver.Decode(-75626721)] != null)
                        {
                            string[] endParts = fillNode[StringResolver.Decode(-75952600)][StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)].Value.Split(',');
                            if (!AreAbsoluteValues(endParts))
                                return;
                            endColor = new DeviceColor(byte.Parse(endParts[0]), byte.Parse(endParts[1]), byte.Parse(endParts[2]));
                            // The radial fill takes the start color first; with no end color
                            // element no radial fill is set.
                            SetFill(new EndpointPair(startColor, endColor, alignment));
                        }
                    }
                    return;
                }
                // Solid fill: the single color value becomes a ValueHolder2, but only when it
                // passes AreAbsoluteValues.
                if (fillNode[StringResolver.Decode(-75626721)] != null && fillNode[StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)] != null)
                {
                    string[] parts = fillNode[StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)].Value.Split(',');
                    if (AreAbsoluteValues(parts))
                        SetFill(new ValueHolder2(new DeviceColor(byte.Parse(parts[0]), byte.Parse(parts[1]), byte.Parse(parts[2]))));
                }
            }
        }
    }

    /// <summary>
    /// Returns false as soon as any part contains the resolved marker string; an empty array
    /// returns true.
    /// </summary>
    private bool AreAbsoluteValues(string[] values)
    {
        bool result = true;
        foreach (string value in values)
        {
            if (value.Contains(StringResolver.Decode(-75688555)))
            {
                result = false;
                break;
            }
        }
        return result;
    }

    /// <summary>
    /// Maps four direction texts to tokens; any other text, null included, gives LeftToRight.
    /// </summary>
    private ContextToken ParseDirection(string text)
    {
        ContextToken direction = ContextToken.LeftToRight;
        if (text == StringResolver.Decode(-75952603))
        {
            direction = ContextToken.TopToBottom;
        }
        else if (text == StringResolver.Decode(-75952588))
        {
            direction = ContextToken.RightToLeft;
        }
        else if (text == StringResolver.Decode(-75952191))
        {
            direction = ContextToken.LeftToRight;
        }
        else if (text == StringResolver.Decode(-75952173))
        {
            direction = ContextToken.BottomToTop;
        }
        return direction;
    }

    /// <summary>
    /// Only one text selects EdgeToCenter; everything else gives CenterToEdge.
    /// </summary>
    private Alignment2 ParseAlignment(string text)
    {
        Alignment2 alignment = Alignment2.CenterToEdge;
        if (text == StringResolver.Decode(-75952145))
        {
            alignment = Alignment2.EdgeToCenter;
        }
        else if (text == StringResolver.Decode(-75952130))
        {
            alignment = Alignment2.CenterToEdge;
        }
        return alignment;
    }

    /// <summary>
    /// Builds a new instance from an element in the same way as ReadXml, with these differences: a
    /// single border child is read even when empty, the width is neither preset nor forced, visibility
    /// comes only from the attribute, no defaults are applied, and only a solid fill is read,
    /// without the AreAbsoluteValues check.
    /// </summary>
    internal static ActionSet FromXml(System.Xml.XmlNode node)
    {
        ActionSet settings = new ActionSet();
        System.Xml.XmlAttributeCollection attributes;
        if (node.Attributes != null)
        {
            attributes = node.Attributes;
            if (attributes[StringResolver.Decode(-75952523)] != null)
            {
                string side = attributes[StringResolver.Decode(-75952523)].Value;
                if (side == StringResolver.Decode(-75621011))
                {
                    settings.pageSide = PageSide.Left;
                }
                else if (side == StringResolver.Decode(-75621039))
                {
                    settings.pageSide = PageSide.Right;
                }
                else if (side == StringResolver.Decode(-75952640))
                {
                    settings.pageSide = PageSide.Even;
                }
            }
            if (attributes[StringResolver.Decode(-75951712)] != null)
            {
                settings.visibilityText = attributes[StringResolver.Decode(-75951712)].Value;
                if (settings.visibilityText == StringResolver.Decode(-75632809))
                {
                    settings.visibility = Visibility.Hidden;
                }
                else if (settings.visibilityText == StringResolver.Decode(-75951693))
                {
                    settings.visibility = Visibility.Visible;
                }
                else if (settings.visibilityText == StringResolver.Decode(-75592506))
                {
                    settings.visibility = Visibility.Invisible;
                }
                else if (settings.visibilityText == StringResolver.Decode(-75951795))
                {
                    settings.visibility = Visibility.Inactive;
                }
            }
        }
        System.Xml.XmlNodeList children = node.ChildNodes;
        if (children != null)
        {
            // The single child's color, style and width become box-wide values; its visibility is
            // not copied.
            if (children.Count == 1 && children[0].Name == StringResolver.Decode(-75951938))
            {
                BorderFormat border = new BorderFormat();
                border.ReadFrom(children[0], border);
                settings.SetColor(border.Color());
                settings.SetLineStyle(border.LineStyle());
                settings.SetLineWidth(border.LineWidth());
            }
            else
            {
                foreach (System.Xml.XmlNode child in children)
                {
                    if (child.Name == StringResolver.Decode(-75951938))
                    {
                        BorderFormat border = new BorderFormat();
                        border.ReadFrom(child, border);
                        if (settings.GetLeftBorder() == null)
                        {
                            settings.SetLeftBorder(border.Clone() as BorderFormat);
                        }
                        else if (settings.GetRightBorder() == null)
                        {
                            settings.SetRightBorder(border.Clone() as BorderFormat);
                        }
                        else if (settings.GetTopBorder() == null)
                        {
                            settings.SetTopBorder(border.Clone() as BorderFormat);
                        }
                        else if (settings.GetBottomBorder() == null)
                        {
                            settings.SetBottomBorder(border.Clone() as BorderFormat);
                        }
                    }
                }
            }
        }
        if (node[StringResolver.Decode(-75950979)] != null)
        {
            if (node[StringResolver.Decode(-75950979)][StringResolver.Decode(-75626721)] != null)
            {
                if (node[StringResolver.Decode(-75950979)][StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)] != null)
                {
                    string[] parts = node[StringResolver.Decode(-75950979)][StringResolver.Decode(-75626721)].Attributes[StringResolver.Decode(-75634055)].Value.Split(',');
                    // The split color is parsed as red, green, blue bytes; fewer than three parts
                    // or a value outside a byte throws.
                    settings.SetFill(new ValueHolder2(new DeviceColor(byte.Parse(parts[0]), byte.Parse(parts[1]), byte.Parse(parts[2]))));
                }
            }
        }
        return settings;
    }

    /// <summary>
    /// Writes the current values back into an existing element, reusing existing attributes and
    /// border children where present and appending new ones otherwise.
    /// </summary>
    internal void WriteXml(System.Xml.XmlNode node)
    {
        System.Xml.XmlAttributeCollection attributes = node.Attributes;
        if (attributes[StringResolver.Decode(-75952523)] != null)
        {
            // The side is written as the lowercased enum name, so PageSide.Left becomes "left".
            attributes[StringResolver.Decode(-75952523)].Value = GetPageSide().ToString().ToLower();
        }
        else
        {
            AppendAttribute(node, StringResolver.Decode(-75952523), GetPageSide().ToString().ToLower());
        }
        if (visibilityText != string.Empty || visibilityText != null)
        {
            // Visibility is written only when it is not the enum's zero value and its lowercased
            // name differs from the text read earlier.
            if (GetVisibility() != 0)
            {
                if (visibilityText != GetVisibility().ToString().ToLower())
                {
                    if (node.Attributes[StringResolver.Decode(-75951712)] != null)
                    {
                        node.Attributes[StringResolver.Decode(-75951712)].Value = GetVisibility().ToString().ToLower();
                    }
                    else
                    {
                        AppendAttribute(node, StringResolver.Decode(-75951712), GetVisibility().ToString().ToLower());
                    }
                }
            }
        }
        // With any per-side border set, the existing border children are updated in place. Left
        // goes to the first, right to the second or a new element, top to the third and bottom to
        // the fourth, the order in which ReadXml fills them.
        if (this.GetLeftBorder() != null || GetRightBorder() != null || GetBottomBorder() != null || GetTopBorder() != null)
        {
            List<System.Xml.XmlNode> borderNodes = new List<System.Xml.XmlNode>();
            foreach (System.Xml.XmlNode child in node.ChildNodes)
            {
                if (child.Name == StringResolver.Decode(-75951938))
                {
                    borderNodes.Add(child);
                }
            }
            // Per-side borders are written only when the element already has at least one border
            // child.
            if (borderNodes.Count > 0)
            {
                if (this.GetLeftBorder() != null)
                {
                    this.GetLeftBorder().WriteTo(borderNodes[0]);
                }
                if (GetRightBorder() != null)
                {
                    if (borderNodes.Count > 1)
                    {
                        GetRightBorder().WriteTo(borderNodes[1]);
                    }
                    else
                    {
                        AppendBorderNode(node, GetRightBorder());
                    }
                }
                // With no third entry, the top border is appended. When there are fewer than
                // two entries and no right border, an empty right border is appended first to fill
                // that position.
                if (GetTopBorder() != null)
                {
                    borderNodes.Clear();
                    foreach (object child in node.ChildNodes)
                    {
                        if (((System.Xml.XmlNode)child).Name == StringResolver.Decode(-75951938))
                        {
                            borderNodes.Add((System.Xml.XmlNode)child);
                        }
                    }
                    if (borderNodes.Count > 2)
                    {
                        GetTopBorder().WriteTo(borderNodes[2]);
                    }
                    else if (borderNodes.Count > 1)
                    {
                        AppendBorderNode(node, GetTopBorder());
                    }
                    else
                    {
                        if (GetRightBorder() == null)
                        {
                            BorderFormat emptyRight = new BorderFormat();
                            AppendBorderNode(node, emptyRight);
                        }
                        AppendBorderNode(node, GetTopBorder());
                    }
                }
                // With no fourth entry, the bottom border is appended, preceded by empty right and
                // top border elements for whichever of those is not set.
                if (GetBottomBorder() != null)
                {
                    borderNodes.Clear();
                    foreach (object child in node.ChildNodes)
                    {
                        if (((System.Xml.XmlNode)child).Name == StringResolver.Decode(-75951938))
                        {
                            borderNodes.Add((System.Xml.XmlNode)child);
                        }
                    }
                    if (borderNodes.Count > 3)
                    {
                        GetBottomBorder().WriteTo(borderNodes[3]);
                    }
                    else
                    {
                        if (GetRightBorder() == null)
                        {
                            BorderFormat emptyRight = new BorderFormat();
                            AppendBorderNode(node, emptyRight);
                        }
                        if (GetTopBorder() == null)
                        {
                            BorderFormat emptyTop = new BorderFormat();
                            AppendBorderNode(node, emptyTop);
                        }
                        AppendBorderNode(node, GetBottomBorder());
                    }
                }
            }
        }
        else
        {
            // With no per-side borders, the box-wide style, color, visibility and width are
            // written as one border element, reusing the first existing one.
            BorderFormat border = new BorderFormat();
            border.LineStyle(GetLineStyle());
            border.Color(GetColor());
            border.Visibility(GetVisibility());
            border.LineWidth(GetLineWidth());
            if (node[StringResolver.Decode(-75951938)] != null)
            {
                border.WriteTo(node[StringResolver.Decode(-75951938)]);
            }
            else
            {
                AppendBorderNode(node, border);
            }
        }
    }

    /// <summary>
    /// The new element is created in the parent's owner document with no namespace, filled by the
    /// border, then appended as the last child.
    /// </summary>
    private void AppendBorderNode(System.Xml.XmlNode parent, BorderFormat border)
    {
        System.Xml.XmlNode borderNode = parent.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75951938), string.Empty);
        border.WriteTo(borderNode);
        parent.AppendChild(borderNode);
    }

    /// <summary>
    /// Creates the attribute in the node's owner document and appends it; it is used only when an
    /// attribute of that name is not already present.
    /// </summary>
    private void AppendAttribute(System.Xml.XmlNode node, string name, string value)
    {
        System.Xml.XmlAttribute attribute = node.OwnerDocument.CreateAttribute(name);
        attribute.Value = value;
        node.Attributes.Append(attribute);
    }
}
