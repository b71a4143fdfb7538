/*
 * Models a text-bearing annotation in which each entry under "points" becomes a ShallowCloneable
 * child with the same index, so the children list and the points array must stay aligned. The text
 * lives in a "formattedValue" dictionary under "textxpdf", with a "text" entry as the read
 * fallback. Initialize and OnLoaded draw appearances either per child or for the annotation
 * itself. UpdateAppearance replaces the normal and down forms of an existing "customUTR" entry
 * with freshly drawn ones.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

internal sealed class GroupElement : PdfAnnotation
{
    private ElementList2 children;

    /// <summary>
    /// Each points entry is resolved through writer.WriteObject and wrapped as a child whose index
    /// is its position; an entry that is not a PropertyBag3 is passed on as null.
    /// </summary>
    internal GroupElement(PropertyBag3 properties, DocumentWriter2 writer)
        : base(properties, writer)
    {
        ObjectArray2 points = PathPoints();
        children = new ElementList2();

        if (points != null)
        {
            for (int i = 0; i < points.GetCount(); i++)
            {
                PropertyBag3 child = writer.WriteObject(points[i]) as PropertyBag3;
                ShallowCloneable element = new ShallowCloneable(this, i, child);
                children.AppendElement(element);
            }
        }
    }

    /// <summary>
    /// Checked is carried by the dirty flag, so GetChecked and SetChecked read and write IsDirty
    /// and SetDirty.
    /// </summary>
    public bool GetChecked()
    {
        return IsDirty();
    }

    public void SetChecked(bool noClipShapeResize)
    {
        SetDirty(noClipShapeResize);
    }

    public string GetText()
    {
        return ReadText();
    }

    /// <summary>
    /// Writes only when the ReadOnly bit is clear in the export flags; otherwise the call does
    /// nothing.
    /// </summary>
    public void SetText(string value)
    {
        if (((int)GetExportFlags() & ((int)bsq.ReadOnly)) == 0)
        {
            this.__n5230b0ab818c1e4beeb5a503().akxk(true);
            WriteText(value);
        }
    }

    public ElementList2 GetChildren()
    {
        return children;
    }

    internal void SetChildren(ElementList2 children)
    {
        this.children = children;
    }

    /// <summary>
    /// Looks for formattedValue.textxpdf on the resolved node, or on the own properties when none
    /// resolves. Failing that, it reads the own "text" entry, then FindAttributeOrFallback. If no
    /// text is found at all, it returns an empty string.
    /// </summary>
    private string ReadText()
    {
        PropertyBag3 formattedValue = this.ResolveNode(GetProperties(), Resolver());

        if (formattedValue == null)
            formattedValue = GetProperties();

        string value = null;
        if (formattedValue.ContainsKey2("formattedValue"))
        {
            PropertyBag3 formatted = Resolver().WriteObject(formattedValue.GetValue("formattedValue")) as PropertyBag3;
            if (formatted.ContainsKey2("textxpdf"))
            {
                value = (Resolver().WriteObject(formatted.GetValue("textxpdf")) as TextValue).acky();
            }
        }

        if (value == null)
        {
            TextValue text = Resolver().WriteObject(GetProperties().GetValue("text")) as TextValue;

            if (text == null)
                text = DocumentNode2.FindAttributeOrFallback(GetProperties(), Resolver(), "text", true) as TextValue;

            if (text != null)
            {
                value = text.acky();
            }
            else
            {
                value = string.Empty;
            }
        }

        return value;
    }

    /// <summary>
    /// Updates the existing formattedValue dictionary or creates a new one, stores it back as a
    /// reference, and flags the change with SetDirty2(true).
    /// </summary>
    private void WriteText(string value)
    {
        string text = value;

        PropertyBag3 formattedValue = this.ResolveNode(GetProperties(), Resolver());

        if (formattedValue == null)
            formattedValue = GetProperties();

        if (formattedValue.ContainsKey2("formattedValue"))
        {
            PropertyBag3 formatted = Resolver().WriteObject(formattedValue.GetValue("formattedValue")) as PropertyBag3;
            formatted.SetText("textxpdf", text);
            formattedValue.SetEntry("formattedValue", new ValueReference(formatted));
        }
        else
        {
            PropertyBag3 formattedText = new PropertyBag3();
            formattedText.SetText("textxpdf", text);
            formattedValue.SetEntry("formattedValue", new ValueReference(formattedText));
        }

        this.SetDirty2(true);
    }

    /// <summary>
    /// With more than one point, draws each child on its own cached record, skipping children whose
    /// ResolveCachedEntry is null. With zero or one point, draws the annotation itself with no
    /// child.
    /// </summary>
    internal override void Initialize()
    {
        base.Initialize();

        ObjectArray2 points = PathPoints();

        if (points != null && points.GetCount() > 1)
        {
            for (int i = 0; i < points.GetCount(); i++)
            {
                ElementProxy proxy = GetChildren()[i];

                if (proxy.ResolveCachedEntry() != null)
                {
                    this.DrawAppearance(proxy.ResolveCachedEntry().GetCurrentRecord(), proxy);
                }
            }
        }
        else
        {
            DrawAppearance(__nbd3c38190abe05eacd06bcb7().GetCurrentRecord(), null);
        }
    }

    /// <summary>
    /// Unlike Initialize, any non-null points array, even one with a single entry, is handled per
    /// child here.
    /// </summary>
    internal override void OnLoaded()
    {
        base.OnLoaded();

        ObjectArray2 points = PathPoints();

        if (points != null)
        {
            for (int i = 0; i < points.GetCount(); i++)
            {
                PropertyBag3 paXobject = Resolver().WriteObject(points[i]) as PropertyBag3;
                UpdateAppearance(paXobject, GetChildren()[i]);
            }
        }
        else
        {
            PropertyBag3 paXobject = this.ResolveNode(GetProperties(), Resolver());
            UpdateAppearance(paXobject, null);
        }
    }

    /// <summary>
    /// Builds a new annotation on the page's writer, owned by the page and named from BuildPath,
    /// with a copy of this context's properties.
    /// </summary>
    internal PropertyNode CreateChild(PropertyBag3 paXobject, PdfPage4 page)
    {
        DocumentWriter2 writer = page.GetDocument().alpt().apod();

        GroupElement child = new GroupElement(paXobject, writer);

        child.SetOwner((DocumentCanvas)page);
        child.SetName2(this.BuildPath());
        child.Context().rqx(Context().GetProperties().CreateCopy(writer) as PropertyBag3);

        return child;
    }

    /// <summary>
    /// MemberwiseClone copies fields shallowly, so the properties, the context properties and the
    /// children list are replaced. The new children point at the copy but reuse the originals'
    /// source dictionaries.
    /// </summary>
    internal PdfAnnotation Clone()
    {
        GroupElement copy = MemberwiseClone() as GroupElement;
        copy.SetProperties(GetProperties().CreateCopy(Resolver()) as PropertyBag3);

        copy.Context().rqx(Context().GetProperties().CreateCopy(Resolver()) as PropertyBag3);

        copy.SetChildren(new ElementList2());

        for (int i = 0; i < GetChildren().GetCount(); i++)
        {
            ShallowCloneable element = new ShallowCloneable(copy, i, GetChildren()[i].GetSource());
            copy.GetChildren().AppendElement(element);
        }

        return copy;
    }

    /// <summary>
    /// The new child takes the current child count as its index, and its reference is appended to
    /// "points", which is created if missing. This keeps both lists aligned.
    /// </summary>
    internal override ElementProxy CreateAttribute(PropertyBag3 popup)
    {
        base.CreateAttribute(popup);

        ShallowCloneable element = new ShallowCloneable(this, children.GetCount(), popup);
        children.AppendElement(element);

        if (PathPoints() == null)
        {
            GetProperties()["points"] = new ObjectArray2();
        }

        PathPoints().Add(new ValueReference(popup));
        return element;
    }

    /// <summary>
    /// Acts only when "customUTR" exists and holds "DpartRectangle". It draws two forms the same
    /// way, sized from the child's bounds or from the annotation's own bounds, and stores the
    /// normal form under "DpartRectangle" and the down form under "dash".
    /// </summary>
    private void UpdateAppearance(PropertyBag3 paXobject, ElementProxy vertex)
    {
        if (paXobject != null && paXobject.ContainsKey2("customUTR"))
        {
            PropertyBag3 appearance = Resolver().WriteObject(paXobject.GetValue("customUTR")) as PropertyBag3;

            if (appearance != null && appearance.ContainsKey2("DpartRectangle"))
            {
                RectangleF bounds = vertex == null ? Bounds() : vertex.GetBounds();

                PdfPage3 normalForm = new PdfPage3(bounds.Size);
                PdfPage3 downForm = new PdfPage3(bounds.Size);

                DrawAppearance(normalForm.GetOrCreateWriter(), vertex);
                DrawAppearance(downForm.GetOrCreateWriter(), vertex);

                appearance.SetEntry("DpartRectangle", new ValueReference(normalForm));
                appearance.SetEntry("dash", new ValueReference(downForm));

                paXobject.SetEntry("customUTR", appearance);
            }
        }
        else
        {
            if (__n5230b0ab818c1e4beeb5a503().akxn())
                __n5230b0ab818c1e4beeb5a503().__n6b463a1a2c425453a5997856(true);
        }
    }

    /// <summary>
    /// An existing normal form under "customUTR" is drawn, while the annotation is unchecked, at
    /// Bounds().Location on the __nbd3c38190abe05eacd06bcb7 record rather than on graphics. If that
    /// form cannot be resolved, nothing is drawn. Without "customUTR", or when checked, the text is
    /// drawn rotated on graphics.
    /// </summary>
    private void DrawAppearance(PageCanvas graphics, ElementProxy v)
    {
        PdfAnnotation.FromAnnotation snapshot;
        CreateSnapshot(out snapshot, v);

        // When saving is not allowed, the text rectangle is moved to the origin of the target
        // canvas.
        if (!GetAllowsSave())
            snapshot.aada.Location = new PointF(0, 0);

        RenderState2 state = new RenderState2(snapshot.aada, snapshot.aade, snapshot.ForegroundColor, snapshot.OutlineShape, snapshot.BorderStyle, snapshot.aadd, snapshot.ShadowColor, snapshot.Rotation);

        if (GetAllowsSave() || (IsDirty3() && GetChecked()))
        {
            snapshot.aadi.icv(TextAlignment.Center);
        }

        if (GetProperties().ContainsKey2("customUTR") && !GetChecked())
        {
            PropertyBag3 appearance = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue("customUTR")) as PropertyBag3;

            if (appearance != null)
            {
                appearance = DocumentWriter2.UnwrapIndirect(appearance.GetValue("DpartRectangle")) as PropertyBag3;

                if (appearance != null)
                {
                    PdfStream2 dpartRect = appearance as PdfStream2;

                    if (dpartRect != null)
                    {
                        PdfPage3 form = new PdfPage3(dpartRect);

                        if (form != null)
                        {
                            __nbd3c38190abe05eacd06bcb7().GetCurrentRecord().DrawForm(form, Bounds().Location);
                            return;
                        }
                    }
                }
            }
        }
        else
        {
            BorderPainter.DrawRotatedString(graphics, state, GetText(), snapshot.Font, snapshot.aadi);
        }
    }

    /// <summary>
    /// Measures the text at 12 pt and scales 12 by the usable width, Bounds().Width minus four
    /// border widths, over that measured width, capped at 12. For example, width 100, border 1 and
    /// measured 192 give 12·96/192 = 6. Empty text yields float infinity, which the cap turns into
    /// 12.
    /// </summary>
    internal override float MeasureFontSize(Standard14Font fontName)
    {
        StandardFontMetrics fontXobject = new StandardFontMetrics(fontName, 12f);
        float pixelWidth = fontXobject.MeasureText(GetText()).Width;
        float w = 12f;

        float factor = w * (Bounds().Width - (4 * BorderWidth())) / pixelWidth;

        return factor > 12f ? 12f : factor;
    }

    /// <summary>
    /// Builds an appearance dictionary and puts it on the first "points" entry when that array
    /// exists, otherwise on the annotation's own properties. The first entry must be a
    /// ValueReference to a dictionary.
    /// </summary>
    public void InitializeDefaults()
    {
        PropertyBag3 appStream = new PropertyBag3();
        appStream.SetEntry("DpartRectangle", new PdfName("one"));
        appStream.SetEntry("style", new PdfName("cloud"));

        ObjectArray2 paths = GetProperties().GetValue("points") as ObjectArray2;

        if (paths != null) ((paths[0] as ValueReference).GetValue() as PropertyBag3).SetEntry("appearance", appStream);
        else GetProperties().SetEntry("appearance", appStream);
    }
}
