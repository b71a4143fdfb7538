/*
 * Turns one page's annotation entries into a typed, editable collection and keeps the page
 * dictionary's Annots array matching it. On construction, every child dictionary of the page is
 * classified by its Subtype. For links, the action's Pos name and the Rect values also count. Each
 * entry is then built into a concrete element by one of the Create helpers and passed through
 * AddCore. AddCore and InsertCore add an indirect reference to Annots and write the array back, so
 * a missing array is created; removal and clearing go through the page's ReplaceObject. Nodes
 * linked to an annotation through its start and end collections are also registered in Annots, so
 * they stay with the page.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// Represents the collection of PDF document's pages annotations.
/// </summary>
public sealed class AnnotationList : AnnotationCollection2
{
    /// <summary>
    /// Page whose dictionary, children and document every lookup and Annots update goes through;
    /// the constructor rejects null, and SetPage can later replace it.
    /// </summary>
    private PageElement ownerPage;
    /// <summary>
    /// Changed only through SetRefreshPending; when it becomes true, form keys may be removed from
    /// the page's annotation dictionaries.
    /// </summary>
    private bool refreshPending;

    /// <summary>
    /// Represents the collection of pages that belongs to document.
    /// </summary>      
    internal AnnotationList(PageElement documentPages)
    {
        // Fails before any child is read, because every later step dereferences the page.
        if (documentPages == null)
        {
            throw new ArgumentException("documentPages collection is null!");
        }
        ownerPage = documentPages;

        // Count is read once; each child position of the page is turned into an annotation.
        // Entries whose dictionary is null, has no Subtype or has no Rect array give null and are
        // skipped.
        for (int i = 0, count = ownerPage.GetChildren().Count; i < count; i++)
        {
            ContentElement annotation = CreateAnnotation(i);

            if (annotation != null)
            {
                // Calls AddCore rather than AddItem, so TextMarkup elements do not receive the
                // page's action context here; each accepted element also gets a reference in
                // Annots unless an equal one is already there.
                AddCore(annotation);
            }
        }

        // Stores the same page that ownerPage already holds.
        SetPage(ownerPage);
    }

    /// <summary>
    /// Gets page's annotation at specified index. 
    /// </summary>
    /// <param name="index">Zero-based index of annotation to retrieve.</param>
    /// <returns>Returns annotation at specified index of pdf page's annotation collection.</returns>
    public override ContentElement this[int index]
    {
        // Rejects any index outside 0..Count-1 before touching the list; for example, with 3
        // items, index 3 throws.
        get
        {
            ContentElement temp;

            int count = GetItems().Count;

            if (index < 0 || index >= count)
            {
                throw new IndexOutOfRangeException("Index was out of range");
            }

            temp = GetItems()[index] as ContentElement;

            // Rebinds the element to this page on every read: a serializable node gets the page as
            // owner, and any other element gets it as drawing canvas, which needs the page to be a
            // DocumentCanvas or the cast throws.
            if (temp is SerializableNode)
            {
                (temp as SerializableNode).SetOwner(GetPage());
            }
            else
            {
                temp.SetCanvas((DocumentCanvas)GetPage());
            }

            return temp;
        }
    }

    /// <summary>
    /// Gets annotation from pdf page with specified name.
    /// </summary>
    /// <param name="name">Name representation of annotation that you want to retrieve.</param> 
    /// <returns>Returns annotation from pdf page annotation collection with specified name.</returns>
    public ContentElement GetByName(string name)
    {
        // Null and empty names are rejected separately, with different exception types.
        if (name == null)
        {
            throw new ArgumentNullException("Name is null");
        }

        if (name == string.Empty)
        {
            throw new ArgumentException("Name cannot be empty string");
        }

        // IndexOfName also matches the part of an item's text before the first '(', so the name
        // Note finds an item whose text is Note(2).
        int index = IndexOfName(name);

        if (index == -1)
        {
            throw new ArgumentException("Cannot find annotation with defined name");
        }
        else
        {
            // Goes through the indexer so the returned element is bound to this page before the
            // caller gets it.
            return this[index];
        }
    }

    /// <summary>
    /// Gets the PDF document collection of page's annotations belongs to.
    /// </summary>
    public PageElement GetPage()
    {
        // Page given to the constructor or to the latest SetPage call.
        return ownerPage;
    }

    /// <summary>
    /// Replaces the page used by all later lookups; existing items and their Annots entries stay
    /// where they are.
    /// </summary>
    public void SetPage(PageElement value)
    {
        ownerPage = value;
    }

    /// <summary>
    /// Gets a System.Boolean value indicating if the PDF file has forms.
    /// </summary>
    public bool GetRefreshPending()
    {
        // Last value stored by SetRefreshPending; false until that method is called.
        return refreshPending;
    }

    /// <summary>
    /// Stores the flag, and only changes the page when the flag is true, the page's host is a
    /// PdfDocument3 and that document has no AcroForm. In that case the Fo and Ff keys are removed
    /// from each annotation dictionary in the page's Annots array. Setting false changes only the
    /// flag.
    /// </summary>
    public void SetRefreshPending(bool hasForm)
    {
        refreshPending = hasForm;

        // Null when the host is not a PdfDocument3, which skips the key removal below.
        PdfDocument3 formFields = ownerPage.GetHost() as PdfDocument3;

        if (refreshPending && formFields != null && formFields.GetAcroForm() == null)
        {
            DocumentWriter2 dictionary = ownerPage.GetDocument();

            if (GetPage().GetDocumentNode().ContainsKey2("Annots"))
            {
                // Both the Annots array and each of its entries pass through the document's
                // WriteObject before use; entries that are not dictionaries after that are left
                // untouched.
                ObjectArray2 fieldsArray = dictionary.WriteObject(GetPage().GetDocumentNode().GetValue("Annots")) as ObjectArray2;

                if (fieldsArray != null)
                {
                    for (int i = 0; i < fieldsArray.GetCount(); i++)
                    {
                        PropertyBag3 temp = dictionary.WriteObject(fieldsArray[i]) as PropertyBag3;

                        if (temp != null)
                        {
                            // Each key is removed only when present, so dictionaries that lack Fo
                            // or Ff are handled the same way.
                            if (temp.ContainsKey2("Fo"))
                            {
                                temp.Remove("Fo");
                            }

                            if (temp.ContainsKey2("Ff"))
                            {
                                temp.Remove("Ff");
                            }
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Handler attached to every serializable element built by CreateAnnotation. It throws when
    /// ContainsName returns false, which happens when some item's text already equals the given
    /// name.
    /// </summary>
    private void OnTextChanged(string name)
    {
        if (!ContainsName(name))
        {
            throw new ArgumentException("name is empty");
        }
    }

    /// <summary>
    /// Public add path: before calling AddCore, it hands TextMarkup elements the page's action
    /// context, which the constructor's direct AddCore calls do not.
    /// </summary>
    public override int AddItem(ContentElement annotation)
    {
        if (annotation == null)
        {
            // Null is rejected before any page state is changed.
            throw new ArgumentNullException(StringResolver.Decode(-75568093));
        }

        if (annotation is TextMarkup)
        {
            (annotation as TextMarkup).SetActionContext(ownerPage.GetActionContext());
        }

        return AddCore(annotation);
    }

    /// <summary>
    /// Returns one of an element's two related node collections: the first when start is true, the
    /// second otherwise. The type tests run in a fixed order and the first match wins, so an
    /// element that matches several listed types uses the earliest branch; reordering the tests
    /// changes which collections are attached. Any other type gives null, which makes both Attach
    /// methods do nothing.
    /// </summary>
    private NodeCollection GetConnectedNodes(ContentElement annotation, bool start)
    {
        if (annotation is SelectionOverlay)
        {
            SelectionOverlay overlay = annotation as SelectionOverlay;
            if (start)
            {
                return overlay.StartAnchor();
            }
            return overlay.EndAnchor();
        }

        if (annotation is AxisPair)
        {
            AxisPair axes = annotation as AxisPair;
            if (start)
            {
                return axes.GetHorizontalAxis();
            }
            return axes.GetVerticalAxis();
        }

        if (annotation is BorderedShape)
        {
            BorderedShape shape = annotation as BorderedShape;
            if (start)
            {
                return shape.GetStartHandle();
            }
            return shape.GetEndHandle();
        }

        if (annotation is ConnectorShape)
        {
            ConnectorShape connector = annotation as ConnectorShape;
            if (start)
            {
                return connector.StartHandle();
            }
            return connector.EndHandle();
        }

        if (annotation is ShapeElement3)
        {
            ShapeElement3 shapeElement = annotation as ShapeElement3;
            if (start)
            {
                return shapeElement.GetStartAnchor();
            }
            return shapeElement.GetEndAnchor();
        }

        if (annotation is CursorHost)
        {
            CursorHost host = annotation as CursorHost;
            if (start)
            {
                return host.GetStartCursor();
            }
            return host.GetEndCursor();
        }

        if (annotation is ArrowShape)
        {
            ArrowShape arrow = annotation as ArrowShape;
            if (start)
            {
                return arrow.GetStartMarker();
            }
            return arrow.GetEndMarker();
        }

        if (annotation is TextMarkup)
        {
            TextMarkup markup = annotation as TextMarkup;
            if (start)
            {
                return markup.EnterAction();
            }
            return markup.ExitAction();
        }

        if (annotation is TextElement)
        {
            TextElement text = annotation as TextElement;
            if (start)
            {
                return text.LeadingChildren();
            }
            return text.TrailingChildren();
        }

        if (annotation is StatusStamp)
        {
            StatusStamp stamp = annotation as StatusStamp;
            if (start)
            {
                return stamp.GetPrimaryCounterpart();
            }
            return stamp.GetSecondaryCounterpart();
        }

        if (annotation is CurveShape)
        {
            CurveShape curve = annotation as CurveShape;
            if (start)
            {
                return curve.GetStartMarker();
            }
            return curve.GetEndMarker();
        }

        if (annotation is TextShape2)
        {
            TextShape2 textShape = annotation as TextShape2;
            if (start)
            {
                return textShape.GetStartAnchor();
            }
            return textShape.GetEndAnchor();
        }

        if (annotation is PolygonShape)
        {
            PolygonShape polygon = annotation as PolygonShape;
            if (start)
            {
                return polygon.GetInnerPath();
            }
            return polygon.GetOuterPath();
        }

        if (annotation is ParameterGroup)
        {
            ParameterGroup group = annotation as ParameterGroup;
            if (start)
            {
                return group.GetPositiveNode();
            }
            return group.GetNegativeNode();
        }

        return null;
    }

    /// <summary>
    /// Attaches the second (end) collection of an element to the page and registers every node of
    /// it in Annots. Each node is read as a SelectionOverlay: a non-empty end anchor recurses into
    /// that node, so end chains are followed to any depth, while the nodes of a non-empty start
    /// anchor are registered directly, one level only.
    /// </summary>
    private void AttachTrailingNodes(ContentElement annotation)
    {
        NodeCollection nodes = GetConnectedNodes(annotation, false);

        if (nodes != null)
        {
            // The parent is set to this page before any node is registered.
            nodes.Parent = GetPage();

            for (int i = 0; i < nodes.GetCount(); i++)
            {
                SelectionOverlay overlay = nodes[i];
                // Registered before the null test below; RegisterAnnotation itself ignores a null
                // node.
                RegisterAnnotation((ContentElement)overlay);

                if (overlay != null)
                {
                    if (overlay.EndAnchor().GetCount() != 0)
                    {
                        AttachTrailingNodes((ContentElement)overlay);
                    }

                    if (overlay.StartAnchor().GetCount() != 0)
                    {
                        for (int j = 0; j < overlay.StartAnchor().GetCount(); j++)
                        {
                            RegisterAnnotation((ContentElement)overlay.StartAnchor()[j]);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Same as the trailing pass but for the first (start) collection, and it does not descend into
    /// the nodes' own anchors.
    /// </summary>
    private void AttachLeadingNodes(ContentElement annotation)
    {
        NodeCollection nodes = GetConnectedNodes(annotation, true);

        if (nodes != null)
        {
            nodes.Parent = GetPage();

            for (int i = 0; i < nodes.GetCount(); i++)
            {
                RegisterAnnotation((ContentElement)nodes[i]);
            }
        }
    }

    /// <summary>
    /// Adds an indirect reference to the element into the page's Annots array, creating the array
    /// when the page has none. Unlike AddCore, it applies no subtype filter and does not add the
    /// element to this collection's items, so connected nodes are written to the page without
    /// appearing in the list.
    /// </summary>
    private void RegisterAnnotation(ContentElement annotation)
    {
        if (annotation != null)
        {
            // Binds the element to this page as canvas first, even when its reference is already
            // present.
            annotation.SetCanvas((DocumentCanvas)ownerPage);

            ObjectArray2 annots = null;
            if (ownerPage.GetDocumentNode().ContainsKey2("Annots"))
            {
                annots = ownerPage.GetDocument().WriteObject(ownerPage.GetDocumentNode().GetValue("Annots")) as ObjectArray2;
            }
            else
            {
                annots = new ObjectArray2();
            }

            ValueReference reference = new ValueReference((ISource)annotation);
            // The array and the page entry are left unchanged when an equal reference is already
            // present; SetEntry is what stores a newly created array as the page's Annots.
            if (!annots.Contains((PdfObject2)reference))
            {
                annots.Add((PdfObject2)new ValueReference((ISource)annotation));
                ownerPage.GetDocumentNode().SetEntry("Annots", (PdfObject2)annots);
            }
        }
    }

    /// <summary>
    /// Core add used by the constructor and by AddItem. It binds the element to the page, makes
    /// sure Annots holds a reference to it, adds it to the base list, and then registers its
    /// connected start and end nodes. The return value is whatever the base collection's add
    /// returns.
    /// </summary>
    protected override int AddCore(ContentElement annotation)
    {
        if (annotation == null)
        {
            throw new ArgumentNullException("Annotation is null");
        }

        // The page must be a DocumentCanvas; the cast throws otherwise.
        annotation.SetCanvas((DocumentCanvas)ownerPage);

        ObjectArray2 annots = null;
        // An existing Annots is read through the document's WriteObject; otherwise a fresh empty
        // array is used, and it is stored only if a reference is actually added.
        if (ownerPage.GetDocumentNode().ContainsKey2("Annots"))
        {
            annots = ownerPage.GetDocument().WriteObject(ownerPage.GetDocumentNode().GetValue("Annots")) as ObjectArray2;
        }
        else
        {
            annots = new ObjectArray2();
        }

        ValueReference reference = new ValueReference((ISource)annotation);
        bool skipReference = false;

        // An element whose own dictionary has a Subtype equal to one resolved name gets no Annots
        // reference, unless SubtypeFilterDisabled is set; a missing dictionary or Subtype never
        // causes the skip.
        if (annotation.GetProperties() != null && annotation.GetProperties().ContainsKey2("Subtype"))
        {
            PdfName subtype = DocumentWriter2.UnwrapIndirect(annotation.GetProperties().GetValue("Subtype")) as PdfName;

            if (subtype != null && !SubtypeFilterDisabled)
            {
                skipReference = subtype.GetName() == StringResolver.Decode(-75575358);
            }
        }

        // Duplicates are not appended, so re-adding an element already referenced leaves the array
        // as it is, while the element still goes into the base list.
        if (!annots.Contains((PdfObject2)reference) && !skipReference)
        {
            annots.Add((PdfObject2)new ValueReference((ISource)annotation));
            ownerPage.GetDocumentNode().SetEntry("Annots", (PdfObject2)annots);
        }

        // The base add runs after the Annots update, so the page dictionary already holds the
        // reference when the item appears in the list.
        int result = base.AddCore(annotation);

        // Connected nodes are attached only while a page is set, leading nodes before trailing
        // ones.
        if (annotation != null && GetPage() != null)
        {
            AttachLeadingNodes(annotation);
            AttachTrailingNodes(annotation);
        }

        return result;
    }

    /// <summary>
    /// Returns the name unchanged when no item's text equals it; otherwise it appends 0, 1, 2 and
    /// so on until the result is unused. For example, with items Link and Link0, asking for Link
    /// tries Link0 and returns Link1. Matching is exact and case-sensitive.
    /// </summary>
    internal string GenerateUniqueName(string name)
    {
        List<string> names = new List<string>();
        foreach (ContentElement annotation in GetItems())
        {
            names.Add(annotation.Text());
        }

        string buff = name;
        int i = 0;

        while (names.IndexOf(buff) != -1)
        {
            buff = name + i.ToString();
            i++;
        }

        return buff;
    }

    /// <summary>
    /// Checks the specified name against the names in annotation collection.
    /// </summary>
    /// <param name="name">Name that you want to test.</param>      
    /// <returns>Returns false if an annotation with this name exists in annotation collection and true otherwise.</returns>         
    internal bool ContainsName(string name)
    {
        // Returns false as soon as an item's text equals the name exactly, and true when none
        // does, including on an empty collection; callers treat false as meaning the name is
        // taken.
        foreach (ContentElement annotation in GetItems())
        {
            if (annotation.Text() == name)
            {
                return false;
            }
        }
        return true;
    }

    /// <summary>
    /// Gives the position of the first item whose text equals the name, or whose text up to the
    /// first '(' equals it. Example: with texts A and B(1) and the name B, position 0 fails both
    /// tests, and position 1 matches the prefix B, so 1 is returned. With the name C, the loop ends
    /// at position 1 and the last text differs, so -1 is returned.
    /// </summary>
    int IndexOfName(string name)
    {
        int index = -1;
        ContentElement annotation = null;

        foreach (ContentElement collectionAnnotation in GetItems())
        {
            // Advanced before any test, so after the loop it holds the position of the last item
            // examined.
            index++;
            annotation = collectionAnnotation;

            if (annotation.Text() == name)
            {
                // An exact match stops the loop with index at that item; the check after the loop
                // keeps it, because either the item is not last or its text equals the name.
                break;
            }
            else if (annotation.Text() != null && annotation.Text() != string.Empty)
            {
                // Splitting on '(' always yields at least one element, so items[0] is the text
                // before the first '(' or the whole text when there is none.
                string[] items = annotation.Text().Split(new char[] { '(' });

                if (items[0] == name)
                {
                    return index;
                }
            }
        }
        // A loop that runs off the end leaves index at the last position; that case becomes -1
        // unless the last item's text is an exact match.
        if (index != -1 && index == GetItems().Count - 1 && (GetItems()[GetItems().Count - 1] as SerializableNode).Text() != name)
        {
            index = -1;
        }

        return index;
    }

    /// <summary>
    /// Builds the element for the page child at the given position. It returns null when that child
    /// is null, has no Subtype or has no Rect array. It also returns null when the chosen branch
    /// builds nothing, such as a Link whose action Pos is neither NextGroup nor FWLinkAnnotation.
    /// Serializable results get OnTextChanged attached before they are returned.
    /// </summary>
    ContentElement CreateAnnotation(int pageNum)
    {
        PropertyBag3 page = ownerPage.GetChildren()[pageNum];
        if (page == null)
        {
            return null;
        }
        DocumentWriter2 documentDictionary = ownerPage.GetDocument();

        if (page.ContainsKey2("Subtype"))
        {
            PdfName type = SerializableNode.ResolveValue(page, documentDictionary, "Subtype", true) as PdfName;

            // The kind depends on the Subtype name and, for some names, on other entries of the
            // same dictionary; see GetAnnotationType.
            AnnotationSubtype annotationType = GetAnnotationType(type, page, documentDictionary);

            ObjectArray2 vect = DocumentWriter2.UnwrapIndirect(page.GetValue("Rect")) as ObjectArray2;

            if (vect == null)
            {
                return null;
            }
            // The Rect array is reduced to the RectangleF that the shape and link constructors
            // receive as bounds.
            RectangleF rect = vect.GetBounds();

            // Stays empty when there is no C entry or C is not a text value; otherwise it is read
            // as a text value.
            string color = string.Empty;

            if (page.ContainsKey2("C") && page.GetValue("C") is TextValue)
            {
                color = (page.GetValue("C") as TextValue).GetText().ToString();
            }

            ContentElement annotation = null;

            switch (annotationType) //annotation type
            {
                case AnnotationSubtype.TextWebLinkAnnotation:
                    {
                        annotation = CreateTextWebLink(page, documentDictionary, color);
                        break;
                    }

                case AnnotationSubtype.DocumentLinkAnnotation:
                    {
                        annotation = CreateDocumentLink(page, documentDictionary, rect);
                        break;
                    }

                // File links: the A entry may be a reference or an inline dictionary. A nested Win
                // dictionary is used when there is one, and its Win string, or else its F string,
                // is passed to CreateFileLink as the last argument.
                case AnnotationSubtype.FileLinkAnnotation:
                    {
                        ValueReference refTo = page.GetValue("A") as ValueReference;

                        if (refTo != null)
                        {
                            // Through a reference, the action's Win entry is unwrapped; when that
                            // is not a dictionary, the action dictionary itself is searched
                            // instead.
                            PropertyBag3 objRef = (DocumentWriter2.UnwrapIndirect((refTo.GetValue() as PropertyBag3).GetValue("Win")) as PropertyBag3);
                            if (objRef == null)
                            {
                                objRef = refTo.GetValue() as PropertyBag3;
                            }

                            if (objRef.ContainsKey2("Win"))
                            {
                                TextValue name = null;

                                // Win and F strings may be stored directly or behind a reference,
                                // so both forms are read.
                                if ((objRef.GetValue("Win") is TextValue))
                                {
                                    name = objRef.GetValue("Win") as TextValue;
                                }
                                else
                                {
                                    name = ((objRef.GetValue("Win") as ValueReference).GetValue() as TextValue);
                                }

                                annotation = CreateFileLink(page, documentDictionary, rect, name.GetText().ToString());
                            }
                            else if (objRef.ContainsKey2("F"))
                            {
                                TextValue name;

                                if ((objRef.GetValue("F") is TextValue))
                                {
                                    name = objRef.GetValue("F") as TextValue;
                                }
                                else
                                {
                                    name = ((objRef.GetValue("F") as ValueReference).GetValue() as TextValue);
                                }


                                annotation = CreateFileLink(page, documentDictionary, rect, name.GetText().ToString());
                            }
                        }
                        else
                        {
                            // Inline action: Win is followed one level, whether it is a dictionary
                            // or a reference, and then Win or F is read from the result; nothing
                            // is built when the action lacks Win.
                            if (page.ContainsKey2("A"))
                            {
                                PropertyBag3 objRef = page.GetValue("A") as PropertyBag3;

                                if (objRef.ContainsKey2("Win"))
                                {
                                    if ((objRef.GetValue("Win") is PropertyBag3))
                                    {
                                        objRef = (DocumentWriter2.UnwrapIndirect(objRef.GetValue("Win")) as PropertyBag3);
                                    }
                                    else if ((objRef.GetValue("Win") is ValueReference))
                                    {
                                        objRef = ((objRef.GetValue("Win") as ValueReference).GetValue() as PropertyBag3);
                                    }

                                    TextValue name = null;
                                    if (objRef.ContainsKey2("Win"))
                                    {
                                        name = objRef.GetValue("Win") as TextValue;
                                    }
                                    else if (objRef.ContainsKey2("F"))
                                    {
                                        name = objRef.GetValue("F") as TextValue;
                                    }
                                    annotation = CreateFileLink(page, documentDictionary, rect, name.GetText().ToString());
                                }
                            }
                        }
                        break;
                    }

                case AnnotationSubtype.AnnotationStates:
                    {
                        annotation = CreateAnnotationState(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.CaretAnnotation:
                    {
                        annotation = CreateCaret(page, documentDictionary);
                        break;
                    }

                // Attachments read the file specification under Fs, taking Win before F; the
                // chosen string is passed as the last argument of CreateFileAttachment.
                case AnnotationSubtype.FileAttachmentAnnotation:
                    {
                        PropertyBag3 objRef = DocumentWriter2.UnwrapIndirect(page.GetValue("Fs")) as PropertyBag3;

                        TextValue name = null;
                        if (objRef.ContainsKey2("Win"))
                        {
                            name = objRef.GetValue("Win") as TextValue;
                        }
                        else if (objRef.ContainsKey2("F"))
                        {
                            name = objRef.GetValue("F") as TextValue;
                        }
                        annotation = CreateFileAttachment(page, documentDictionary, rect, name.GetText().ToString());
                        break;
                    }

                case AnnotationSubtype.FreeTextAnnotation:
                    {
                        annotation = CreateFreeText(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.LineAnnotation:
                    {
                        annotation = CreateLine(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.CircleAnnotation:
                    {
                        annotation = CreateCircle(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.EllipseAnnotation:
                    {
                        annotation = CreateEllipse(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.SquareAnnotation:
                    {
                        annotation = CreateSquare(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.RectangleAnnotation:
                    {
                        annotation = CreateRectangle(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.PolygonAnnotation:
                    {
                        annotation = CreatePolygon(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.PolyLineAnnotation:
                    {
                        annotation = CreatePolyLine(page, documentDictionary, rect, color);
                        break;
                    }
                // A link with an action is built only when the action has Pos. NextGroup gives a
                // web link from a Win string, stored directly or inside a nested dictionary,
                // together with the action's Border array; FWLinkAnnotation gives a plain link.
                // Without an action, the entry always becomes a plain link.
                case AnnotationSubtype.LinkAnnotation:
                    {
                        TextValue name = null;

                        if (page.ContainsKey2("A"))
                        {
                            // Starting values; borders is replaced by the action's Border entry
                            // and win by a nested Win dictionary when one is found.
                            PropertyBag3 win = new PropertyBag3();
                            ObjectArray2 borders = new ObjectArray2();
                            PropertyBag3 refTo = DocumentWriter2.UnwrapIndirect(page.GetValue("A")) as PropertyBag3;
                            if (refTo.ContainsKey2("Pos"))
                            {
                                borders = DocumentWriter2.UnwrapIndirect(refTo.GetValue("Border")) as ObjectArray2;
                                PdfName linkType = DocumentWriter2.UnwrapIndirect(refTo.GetValue("Pos")) as PdfName;

                                if (linkType.GetName() == "NextGroup")
                                {
                                    if (DocumentWriter2.UnwrapIndirect(refTo.GetValue("Win")) is TextValue)
                                    {
                                        name = DocumentWriter2.UnwrapIndirect(refTo.GetValue("Win")) as TextValue;
                                        annotation = CreateWebLink(page, documentDictionary, name, borders, rect);
                                    }
                                    else if ((DocumentWriter2.UnwrapIndirect(refTo.GetValue("Win")) is PropertyBag3))
                                    {
                                        win = DocumentWriter2.UnwrapIndirect(refTo.GetValue("Win")) as PropertyBag3;
                                        if (win.ContainsKey2("Win"))
                                        {
                                            name = win.GetValue("Win") as TextValue;
                                            annotation = CreateWebLink(page, documentDictionary, name, borders, rect);
                                        }
                                    }
                                }
                                else if (linkType.GetName() == "FWLinkAnnotation")
                                {
                                    annotation = CreateLink(page, documentDictionary, rect, color);
                                }
                            }

                        }
                        else
                        {
                            annotation = CreateLink(page, documentDictionary, rect, color);
                        }

                        break;
                    }

                // The Win string comes from the dictionary nested under the action's Win entry,
                // and its first character is dropped before it is passed on; for example, a
                // five-character string becomes its last four characters.
                case AnnotationSubtype.LnkAnnotation:
                    {
                        TextValue name = null;

                        if (page.ContainsKey2("A"))
                        {
                            PropertyBag3 refObj = DocumentWriter2.UnwrapIndirect((DocumentWriter2.UnwrapIndirect(page.GetValue("A")) as PropertyBag3).GetValue("Win")) as PropertyBag3;
                            name = refObj.GetValue("Win") as TextValue;
                        }

                        annotation = CreateLnk(page, documentDictionary, rect, name.GetText().Substring(1));
                        break;
                    }

                // All four markup kinds share one element type, built from the entry and its
                // bounds.
                case AnnotationSubtype.Highlight:
                case AnnotationSubtype.Underline:
                case AnnotationSubtype.StrikeOut:
                case AnnotationSubtype.Squiggly:
                    {
                        annotation = CreateMarkup(page, documentDictionary, rect);
                        break;
                    }

                case AnnotationSubtype.MovieAnnotation:
                    {
                        annotation = CreateMovie(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.PolygonandPolylineAnnotation:
                    {
                        annotation = CreatePolygonAndPolyline(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.PopupAnnotation:
                    {
                        annotation = CreatePopup(page, documentDictionary, rect, color);
                        break;
                    }

                case AnnotationSubtype.PrinterMarkAnnotation:
                    {
                        annotation = CreatePrinterMark(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.RubberStampAnnotation:
                    {
                        annotation = CreateRubberStamp(page, documentDictionary, rect, color);
                        break;
                    }
                case AnnotationSubtype.ScreenAnnotation:
                    {
                        annotation = CreateScreen(page, documentDictionary, rect); //screen annotation handler
                        break;
                    }
                case AnnotationSubtype.SoundAnnotation:
                    {
                        PropertyBag3 sound = (DocumentWriter2.UnwrapIndirect(page.GetValue("Sound")) as PropertyBag3);

                        annotation = CreateSound(page, documentDictionary, rect);
                        break;
                    }

                case AnnotationSubtype.SquareandCircleAnnotation:
                    {
                        annotation = CreateSquareAndCircle(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.TextAnnotation:
                    {
                        annotation = CreateText(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.TextMarkupAnnotation:
                    {
                        annotation = CreateTextMarkup(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.TrapNetworkAnnotation:
                    {
                        annotation = CreateTrapNetwork(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.WatermarkAnnotation:
                    {
                        annotation = CreateWatermark(page, documentDictionary);
                        break;
                    }

                case AnnotationSubtype.WidgetAnnotation:
                    {
                        annotation = CreateWidget(page, documentDictionary, rect);
                        break;
                    }

                case AnnotationSubtype.InkAnnotation:
                    {
                        annotation = CreateInk(page, documentDictionary, rect);
                        break;
                    }
            }

            // Only serializable elements get the text change handler; other element types are
            // returned without it.
            SerializableNode node = annotation as SerializableNode;
            if (node != null)
            {
                node.AddChangeHandler(new SerializableNode.TextChangedHandler(OnTextChanged));
            }

            return annotation;
        }
        return null;
    }

    /// <summary>
    /// Maps the Subtype name, compared in lower case, to an AnnotationSubtype. Names with no case
    /// below, and links whose checks all fail, give TrapNetworkAnnotation. Circle and Square are
    /// split by their Rect bounds: equal width and height give Circle or Square, otherwise Ellipse
    /// or Rectangle. For example, a 50 by 50 Rect is a circle and a 50 by 30 one an ellipse. A Text
    /// subtype is reported as PopupAnnotation.
    /// </summary>
    internal AnnotationSubtype GetAnnotationType(PdfName subtype, PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        AnnotationSubtype result = AnnotationSubtype.TrapNetworkAnnotation;

        NumericValue stateModel = SerializableNode.ResolveValue(page, documentDictionary, "Subtype", true) as NumericValue;

        if (stateModel != null)
        {
            stateModel.IntValue();
        }

        // ToLower makes the match case-insensitive, so Circle and circle reach the same case.
        switch (subtype.GetName().ToLower())
        {
            case "circle":
                {
                    // Exact float equality decides, so a 50 by 50.5 Rect already counts as an
                    // ellipse.
                    RectangleF bounds = (SerializableNode.ResolveValue(page, documentDictionary, "Rect", true) as ObjectArray2).GetBounds();
                    if (bounds.Width == bounds.Height)
                    {
                        result = AnnotationSubtype.CircleAnnotation;
                    }
                    else
                    {
                        result = AnnotationSubtype.EllipseAnnotation;
                    }
                    break;
                }

            case "fileattachment":
                {
                    result = AnnotationSubtype.FileAttachmentAnnotation;
                    break;
                }

            case "freetext":
                {
                    result = AnnotationSubtype.FreeTextAnnotation;
                    break;
                }

            case "highlight":
                {
                    result = AnnotationSubtype.Highlight;
                    break;
                }

            case "ink":
                {
                    result = AnnotationSubtype.InkAnnotation;
                    break;
                }

            case "line":
                {
                    result = AnnotationSubtype.LineAnnotation;
                    break;
                }

            // Links with an action are classified by the action's Pos name. FWLinkAnnotation is
            // split further by the Rect values: when every number is zero or below, it is a text
            // web link; when any number is positive, it is a link. FWFragment gives a file link,
            // NextGroup a link, and NextDoc a document link.
            case "link":
                {

                    if (page.ContainsKey2("A"))
                    {
                        subtype = (DocumentWriter2.UnwrapIndirect(page.GetValue("A")) as PropertyBag3).GetValue("Pos") as PdfName;
                        // Rect is read without unwrapping, so an indirect Rect gives null,
                        // IsEmptyTree then reports false, and an FWLinkAnnotation becomes
                        // LinkAnnotation.
                        ObjectArray2 vect = page.GetValue("Rect") as ObjectArray2;

                        bool hasNoBorder = IsEmptyTree(vect);
                        if (subtype != null && subtype.GetName().ToString() == "FWLinkAnnotation")
                        {
                            if (!hasNoBorder)
                            {
                                result = AnnotationSubtype.LinkAnnotation;
                            }
                            else
                            {
                                result = AnnotationSubtype.TextWebLinkAnnotation;
                            }
                        }
                        else if (subtype != null && subtype.GetName().ToString() == "FWFragment")
                        {
                            result = AnnotationSubtype.FileLinkAnnotation;
                        }
                        else if (subtype != null && subtype.GetName().ToString() == "NextGroup")
                        {
                            result = AnnotationSubtype.LinkAnnotation;
                        }
                        else if (subtype != null && subtype.GetName().ToString() == "NextDoc")
                        {
                            result = AnnotationSubtype.DocumentLinkAnnotation;
                        }
                    }
                    else
                    {
                        if ((page.GetValue("Subtype") as PdfName).GetName().ToString() == "TXTSearch_Index")
                        {
                            result = AnnotationSubtype.DocumentLinkAnnotation;
                        }
                    }
                    break;
                }

            case "popup":
                {
                    result = AnnotationSubtype.PopupAnnotation;
                    break;
                }

            case "polygon":
                {
                    result = AnnotationSubtype.PolygonAnnotation;
                    break;
                }

            case "polyline":
                {
                    result = AnnotationSubtype.PolyLineAnnotation;
                    break;
                }

            case "sound":
                {
                    result = AnnotationSubtype.SoundAnnotation;
                    break;
                }

            case "square":
                {
                    // Same width and height rule as the circle case, choosing between Square and
                    // Rectangle.
                    RectangleF bounds = (SerializableNode.ResolveValue(page, documentDictionary, "Rect", true) as ObjectArray2).GetBounds();
                    if (bounds.Width == bounds.Height)
                    {
                        result = AnnotationSubtype.SquareAnnotation;
                    }
                    else
                    {
                        result = AnnotationSubtype.RectangleAnnotation;
                    }
                    break;
                }

            case "squiggly":
                {
                    result = AnnotationSubtype.Squiggly;
                    break;
                }

            case "strikeout":
                {
                    result = AnnotationSubtype.StrikeOut;
                    break;
                }

            case "stamp":
                {
                    result = AnnotationSubtype.RubberStampAnnotation;
                    break;
                }

            case "text":
                {
                    result = AnnotationSubtype.PopupAnnotation;
                    break;
                }

            case "underline":
                {
                    result = AnnotationSubtype.Underline;
                    break;
                }

            case "widget":
                {
                    result = AnnotationSubtype.WidgetAnnotation;
                    break;
                }
        }

        return result;
    }

    /// <summary>
    /// Web link element built from the Win string, which fills the parameter named color, along
    /// with the action's Border array and the bounds. Like every Create helper, it binds the new
    /// element to this page as canvas and owner before returning it.
    /// </summary>
    private ContentElement CreateWebLink(PropertyBag3 page, DocumentWriter2 documentDictionary, TextValue color, ObjectArray2 borders, RectangleF bounds)
    {
        // The text value is read here, so callers must pass a non-null one.
        LineDashStyle temp = new LineDashStyle(page, documentDictionary, borders, bounds, color.GetText().ToString());
        temp.SetCanvas((DocumentCanvas)ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Text web link built from the entry and its C color; no bounds are passed.
    /// </summary>
    private ContentElement CreateTextWebLink(PropertyBag3 page, DocumentWriter2 documentDictionary, string color)
    {
        ContextBinding3 temp = new ContextBinding3(page, documentDictionary, color);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Document link built from the entry and its bounds only.
    /// </summary>
    private ContentElement CreateDocumentLink(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds)
    {
        DestinationAnnotation temp = new DestinationAnnotation(page, documentDictionary, bounds);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Uses the same LineDashStyle type as web links, but through the four-argument constructor;
    /// the last argument holds the file name read by CreateAnnotation.
    /// </summary>
    private ContentElement CreateFileLink(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        LineDashStyle temp = new LineDashStyle(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Form widgets get their own element type, built with the entry's bounds.
    /// </summary>
    private ContentElement CreateWidget(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds)
    {
        FormWidgetAnnotation temp = new FormWidgetAnnotation(page, documentDictionary, bounds);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Ink entries become a CurveElement built with the entry's bounds.
    /// </summary>
    private ContentElement CreateInk(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds)
    {
        CurveElement temp = new CurveElement(page, documentDictionary, bounds);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Watermark, trap network, text markup, text, square-and-circle, printer mark,
    /// polygon-and-polyline, movie, caret and state entries all become an empty TextMarkup; the
    /// dictionary and document passed in are not read.
    /// </summary>
    private ContentElement CreateWatermark(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateTrapNetwork(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateTextMarkup(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateText(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateSquareAndCircle(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateSound(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds)
    {
        // Sound entries keep only the entry and its bounds; no sound stream is passed separately.
        AudioSourceStream temp = new AudioSourceStream(page, documentDictionary, bounds);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Screen entries use the same element type as the highlight, underline, strike-out and
    /// squiggly markups.
    /// </summary>
    private ContentElement CreateScreen(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds)
    {
        PdfHighlightAnnotation temp = new PdfHighlightAnnotation(page, documentDictionary, bounds);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateRubberStamp(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        // Stamps receive the entry's C color along with the bounds.
        RubberStampDictionary temp = new RubberStampDictionary(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreatePrinterMark(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreatePopup(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        // Popup entries, and the Text subtype mapped to them, become a StyledParagraph with bounds
        // and color.
        StyledParagraph temp = new StyledParagraph(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreatePolygonAndPolyline(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateMovie(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateMarkup(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds)
    {
        PdfHighlightAnnotation temp = new PdfHighlightAnnotation(page, documentDictionary, bounds);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Receives the Win text minus its first character in the parameter named color.
    /// </summary>
    private ContentElement CreateLnk(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        LineDashStyle temp = new LineDashStyle(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateLink(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        // Plain links use BoundTextField with the entry's C color.
        BoundTextField temp = new BoundTextField(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateLine(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        ArrowAnnotation temp = new ArrowAnnotation(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateCircle(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        // Circle (equal width and height) and Ellipse get different element types, as do Square
        // and Rectangle below.
        WidgetBorder temp = new WidgetBorder(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateEllipse(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        BorderedShape2 temp = new BorderedShape2(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateSquare(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        CellBorderElement temp = new CellBorderElement(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateRectangle(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        ShapeBorderPainter temp = new ShapeBorderPainter(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreatePolygon(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        BorderRenderer temp = new BorderRenderer(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreatePolyLine(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        // PolyLine entries become a LineAnnotation, while Line entries use ArrowAnnotation.
        LineAnnotation temp = new LineAnnotation(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateFreeText(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        // Free text entries become a CalloutAnnotation with bounds and color.
        CalloutAnnotation temp = new CalloutAnnotation(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateFileAttachment(PropertyBag3 page, DocumentWriter2 documentDictionary, RectangleF bounds, string color)
    {
        // The last argument carries the attachment's Win or F file name, not a color value.
        FileAttachmentAnnotation temp = new FileAttachmentAnnotation(page, documentDictionary, bounds, color);
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        temp.SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateCaret(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    private ContentElement CreateAnnotationState(PropertyBag3 page, DocumentWriter2 documentDictionary)
    {
        TextMarkup temp = new TextMarkup();
        temp.SetCanvas((DocumentCanvas)this.ownerPage);
        (temp as SerializableNode).SetOwner(GetPage());
        return temp;
    }

    /// <summary>
    /// Inserts at an index, where an index equal to Count appends. Only elements that are not
    /// SerializableNode get a reference inserted into Annots, at the same index as in the list;
    /// serializable elements are added to the list only. Either way, the element is bound to the
    /// page as canvas.
    /// </summary>
    protected override void InsertCore(int index, ContentElement item)
    {
        if (index < 0 || index > GetItems().Count)
        {
            throw new IndexOutOfRangeException();
        }
        if (item == null)
        {
            throw new ArgumentNullException("Annotation is null");
        }

        item.SetCanvas((DocumentCanvas)ownerPage);

        if (!(item is SerializableNode))
        {
            ObjectArray2 annots = null;
            if (ownerPage.GetDocumentNode().ContainsKey2("Annots"))
            {
                annots = ownerPage.GetDocument().WriteObject(ownerPage.GetDocumentNode().GetValue("Annots")) as ObjectArray2;
            }
            else
            {
                annots = new ObjectArray2();
            }
            // Uses the list index as the Annots position, so the two stay in step only while their
            // orders match.
            annots.Insert(index, (PdfObject2)new ValueReference((ISource)item));
            ownerPage.GetDocumentNode().SetEntry("Annots", (PdfObject2)annots);
        }

        base.InsertCore(index, item);
    }

    protected override void ClearCore()
    {
        ContentElement annotation = null;

        // Count is taken once before the loop; each non-null item is passed to the page's
        // ReplaceObject.
        for (int i = 0, count = GetItems().Count; i < count; i++)
        {
            annotation = GetItems()[i] as ContentElement;
            if (annotation != null)
            {
                ownerPage.ReplaceObject(annotation);
            }
        }
        base.ClearCore();
    }

    /// <summary>
    /// Removes an annotation from the annotation collection.
    /// </summary>
    /// <param name="index">Zero-based index of annotation to remove.</param>         
    protected override void RemoveAtCore(int index)
    {
        // Hands the item at the index to the page's ReplaceObject before the base removal, so the
        // page is updated while the element is still listed.
        ContentElement annotation = null;

        if (index < 0 || index > GetItems().Count)
        {
            throw new IndexOutOfRangeException();
        }

        annotation = GetItems()[index] as ContentElement;
        if (annotation != null)
        {
            ownerPage.ReplaceObject(annotation);
        }


        base.RemoveAtCore(index);
    }

    /// <summary>
    /// Removes a specified annotation from the annotation collection.
    /// </summary>
    /// <param name="item">Defines the item to remove.</param>
    protected override void RemoveCore(ContentElement item)
    {
        // Null is rejected before the page is touched; the page is updated first, then the base
        // list.
        if (item == null)
        {
            throw new ArgumentNullException("Annotation is null");
        }

        ownerPage.ReplaceObject(item);

        base.RemoveCore(item);
    }

    /// <summary>
    /// Returns true when every number in the array, and in any array nested one level inside it, is
    /// zero or below; a single positive value gives false. Null gives false, and an empty array
    /// gives true. Examples: [0 0 0] is true, [0 0 1] is false, [[0] 0] is true.
    /// </summary>
    internal bool IsEmptyTree(ObjectArray2 borders)
    {
        if (borders == null)
        {
            return false;
        }

        for (int q = 0; q < borders.GetCount(); q++)
        {
            if (borders[q] is ObjectArray2)
            {
                ObjectArray2 buff = borders[q] as ObjectArray2;
                for (int i = 0; i < buff.GetCount(); i++)
                {
                    if ((buff[i] as NumericValue).IntValue() > 0)
                    {
                        return false;
                    }
                }
            }
            else
            {
                if ((borders[q] as NumericValue).IntValue() > 0)
                {
                    return false;
                }
            }
        }
        return true;

    }

    /// <summary>
    /// Swaps two entries of the page's Annots array and returns that array. A right position at or
    /// past the count becomes 0. A left position at or past
    /// the count is replaced by documentpage's index in the page's extra array. The swap happens
    /// only when the left entry's key is documentpage, or the P entry of the dictionary it points
    /// to refers to documentpage; otherwise the array comes back unchanged.
    /// </summary>
    internal ObjectArray2 SwapEntries(IKey documentpage, int rightPageNumber, int leftPageNumber)
    {
        ObjectArray2 tmparray = ownerPage.GetDocument().WriteObject(ownerPage.GetDocumentNode().GetValue("Annots")) as ObjectArray2;

        if (rightPageNumber >= tmparray.GetCount())
        {
            rightPageNumber = 0;
        }

        if (leftPageNumber >= tmparray.GetCount())
        {
            leftPageNumber = ownerPage.GetExtraArray().IndexOf((PdfObject2)documentpage);
        }

        ValueReference leftpage = tmparray.GetChildren()[leftPageNumber] as ValueReference;

        // P is read as a reference; when it is not one, only the direct key comparison can trigger
        // the swap.
        ValueReference righpage = (leftpage.GetValue() as PropertyBag3).GetValue("P") as ValueReference;

        if (leftpage.GetKey() == documentpage || righpage != null && documentpage == righpage.GetKey())
        {
            // Three-step swap through a temporary, written into the array's children list.
            PdfObject2 buffnum = tmparray[leftPageNumber];
            tmparray.GetChildren()[leftPageNumber] = tmparray[rightPageNumber];
            tmparray.GetChildren()[rightPageNumber] = buffnum;
        }

        return tmparray;
    }
}
