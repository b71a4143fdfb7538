/*
 * Represents a text cell read from an XML node and draws it on a page canvas. LoadFromXml2 must
 * run first: it stores the node, lets the base class read common settings, then takes the cell
 * text from a child element. MeasureSize fills in any missing width and height from node
 * attributes and measured text. DrawText uses that size, the padding and the rotation to place an
 * optional action graphic and then the string.
 */
using System.Drawing;
using System.Xml;

internal sealed class XmlTextCell : AnnotationBase2 {
    /// <summary>
    /// Set only by LoadFromXml2 when the markup child is used. Drawing and measuring then use
    /// markupValue, the inner text, while GetText3 returns the raw outer XML.
    /// </summary>
    internal bool hasMarkupContent;
    private string text = string.Empty;
    internal string markupValue = string.Empty;

    internal XmlTextCell() {
    }

    public string GetText3() {
        return text;
    }

    public void SetText3(string value) {
        text = value;
    }

    /// <summary>
    /// A plain-text grandchild wins and returns early; the markup grandchild is tried only when it
    /// is absent. If neither exists, the text stays as it was and hasMarkupContent stays false.
    /// </summary>
    internal void LoadFromXml2(XmlNode node) {
        Node = node;
        LoadFromXml(node);
        if (node[StringResolver.Decode(-75634055)] != null) {
            if (node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null) {
                SetText3(node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText);
                return;
            }
        }
        if (node[StringResolver.Decode(-75634055)] != null && node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)] != null) {
            SetText3(node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)].OuterXml);
            markupValue = node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75950910)].InnerText;
            hasMarkupContent = true;
        }
    }

    internal void DrawText(PageCanvas canvas, RectangleF bounds) {
        Paragraph2 paragraph = new Paragraph2();
        paragraph.SetLineAlignment((VerticalAlignment)GetVerticalAlign());
        paragraph.SetAlignment(MapAlignment(GetHorizontalAlign()));

        CloneableNode brush = ColorBrushCache.GetBlack();
        if (!GetColor().IsEmpty()) {
            brush = new ColorStyle(GetColor());
        }

        // Offsets and shrinks the measured size by the padding. With bounds at (10, 20), a size of
        // 100 by 30 and padding 2 on every side, the text area is 96 by 26 at (12, 22).
        SizeF size = MeasureSize();
        RectangleF textBounds = new RectangleF(
            new PointF(bounds.Location.X + GetFormat().GetPaddingLeft(), bounds.Location.Y + GetFormat().GetPaddingTop()),
            new SizeF(size.Width - (GetFormat().GetPaddingRight() + GetFormat().GetPaddingLeft()), size.Height - (GetFormat().GetPaddingTop() + GetFormat().GetPaddingBottom())));

        // Drawn before the text, so the text lands on top. It uses the full unpadded size and the
        // same rotation, inside its own saved canvas state.
        if (GetAdditionalAction() != null) {
            if (GetAdditionalAction().GetVisibility() != Visibility.Hidden && GetAdditionalAction().GetVisibility() != Visibility.Invisible) {
                RectangleF actionBounds = new RectangleF(bounds.Location, size);
                canvas.PushState();
                canvas.MoveTo(actionBounds.X, actionBounds.Y);
                canvas.SetLeading((float)(-GetRotationDegrees()));
                actionBounds = RotateRectangle(actionBounds);
                GetAdditionalAction().Draw(canvas, actionBounds);
                canvas.PopState();
            }
        }

        canvas.PushState();
        // A missing font is replaced by 10-point Times Roman and kept on the cell, so later
        // measuring uses it too.
        if (GetFont() == null) {
            SetFont(new StandardFontMetrics(Standard14Font.TimesRoman, 10f, FontStyle2.Regular));
        }
        // An area shorter than one font line is raised to exactly one line height.
        if (textBounds.Height < GetFont().MeasureHeight()) {
            if (textBounds.Height + (GetFormat().GetPaddingTop() + GetFormat().GetPaddingBottom()) >= GetFont().MeasureHeight()) {
                textBounds.Height = GetFont().MeasureHeight();
            } else {
                textBounds.Height = GetFont().MeasureHeight();
            }
        }
        canvas.MoveTo(textBounds.X, textBounds.Y);
        canvas.SetLeading((float)(-GetRotationDegrees()));
        RectangleF rotatedBounds = RotateRectangle(textBounds);
        canvas.DrawString(hasMarkupContent ? markupValue : GetText3(), GetFont(), brush, rotatedBounds, paragraph);
        canvas.PopState();
    }

    /// <summary>
    /// Reads Node, so LoadFromXml2 must have run first. Width and height are looked up only while
    /// they are zero or less, so once set they persist across calls. Of each pair of size
    /// attributes, the second one checked overrides the first.
    /// </summary>
    internal SizeF MeasureSize() {
        if (GetWidth() <= 0f) {
            if (Node.Attributes[StringResolver.Decode(-75950765)] != null) {
                SetWidth(ParseUnit(Node.Attributes[StringResolver.Decode(-75950765)].Value));
            }
            if (Node.Attributes[StringResolver.Decode(-75950738)] != null) {
                SetWidth(ParseUnit(Node.Attributes[StringResolver.Decode(-75950738)].Value));
            }
        }
        if (GetHeight() <= 0f) {
            if (Node.Attributes[StringResolver.Decode(-75950736)] != null) {
                SetHeight(ParseUnit(Node.Attributes[StringResolver.Decode(-75950736)].Value));
            }
            if (Node.Attributes[StringResolver.Decode(-75950747)] != null) {
                // A declared height acts only as a minimum. It grows to the wrapped text height at
                // the current width, or, when there is no text, to one font line plus 0.5.
                SetHeight(ParseUnit(Node.Attributes[StringResolver.Decode(-75950747)].Value));
                if (GetFont() != null) {
                    if (hasMarkupContent) {
                        float markupHeight = GetFont().MeasureTextWidth(markupValue, GetWidth()).Height;
                        if (markupHeight > GetHeight()) {
                            SetHeight(markupHeight);
                        }
                    } else if (GetText3() != string.Empty) {
                        float textHeight = GetFont().MeasureTextWidth(GetText3(), GetWidth()).Height;
                        if (textHeight > GetHeight()) {
                            SetHeight(textHeight);
                        }
                    } else if (GetFont().MeasureHeight() > GetHeight()) {
                        SetHeight(GetFont().MeasureHeight() + 0.5f);
                    }
                }
                // Padding is added only when the parent is a ReportItem that does not flow as a
                // row.
                ReportItem parentItem = (object)Parent as ReportItem;
                if (parentItem != null && parentItem.FlowDirection() != BlockDirection.Row) {
                    SetHeight(GetHeight() + (GetFormat().GetPaddingTop() + GetFormat().GetPaddingBottom()));
                }
            } else if (Node.Attributes[StringResolver.Decode(-75685055)] == null && GetFont() != null) {
                if (hasMarkupContent) {
                    SetHeight(GetFont().MeasureTextWidth(markupValue, GetWidth()).Height);
                } else if (GetText3() != string.Empty) {
                    SetHeight(GetFont().MeasureTextWidth(GetText3(), GetWidth()).Height);
                } else if (GetFont().MeasureHeight() > GetHeight()) {
                    SetHeight(GetFont().MeasureHeight() + 0.5f);
                }
            }
        }
        // Rotations of 90 and 270 degrees swap the dimensions, so a 100 by 30 cell measures 30 by
        // 100.
        if (GetRotation() == Rotation.RotateAngle270 || GetRotation() == Rotation.RotateAngle90) {
            return new SizeF(GetHeight(), GetWidth());
        }
        return new SizeF(GetWidth(), GetHeight());
    }
}
