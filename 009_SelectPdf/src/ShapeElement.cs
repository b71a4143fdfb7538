/*
 * Represents a text element with a name, caption, tooltip and direction that can do two things.
 * WriteXml serializes it as an XML element, giving it a generated text when it has none.
 * CreateFormField turns it into a fillable CaptionLabel widget placed inside the format's insets.
 * Setters ignore null strings, so a value, once set, can only be replaced.
 */
using System;
using System.Drawing;

internal sealed class ShapeElement : TextElement6
{

    public object Clone()
    {
        // MemberwiseClone makes a shallow copy, so reference fields such as layout are shared with
        // the clone.
        return MemberwiseClone();
    }

    #region Public Members (11) 

    public HighlightMode Direction()
    {
        return direction;
    }

    public void Direction(HighlightMode a)
    {
        direction = a;
    }

    public string Name()
    {
        return name;
    }

    public void Name(string a)
    {
        // A null argument leaves the current name unchanged; Caption and Tooltip follow the same
        // rule.
        if (a != null)
            name = a;
    }

    public string Caption()
    {
        return caption;
    }

    public void Caption(string a)
    {
        if (a != null)
            caption = a;
    }

    public string Tooltip()
    {
        return tooltip;
    }

    public void Tooltip(string a)
    {
        if (a != null)
            tooltip = a;
    }
    public ShapeElement(string a, System.Drawing.SizeF c)
    {
        Height(c.Height);
        Width(c.Width);
        SetText(a);

    }
    public ShapeElement(string a, float c, float e)
    {
        Height(e);
        Width(c);
        SetText(a);

    }
    internal void WriteXml(XmlDocumentWriter a)
    {
        if (GetText() == string.Empty || GetText() == string.Empty)
        {
            // Appends the writer's counter and then increments it, so each nameless element
            // written through the same writer gets a distinct text.
            SetText(StringResolver.Decode(-75633190) + (a.atam++).ToString());
        }
        a.CurrentWriter().WriteStartElement(StringResolver.Decode(-75570566));
        a.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), GetText());
        // The spacing adds the format's insets to the element's own height and width.
        a.WriteSpacing(Height() + GetFormat().acff() + GetFormat().acfd(), Width() + GetFormat().acfe() + GetFormat().acfc(), 0f, 0f);
        a.WriteOrientation(Rotation(), GetOwner(), Wrap());
        // Default writes a null value, Invert writes a fixed string, and every other mode writes
        // its enum name in lowercase.
        string b = (Direction() == HighlightMode.Default) ? null : ((Direction() == HighlightMode.Invert) ? StringResolver.Decode(-75952245) : Direction().ToString().ToLower());
        a.WriteElement(StringResolver.Decode(-75633190), new System.Collections.Generic.Dictionary<string, string>()
                    {
                        {StringResolver.Decode(-75567789), b},
                    }, null);
        if (Margins() != null)
        {
            if (Margins().pss() != null)
                a.WriteStyleWithTarget(Margins(), Margins().pss());
            else
                a.WriteStyleWithTarget(Margins(), new ValueHolder2(new DeviceColor(212, 208, 200)));
        }
        WriteTo(a);
        if (Tooltip() != null)
            a.WriteParagraphStyle(Tooltip(), 0, HorizontalAlignment(), VerticalAlignment());
        a.WriteLinkedText(Name(), Caption());
        a.CurrentWriter().WriteEndElement();
    }

    #endregion Public Members 
    #region Internal Members (1)

    internal PropertyNode CreateFormField(PdfPage4 a, System.Drawing.RectangleF c, string e)
    {
        CaptionLabel tx = new CaptionLabel(a, e);
        if (Margins() != null)
            Margins().pss(tx);
        if (Margins() != null && Margins().pss() == null)
            tx.slj(new DeviceColor(212, 208, 200));
        tx.sle(MapAlignment(HorizontalAlignment()));

        // layout is dereferenced whenever Wrap() is false, so it must be set before this is
        // called.
        if (Wrap() || layout.IsKeepTogether() || layout.isMeasured)
            tx.SetReadOnly(true);
        RectangleF r = new RectangleF();
        System.Drawing.SizeF size = RotatedSize();
        System.Drawing.PointF str = c.Location;

        // Example: at c.Location (100,200), with insets acfc=2, acfd=3, acfe=2 and acff=3 and a
        // rotated size of 50x20, the widget lands at (102,203) with size 46x14.
        r.Location = new PointF(str.X + GetFormat().acfc(), c.Location.Y + GetFormat().acfd());
        r.Size = new SizeF(size.Width - (GetFormat().acfe() + GetFormat().acfc()), size.Height - (GetFormat().acfd() + GetFormat().acff()));
        if (GetOwner() == Visibility.Invisible)
            tx.sle(AnnotationVisibility.Hidden);

        tx.SetCaption(Tooltip());

        if (Font() == null)
            tx.sle(new StandardFontMetrics(Standard14Font.Helvetica, 10, FontStyle2.Regular));
        else
            tx.sle(Font());

        tx.SetBounds(r);
        tx.Model().mzx().hip(RotationDegrees());
        // The border color is applied only when it differs from the empty color.
        if (Border() != DeviceColor.GetEmpty())
            tx.sln(Border());

        return tx;


    }

    #endregion Internal Members 

    #region Private Fields (5) 
    private HighlightMode direction;
    private string name;
    private string caption;
    private string tooltip = String.Empty;

    internal LayoutContainer layout;

    #endregion Private Fields 
}
