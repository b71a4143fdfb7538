/*
 * Holds a text-markup note whose kind, colour, marked rectangles and note text live in the
 * property bag shared with the base class, and builds the note's visual appearance from them.
 * Setters write straight into the bag, and ReadQuads, ReadMarkupKind and ReadColor parse it back,
 * so the bag holds the current state rather than the fields. Rectangles are stored as groups of
 * eight numbers with Y flipped against the owner's page height. Draw builds an appearance form
 * from the stored points when needed, then either paints it at once through ApplyAppearance or
 * attaches it as a child.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed class PdfHighlightAnnotation : Annotation3
{
    private DocumentWriter2 writer;

    private PropertyBag3 dictionary;

    /// <summary>
    /// Written by SetMarkupKind but never read back; ReadMarkupKind parses the bag instead.
    /// </summary>
    private MarkupKind markupKind;

    /// <summary>
    /// Written by SetColor only; ReadColor parses the bag instead.
    /// </summary>
    private DeviceColor markupColor;

    /// <summary>
    /// Last rectangles read or set; UpdateQuadPoints serializes from this list.
    /// </summary>
    private List<RectangleF> quads = new List<RectangleF>();

    internal PdfHighlightAnnotation(PropertyBag3 properties, DocumentWriter2 documentWriter, RectangleF bounds)
		: base(properties, documentWriter)
    {
        dictionary = properties;
        writer = documentWriter;
    }

    /// <summary>
    /// Creates the selection set on the first call and returns the same cached instance afterwards;
    /// the true flag sets it apart from the one made by MakeUnselectedMenu.
    /// </summary>
    public SelectionSet MakeSelectedMenu()
	{
        if (alnf == null)
		{
            alnf = new SelectionSet(GetOwner(), GetProperties(), true);
        }

        return alnf;
    }

    /// <summary>
    /// Same lazy caching as MakeSelectedMenu, built with false and kept in a separate field.
    /// </summary>
    public SelectionSet MakeUnselectedMenu()
	{
        if (alng == null)
		{
            alng = new SelectionSet(GetOwner(), GetProperties(), false);
        }

        return alng;
    }

    public MarkupKind ReadMarkupKind()
	{
        return ReadMarkupKindValue();
    }

    /// <summary>
    /// Stores the enum member's name as text under the key ReadMarkupKindValue reads, so
    /// MarkupKind.StrikeOut is written as "StrikeOut".
    /// </summary>
    public void SetMarkupKind(MarkupKind kind)
	{
        markupKind = kind;
        GetProperties().SetKeyText(StringResolver.Decode(-75527467), markupKind.ToString());
    }

    public DeviceColor ReadColor()
	{
        return ReadColorValue();
    }

    /// <summary>
    /// Writes each channel as byte / 255 into an RGB array, so the colour (255, 128, 0) is stored
    /// as 1, about 0.502 and 0; ReadColorValue reads the same key back.
    /// </summary>
    public void SetColor(DeviceColor value)
	{
        ObjectArray2 pdfArray = new ObjectArray2();
        markupColor = value;
        pdfArray.Insert(0, new NumericValue(markupColor.GetRedByte() / 255f));
        pdfArray.Insert(1, new NumericValue(markupColor.GetGreenByte() / 255f));
        pdfArray.Insert(2, new NumericValue(markupColor.GetBlueByte() / 255f));
        GetProperties().SetEntry(StringResolver.Decode(-75684922), pdfArray);
    }

    /// <summary>
    /// Reparses the bag on every call and replaces the cached list, so changes made to the bag
    /// elsewhere are picked up.
    /// </summary>
    internal List<RectangleF> ReadQuads()
	{
        quads = ParseQuadPoints();
        return quads;
    }

    /// <summary>
    /// Caches the list and rewrites the stored points at once, using the size from the owner's
    /// __n2233a72ebfd72adeb1235ea9, whose height flips Y.
    /// </summary>
    internal void SetQuads(List<RectangleF> value)
	{
        quads = value;
        UpdateQuadPoints(GetOwner().__n2233a72ebfd72adeb1235ea9());
    }

    /// <summary>
    /// Rejects null and empty text with different exception types.
    /// </summary>
    public void SetNote(string value)
	{
        if (value == null)
		{
            throw new ArgumentNullException(StringResolver.Decode(-75563772));
        }

        if (value == string.Empty)
		{
            throw new ArgumentException(StringResolver.Decode(-75577968));
        }

        // Equal text writes nothing and leaves the dirty flag as it was, so Draw does not rebuild
        // the appearance for a no-op update.
        if (Text() != value)
        {
            _ = new TextValue(value);
            GetProperties().SetText(StringResolver.Decode(-75685771), value);
            SetDirty(true);
        }
    }

    /// <summary>
    /// Turns each full group of eight numbers into one rectangle; a missing or non-array entry
    /// gives an empty list.
    /// </summary>
    private List<RectangleF> ParseQuadPoints()
	{
        ObjectArray2 pdfArray = null;
        List<RectangleF> list = new List<RectangleF>();
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75563757)))
		{
            pdfArray = GetProperties().GetValue(StringResolver.Decode(-75563757)) as ObjectArray2;
            if (pdfArray != null)
			{
                double toolHeight;
                double toolTop;
                // Integer division drops a trailing partial group.
                int num = pdfArray.GetCount() / 8;
                for (int i = 0; i < num; i++)
				{
                    // Height comes from the distance between the first and third points, width
                    // from the third to the fourth; these lengths use the integer values of the
                    // coordinates, while the origin uses the float values.
                    float num2 = (pdfArray[4 + i * 8] as NumericValue).IntValue() - (pdfArray[0 + i * 8] as NumericValue).IntValue();
                    float num3 = (pdfArray[5 + i * 8] as NumericValue).IntValue() - (pdfArray[1 + i * 8] as NumericValue).IntValue();
                    toolTop = Math.Sqrt(num2 * num2 + num3 * num3);
                    float num4 = (pdfArray[6 + i * 8] as NumericValue).IntValue() - (pdfArray[4 + i * 8] as NumericValue).IntValue();
                    num3 = (pdfArray[7 + i * 8] as NumericValue).IntValue() - (pdfArray[5 + i * 8] as NumericValue).IntValue();
                    toolHeight = Math.Sqrt(num4 * num4 + num3 * num3);
                    // Round trip with page height 800: the group 10,700,60,700,10,688,60,688
                    // written by UpdateQuadPoints gives height 12, width 50 and the rectangle (10,
                    // 800 - 700 = 100, 50, 12).
                    RectangleF item = new RectangleF((pdfArray[0 + i * 8] as NumericValue).FloatValue(), GetOwner().__n2233a72ebfd72adeb1235ea9().Height - (pdfArray[1 + i * 8] as NumericValue).FloatValue(), (float)toolHeight, (float)toolTop);
                    list.Add(item);
                }
            }
        }

        return list;
    }

    /// <summary>
    /// Writes four corners per rectangle, in the order top-left, top-right, bottom-left,
    /// bottom-right, with Y measured up from the page bottom.
    /// </summary>
    private void UpdateQuadPoints(SizeF pageSize)
    {
        float[] value = new float[quads.Count * 8];
        float height = pageSize.Height;
        for (int i = 0; i < quads.Count; i++)
        {
            RectangleF name = quads[i];
            float x = name.X;
            name = quads[i];
            float y = name.Y;
            value[i * 8] = x;
            // For page height 800 and a rectangle at Y 100, the top edge is stored as 700.
            value[1 + i * 8] = height - y;
            value[2 + i * 8] = x + quads[i].Width;
            value[3 + i * 8] = height - y;
            value[4 + i * 8] = x;
            // The bottom corners are derived from the stored top Y, so a height of 12 puts them at
            // 688.
            value[5 + i * 8] = value[1 + i * 8] - quads[i].Height;
            value[6 + i * 8] = x + quads[i].Width;
            value[7 + i * 8] = value[5 + i * 8];
        }

        // The whole array is replaced each time, so removing rectangles from the list also removes
        // their points.
        GetProperties().SetEntry(StringResolver.Decode(-75563757), new ObjectArray2(value));
    }

    private MarkupKind ReadMarkupKindValue()
	{
        // A value that is not a PdfName makes the as-cast yield null, and the GetName call then
        // throws NullReferenceException.
        string text = (GetProperties().GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName().ToString();
        return ParseMarkupKind(text);
    }

    private MarkupKind ParseMarkupKind(string name)
	{
        // Unrecognised names fall back to Highlight, the same as the initial value.
        MarkupKind result = MarkupKind.Highlight;

        if (name == StringResolver.Decode(-75575389))
		{
            result = MarkupKind.Highlight;
        }
        else if (name == StringResolver.Decode(-75575441))
		{
            result = MarkupKind.Squiggly;
        }
        else if (name == StringResolver.Decode(-75575485))
		{
            result = MarkupKind.StrikeOut;
        }
        else if (name == StringResolver.Decode(-75575373))
		{
            result = MarkupKind.Underline;
        }

        return result;
    }

    private DeviceColor ReadColorValue()
	{
        ColorSpace3 colorSpace = ColorSpace3.RGB;
        DeviceColor color = DeviceColor.GetEmpty();
        ObjectArray2 pdfArray = null;

        // When the key is absent, the array comes from the empty DeviceColor converted to RGB.
        pdfArray = (GetProperties().ContainsKey2(StringResolver.Decode(-75684922)) ? (GetProperties().GetValue(StringResolver.Decode(-75684922)) as ObjectArray2) : color.ToComponents(colorSpace));
		// Only the first three entries are read, so the array must hold at least three numbers.
		float r = (pdfArray[0] as NumericValue).FloatValue();
		float g = (pdfArray[1] as NumericValue).FloatValue();
		float b = (pdfArray[2] as NumericValue).FloatValue();

		color = new DeviceColor(r, g, b);
        return color;
    }

    protected override void Draw()
	{
        ClampToPage();
        // An appearance is built only when the note is locked, when the owner's zfs().rwh() flag
        // is set, or when the note is dirty; CreateAppearance itself still returns null unless the
        // note is dirty.
        if (IsLocked() || GetOwner().zfs().rwh() || IsDirty())
		{
            PdfPage3 form = CreateAppearance();
            // In the locked or flagged case the result is passed on even when it is null, so
            // ApplyAppearance can fall back to the stored appearance; otherwise a new form is
            // added to the children and the bag refers to them by reference.
            if (IsLocked() || GetOwner().zfs().rwh())
			{
                ApplyAppearance((DocumentCanvas)GetOwner(), form);
            }
            else if (form != null)
			{
                Children().alrb(form);
                GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)Children()));
            }
        }

        // Content is drawn whether or not an appearance was rebuilt.
        if (IsVisible())
		{
            DrawContent();
        }
    }

    /// <summary>
    /// Chooses among four cases, depending on whether the bag already has the appearance entry and
    /// whether a fresh form was passed in.
    /// </summary>
    private void ApplyAppearance(DocumentCanvas canvas, PdfPage3 form)
	{
        PropertyBag3 customPdfDocument = null;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && form == null)
		{
            customPdfDocument = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
            if (customPdfDocument != null)
			{
                PropertyBag3 customPdfDocument2 = DocumentWriter2.UnwrapIndirect(customPdfDocument.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
                if (customPdfDocument2 != null)
				{
                    PdfStream2 pdfFormXObject = customPdfDocument2 as PdfStream2;
                    if (pdfFormXObject != null)
					{
                        form = new PdfPage3(pdfFormXObject);
                        // The flag from rre gates drawing; on a rotated page the stored form is
                        // drawn directly, otherwise TryPlaceForm may place it itself and return
                        // false, so it is not drawn twice.
                        bool flag = rre(customPdfDocument2);
                        if (flag && (int)GetOwner().GetRotation() != 0)
						{
                            DrawSelf(form, flag);
                        }
                        else if (flag && TryPlaceForm(customPdfDocument2, __ncce2382315a208291b92788f().Location, form))
						{
                            DrawSelf(form, flag);
                        }
                    }
                }
				else
				{
                    // When the inner entry is not a property bag, the appearance is regenerated
                    // after rre(true); nothing is drawn if CreateAppearance returns null.
                    rre(true);
                    form = CreateAppearance();
                    if (form != null)
					{
                        bool c2 = rre((PropertyBag3)form.aelt);
                        DrawSelf(form, c2);
                    }
                }
            }
        }
		else if (!GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && form == null)
		{
            // No stored appearance and no fresh form: same regenerate path as above.
            rre(true);
            form = CreateAppearance();
            if (form != null)
			{
                bool c2 = rre((PropertyBag3)form.aelt);
                DrawSelf(form, c2);
            }
        }
		else if (!GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && form != null)
		{
            // A fresh form is drawn with the flag rre reports for its own bag, whether or not an
            // appearance is stored.
            bool flag2 = rre((PropertyBag3)form.aelt);
            DrawSelf(form, flag2);
        }
		else if (GetProperties().ContainsKey2(StringResolver.Decode(-75574937)) && form != null)
		{
            bool flag3 = rre((PropertyBag3)form.aelt);
            DrawSelf(form, flag3);
        }
    }

    private PdfPage3 CreateAppearance()
	{
        // Returns null unless the note is dirty and holds a points array, so callers must handle
        // null.
        if (!IsDirty() || !GetProperties().ContainsKey2(StringResolver.Decode(-75563757)))
		{
            return null;
        }

        ObjectArray2 pdfArray = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75563757))) as ObjectArray2;
        if (pdfArray == null)
		{
            return null;
        }

        RectangleF rect = RectangleF.Empty;
        // Each pass collects every coordinate pair of the whole array, so rect ends as the
        // bounding box of all stored points; with fewer than eight numbers the loop never runs and
        // rect stays empty.
        for (int i = 0; i < pdfArray.GetCount() / 8; i++)
		{
            PointF[] array = new PointF[pdfArray.GetCount() / 2];
            int num = 0;
            for (int j = 0; j < pdfArray.GetCount(); j += 2)
			{
                float x2 = (pdfArray[j] as NumericValue).FloatValue();
                float y2 = (pdfArray[j + 1] as NumericValue).FloatValue();
                array[num] = new PointF(x2, y2);
                num++;
            }

            BezierPath path = new BezierPath();
            path.AddLines(array);
            rect = path.Bounds();
        }

        // The form starts at the origin with the box's size, so all drawing below uses coordinates
        // relative to the box.
        PdfPage3 form = new PdfPage3(new RectangleF(0f, 0f, rect.Width, rect.Height));
        rra((PropertyBag3)form.aelt);
        PageCanvas template = form.GetOrCreateWriter();
        // Opacity() is passed for both values, with Multiply blending.
        template.WriteTextWithStyle(Opacity(), Opacity(), PdfBlendMode.Multiply);
        switch (ReadMarkupKind())
        {
            case MarkupKind.Highlight:
                template.FillRectangleSegment(new ColorStyle(ReadColor()), 0f, 0f, rect.Width, rect.Height);
                break;
            case MarkupKind.Underline:
                // The underline sits a sixth of the height above the bottom; for height 12 it is
                // drawn at y 10.
                template.DrawLineSegment(new Pen2(ReadColor()), 0f, rect.Height - rect.Height / 2f / 3f, rect.Width, rect.Height - rect.Height / 2f / 3f);
                break;
            case MarkupKind.StrikeOut:
                // The strike-out line runs at half height, y 6 for height 12.
                template.DrawLineSegment(new Pen2(ReadColor()), 0f, rect.Height / 2f, rect.Width, rect.Height / 2f);
                break;
            case MarkupKind.Squiggly:
			{
                Pen2 pp = new Pen2(ReadColor());
                // Scales the dash by the value from __n423304cbc5e3c86bffada9c8().aqhh().
                pp.DashScale(__n423304cbc5e3c86bffada9c8().aqhh());
                template.StrokePath(pp, BuildSquigglyPath(rect.Width, rect.Height));
                break;
            }
        }

        // Saves the bounding box into the bag so the stored rectangle matches the generated form.
        GetProperties()[StringResolver.Decode(-75575781)] = ObjectArray2.FromRectangle(rect);
        return form;
    }

    /// <summary>
    /// Returns true when the caller should still draw the form, and false when it has already been
    /// drawn here.
    /// </summary>
    private bool TryPlaceForm(PropertyBag3 formProperties, PointF location, PdfPage3 form)
    {
        bool result = true;
        PointF position = location;
        if (formProperties.ContainsKey2(StringResolver.Decode(-75501347)))
        {
            ObjectArray2 pdfArray2 = DocumentWriter2.UnwrapIndirect(formProperties.GetValue(StringResolver.Decode(-75622485))) as ObjectArray2;
            ObjectArray2 pdfMatrix = DocumentWriter2.UnwrapIndirect(formProperties.GetValue(StringResolver.Decode(-75501347))) as ObjectArray2;

            // Places the form only when the first four matrix entries are 1, 0, 0, 1 and neither
            // of the first two entries of the other array cancels the matching translation entry.
            if (pdfMatrix != null && pdfArray2 != null && pdfMatrix.GetCount() > 3 && pdfArray2.GetCount() > 2 && (pdfMatrix[0] as NumericValue).FloatValue() == 1f && (pdfMatrix[1] as NumericValue).FloatValue() == 0f && (pdfMatrix[2] as NumericValue).FloatValue() == 0f && (pdfMatrix[3] as NumericValue).FloatValue() == 1f && (pdfArray2[0] as NumericValue).FloatValue() != (0f - (pdfMatrix[4] as NumericValue).FloatValue()) && (pdfArray2[1] as NumericValue).FloatValue() != (0f - (pdfMatrix[5] as NumericValue).FloatValue()))
            {
                // For location (100, 200) and entries 5 and 3, the form is drawn at (95, 203).
                position.X -= (pdfArray2[0] as NumericValue).FloatValue();
                position.Y += (pdfArray2[1] as NumericValue).FloatValue();
                GetOwner().GetCurrentRecord().DrawForm(form, position);
                rqx((DocumentCanvas)GetOwner(), this);
                result = false;
            }
        }

        return result;
    }

    private BezierPath BuildSquigglyPath(float width, float height)
    {
        // Only an odd integer part is rounded up: 7.3 becomes 8, while 6.7 stays 6.7.
        if ((int)width % 2 != 0)
        {
            width = (int)width + 1;
        }

        BezierPath path = new BezierPath();
        // Ceiling of half the width gives one slot per loop step; width 8 gives 4 points, at i =
        // 0, 2, 4 and 6.
        PointF[] array = new PointF[Convert.ToInt16(Math.Ceiling(width / 2f))];
        // Amplitude is height / 7, rounded; height 14 gives 2.
        int num = (int)Math.Round(height / 2f / 3.5f);
        int num2 = num;
        for (int i = 0; i < width; i += 2)
        {
            // X is the loop position i, and Y alternates between height and height - num,
            // starting at height; for height 14 the points are (0,14), (2,12), (4,14), (6,12).
            array[i / 2] = new PointF(i, height - num + num2);
            if (num2 == 0)
            {
                num2 = num;
            }
            else
            {
                num2 = 0;
            }
        }

        path.AddLines(array);
        return path;
    }
}
