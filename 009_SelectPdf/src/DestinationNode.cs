/*
 * Wraps one bookmark dictionary as a tree node. Getters read entries from the PropertyBag3 through
 * the DocumentWriter2 context and resolve indirect values with WriteObject, while the color and
 * style setters write back into the same dictionary. Content first asks FindNamedItem for a
 * matching OutlineItem and builds a PdfDestination2 through ParseDestination only when none
 * matches. ParseDestination picks a fit routine from the name in slot 1 of the destination array
 * and stores the result with base.Content, and it skips parsing once that value is set. Neighbours
 * come from the owner's child list or, past its end, from a linked dictionary wrapped in a new
 * node.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;

/// <summary>
/// Each instance keeps only a cached named item and the object number of its own dictionary, while
/// all other state lives in the shared PropertyBag3 and the base class.
/// </summary>
internal sealed class DestinationNode : ControlNode
{
    /// <summary>
    /// Cache for Border; while FindNamedItem finds no match it stays null, so the lookup runs again
    /// on every call.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private NamedElement3 border;

    /// <summary>
    /// Object number of this node's dictionary, or -1 when it was not reached through a reference;
    /// ReadTitle falls back to it when the title is stored inline.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private long objectNumber = -1L;

    /// <summary>
    /// With no source object, objectNumber stays -1, so an inline title is read without Write2
    /// being applied.
    /// </summary>
    internal DestinationNode(PropertyBag3 properties, DocumentWriter2 context) : base(properties, context)
    {
    }

    /// <summary>
    /// source is the raw entry that pointed to properties; only a ValueReference with a key
    /// supplies an object number.
    /// </summary>
    internal DestinationNode(PropertyBag3 properties, DocumentWriter2 context, PdfObject2 source) : base(properties, context)
    {
        ValueReference reference = source as ValueReference;
        if (reference != null && reference.GetKey() != null)
            objectNumber = reference.GetKey().ith;
    }

    /// <summary>
    /// Returns null whenever a named item matches, even if the dictionary also holds a destination,
    /// so callers must look at Border in that case.
    /// </summary>
    public override PdfDestination2 Content()
    {
        PdfDestination2 destination = null;
        if (FindNamedItem() == null)
            destination = ParseDestination();
        return destination;
    }

    public override void Content(PdfDestination2 value)
    {
        base.Content(value);
    }

    public override NamedElement3 Border()
    {
        if (border == null)
            border = FindNamedItem();
        return border;
    }

    public override void Border(NamedElement3 value)
    {
        base.Border(value);
    }

    /// <summary>
    /// Matches this entry's target name against the items of GetPageLabels2 by exact,
    /// case-sensitive equality and returns the first match. It returns null when the collection is
    /// missing, no target entry exists, the target is neither a PdfName nor a TextValue, or no name
    /// is equal.
    /// </summary>
    private OutlineItem FindNamedItem()
    {
        ItemCollection9 items = (GetContext().GetDocument() as PdfDocument3).GetPageLabels2();
        OutlineItem found = null;
        PdfObject2 target = null;
        if (items != null)
        {
            // The -75685348 entry takes priority: its resolved value is treated as a dictionary,
            // and its -75684883 value is kept only if it is a TextValue, otherwise target stays
            // null.
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
            {
                PdfObject2 action = GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348)));
                if ((action as PropertyBag3).ContainsKey2(StringResolver.Decode(-75684883)))
                    target = (action as PropertyBag3).GetValue(StringResolver.Decode(-75684883)) as TextValue;
            }
            else if (GetProperties().ContainsKey2(StringResolver.Decode(-75576531)))
            {
                // Otherwise the resolved -75576531 value is used as it is, so a PdfName is also
                // accepted on this path.
                target = GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75576531)));
            }

            if (target != null)
            {
                PdfName name = target as PdfName;
                TextValue text = target as TextValue;
                string key = null;
                if (name != null)
                    key = name.GetName();
                else if (text != null)
                    key = text.acky();

                if (key != null)
                {
                    // Linear scan; when names are duplicated, the earliest index wins.
                    for (int index = 0; index < items.GetCount(); index++)
                    {
                        OutlineItem item = items[index] as OutlineItem;
                        if (item != null && item.Name().Equals(key))
                        {
                            found = item;
                            break;
                        }
                    }
                }
            }
        }
        return found;
    }

    public override string Label()
    {
        return ReadTitle();
    }

    public override void Label(string value)
    {
        base.Label(value);
    }

    public override DeviceColor Fill()
    {
        return ReadColor();
    }

    public override void Fill(DeviceColor value)
    {
        WriteColor(value);
    }

    public override AlignmentMode Alignment()
    {
        return ReadStyle();
    }

    public override void Alignment(AlignmentMode value)
    {
        WriteStyle(value);
    }

    internal override ControlNode NextSibling()
    {
        return FindNext();
    }

    internal override void NextSibling(ControlNode value)
    {
        base.NextSibling(value);
    }

    internal override ControlNode PreviousSibling()
    {
        return FindPrevious();
    }

    internal override void PreviousSibling(ControlNode value)
    {
        base.PreviousSibling(value);
    }

    internal override TreeItemCollection Owner()
    {
        return base.Owner();
    }

    /// <summary>
    /// An empty child list triggers LinkAncestors, and the same list object is still the one
    /// returned.
    /// </summary>
    public override List<TreeItemCollection> GetChildren()
    {
        List<TreeItemCollection> children = base.GetChildren();
        if (children.Count == 0)
            LinkAncestors();
        return children;
    }

    /// <summary>
    /// Applies Write2 to the title before reading its text when the title is a TextValue, an object
    /// number is known and the context has an encryptor. The number comes from the entry's own
    /// reference if it has one, else from objectNumber, so an inline title uses the parent
    /// dictionary's number. Returns an empty string when the entry is missing or is not a
    /// TextValue.
    /// </summary>
    private string ReadTitle()
    {
        string result = string.Empty;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75526413)))
        {
            PdfObject2 entry = GetProperties().GetValue(StringResolver.Decode(-75526413));
            TextValue title = GetContext().WriteObject(entry) as TextValue;
            if (title != null)
            {
                long number = objectNumber;
                ValueReference reference = entry as ValueReference;
                if (reference != null && reference.GetKey() != null)
                    number = reference.GetKey().ith;
                if (number >= 0L && GetContext().GetContext() != null && GetContext().GetEncryptor() != null)
                    title.Write2(GetContext().GetEncryptor(), number);
                result = title.acky();
            }
        }
        return result;
    }

    /// <summary>
    /// Defaults to black (0,0,0) when the -75684922 entry is absent; otherwise the first three
    /// array items are read as floats in the order red, green, blue.
    /// </summary>
    private DeviceColor ReadColor()
    {
        DeviceColor color = new DeviceColor((byte)0, (byte)0, (byte)0);
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75684922)))
        {
            ObjectArray2 components = GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75684922))) as ObjectArray2;
            float red = (components[0] as NumericValue).FloatValue();
            float green = (components[1] as NumericValue).FloatValue();
            float blue = (components[2] as NumericValue).FloatValue();
            color = new DeviceColor(red, green, blue);
        }
        return color;
    }

    /// <summary>
    /// Starts from AlignmentMode.Regular and ORs in the integer stored under -75684969, so every
    /// bit of that number survives, even bits that match no defined member.
    /// </summary>
    private AlignmentMode ReadStyle()
    {
        AlignmentMode style = AlignmentMode.Regular;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75684969)))
        {
            int flags = (GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75684969))) as NumericValue).IntValue();
            style = (AlignmentMode)((int)style | flags);
        }
        return style;
    }

    /// <summary>
    /// Looks in the owner's child list first. For example, at index 2 of three children the next
    /// index is 3, which is out of range, so the -75574824 entry is followed instead and wrapped in
    /// a new DestinationNode with its reference as source. Returns null when neither case applies.
    /// </summary>
    private ControlNode FindNext()
    {
        ControlNode next = null;
        int index = Owner().GetChildren().IndexOf(this);
        index++;
        if (index < Owner().GetChildren().Count)
        {
            next = Owner().GetChildren()[index] as ControlNode;
        }
        else if (GetProperties().ContainsKey2(StringResolver.Decode(-75574824)))
        {
            next = new DestinationNode(
                GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75574824))) as PropertyBag3,
                GetContext(),
                GetProperties().GetValue(StringResolver.Decode(-75574824)));
        }
        return next;
    }

    /// <summary>
    /// Steps back one place in the owner's child list; at index 0 the step gives -1, so the
    /// -75618658 entry is followed instead. A linked entry gets a new node on every call, so two
    /// calls never return the same instance for it.
    /// </summary>
    private ControlNode FindPrevious()
    {
        ControlNode previous = null;
        int index = Owner().GetChildren().IndexOf(this);
        index--;
        if (index >= 0)
        {
            previous = Owner().GetChildren()[index] as ControlNode;
        }
        else if (GetProperties().ContainsKey2(StringResolver.Decode(-75618658)))
        {
            previous = new DestinationNode(
                GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75618658))) as PropertyBag3,
                GetContext(),
                GetProperties().GetValue(StringResolver.Decode(-75618658)));
        }
        return previous;
    }

    /// <summary>
    /// Stores the normalized red, green and blue channels as a three-number array, replacing any
    /// existing entry.
    /// </summary>
    private void WriteColor(DeviceColor color)
    {
        ObjectArray2 components = new ObjectArray2(new float[] { color.GetRedNormalized(), color.GetGreenNormalized(), color.GetBlueNormalized() });
        GetProperties().SetEntry(StringResolver.Decode(-75684922), components);
    }

    /// <summary>
    /// Stores the new flags in place of the ones already stored, so style bits can be added or
    /// cleared.
    /// </summary>
    private void WriteStyle(AlignmentMode style)
    {
        int flags = 0;
        flags |= (int)style;
        GetProperties().SetInt(StringResolver.Decode(-75684969), flags);
    }

    /// <summary>
    /// Fills base.Content only while it is still null, by one of two routes: the -75576531 entry,
    /// or else the -75684883 value of the -75685348 entry. A PdfName or TextValue target is
    /// replaced by the array that advu returns from the document. The first array item gives the
    /// page, either as a reference resolved through mqq or as a number used as an index into
    /// GetPages. When neither route applies, the value already stored, or null, is returned.
    /// </summary>
    private PdfDestination2 ParseDestination()
    {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75576531)) && base.Content() == null)
        {
            PdfObject2 target = GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75576531)));
            ObjectArray2 array = target as ObjectArray2;
            PdfName name = target as PdfName;
            TextValue text = target as TextValue;
            PdfDocument3 document = GetContext().GetDocument() as PdfDocument3;
            if (document != null)
            {
                if (name != null)
                    array = document.advu(name);
                else if (text != null)
                    array = document.advu(text);
            }

            if (array != null)
            {
                ValueReference pageReference = array[0] as ValueReference;
                DocumentCanvas page = null;
                // A numeric page index supports only the -75577168 fit or no fit name; with no
                // name a known page gets fit-to-page, and any other name leaves Content unset.
                if (pageReference == null && array[0] is NumericValue)
                {
                    NumericValue pageIndex = array[0] as NumericValue;
                    if (pageIndex.IntValue() >= 0)
                    {
                        if (document != null)
                            page = document.GetPages()[pageIndex.IntValue()];

                        PdfName fit = GetName(array, 1);
                        if (fit != null)
                        {
                            if (fit.GetName() == StringResolver.Decode(-75577168))
                                SetLocation(page, array, true);
                        }
                        else if (page != null)
                        {
                            SetFitToPage(page);
                        }
                    }
                }

                // Pages given by reference reach ApplyReferencedFit even when the page lookup
                // fails, so the fit routines must cope with a null page.
                if (pageReference != null)
                {
                    PropertyBag3 pageDictionary = GetContext().WriteObject(pageReference) as PropertyBag3;
                    if (document != null && pageDictionary != null)
                        page = document.GetPages().mqq(pageDictionary);
                    ApplyReferencedFit(page, array);
                }
            }
        }
        else if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)) && base.Content() == null)
        {
            PdfObject2 target = GetContext().WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348)));
            PropertyBag3 action = target as PropertyBag3;
            // When the resolved value is a dictionary, its -75684883 value is taken, and a
            // reference is dereferenced once before the value is tested as an array or a name.
            if (action != null)
                target = action.GetValue(StringResolver.Decode(-75684883));
            if (target is ValueReference)
                target = (target as ValueReference).GetValue();

            ObjectArray2 array = target as ObjectArray2;
            PdfName name = target as PdfName;
            TextValue text = target as TextValue;
            PdfDocument3 document = GetContext().GetDocument() as PdfDocument3;
            if (document != null)
            {
                if (name != null)
                    array = document.advu(name);
                else if (text != null)
                    array = document.advu(text);
            }

            if (array != null)
            {
                ValueReference pageReference = array[0] as ValueReference;
                DocumentCanvas page = null;
                if (pageReference != null)
                {
                    PropertyBag3 pageDictionary = GetContext().WriteObject(pageReference) as PropertyBag3;
                    if (pageDictionary != null && document != null)
                        page = document.GetPages().mqq(pageDictionary);
                }
                // Unlike the first route, a first item that is not a reference leaves page null
                // here.
                ApplyActionFit(page, array);
            }
        }
        return base.Content();
    }

    /// <summary>
    /// Chooses a fit routine from the name in slot 1: no name gives fit-to-page for a known page,
    /// -75577168 a located view with rotation handling, -75577276 a rectangle, -75578762 or
    /// -75577261 a horizontal fit, and -75577266 fit-to-page. Any other name leaves Content
    /// unchanged.
    /// </summary>
    private void ApplyReferencedFit(DocumentCanvas page, ObjectArray2 array)
    {
        PdfName fit = GetName(array, 1);
        if (fit == null)
        {
            if (page != null)
                SetFitToPage(page);
        }
        else if (fit.GetName() == StringResolver.Decode(-75577168))
        {
            SetLocation(page, array, true);
        }
        else if (fit.GetName() == StringResolver.Decode(-75577276))
        {
            SetRectangleFit(page, array);
        }
        else if (fit.GetName() == StringResolver.Decode(-75578762) || fit.GetName() == StringResolver.Decode(-75577261))
        {
            SetHorizontalFit(page, array);
        }
        else if (page != null && fit.GetName() == StringResolver.Decode(-75577266))
        {
            SetFitToPage(page);
        }
    }

    /// <summary>
    /// Same dispatch as ApplyReferencedFit but without the rectangle case, and the located view is
    /// built with no rotation adjustment.
    /// </summary>
    private void ApplyActionFit(DocumentCanvas page, ObjectArray2 array)
    {
        PdfName fit = GetName(array, 1);
        if (fit == null)
        {
            if (page != null)
                SetFitToPage(page);
        }
        else if (fit.GetName() == StringResolver.Decode(-75578762) || fit.GetName() == StringResolver.Decode(-75577261))
        {
            SetHorizontalFit(page, array);
        }
        else if (fit.GetName() == StringResolver.Decode(-75577168))
        {
            SetLocation(page, array, false);
        }
        else if (page != null && fit.GetName() == StringResolver.Decode(-75577266))
        {
            SetFitToPage(page);
        }
    }

    /// <summary>
    /// Replaces any stored destination with one that shows the whole page.
    /// </summary>
    private void SetFitToPage(DocumentCanvas page)
    {
        base.Content(new PdfDestination2(page));
        base.Content().DestinationKind(DestinationFit.FitToPage);
    }

    /// <summary>
    /// Reads left, top and zoom from slots 2 to 4 and measures y down from the Height; for example,
    /// Height 792 and top 700 give y = 92. With adjustForRotation on a rotated PageElement, y comes
    /// from GetRotatedTop instead. A missing coordinate becomes 0 and a missing zoom skips Scale,
    /// and if any of the three is missing the destination is disabled.
    /// </summary>
    private void SetLocation(DocumentCanvas page, ObjectArray2 array, bool adjustForRotation)
    {
        NumericValue left = GetNumber(array, 2);
        NumericValue top = GetNumber(array, 3);
        NumericValue zoom = GetNumber(array, 4);
        if (page == null)
            return;

        float y = top != null ? page.__n2233a72ebfd72adeb1235ea9().Height - top.FloatValue() : 0f;
        float x = left == null ? 0f : left.FloatValue();
        if (adjustForRotation && page is PageElement && page.GetRotation() != RotationAngle.RotateAngle0)
            y = GetRotatedTop(page, top, left);

        base.Content(new PdfDestination2(page, new PointF(x, y)));
        if (zoom != null)
            base.Content().Scale(zoom.FloatValue());
        if (left == null || top == null || zoom == null)
            base.Content().Enabled(false);
    }

    /// <summary>
    /// Numbers missing from slots 2 to 5 default to 0 and go to the RectangleF constructor in array
    /// order: left, bottom, right, top.
    /// </summary>
    private void SetRectangleFit(DocumentCanvas page, ObjectArray2 array)
    {
        NumericValue left = GetNumber(array, 2);
        NumericValue bottom = GetNumber(array, 3);
        NumericValue right = GetNumber(array, 4);
        NumericValue top = GetNumber(array, 5);
        if (page == null)
            return;

        left = left ?? new NumericValue(0);
        bottom = bottom ?? new NumericValue(0);
        right = right ?? new NumericValue(0);
        top = top ?? new NumericValue(0);
        base.Content(new PdfDestination2(page, new RectangleF(left.FloatValue(), bottom.FloatValue(), right.FloatValue(), top.FloatValue())));
        base.Content().DestinationKind(DestinationFit.FitR);
    }

    /// <summary>
    /// Reads only slot 2. x is always 0 and y is flipped against the Height as in SetLocation, and
    /// a missing top gives 0 and a disabled destination.
    /// </summary>
    private void SetHorizontalFit(DocumentCanvas page, ObjectArray2 array)
    {
        NumericValue top = GetNumber(array, 2);
        if (page == null)
            return;

        float y = top != null ? page.__n2233a72ebfd72adeb1235ea9().Height - top.FloatValue() : 0f;
        base.Content(new PdfDestination2(page, new PointF(0f, y)));
        base.Content().DestinationKind(DestinationFit.FitH);
        if (top == null)
            base.Content().Enabled(false);
    }

    /// <summary>
    /// Returns null when the index is past the end or the item is not a NumericValue; for example,
    /// a three-item array asked for index 4 gives null.
    /// </summary>
    private static NumericValue GetNumber(ObjectArray2 array, int index)
    {
        return array.GetCount() > index ? array[index] as NumericValue : null;
    }

    private static PdfName GetName(ObjectArray2 array, int index)
    {
        return array.GetCount() > index ? array[index] as PdfName : null;
    }

    /// <summary>
    /// Picks y by rotation: the left value at 90, the raw top at 180, and Width minus left at 270,
    /// so Width 612 and left 100 give 512. A missing top, or a missing left where it is used, gives
    /// 0, as does any other rotation.
    /// </summary>
    private float GetRotatedTop(DocumentCanvas page, NumericValue top, NumericValue left)
    {
        float result = 0f;
        if (page.GetRotation() == RotationAngle.RotateAngle90)
            result = top == null || left == null ? 0f : left.FloatValue();
        else if (page.GetRotation() == RotationAngle.RotateAngle180)
            result = top == null ? 0f : top.FloatValue();
        else if (page.GetRotation() == RotationAngle.RotateAngle270)
            result = top == null || left == null ? 0f : page.__n2233a72ebfd72adeb1235ea9().Width - left.FloatValue();
        return result;
    }
}
