/*
 * Supports choice form fields whose appearance is drawn by the library. SelectionPathResolver
 * finds where the current field or page sits in its parent's kids array and formats that position
 * as an index string. DeferredResolver passes level and metadata requests to a
 * DefiniteLengthStream, using the flag and offset it stored at construction. ContainerElement
 * wraps a choice field dictionary and keeps one CloneableNode2 per kid widget, so the items stay
 * parallel to the PathPoints array. It redraws appearance streams with the selected text and
 * shrinks the font until that text fits. InvariantParser reads numbers with the invariant culture,
 * falls back to a regex-based scaled parse, and reads XML dates with a fixed default for blank
 * input.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Net.Mail;
using System.IO.Compression;
using System.Drawing;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Xml;
using System.Reflection;
using System.Windows.Forms;


/// <summary>
/// Produces a 1-based position string, formatted by GetMode(), for the current target among its
/// parent's kids. The result stays null when no kid matches or the target is neither a PdfPage4 nor
/// a PageElement.
/// </summary>
internal sealed class SelectionPathResolver : NumericModeBase
{
    /// <summary>
    /// This method returns "String Index" of a field. Used when Listing-Item-Index is required.
    /// </summary>
    /// <param name="field"></param>
    /// <returns></returns>
    protected internal override string GetText(PageCanvas field)
    {
        PdfPage4 jvLocalScope = null;
        ValueReference ra_olStore = null;
        PropertyBag3 ra_aPDFArray = null;
        int __index_i;
        string sIndex = null;

        // The two branches locate the same kid in different ways: the page branch compares
        // resolved dictionaries, and the form-field branch compares reference keys.
        if (field.GetCurrentTarget() is PdfPage4)
        {
            jvLocalScope = field.GetCurrentTarget() as PdfPage4;
            // Dictionary comparison is only possible when the document's alph is a PdfDocument3;
            // otherwise the position comes from the root content's own index lookup instead of a
            // kids scan.
            if (jvLocalScope.GetDocument().alph is PdfDocument3)
            {
                // Resolves this page's own reference to a dictionary, so that each kid can be
                // resolved the same way and compared with Equals.
                ra_olStore = jvLocalScope.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as ValueReference;
                ra_aPDFArray = jvLocalScope.GetDocument().alph.apod().WriteObject((PdfObject2)ra_olStore) as PropertyBag3;
                PdfDocument3 jvAcroField = jvLocalScope.GetDocument().alph as PdfDocument3;

                PropertyBag3 raParent = jvAcroField.apoe();
                // Resolves the parent entry to a dictionary and takes its kids array, the same
                // lookup the form-field branch makes.
                ObjectArray2 aKids = (jvAcroField.apod().WriteObject(raParent.GetValue(StringResolver.Decode(-75619008))) as PropertyBag3).GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
                // The loop does not stop at a match, so if several kids compare equal the last one
                // wins; a match at position 2 yields FormatNumber(3, mode).
                for (__index_i = 0; __index_i < aKids.GetCount(); __index_i++)
                {
                    if (((aKids[__index_i] as ValueReference).GetValue() as PropertyBag3).Equals(ra_aPDFArray))
                        sIndex = NumberingFormatter.FormatNumber(__index_i + 1, GetMode());
                }
            }
            else
                sIndex = NumberingFormatter.FormatNumber(jvLocalScope.GetRootContent().myn().nhp(jvLocalScope.GetDocument()) + 1, GetMode());
        }
        else if (field.GetCurrentTarget() is PageElement)  // check form field is being processed
        {
            PageElement aViewFormField = field.GetCurrentTarget() as PageElement;
            aViewFormField.GetHost();
            PropertyBag3 raParent = aViewFormField.GetHost().apoe();
            ObjectArray2 aKids = (aViewFormField.GetDocument().WriteObject(raParent.GetValue(StringResolver.Decode(-75619008))) as PropertyBag3).GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
            // Only the ith number of the field's reference key is kept, cast to int, so kids are
            // matched by that number rather than by object identity.
            int __int_olStore = (int)(aViewFormField.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetKey().ith;
            for (__index_i = 0; __index_i < aKids.GetCount(); __index_i++)
            {
                ValueReference olKid = aKids[__index_i] as ValueReference;
                // Kids whose reference has no key are skipped rather than compared.
                if (olKid.GetKey() != null && (int)olKid.GetKey().ith == __int_olStore)
                {
                    sIndex = NumberingFormatter.FormatNumber(__index_i + 1, GetMode());
                }
            }
        }
        return sIndex;
    }
}

/// <summary>
/// Holds a flag, an offset and a stream; every member either returns a stored value or forwards the
/// stored flag and offset to the stream.
/// </summary>
internal sealed class DeferredResolver : BaseSource, IMetadataProvider
{
    private bool isCorrectScriptMode;
    private int arrayOffset;

    private DefiniteLengthStream refCalc;

    internal DeferredResolver(bool ISCorrectScriptMode, int ArrayOffset, DefiniteLengthStream refCalc)
    {
        this.isCorrectScriptMode = ISCorrectScriptMode;
        this.arrayOffset = ArrayOffset;
        this.refCalc = refCalc;
    }

    internal bool GetEnabled ()
    {
        return isCorrectScriptMode;
    }

    public int Level ()
    {
        return arrayOffset;
    }

    public IMetadataProvider Create (int index, bool readOnly)
    {
        // A writable request always goes to hsx with the stored flag and the given index; the flag
        // is checked only for read-only requests.
        if (!readOnly)
        {
            return refCalc.hsx(isCorrectScriptMode, index);
        }

        // A read-only request when the flag is false throws before the stream is touched.
        if (!isCorrectScriptMode)
        {
            throw new IOException(StringResolver.Decode(-75587492));
        }
        return refCalc.__nbf5078f9f2b72904db5a5ea1();
    }

    public EncodedValue GetMetadata ()
    {
        EncodedValue result = default(EncodedValue);
        try
        {
            EncodedValue laResult = refCalc.hsy(isCorrectScriptMode, arrayOffset);
            result = laResult;
        }
        catch (IOException message)
        {
            throw new Exception(message.Message);
        }

        return result;
    }
}

/// <summary>
/// Choice field whose items collection is indexed in step with the PathPoints array: item i
/// describes the widget at kids entry i, and Initialize, OnLoaded and CreateAttribute all rely on
/// that pairing.
/// </summary>
internal sealed class ContainerElement : ListSelectionBase
{
    private ObjectCollection choiceItems;

    internal ContainerElement(PropertyBag3 afmDict, DocumentWriter2 doc) : base(afmDict, doc)
    {
        // When there is no kids array the field starts with an empty item collection.
        ObjectArray2 arrOpt = PathPoints();
        choiceItems = new ObjectCollection();
        if (arrOpt != null)
        {
            for (int i = 0; i < arrOpt.GetCount(); i++)
            {
                PropertyBag3 o = doc.WriteObject(arrOpt[i]) as PropertyBag3;
                CloneableNode2 item = new CloneableNode2(this, i, o);
                choiceItems.AddItem(item);
            }
        }
    }

    /// <summary>
    /// Gets the selected flag.
    /// </summary>
    /// <return>True if set, false otherwise.</return>
    public bool Selected()
    {
        // The selected flag is stored as the dirty flag, so setting one sets the other.
        return IsDirty();
    }

    /// <summary>
    /// Sets the selected flag.
    /// </summary>
    /// <param name="value">
    /// Value that is to be set.
    /// </param>
    public void Selected(bool value)
    {
        SetDirty(value);
    }

    /// <summary>
    /// Returns true only when the form-level entry under the decoded key exists and parses to zero,
    /// and then either the field has no kids and its own entry is absent or zero, or some kid lacks
    /// the entry or has it at zero.
    /// </summary>
    internal bool NeedsRefresh ()
    {
        bool result = false;
        PdfDocument3 aCTField = this.Resolver().GetDocument() as PdfDocument3;
        if (aCTField != null && aCTField.GetAcroForm() != null)
        {
            // Without the form-level entry the method returns false without inspecting the field.
            if (aCTField.GetAcroForm().GetProperties().ContainsKey2(StringResolver.Decode(-75519733)))
            {
                TextValue WandF = aCTField.GetAcroForm().GetProperties().GetEntries()[new dgj(StringResolver.Decode(-75519733))] as TextValue;
                float v = 0f;
                if (WandF == null)
                    return result;

                // A non-zero form-level value ends the check with false.
                this.ParseFontSize(WandF.acky(), out v);
                if (v != 0f)
                    return result;

                if (GetProperties().ContainsKey2(StringResolver.Decode(-75619268)))
                {
                    bool refListFFalsetoDisplayAll = false;
                    ObjectArray2 arrOpt = GetProperties().GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
                    PropertyBag3 ra_DefaultAp = null;

                    // A field-level entry that parses to zero allows the kid scan even though the
                    // entry is present.
                    if (GetProperties().ContainsKey2(StringResolver.Decode(-75519733)))
                    {
                        TextValue fieldFlags = GetProperties().GetEntries()[new dgj(StringResolver.Decode(-75519733))] as TextValue;
                        v = 0f;
                        if (fieldFlags != null)
                            this.ParseFontSize(fieldFlags.acky(), out v);
                        if (v == 0f)
                            refListFFalsetoDisplayAll = true;
                    }

                    // A non-zero field-level entry, or a missing kids array, ends the check with
                    // false.
                    if (arrOpt == null || (!refListFFalsetoDisplayAll && GetProperties().ContainsKey2(StringResolver.Decode(-75519733))))
                        return result;


                    // Each option is tested independently; once result is true no later option
                    // sets it back to false.
                    foreach (ValueReference item in arrOpt.GetChildren()) // Iterate through all available options
                    {
                        ra_DefaultAp = (item != null) ? item.GetValue() as PropertyBag3 : null;
                        if (ra_DefaultAp == null)
                            continue;

                        if (ra_DefaultAp.ContainsKey2(StringResolver.Decode(-75519733)) == false)
                        {
                            result = true;
                        }
                        else
                        {
                            TextValue Ff = ra_DefaultAp.GetEntries()[new dgj(StringResolver.Decode(-75519733))] as TextValue;
                            float val = 0f;
                            if (Ff != null)
                                this.ParseFontSize(Ff.acky(), out val);

                            if (val == 0f)
                                result = true;
                        }
                    }
                }
                else
                {
                    // Without a kids array the field's own entry decides, using the same rule as
                    // for each option.
                    if (GetProperties().ContainsKey2(StringResolver.Decode(-75519733)) == false)
                    {
                        result = true;
                    }
                    else
                    {
                        TextValue Ff = GetProperties().GetEntries()[new dgj(StringResolver.Decode(-75519733))] as TextValue;
                        float val = 0f;
                        if (Ff != null)
                            this.ParseFontSize(Ff.acky(), out val);

                        if (val == 0f)
                            result = true;
                    }
                }
            }
        }
        return result;
    }

    /// <summary>
    /// Returns whether the edit flag is set
    /// </summary>
    /// <returns>
    /// Returns <b>true</b> if the edit flag is set
    /// </returns>
    public bool HasEditFlag()
    {
        // Tests the Edit bit of the export flags; other bits do not affect the result.
        int sort = (int)ControlStyle.Edit;
        return (sort & (int)GetExportFlags()) != 0;
    }

    /// <summary>
    /// This method sets the edit flag
    /// </summary>
    /// <param name="value">true to set the edit flag</param>
    public void SetEdit(bool value)
    {
        // Setting ORs the Edit bit in and clearing masks it out, so the other flag bits are kept
        // either way.
        if (value)
        {
            SetExportFlags(GetExportFlags() | ControlStyle.Edit);
            return;
        }
        SetExportFlags(GetExportFlags() & ~ControlStyle.Edit);
    }

    /// <summary>
    /// Gets an array of items for this choice field.
    /// </summary>
    public ObjectCollection Children()
    {
        return choiceItems;
    }

    internal void SetChildren(ObjectCollection value)
    {
        choiceItems = value;
    }

    /// <summary>
    /// Gets the zero-based index in the items of a combo box field of the selected item.
    /// </summary>
    public int FirstValue()
    {
        // Returns the first entry of LoadSelectedIndices; callers in this class treat -1 as no
        // selection.
        return LoadSelectedIndices()[0];
    }

    public void SetFirstValue(int value)
    {
        // Replaces any existing multi-selection with this single index.
        ApplySelectedIndices(new int[1] { value });
    }

    /// <summary>
    /// gets the label of the selected item in the combobox
    /// </summary>
    /// <returns>
    /// selected label on combobox
    /// </returns>
    public string Text()
    {
        // Returns null rather than an empty string when no value is selected.
        string[] options = LoadSelectedValues();
        if (options.Length == 0)
            return null;
        return options[0];
    }

    /// <summary>
    /// This method sets the selected label
    /// </summary>
    /// <param name="value">label to set</param>
    public void SetText (string value)
    {
        // Replaces the whole selection with this single value.
        ApplySelectedValues(new string[1] { value });
    }

    /// <summary>
    /// Calculates content from appearance stream: custom app
    /// </summary>
    internal override void Initialize ()
    {
        // The base class initializes first. The text is the selected item's name, or else the
        // field's value under the decoded key, read directly or by unwrapping an indirect
        // reference, or else empty.
        base.Initialize();
        ElementProxy item;
        string text = String.Empty;
        PdfPage3 apSO;
        RectangleF abSo = Bounds();
        // Zeroing the location makes the appearance draw in its own coordinate space rather than
        // at the field's page position.
        abSo.Location = PointF.Empty;
        text = string.Empty;
        if (FirstValue() != -1)
        {
            text = BuildSelectedItems()[0].GetName();
        }
        else if (GetProperties().ContainsKey2(StringResolver.Decode(-75564225)))
        {
            if (GetProperties().GetValue(StringResolver.Decode(-75564225)) is TextValue)
                text = (GetProperties().GetValue(StringResolver.Decode(-75564225)) as TextValue).acky();
            else
                text = (DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75564225))) as TextValue).acky();
        }
        apSO = new PdfPage3(abSo.Size);
        ObjectArray2 kidsArr = PathPoints();
        // With more than one kid, each widget gets its own appearance sized to that widget; with
        // one kid or none, the single widget's current record is drawn directly.
        if (kidsArr != null && kidsArr.GetCount() > 1)
        {
            for (int i = 0; i < kidsArr.GetCount(); i++)
            {
                item = Children()[i];
                apSO = new PdfPage3(item.GetSize());
                abSo = item.GetBounds();
                abSo.Location = PointF.Empty;
                // The frame and text are drawn by TextContent first; aonl then receives the same
                // text together with the item's region, transform and local bounds.
                TextContent(apSO.GetOrCreateWriter(), item);
                apSO.GetOrCreateWriter().aonl(text, item.GetRegion(), item.GetTransform(), abSo, item.GetObjectValue());
                // The finished appearance is placed at the item's page location only when the item
                // has a cached entry with a current record.
                if (item.ResolveCachedEntry() != null && item.ResolveCachedEntry().GetCurrentRecord() != null)
                    item.ResolveCachedEntry().GetCurrentRecord().DrawForm(apSO, item.GetBounds().Location);

            }
        }
        else
        {
            // single widget Annot
            TextContent(__nbd3c38190abe05eacd06bcb7().GetCurrentRecord(), null, text);
        }
    }

    /// <summary>
    /// Calculates content from appearance stream: default
    /// </summary>
    internal override void OnLoaded ()
    {
        // Pairs each kid's resolved dictionary with the item at the same index; a field without
        // kids passes its own resolved node and no item.
        base.OnLoaded();
        ObjectArray2 kidsArr = PathPoints();
        if (kidsArr != null)
        {
            for (int i = 0; i < kidsArr.GetCount(); i++)
            {
                PropertyBag3 kCRef = this.Resolver().WriteObject(kidsArr[i]) as PropertyBag3;
                TextContent(kCRef, Children()[i]);
            }
        }
        else
        {
            PropertyBag3 apS = this.ResolveNode(GetProperties(), Resolver());
            TextContent(apS, null);
        }
    }

    /// <summary>
    /// Copy new properties in a copy of this object.
    /// Useful for creating children for this Object.
    /// </summary>
    /// <param name="apS"></param>
    /// <param name="pParentKid"></param>
    internal PropertyNode CreateChild(PropertyBag3 apS, PdfPage4 pParentKid)
    {
        // The child is built on the writer of the parent page's document, owned by that page,
        // named with this field's full path, and given a copy of this field's context dictionary.
        DocumentWriter2 doc = pParentKid.GetDocument().alpt().apod();
        ContainerElement newFF = new ContainerElement(apS, doc);
        newFF.SetOwner(pParentKid as DocumentCanvas);
        newFF.SetName2(this.BuildPath());
        newFF.Context().rqx(Context().rqw().CreateCopy(doc) as PropertyBag3);

        return newFF;
    }

    /// <summary>
    /// Returns a deep copy of this object.
    /// </summary>
    /// <returns></returns>
    internal PdfAnnotation Clone ()
    {
        // MemberwiseClone shares reference fields, so the properties, the context dictionary and
        // the item collection are replaced. Without this, changes to the clone would reach this
        // field.
        ContainerElement refFF = MemberwiseClone() as ContainerElement;
        refFF.SetProperties(GetProperties().CreateCopy(Resolver()) as PropertyBag3);

        refFF.Context().rqx(Context().rqw().CreateCopy(Resolver()) as PropertyBag3);
        refFF.SetChildren(new ObjectCollection());

        // The new items point at the clone as their owner but keep the same source dictionaries
        // that GetSource returns here.
        for (int index = 0; index < Children().GetCount(); index++)
        {
            CloneableNode2 optItem = new CloneableNode2(refFF, index, Children()[index].GetSource());
            refFF.Children().AddItem(optItem);
        }

        return refFF;
    }

    /// <summary>
    /// Update the widget and the field dictionary with the new field item.
    /// </summary>
    /// <param name="apS"></param>
    internal override ElementProxy CreateAttribute (PropertyBag3 apS)
    {
        // The new item's index is the current item count, which keeps it aligned with the position
        // where its reference is appended to the kids array below.
        base.CreateAttribute(apS);

        CloneableNode2 aw = new CloneableNode2(this,
                        choiceItems.GetCount(),
                        apS);

        choiceItems.AddItem(aw);
        // A field without a kids array gets an empty one before the first widget reference is
        // added.
        if (PathPoints() == null)
            GetProperties()[StringResolver.Decode(-75619268)] = new ObjectArray2();

        PathPoints().Add(new ValueReference(apS));

        return aw;
    }

    /// <summary>
    /// Calculation content from the appearance stream for Text Content
    /// </summary>
    /// <param name="apS">
    /// Appearance Stream Object
    /// </param>
    /// <param name="optItem">
    /// Selected Item in the combobox
    /// </param>
    private void TextContent(PropertyBag3 apS, ElementProxy optItem)
    {
        // An existing appearance dictionary is rebuilt only when the parent is not already marked
        // for refresh. Its entry under the inner key is replaced by a fresh drawing at the field's
        // size, and the dictionary is written back.
        if (apS != null && apS.ContainsKey2(StringResolver.Decode(-75574937)) && !Parent().GetShouldRefresh())
        {
            PropertyBag3 apDict = this.Resolver().WriteObject(apS.GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;

            if (apDict != null && apDict.ContainsKey2(StringResolver.Decode(-75685673)))
            {
                PdfPage3 asoN = new PdfPage3(Bounds().Size);
                TextContent(asoN.GetOrCreateWriter(), optItem);

                apDict.Remove(StringResolver.Decode(-75685673));
                apDict.SetEntry(StringResolver.Decode(-75685673), new ValueReference(asoN));
                apS.SetEntry(StringResolver.Decode(-75574937), apDict);
            }

            return;
        }
        else if (__n5230b0ab818c1e4beeb5a503().IsLoaded() || IsReadOnly())
            __n5230b0ab818c1e4beeb5a503().SetIsInitialized(true);
        else if (__n5230b0ab818c1e4beeb5a503().GetIsInitialized())
            __n5230b0ab818c1e4beeb5a503().SetShouldRefresh(true);
    }

    private void TextContent(PageCanvas graphContext, ElementProxy optItem)
    {
        PdfAnnotation.FromAnnotation ft;
        CreateSnapshot(out ft, optItem);
        // Zeroing the snapshot's location draws relative to the appearance origin; the overload
        // that takes a text does not do this.
        ft.aada.Location = PointF.Empty;

        RenderState2 tsh;
        tsh = new RenderState2(ft.aada, ft.aade, ft.ForegroundColor, ft.OutlineShape, ft.BorderStyle,
            ft.aadd, ft.ShadowColor, ft.Rotation);

        string SelText = null;
        // Selected text is taken only when saving is not allowed. The selected item's name comes
        // first; otherwise the field value under the decoded key is used.
        if (FirstValue() != -1 && !GetAllowsSave())
        {
            SelText = BuildSelectedItems()[0].GetName();
        }
        else if (GetProperties().ContainsKey2(StringResolver.Decode(-75564225)) && !GetAllowsSave())
        {
            TextValue Val = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75564225))) as TextValue;
            if (Val != null)
                SelText = Val.acky();
        }

        // With no selected items the current Text() is drawn, with an empty string if it is null.
        // With a selection and usable text that text is drawn. Otherwise only the frame is drawn,
        // with no text.
        if (BuildSelectedItems().GetCount() == 0)
        {
            string W = Text();
            BorderPainter.DrawContentFrame(graphContext, tsh,
                (W != null) ? W : string.Empty,
                ft.Font, ft.aadi);
        }
        else if (SelText != null && !GetAllowsSave())
        {
            BorderPainter.DrawContentFrame(graphContext, tsh,
                (SelText != null) ? SelText : string.Empty,
                ft.Font, ft.aadi);
        }
        else
        {
            BorderPainter.DrawFrame(graphContext, tsh);
        }
    }

    /// <summary>
    /// Draws the caller's text without reading the selection and without zeroing the snapshot
    /// location.
    /// </summary>
    private void TextContent(PageCanvas graphContext, ElementProxy optItem, string Text)
    {
        PdfAnnotation.FromAnnotation ft;
        CreateSnapshot(out ft, optItem);

        RenderState2 tsh;
        tsh = new RenderState2(ft.aada, ft.aade, ft.ForegroundColor, ft.OutlineShape, ft.BorderStyle,
            ft.aadd, ft.ShadowColor, ft.Rotation);

        BorderPainter.DrawContentFrame(graphContext, tsh,
            Text,
            ft.Font, ft.aadi);
    }

    /// <summary>
    /// Returns the font size at which the selected text fits into the field
    /// </summary>
    /// <param name="wrContext"></param>
    /// <returns></returns>
    internal override float MeasureFontSize(Standard14Font wrContext)
    {
        // The selected names, or else the item names, are measured at 12 points. The size is then
        // scaled linearly to fill the width inside four border widths, and it is reduced further
        // when the selected text still overflows the bounds.
        MeasuredText gs;
        float result = 0;
        List<float> options = new List<float>();
        foreach (NamedItem option in BuildSelectedItems())
        {
            gs = new StandardFontMetrics(wrContext, 12f);
            float con = gs.MeasureText(option.GetName()).Width;
            options.Add(con);
        }
        float conts;
        // With nothing selected, every added width is the running maximum of the item widths
        // measured so far.
        if (BuildSelectedItems().GetCount() == 0 && GetItems().GetCount() != 0)
        {
            gs = new StandardFontMetrics(wrContext, 12f);

            conts = gs.MeasureText(GetItems()[0].GetName()).Width;
            options.Add(conts);

            for (int i = 1, count = GetItems().GetCount();
                        i < count;
                        i++)
            {
                float con2 = gs.MeasureText(GetItems()[i].GetName()).Width;
                conts = conts > con2 ? conts : con2;

                options.Add(conts);
            }
        }

        {
            if (options.Count == 0)
                return result;
            // sorting for Longest length option
            options.Sort();
            float first_Size = 0;
            float nombre = 12;

            first_Size = nombre * (Bounds().Size.Width - (4 * BorderWidth())) / options[options.Count - 1];

            if (BuildSelectedItems().GetCount() != 0)
            {
                MeasuredText gsState_Before = new StandardFontMetrics(wrContext, first_Size);

                // The check uses Text() at the scaled size, not the widest option.
                string title_string = Text();

                SizeF title_Size = gsState_Before.MeasureText(title_string);
                if (title_Size.Width > Bounds().Width ||
                                      title_Size.Height > Bounds().Height)
                {
                    float maxWidth = 0, maxHeight;
                    float Min_Basic_Size = 0.248f;
                    maxWidth = Bounds().Width - (4 * BorderWidth());
                    maxHeight = Bounds().Height - (4 * BorderWidth());

                    {
                        // Step 1: find the first size that no longer fits
                        float fnum;
                        // Integer sizes from 1 up to the field height are tried until one
                        // overflows the full width or the inner height; if none overflows, the
                        // linearly scaled size is kept.
                        for (fnum = 1; fnum <= Bounds().Height; fnum++)
                        {
                            gsState_Before.SetBaseSize(fnum);
                            SizeF title = gsState_Before.MeasureText(title_string);
                            if (title.Width > Bounds().Width ||
                                                   title.Height > maxHeight)
                            {
                                float newSize = fnum;

                                // Step 2: go down in decrements of .001
                                do
                                {
                                    // Steps down from the first failing size by 0.001, so a
                                    // failure at 9 tries 8.999, 8.998 and so on until the text
                                    // fits.
                                    newSize = newSize - 0.001f;
                                    gsState_Before.SetBaseSize(newSize);

                                    float height_string = gsState_Before.MeasureString(title_string,
                                        TextLayout());

                                    // The metrics are never set below 0.248.
                                    if (newSize < Min_Basic_Size)
                                    {
                                        gsState_Before.SetBaseSize(Min_Basic_Size);
                                        break;
                                    }

                                    title = gsState_Before.MeasureTextWithFormat(title_string, TextLayout());
                                    // The fit test compares the MeasureString result with the
                                    // width inside the borders, and the formatted height with the
                                    // height inside the borders.
                                    if (height_string < maxWidth &&
                                                            title.Height < maxHeight)
                                    {
                                        gsState_Before.SetBaseSize(newSize);
                                        break;
                                    }

                                } while (newSize > Min_Basic_Size);

                                first_Size = newSize;
                                break;
                            }

                        }
                    }
                }
            }

            result = first_Size;
        }

        return result;
    }

}

/// <summary>
/// Each integer parser first tries the type's own invariant TryParse; if that fails, ParseScaled
/// supplies a value that is cast down to the type, which drops any fraction.
/// </summary>
internal sealed class InvariantParser
{
    /// <summary>
    /// ParseScaled matches input against this pattern, and TrimValue strips these characters before
    /// the float, double and boolean parsers compare or parse.
    /// </summary>
    internal static Regex NumberPattern;
    internal static readonly char[] TrimChars;

    internal static byte ParseByte(string s)
    {
        byte result;
        // The byte and unsigned parsers allow only surrounding whitespace, so a sign makes them
        // fall back; the signed parsers use Integer style, which accepts a leading sign.
        if (byte.TryParse(s, NumberStyles.AllowLeadingWhite
            | NumberStyles.AllowTrailingWhite,
            NumberFormatInfo.InvariantInfo, out result))
            return result;
        return (byte)ParseScaled(s, byte.MaxValue);
    }

    internal static short ParseInt16(string s)
    {
        short result;
        if (short.TryParse(s, NumberStyles.Integer,
            NumberFormatInfo.InvariantInfo, out result))
            return result;
        return (short)ParseScaled(s, short.MaxValue);
    }

    internal static int ParseInt32(string s)
    {
        int result;
        if (Int32.TryParse(s, NumberStyles.Integer,
            NumberFormatInfo.InvariantInfo, out result))
            return result;
        return (int)ParseScaled(s, int.MaxValue);
    }

    internal static long ParseInt64(string s)
    {
        long result;
        if (Int64.TryParse(s, NumberStyles.Integer,
            NumberFormatInfo.InvariantInfo, out result))
            return result;
        return (long)ParseScaled(s, long.MaxValue);
    }

    [CLSCompliant(false)]
    internal static ushort ParseUInt16(string s)
    {
        ushort result;
        if (ushort.TryParse(s, NumberStyles.AllowLeadingWhite
            | NumberStyles.AllowTrailingWhite,
            NumberFormatInfo.InvariantInfo, out result))
            return result;
        return (ushort)ParseScaled(s, ushort.MaxValue);
    }

    [CLSCompliant(false)]
    internal static uint ParseUInt32(string s)
    {
        uint result;
        if (uint.TryParse(s, NumberStyles.AllowLeadingWhite
            | NumberStyles.AllowTrailingWhite,
            NumberFormatInfo.InvariantInfo, out result))
            return result;
        return (uint)ParseScaled(s, uint.MaxValue);
    }

    internal static string TrimValue(string s)
    {
        return s.Trim(TrimChars);
    }

    internal static float ParseSingle(string s)
    {
        // The trimmed text is first compared with two decoded strings that give the infinities.
        // The parse that follows allows sign, decimal point and exponent but no whitespace.
        s = TrimValue(s);
        if (s == StringResolver.Decode(-75757216))
            return float.NegativeInfinity;
        if (s == StringResolver.Decode(-75757185))
            return float.PositiveInfinity;

        float result;
        if (!float.TryParse(s, NumberStyles.AllowLeadingSign
            | NumberStyles.AllowDecimalPoint
            | NumberStyles.AllowExponent,
            NumberFormatInfo.InvariantInfo, out result))
            result = (float)ParseScaled(s, float.MaxValue);

        // A zero result from text starting with '-' is returned as negative zero, so the sign of
        // "-0" is kept.
        if (result == 0f && s.Length > 0 && s[0] == '-')
            return -0f;
        return result;
    }

    internal static double ParseDouble(string s)
    {
        s = TrimValue(s);
        if (s == StringResolver.Decode(-75757216))
            return double.NegativeInfinity;

        if (s == StringResolver.Decode(-75757185))
            return double.PositiveInfinity;

        double result;
        // Float style also allows surrounding whitespace, although the text has already been
        // trimmed.
        if (!double.TryParse(s, NumberStyles.Float,
                                 NumberFormatInfo.InvariantInfo, out result))
            result = ParseScaled(s, double.MaxValue);

        if (result == 0.0 && s.Length > 0 && s[0] == '-')
            return -0.0;
        return result;
    }

    internal static bool ParseBoolean(string s)
    {
        s = TrimValue(s);
        // Two decoded strings give true and two give false; any other text also gives true.
        if (s == StringResolver.Decode(-75684756) || s == StringResolver.Decode(-75673253))
            return true;
        if (s == StringResolver.Decode(-75684773) || s == StringResolver.Decode(-75673265))
            return false;
        return true;
    }

    /// <summary>
    /// Reads the first regex match with the invariant culture. No match or a failed parse gives 0.
    /// </summary>
    internal static double ParseScaled(string s, double def)
    {
        Match m = NumberPattern.Match(s);
        double result = 0;

        if (m.Success)
        {
            // Only values above def are reduced, by modulo. For example, with def 255 a match of
            // 300 gives 300 % 255 = 45. Negative values are returned unchanged.
            if (double.TryParse(m.Value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out result))
                if (result > def)
                    result %= def;   // Modulo max value
        }

        return result;
    }

    internal static DateTimeOffset ParseDateTimeOffset(string s)
    {
        // Null, empty or all-whitespace input gives 1 January 1900 at offset zero; any other text
        // goes to XmlConvert, which throws FormatException when the text does not parse.
        if (string.IsNullOrEmpty(s) || IsStringWhiteSpace(s))
        {
            return new DateTimeOffset(1900, 1, 1, 0, 0, 0, TimeSpan.Zero);
        }
        return XmlConvert.ToDateTimeOffset(s);
    }

    private static bool IsStringWhiteSpace(string s)
    {
        // Returns true for an empty string; callers check for null before calling.
        for (int i = 0; i < s.Length; i++)
        {
            if (!Char.IsWhiteSpace(s[i]))
                return false;
        }

        return true;
    }

    internal static DateTime ParseDateTime(string s, XmlDateTimeSerializationMode dateTimeOption)
    {
        if (string.IsNullOrEmpty(s) || IsStringWhiteSpace(s))
        {
            // Blank input gives 1 January 1900 with an unspecified kind; otherwise the
            // serialization mode controls how XmlConvert adjusts the kind.
            return new DateTime(1900, 1, 1, 0, 0, 0);
        }
        return XmlConvert.ToDateTime(s, dateTimeOption);
    }
}
