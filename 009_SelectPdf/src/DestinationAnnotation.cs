/*
 * Reads a link annotation's target and turns it into a PdfDestination2. The Dest entry is resolved
 * first, either as an explicit array or as a name or string looked up through the document; the A
 * entry is used only when Dest is absent. The array's first element picks the page, by index or by
 * a reference to a page dictionary, and its second names the view kind, whose remaining elements
 * supply coordinates. Vertical values are flipped against the page height, and a destination that
 * lacks any coordinate is kept but disabled.
 */
using System.Drawing;

/// <summary>
///dest pdf
/// </summary>
internal sealed class DestinationAnnotation:Annotation3
{
    #region consts
    #endregion

    #region members
    private DocumentWriter2 writer;
    #endregion

    #region events
    #endregion

    #region constructors
    /// <summary>
    ///fill members
    /// </summary>
    internal DestinationAnnotation(PropertyBag3 map, DocumentWriter2 sapl, RectangleF bounds)
        : base(map, sapl)
    {
        // rqx receives the same dictionary that was passed to the base constructor; the bounds
        // argument is not stored.
        rqx(map);
        writer = sapl;
    }
    public PdfDestination2 GetDestination()
    {
        return ParseDestination();
    }
    public void SetDestination(PdfDestination2 dark)
    {
        // Stores the destination under Dest. GetDestination parses the dictionary again on every
        // call, so it reflects this value rather than a cached result.
        GetProperties().SetWrapped("Dest", dark);
    }
    #endregion

    #region properties
    private PdfDestination2 ParseDestination()
    {
        PdfDestination2 mp = null;
        if (GetProperties().ContainsKey2("Dest"))
        {
            // The stored value goes through the resolver's WriteObject, and the result may be an
            // explicit array, a name or a string.
            PdfObject2 target = GetResolver().WriteObject(GetProperties().GetValue("Dest"));
            ObjectArray2 dest = target as ObjectArray2;
            PdfName nameDest = target as PdfName;
            TextValue textDest = target as TextValue;
            PdfDocument3 document = GetResolver().GetDocument() as PdfDocument3;
            // Names and strings are looked up as named destinations through document.advu. If the
            // resolver's document is not a PdfDocument3, only an explicit array is used.
            if (document != null)
            {
                if (nameDest != null)
                    dest = document.advu(nameDest);
                else if (textDest != null)
                    dest = document.advu(textDest);
            }
            if (dest != null)
            {
                ValueReference pageRef = dest[0] as ValueReference;
                DocumentCanvas page = null;
                // A number in the first slot is used directly as an index into GetPages(), as
                // opposed to a reference to a page dictionary, which is handled below.
                if (pageRef == null && dest[0] is NumericValue)
                {
                    NumericValue pageNumber = dest[0] as NumericValue;
                    page = (GetResolver().GetDocument() as PdfDocument3).GetPages()[pageNumber.IntValue()];
                    PdfName kind = dest[1] as PdfName;
                    if (kind != null)
                    {
                        if (kind.GetName() == "XYZ")
                        {
                            NumericValue left = dest[2] as NumericValue;
                            NumericValue top = dest[3] as NumericValue;
                            NumericValue zoom = dest[4] as NumericValue;
                            float y = 0;
                            // The top value is measured from the bottom of the page, so it is
                            // subtracted from the Height of what
                            // page.__n2233a72ebfd72adeb1235ea9() returns. For a height of 792 and
                            // a top of 700, y = 92.
                            if (top != null)
                                y = page.__n2233a72ebfd72adeb1235ea9().Height - top.FloatValue();
                            mp = new PdfDestination2(page, new PointF(left == null ? 0 : left.FloatValue(), y));
                            if (zoom != null)
                                mp.Scale(zoom.FloatValue());
                            // Missing left, top or zoom values still yield a destination, but one
                            // marked Enabled(false). A missing left or top becomes 0, and a
                            // missing zoom leaves the scale unset.
                            if (left == null || top == null || zoom == null)
                                mp.Enabled(false);
                        }
                    }
                    else if (page != null)
                    {
                        // With no kind name in the second slot, the page is shown fitted whole.
                        mp = new PdfDestination2(page);
                        mp.DestinationKind(DestinationFit.FitToPage);
                    }
                }
                if (pageRef != null)
                {
                    // A reference in the first slot is resolved to a page dictionary, which mqq
                    // matches against the document's pages.
                    PropertyBag3 pageDict = GetResolver().WriteObject(pageRef) as PropertyBag3;
                    page = (GetResolver().GetDocument() as PdfDocument3).GetPages().mqq(pageDict);
                    PdfName kind = dest[1] as PdfName;
                    if (kind != null && page != null && kind.GetName() == "XYZ")
                    {
                        if (kind.GetName() == "XYZ")
                        {
                            NumericValue left = dest[2] as NumericValue;
                            NumericValue top = dest[3] as NumericValue;
                            NumericValue zoom = dest[4] as NumericValue;
                            float y = 0;
                            // The same XYZ handling as in the numeric-page case: top is flipped
                            // against the page height, and any missing value disables the
                            // destination.
                            if (top != null)
                                y = page.__n2233a72ebfd72adeb1235ea9().Height - top.FloatValue();
                            mp = new PdfDestination2(page, new PointF(left == null ? 0 : left.FloatValue(), y));
                            if (zoom != null)
                                mp.Scale(zoom.FloatValue());
                            if (left == null || top == null || zoom == null)
                                mp.Enabled(false);
                        }
                    }
                    else if (page != null && kind != null && kind.GetName() == "Fit")
                    {
                        // Fit maps to FitToPage with no coordinates.
                        mp = new PdfDestination2(page);
                        mp.DestinationKind(DestinationFit.FitToPage);
                    }
                }
            }
        }
        else if (GetProperties().ContainsKey2("A") && mp == null)
        {
            // The action dictionary is resolved and its D entry is taken. A reference there is
            // followed once through GetValue, and the value then gets the same array, name or
            // string handling as Dest.
            PdfObject2 a = GetResolver().WriteObject(GetProperties().GetValue("A"));
            a = (a as PropertyBag3).GetValue("D");
            if (a is ValueReference)
                a = (a as ValueReference).GetValue();
            ObjectArray2 D = a as ObjectArray2;
            PdfName S = a as PdfName;
            TextValue Named = a as TextValue;
            PdfDocument3 document = GetResolver().GetDocument() as PdfDocument3;
            if (document != null)
            {
                if (S != null)
                    D = document.advu(S);
                else if (Named != null)
                    D = document.advu(Named);
            }
            if (D != null)
            {
                ValueReference h = D[0] as ValueReference;
                DocumentCanvas eff = null;
                // Only a reference in the first slot is accepted here. It is unwrapped with
                // DocumentWriter2.UnwrapIndirect and matched to a page, while a numeric page index
                // leaves eff null, so no destination is built.
                if (h != null)
                {
                    PropertyBag3 tt = DocumentWriter2.UnwrapIndirect(h) as PropertyBag3;
                    if (tt != null)
                        eff = (GetResolver().GetDocument() as PdfDocument3).GetPages().mqq(tt);
                }
                if (eff != null && D[1] is PdfName)
                {
                    PdfName the = D[1] as PdfName;
                    // FitH and FitBH carry only a top value in slot 2, which is flipped against
                    // the page height into y while x stays 0. For a height of 842 and a top of
                    // 800, the point is (0, 42).
                    if (the.GetName() == "FitBH" || the.GetName() == "FitH")
                    {
                        NumericValue x = D[2] as NumericValue;
                        float y = 0;
                        if (x != null)
                            y = eff.__n2233a72ebfd72adeb1235ea9().Height - x.FloatValue();
                        mp = new PdfDestination2(eff, new PointF(0, y));
                        if (x == null)
                            mp.Enabled(false);
                    }
                    else if (the.GetName() == "XYZ")
                    {
                        NumericValue x = D[2] as NumericValue;
                        NumericValue y = D[3] as NumericValue;
                        NumericValue z = D[4] as NumericValue;
                        if (eff != null)
                        {
                            float top = 0;
                            if (y != null)
                                top = eff.__n2233a72ebfd72adeb1235ea9().Height - y.FloatValue();
                            mp = new PdfDestination2(eff, new PointF(x == null ? 0 : x.FloatValue(), top));
                            if (z != null)
                                mp.Scale(z.FloatValue());

                            if (x == null || y == null || z == null)
                                mp.Enabled(false);
                        }
                    }
                    else if (the.GetName() == "FitR")
                    {
                        // FitR needs exactly six entries: the page, the kind, and four numbers in
                        // slots 2 to 5. The numbers are passed in that order as the rectangle's x,
                        // y, width and height arguments, with no flipping; any other length gives
                        // no destination.
                        if (D.GetCount() == 6)
                        {
                            NumericValue tr = D[2] as NumericValue;
                            NumericValue tw = D[3] as NumericValue;
                            NumericValue u = D[4] as NumericValue;
                            NumericValue hg = D[5] as NumericValue;
                            mp = new PdfDestination2(eff, new RectangleF(tr.FloatValue(), tw.FloatValue(), u.FloatValue(), hg.FloatValue()));
                        }
                    }
                    else if (eff != null && the.GetName() == "Fit")
                    {
                        mp = new PdfDestination2(eff);
                        mp.DestinationKind(DestinationFit.FitToPage);
                    }
                }
            }
        }
        // Null when neither entry yields a recognised target, for example when the kind name is
        // unknown or the page cannot be found.
        return mp;
    }
    #endregion
}
