/*
 * Wraps a line annotation's dictionary so callers can read and change its line end styles, border
 * and coordinates, and draws it on the owning canvas. The coordinates are a flat numeric array
 * read as x/y pairs: ReadPoints turns them into points, ComputeBounds turns them into an integer
 * box, and Draw uses both. Line end styles are kept in a two-name array, with index 0 for the
 * start and index 1 for the end. Border settings go into the dictionary through AnnotationBorder,
 * and ReadBorder builds a new one from what is stored. Draw builds a new appearance form when the
 * annotation is dirty. Otherwise, when it is locked or zfs().rwh() is true, it replays the stored
 * appearance stream or paints the path directly.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO.Compression;
using System.Security;
using System.Web;

internal sealed class LineAnnotation : Annotation3
{
    /// <summary>
    /// Every stored value from the line-ending and border entries passes through WriteObject before
    /// it is cast.
    /// </summary>
    private DocumentWriter2 writer;
    /// <summary>
    /// Holds the last object given to SetBorder. GetBorder does not return it; it builds a new one
    /// from the dictionary instead.
    /// </summary>
    private AnnotationBorder border;

    internal LineAnnotation(PropertyBag3 dictionary, DocumentWriter2 documentWriter, RectangleF bounds, string name)
                : base(dictionary, documentWriter)
    {
        // The null check runs before rqx and the name setter, so neither ever receives a null
        // name.
        if (name == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75578878));
        }
        rqx(dictionary);
        writer = documentWriter;
        __n7baff8b3f8efde746a3d1825(name);
    }

    public SelectionSet StartHandle()
    {
        // Built on the first call and cached in alnf, so every call returns the same SelectionSet.
        // True marks the start handle; EndHandle passes false.
        if (alnf == null)
        {
            alnf = new SelectionSet(GetOwner(), GetProperties(), true);
        }
        return alnf;
    }

    public SelectionSet EndHandle()
    {
        if (alng == null)
        {
            alng = new SelectionSet(GetOwner(), GetProperties(), false);
        }
        return alng;
    }

    /// <summary>
    /// Reads the same array entry as ReadPoints and ComputeBounds, truncated to integers. Returns
    /// null when the key is missing or the value is not an array. Each element must be a
    /// NumericValue, or the foreach cast throws.
    /// </summary>
    internal int[] ReadIntegers()
    {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75574916)))
        {
            ObjectArray2 values = GetProperties().GetValue(StringResolver.Decode(-75574916)) as ObjectArray2;
            if (values != null)
            {
                int[] result = new int[values.GetCount()];
                int index = 0;
                foreach (NumericValue value in values)
                {
                    result[index] = value.IntValue();
                    index++;
                }

                return result;
            }
        }

        return null;
    }

    public AnnotationBorder GetBorder()
    {
        // Always rebuilds from the stored dictionary, so a border stored by SetBorder is read back
        // in its dictionary form.
        return ReadBorder();
    }

    public void SetBorder(AnnotationBorder value)
    {
        border = value;
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);
    }

    public LineEndingStyle GetStartLineEnding()
    {
        return GetLineEnding(0);
    }

    public void SetStartLineEnding(LineEndingStyle style)
    {
        // With no array yet, a new one is seeded with Square; inserting at 0 then gives [style,
        // Square], so the end stays Square. With an existing array, only the old start entry is
        // replaced.
        ObjectArray2 lineEndings = GetLineEndings();
        if (lineEndings == null)
        {
            lineEndings = new ObjectArray2();
            lineEndings.Add(new PdfName(LineEndingStyle.Square));
        }
        else
        {
            lineEndings.RemoveAt(0);
        }

        // The style goes through its enum name and back through ParseLineEnding, so any name that
        // method does not recognise is written as None.
        lineEndings.Insert(0, new PdfName(ParseLineEnding(style.ToString())));
        GetProperties().SetEntry(StringResolver.Decode(-75577386), lineEndings);
    }

    public LineEndingStyle GetEndLineEnding()
    {
        return GetLineEnding(1);
    }

    public void SetEndLineEnding(LineEndingStyle style)
    {
        // Does the same as SetStartLineEnding for index 1, so a new array becomes [Square, style].
        // An existing array is assumed to already have an element at index 1.
        ObjectArray2 lineEndings = GetLineEndings();
        if (lineEndings == null)
        {
            lineEndings = new ObjectArray2();
            lineEndings.Add(new PdfName(LineEndingStyle.Square));
        }
        else
        {
            lineEndings.RemoveAt(1);
        }

        lineEndings.Insert(1, new PdfName(ParseLineEnding(style.ToString())));
        GetProperties().SetEntry(StringResolver.Decode(-75577386), lineEndings);
    }

    private LineEndingStyle GetLineEnding(int index)
    {
        // Returns None when the array is missing or the element at the index is not a name.
        LineEndingStyle style = LineEndingStyle.None;
        ObjectArray2 lineEndings = GetLineEndings();
        if (lineEndings != null)
        {
            PdfName name = lineEndings[index] as PdfName;
            if (name != null)
            {
                style = ParseLineEnding(name.GetName());
            }
        }

        return style;
    }

    private LineEndingStyle ParseLineEnding(string name)
    {
        // Sorts by length first, then by first letter where two names share a length, and only
        // then compares the whole string. Null, an unknown length and a name that does not match
        // all leave None. For example, a six-character name starting with 'C' is compared only
        // with the Circle name.
        LineEndingStyle style = LineEndingStyle.None;
        if (name != null)
        {
            switch (name.Length)
            {
                case 4:
                    switch (name[0])
                    {
                        case 'B':
                            if (name == StringResolver.Decode(-75576205))
                            {
                                style = LineEndingStyle.Butt;
                            }

                            break;
                        case 'N':
                            if (name == StringResolver.Decode(-75522985))
                            {
                                // Gives the same result as no match, since style already starts as
                                // None.
                                style = LineEndingStyle.None;
                            }

                            break;
                    }

                    break;
                case 5:
                    if (name == StringResolver.Decode(-75637022))
                    {
                        style = LineEndingStyle.Slash;
                    }

                    break;
                case 6:
                    switch (name[0])
                    {
                        case 'S':
                            if (name == StringResolver.Decode(-75575337))
                            {
                                style = LineEndingStyle.Square;
                            }

                            break;
                        case 'C':
                            if (name == StringResolver.Decode(-75575328))
                            {
                                style = LineEndingStyle.Circle;
                            }

                            break;
                    }

                    break;
                case 7:
                    if (name == StringResolver.Decode(-75576145))
                    {
                        style = LineEndingStyle.Diamond;
                    }

                    break;
                case 9:
                    if (name == StringResolver.Decode(-75576135))
                    {
                        style = LineEndingStyle.OpenArrow;
                    }

                    break;
                case 10:
                    if (name == StringResolver.Decode(-75576225))
                    {
                        style = LineEndingStyle.ROpenArrow;
                    }

                    break;
                case 11:
                    if (name == StringResolver.Decode(-75576247))
                    {
                        style = LineEndingStyle.ClosedArrow;
                    }

                    break;
                case 12:
                    if (name == StringResolver.Decode(-75576212))
                    {
                        style = LineEndingStyle.RClosedArrow;
                    }

                    break;
            }
        }

        return style;
    }

    private ObjectArray2 GetLineEndings()
    {
        // Returns null when the key is missing or the resolved value is not an array; both setters
        // take null to mean they should start a new array.
        ObjectArray2 result = null;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75577386)))
        {
            ObjectArray2 lineEndings = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75577386))) as ObjectArray2;
            if (lineEndings != null)
            {
                result = lineEndings;
            }
        }

        return result;
    }

    private PointF[] ReadPoints()
    {
        DocumentCanvas canvas = GetOwner();
        // Runs the same steps as the start of Draw: when zfs() has entries and the selection
        // model's rwh() is true, that value is passed to zfs().rwg() before the points are read.
        if (GetOwner().zfs().GetCount() > 0)
        {
            if (canvas.GetSelectionModel().rwh())
            {
                GetOwner().zfs().rwg(canvas.GetSelectionModel().rwh());
            }
        }

        PointF[] result = null;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75574916)))
        {
            ObjectArray2 values = GetProperties().GetValue(StringResolver.Decode(-75574916)) as ObjectArray2;
            if (values != null)
            {
                float[] coordinates = new float[values.GetCount()];
                int index = 0;
                foreach (NumericValue value in values)
                {
                    coordinates[index] = value.FloatValue();
                    index++;
                }

                // Each point takes two array elements, so an array of 4 numbers gives 2 points.
                result = new PointF[coordinates.Length / 2];
                int pointIndex = 0;
                for (int i = 0, count = coordinates.Length; i < count; i += 2)
                {
                    float height = GetOwner().__n2233a72ebfd72adeb1235ea9().Height;
                    // When locked or zfs().rwh() is true, y is flipped against the owner's height:
                    // y 100 on a height of 792 becomes 692. Otherwise y is only negated and
                    // becomes -100.
                    if (IsLocked() || GetOwner().zfs().rwh())
                    {
                        result[pointIndex] = new PointF(coordinates[i], height - coordinates[checked(i + 1)]);
                    }
                    else
                    {
                        result[pointIndex] = new PointF(coordinates[i], -coordinates[checked(i + 1)]);
                    }

                    pointIndex++;
                }
            }
        }

        return result;
    }

    private void ComputeBounds()
    {
        // Elements at even positions are x values and those at odd positions are y values. Each
        // list is sorted on its own, so the box does not depend on the order of the points.
        List<int> xValues = new List<int>();
        List<int> yValues = new List<int>();
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75574916)))
        {
            ObjectArray2 values = GetProperties().GetValue(StringResolver.Decode(-75574916)) as ObjectArray2;
            if (values != null)
            {
                int[] coordinates = new int[values.GetCount()];
                int index = 0;
                foreach (NumericValue value in values)
                {
                    coordinates[index] = value.IntValue();
                    index++;
                }

                int i = 0;
                checked
                {
                    for (int count = coordinates.Length; i < count; i++)
                    {
                        if (i % 2 == 0)
                        {
                            xValues.Add(coordinates[i]);
                        }
                        else
                        {
                            yValues.Add(coordinates[i]);
                        }
                    }
                }
            }
        }

        xValues.Sort();
        yValues.Sort();
        // The box runs from the smallest to the largest value on each axis. For the array (10, 20,
        // 50, 5), x is {10, 50} and y is {5, 20}, which gives X 10, Y 5, width 40 and height 15.
        // At least one pair must be present for the [0] lookups.
        __n7baff8b3f8efde746a3d1825(new RectangleF(xValues[0], yValues[0], checked(xValues[xValues.Count - 1] - xValues[0]), checked(yValues[yValues.Count - 1] - yValues[0])));
    }

    private AnnotationBorder ReadBorder()
    {
        // Starts from AnnotationBorder's defaults and changes width, style and dash only for the
        // keys found in the stored border dictionary.
        AnnotationBorder result = new AnnotationBorder();
        checked
        {
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
            {
                PropertyBag3 borderDictionary = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;

                if (borderDictionary.ContainsKey2(StringResolver.Decode(-75685414)))
                {
                    result.SetWidth(((NumericValue)borderDictionary.GetValue(StringResolver.Decode(-75685414))).IntValue());
                }

                if (borderDictionary.ContainsKey2(StringResolver.Decode(-75685778)))
                {
                    PdfName styleName = borderDictionary.GetValue(StringResolver.Decode(-75685778)) as PdfName;
                    // The stored name is mapped by ParseBorderStyle; names it does not recognise
                    // come back as Solid.
                    result.SetStyle(ParseBorderStyle(styleName.GetName().ToString()));
                }

                if (borderDictionary.ContainsKey2(StringResolver.Decode(-75684883)))
                {
                    ObjectArray2 dashArray = borderDictionary.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;
                    // The stored array is refilled with its first two values (a lone value is
                    // repeated), so a stored [3 5] stays [3 5] and the dash length is 3.
                    int dashLength = ((NumericValue)dashArray[0]).IntValue();
                    int gapLength = dashArray.GetCount() > 1 ? ((NumericValue)dashArray[1]).IntValue() : dashLength;
                    dashArray.Clear();
                    dashArray.Insert(0, new NumericValue(dashLength));
                    dashArray.Insert(1, new NumericValue(gapLength));
                    result.SetDashLength(dashLength);
                }
            }

            return result;
        }
    }

    private BorderStyle2 ParseBorderStyle(string name)
    {
        // Checks the same five names that AnnotationBorder.ToStyleName writes, so a style saved
        // there reads back unchanged. Null or any other name stays Solid.
        BorderStyle2 result = BorderStyle2.Solid;
        if (name != StringResolver.Decode(-75685778))
        {
            if (name != StringResolver.Decode(-75684883))
            {
                if (name != StringResolver.Decode(-75685317))
                {
                    if (name != StringResolver.Decode(-75685020))
                    {
                        if (name == StringResolver.Decode(-75685872))
                        {
                            result = BorderStyle2.Underline;
                        }
                    }
                    else
                    {
                        result = BorderStyle2.Inset;
                    }
                }
                else
                {
                    result = BorderStyle2.Beveled;
                }
            }
            else
            {
                result = BorderStyle2.Dashed;
            }
        }
        else
        {
            result = BorderStyle2.Solid;
        }

        return result;
    }

    /// <summary>
    /// Renders the line annotation.
    /// </summary>
    protected override void Draw()
    {
        DocumentCanvas canvas = GetOwner();
        // Same steps as at the start of ReadPoints: the selection model's rwh() value is passed to
        // zfs().rwg() when zfs() has entries.
        int selectionCount = GetOwner().zfs().GetCount();
        RenderContext savedState = null;
        if (selectionCount > 0)
        {
            if (canvas.GetSelectionModel().rwh())
            {
                GetOwner().zfs().rwg(canvas.GetSelectionModel().rwh());
            }
        }

        PointF[] points = ReadPoints();
        // The first point gets type 0 and every later point gets 1, so three points give the types
        // {0, 1, 1}.
        byte[] pointTypes = new byte[points.Length];
        pointTypes[0] = 0;
        int typeIndex = 1;
        while (typeIndex < points.Length)
        {
            pointTypes[typeIndex] = 1;
            typeIndex++;
        }

        BezierPath path = new BezierPath(points, pointTypes);
        RectangleF bounds = RectangleF.Empty;
        PageCanvas binding = GetBinding();
        // Only a dirty annotation rebuilds its geometry and appearance. The box from ComputeBounds
        // is grown by aqhh() on every side, so with a value of 2 the box (10, 5, 40, 15) becomes
        // (8, 3, 44, 19).
        if (IsDirty())
        {
            ComputeBounds();
            bounds = __ncce2382315a208291b92788f();
            float x = bounds.X - __n423304cbc5e3c86bffada9c8().aqhh();
            bounds = __ncce2382315a208291b92788f();
            float y = bounds.Y - __n423304cbc5e3c86bffada9c8().aqhh();
            bounds = __ncce2382315a208291b92788f();
            float width = bounds.Width + 2f * __n423304cbc5e3c86bffada9c8().aqhh();
            bounds = __ncce2382315a208291b92788f();
            bounds = new RectangleF(x, y, width, bounds.Height + 2f * __n423304cbc5e3c86bffada9c8().aqhh());
            // Children() is stored under the same key that the non-dirty branch later reads the
            // saved appearance from. It then gets a new form the size of the grown box, with
            // autoStart off, and that form's writer receives the new drawing.
            GetProperties().SetWrapped(StringResolver.Decode(-75574937), Children());
            if (GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
            {
                Children().alrb(new PdfPage3(bounds));
                Children().alrb().autoStart = false;
                PageCanvas appearanceCanvas = Children().alrb().GetOrCreateWriter();
                ColorStyle brush = null;
                // The brush uses StrokeColor and is left null when its alpha is 0. The pen uses
                // FillColor and is created only when aqhh() is above 0.
                if (StrokeColor().GetAlphaByte() != 0)
                {
                    brush = new ColorStyle(StrokeColor());
                }

                Pen2 pen = null;
                if (__n423304cbc5e3c86bffada9c8().aqhh() > 0f)
                {
                    pen = new Pen2(FillColor(), __n423304cbc5e3c86bffada9c8().aqhh());
                    if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
                    {
                        PropertyBag3 borderDictionary = null;
                        // The border entry may be stored directly or as a ValueReference, so both
                        // forms are resolved before its dash array is read.
                        if (GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575025))] is ValueReference)
                        {
                            borderDictionary = ((ValueReference)GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575025))]).GetValue() as PropertyBag3;
                        }
                        else
                        {
                            borderDictionary = (GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575025))] as PropertyBag3);
                        }

                        if (borderDictionary.ContainsKey2(StringResolver.Decode(-75684883)))
                        {
                            ObjectArray2 dashArray = borderDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75684883))] as ObjectArray2;
                            float[] dashPattern = new float[dashArray.GetCount()];
                            // Every stored dash value is copied into the pen's pattern, and
                            // dashPatternScaled is set before the pattern is given.
                            for (int i = 0; i < dashArray.GetCount(); i++)
                            {
                                dashPattern[i] = ((NumericValue)dashArray.GetChildren()[i]).FloatValue();
                            }

                            pen.DashStyle(DashKind.Dash);
                            pen.dashPatternScaled = true;
                            pen.DashPattern(dashPattern);
                        }
                    }
                }

                // When locked or zfs().rwh() is true, the path is painted straight onto the page,
                // through binding if there is one. Otherwise the points are refilled from the
                // coordinate pairs with y negated and painted into the new appearance form.
                if (IsLocked() || GetOwner().zfs().rwh())
                {
                    rqx(GetOwner(), this);
                    // Opacity below 1 is written inside a pushed state, which is restored right
                    // after painting so the opacity does not carry into later drawing.
                    if (Opacity() < 1f)
                    {
                        savedState = canvas.GetCurrentRecord().PushState();
                        canvas.GetCurrentRecord().WriteFontSize(Opacity());
                        if (binding != null)
                        {
                            binding.PaintPath(pen, brush, path);
                        }
                        else
                        {
                            canvas.GetCurrentRecord().PaintPath(pen, brush, path);
                        }
                        canvas.GetCurrentRecord().RestoreState(savedState);
                    }
                    else if (binding != null)
                    {
                        binding.PaintPath(pen, brush, path);
                    }
                    else
                    {
                        GetOwner().GetCurrentRecord().PaintPath(pen, brush, path);
                    }
                }
                else
                {
                    ObjectArray2 coordinates = GetProperties().GetValue(StringResolver.Decode(-75574916)) as ObjectArray2;
                    int pointIndex = 0;
                    // i moves forward twice in each pass, once in the body and once in the loop
                    // header, while pointIndex fills one slot per pass.
                    for (int i = 0; i < points.Length; i++)
                    {
                        points[pointIndex] = new PointF(((NumericValue)coordinates.GetChildren()[i]).FloatValue(), -((NumericValue)coordinates.GetChildren()[i + 1]).FloatValue());
                        i++;
                        pointIndex++;
                    }

                    path = new BezierPath(points, pointTypes);
                    if (Opacity() < 1f)
                    {
                        savedState = appearanceCanvas.PushState();
                        appearanceCanvas.WriteFontSize(Opacity());
                        appearanceCanvas.PaintPath(pen, brush, path);
                        appearanceCanvas.RestoreState(savedState);
                    }
                    else
                    {
                        appearanceCanvas.PaintPath(pen, brush, path);
                    }
                }

                // The grown box is saved back into the dictionary as a rectangle array.
                GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(bounds));
            }
        }

        // Runs only when the annotation is not dirty and is either locked or zfs().rwh() is true.
        // A dirty annotation was fully handled above.
        if (IsLocked() && !IsDirty() || (GetOwner().zfs().rwh() && !IsDirty()))
        {
            if (GetProperties().GetValue(StringResolver.Decode(-75574937)) != null)
            {
                // Both the appearance entry and its inner entry may be indirect, so each is
                // unwrapped. Drawing goes ahead only if the inner entry is a stream.
                PropertyBag3 appearance = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
                if (appearance != null)
                {
                    appearance = (DocumentWriter2.UnwrapIndirect(appearance.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3);
                    if (appearance != null)
                    {
                        PdfStream2 stream = appearance as PdfStream2;
                        if (stream != null)
                        {
                            PdfPage3 form = new PdfPage3(stream);
                            if (form != null)
                            {
                                // The state is pushed whatever the opacity, so the form is drawn
                                // and the state restored as a pair.
                                savedState = canvas.GetCurrentRecord().PushState();
                                if (Opacity() < 1f)
                                {
                                    canvas.GetCurrentRecord().WriteFontSize(Opacity());
                                }

                                bool flag = rre(appearance);
                                // Where the form is placed comes from rqx, given the annotation
                                // rectangle, the canvas, the form and the flag returned by rre.
                                RectangleF placement = rqx(__ncce2382315a208291b92788f(), canvas, form, flag);
                                if (binding != null)
                                {
                                    binding.DrawFormCore(form, placement.Location, placement.Size);
                                }
                                else
                                {
                                    GetOwner().GetCurrentRecord().DrawFormCore(form, placement.Location, placement.Size);
                                }

                                canvas.GetCurrentRecord().RestoreState(savedState);
                                rqx(GetOwner(), this);
                            }
                        }
                    }
                }
            }
            else
            {
                rqx(GetOwner(), this);
                // With no saved appearance, the path is painted directly, always with both a pen
                // and a brush. The dirty branch, by contrast, drops either one by width or alpha.
                Pen2 linePen = new Pen2(FillColor(), __n423304cbc5e3c86bffada9c8().aqhh());
                ColorStyle lineBrush = new ColorStyle(StrokeColor());
                if (Opacity() < 1f)
                {
                    savedState = canvas.GetCurrentRecord().PushState();
                    canvas.GetCurrentRecord().WriteFontSize(Opacity());
                    if (binding != null)
                    {
                        binding.PaintPath(linePen, lineBrush, path);
                    }
                    else
                    {
                        canvas.GetCurrentRecord().PaintPath(linePen, lineBrush, path);
                    }
                    canvas.GetCurrentRecord().RestoreState(savedState);
                }
                else if (binding != null)
                {
                    binding.PaintPath(linePen, lineBrush, path);
                }
                else
                {
                    GetOwner().GetCurrentRecord().PaintPath(linePen, lineBrush, path);
                }
            }

            // DrawContent runs only on this non-dirty branch, and only when the annotation is
            // visible.
            if (IsVisible())
            {
                DrawContent();
            }
        }
    }
}
