/*
 * Wraps one page dictionary, the node from the base class, together with a DocumentWriter2 that
 * resolves indirect values and owns the object cache and xref table. Box and size getters read
 * their arrays on first use and cache the result, with the Empty value of each type meaning "not
 * read yet". GetResourceCache settles which resource dictionary the page uses, and CreateTextRuns
 * and ApplyBounds depend on it. GetRenderer lazily runs ApplyContentRefs with the ids from
 * GetObjectIds, which sorts the page's annotations into the form's collections and into children.
 * ReplaceObject removes entries again, and ReleaseResources empties the collected lists in place.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;

/// <summary>
/// Sealed page wrapper over DocumentCanvas. Nearly every cached field is filled once on first
/// access and kept until ReleaseResources or a setter replaces it.
/// </summary>
public sealed class PageElement : DocumentCanvas
{
    /// <summary>
    /// Used to resolve indirect values through WriteObject, and to remove objects from its xref
    /// table in ReplaceObject and RemoveXrefEntries.
    /// </summary>
    private DocumentWriter2 writer;
    /// <summary>
    /// Set at the end of GetResourceCache. If resourceCache is later null again, a true value sends
    /// the rebuild down the base-class path instead of re-reading the page's own entry.
    /// </summary>
    private bool resourcesLoaded;
    private Document3 document;
    /// <summary>
    /// Built by ApplyContentRefs, which GetRenderer calls whenever this is null.
    /// </summary>
    private AnnotationList annotations;
    /// <summary>
    /// Static, so one flag is shared by every page. ApplyContentRefs sets it to true on entry.
    /// </summary>
    internal static bool isRebuilding;
    /// <summary>
    /// Cached object numbers (ith) of the form's field nodes, built once by GetObjectIds.
    /// </summary>
    private List<long> objectIds;
    private ImageResourceCache resourceCache;
    /// <summary>
    /// Created on first call to GetObservers, which also registers this page with the host's
    /// PageContentStreams at that moment.
    /// </summary>
    private List<ShapeBounds2> observers;
    private EventHandler changedHandlers;
    /// <summary>
    /// Annotation dictionaries gathered by ApplyContentRefs. ReplaceObject removes from this list
    /// and ReleaseResources clears it in place.
    /// </summary>
    private List<PropertyBag3> children = new List<PropertyBag3>();
    /// <summary>
    /// Empty (all zeros) marks "not read". A box that really is all zeros is therefore re-read on
    /// every call.
    /// </summary>
    private RectangleF mediaBox = RectangleF.Empty;
    /// <summary>
    /// SizeF.Empty marks "not computed". A page whose computed size is 0 by 0 recomputes on each
    /// call.
    /// </summary>
    private SizeF size = SizeF.Empty;
    private RectangleF cropBox = RectangleF.Empty;
    private RectangleF bleedBox = RectangleF.Empty;
    private RectangleF trimBox = RectangleF.Empty;
    private RectangleF artBox = RectangleF.Empty;
    /// <summary>
    /// PointF.Empty marks "not read", so an origin at (0,0) is re-resolved on every call to
    /// GetContentOrigin.
    /// </summary>
    private PointF contentOrigin = PointF.Empty;
    /// <summary>
    /// Keys of indirect annotation entries, each added at most once by ApplyContentRefs.
    /// </summary>
    private ObjectArray2 extraArray = new ObjectArray2();

    /// <summary>
    /// Both arguments are required and throw ArgumentNullException when null. The node is
    /// registered in the writer's object cache with a null value, and change handlers are attached
    /// only while the document is open.
    /// </summary>
    internal PageElement(Document3 document, DocumentWriter2 writer, PropertyBag3 properties) : base(properties)
    {
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75594743));
        }
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75594748));
        }
        this.document = document;
        this.writer = writer;
        // Checking first lets several wrappers for the same node share one cache slot without
        // adding the key twice.
        if (!writer.GetObjectCache().ContainsKey(GetDocumentNode()))
        {
            writer.GetObjectCache().Add(GetDocumentNode(), null);
        }
        // Pages built while the document is not open never hook the node's events, so edits to
        // their node do not raise Changed.
        if (this.document.GetIsOpen())
        {
            GetDocumentNode().AddChangingHandler(new FrameHandler(HandleChanging));
            GetDocumentNode().AddChangedHandler(new FrameHandler(HandleChanged));
        }
    }

    /// <summary>
    /// Lazy. The first call runs ApplyContentRefs with the form ids, which assigns annotations
    /// before returning. Later calls return that list until SetRenderer replaces it, and setting it
    /// to null forces a rebuild on the next call.
    /// </summary>
    public AnnotationList GetRenderer()
    {
        if (annotations == null)
        {
            ApplyContentRefs(GetObjectIds());
        }
        return annotations;
    }

    public void SetRenderer(AnnotationList value)
    {
        annotations = value;
    }

    /// <summary>
    /// The first call has the side effect of adding this page to the host's PageContentStreams.
    /// Later calls only return the same list.
    /// </summary>
    public List<ShapeBounds2> GetObservers()
    {
        if (observers == null)
        {
            (document as PdfDocument3).PageContentStreams.Add(this);
            observers = new List<ShapeBounds2>();
        }
        return observers;
    }

    /// <summary>
    /// Reads a four-number array as x = box[0], y = box[1], width = box[2] and height = box[3].
    /// When box[3] is zero, box[1] is used as the height instead. For [0 792 612 0] this gives
    /// location (0,792) and size 612 by 792. Every entry must be a NumericValue.
    /// </summary>
    private static RectangleF ToRectangle(ObjectArray2 box)
    {
        float width = (box[2] as NumericValue).FloatValue();
        float height;
        if ((box[3] as NumericValue).FloatValue() == 0f)
        {
            height = (box[1] as NumericValue).FloatValue();
        }
        else
        {
            height = (box[3] as NumericValue).FloatValue();
        }
        float x = (box[0] as NumericValue).FloatValue();
        float y = (box[1] as NumericValue).FloatValue();
        return new RectangleF(new PointF(x, y), new SizeF(width, height));
    }

    /// <summary>
    /// Cached after the first successful read. The presence test is on this page's own node, while
    /// Resolve is given the same extra key that GetResourceCache follows to a parent dictionary.
    /// </summary>
    internal RectangleF GetMediaBox()
    {
        if (mediaBox.Equals(RectangleF.Empty) && GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623370)))
        {
            ObjectArray2 box = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75623370), StringResolver.Decode(-75609455)) as ObjectArray2;
            mediaBox = ToRectangle(box);
        }
        return mediaBox;
    }

    /// <summary>
    /// Width and height come from the crop array only when a crop array and a rotation value both
    /// exist and the crop's orientation agrees with the rotation. Otherwise they come from the
    /// media array, and when no media array resolves, a letter-size array is written into the node.
    /// Negative results are made positive and the size is cached.
    /// </summary>
    public override SizeF GetSize()
    {
        if (size == SizeF.Empty)
        {
            ObjectArray2 media = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75623370), StringResolver.Decode(-75609455)) as ObjectArray2;
            ObjectArray2 crop = null;
            if (GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
            {
                crop = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75623388), StringResolver.Decode(-75609455)) as ObjectArray2;
            }
            float width = 0f;
            float height = 0f;
            NumericValue rotation = null;
            if (GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
            {
                rotation = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75609468), StringResolver.Decode(-75609455)) as NumericValue;
            }
            // Example: crop [0 0 612 792] with rotation 0 gives width 612 and height 792, which is
            // portrait, so it is kept. Crop [0 0 792 612] with rotation 0 fails the test and the
            // media dimensions are used instead.
            if (crop != null && rotation != null)
            {
                width = (crop[2] as NumericValue).FloatValue() - (crop[0] as NumericValue).FloatValue();
                height = (crop[3] as NumericValue).FloatValue() - (crop[1] as NumericValue).FloatValue();
                if (!(((rotation.FloatValue() == 0f || rotation.FloatValue() == 180f) && width < height)
                    || ((rotation.FloatValue() == 90f || rotation.FloatValue() == 270f) && width > height)))
                {
                    width = (media[2] as NumericValue).FloatValue() - (media[0] as NumericValue).FloatValue();
                    // When media[3] is zero, media[1] alone serves as the height, matching the
                    // rule in ToRectangle.
                    height = (media[3] as NumericValue).FloatValue() != 0f ? (media[3] as NumericValue).FloatValue() - (media[1] as NumericValue).FloatValue() : (media[1] as NumericValue).FloatValue();
                }
            }
            else if (media != null)
            {
                width = (media[2] as NumericValue).FloatValue() - (media[0] as NumericValue).FloatValue();
                height = (media[3] as NumericValue).FloatValue() != 0f ? (media[3] as NumericValue).FloatValue() - (media[1] as NumericValue).FloatValue() : (media[1] as NumericValue).FloatValue();
            }
            else
            {
                // Writing the array back makes later lookups of the same key, such as GetMediaBox
                // and GetContentOrigin, find a value on this node.
                float[] letter = new float[] { 0f, 0f, PageSizes.LetterSize.Width, PageSizes.LetterSize.Height };
                GetDocumentNode()[StringResolver.Decode(-75623370)] = new ObjectArray2(letter);
                width = PageSizes.LetterSize.Width;
                height = PageSizes.LetterSize.Height;
            }
            // Arrays given with corners in reverse order produce negative spans, which are flipped
            // here. For example, a span from 792 to 0 gives 792.
            if (height < 0f)
            {
                height = -height;
            }
            if (width < 0f)
            {
                width = -width;
            }
            size = new SizeF(width, height);
        }
        return size;
    }

    /// <summary>
    /// Same pattern as GetMediaBox: read once when the key exists on this node, otherwise it stays
    /// Empty and is looked up again on each call.
    /// </summary>
    public RectangleF GetCropBox()
    {
        if (cropBox == RectangleF.Empty && GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
        {
            ObjectArray2 box = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75623388), StringResolver.Decode(-75609455)) as ObjectArray2;
            cropBox = ToRectangle(box);
        }
        return cropBox;
    }

    /// <summary>
    /// Same lazy read-and-cache rule as GetCropBox, for another key.
    /// </summary>
    public RectangleF GetBleedBox()
    {
        if (bleedBox == RectangleF.Empty && GetDocumentNode().ContainsKey2(StringResolver.Decode(-75594733)))
        {
            ObjectArray2 box = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75594733), StringResolver.Decode(-75609455)) as ObjectArray2;
            bleedBox = ToRectangle(box);
        }
        return bleedBox;
    }

    /// <summary>
    /// Same lazy read-and-cache rule as GetCropBox, for another key.
    /// </summary>
    public RectangleF GetTrimBox()
    {
        if (trimBox == RectangleF.Empty && GetDocumentNode().ContainsKey2(StringResolver.Decode(-75594718)))
        {
            ObjectArray2 box = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75594718), StringResolver.Decode(-75609455)) as ObjectArray2;
            trimBox = ToRectangle(box);
        }
        return trimBox;
    }

    /// <summary>
    /// Same lazy read-and-cache rule as GetCropBox, for another key.
    /// </summary>
    public RectangleF GetArtBox()
    {
        if (artBox == RectangleF.Empty && GetDocumentNode().ContainsKey2(StringResolver.Decode(-75594692)))
        {
            ObjectArray2 box = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75594692), StringResolver.Decode(-75609455)) as ObjectArray2;
            artBox = ToRectangle(box);
        }
        return artBox;
    }

    /// <summary>
    /// Returns the Document3 passed to the constructor. Most callers cast it to PdfDocument3.
    /// </summary>
    public Document3 GetHost()
    {
        return document;
    }

    /// <summary>
    /// Returns the writer, not a document object; the Document3 is available from GetHost.
    /// </summary>
    public DocumentWriter2 GetDocument()
    {
        return writer;
    }

    /// <summary>
    /// Builds resourceCache once. If the page has its own entry and nothing has been loaded yet,
    /// that entry is resolved and wrapped. Otherwise the base cache is used. When that cache is
    /// empty, an entry found under the parent key is adopted: a direct dictionary is copied onto
    /// the page and its xObjects sub-dictionary is pruned, while a reference is adopted only if its
    /// entries match.
    /// </summary>
    internal override ImageResourceCache GetResourceCache()
    {
        if (resourceCache == null)
        {
            // This branch handles pages with no entry of their own, or a repeat load after
            // resourcesLoaded is set. The else branch further down handles the page's own entry.
            if (!GetDocumentNode().ContainsKey2(StringResolver.Decode(-75517609)) || resourcesLoaded)
            {
                resourceCache = base.GetResourceCache();
                // The fallback runs only when the base cache has no resource map or no entries,
                // and the page has the parent key.
                if ((resourceCache.LoadResourceMap().Count == 0 || resourceCache.GetEntries().Count == 0) && GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609455)))
                {
                    PdfObject2 value = GetDocumentNode().GetValue(StringResolver.Decode(-75609455));
                    PropertyBag3 parent = null;
                    // The parent link may be indirect or direct. Both forms are reduced to a
                    // PropertyBag3 here.
                    if (value is ValueReference)
                    {
                        parent = (value as ValueReference).GetValue() as PropertyBag3;
                    }
                    else
                    {
                        parent = value as PropertyBag3;
                    }
                    if (parent.ContainsKey2(StringResolver.Decode(-75517609)))
                    {
                        value = parent.GetValue(StringResolver.Decode(-75517609));
                        // A direct, non-empty dictionary on the parent is stored on this page,
                        // then narrowed so that its xObjects entry keeps only the names that this
                        // page's content streams use.
                        if (value is PropertyBag3 && (value as PropertyBag3).GetEntries().Count > 0)
                        {
                            GetDocumentNode().SetValue(StringResolver.Decode(-75517609), value);
                            resourceCache = new ImageResourceCache((PropertyBag3)value);
                            PropertyBag3 usedResources = new PropertyBag3();
                            if (resourceCache.ContainsKey2(StringResolver.Decode(-75517593)))
                            {
                                PropertyBag3 xObjects = resourceCache.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
                                if (xObjects != null)
                                {
                                    // The content entry may be an array of streams or one stream.
                                    // Both shapes are parsed, and each stream gets
                                    // ApplyFilterChain before its bytes are scanned.
                                    ObjectArray2 contents = DocumentWriter2.UnwrapIndirect(GetDocumentNode().GetValue(StringResolver.Decode(-75671123))) as ObjectArray2;
                                    if (contents != null)
                                    {
                                        for (int index = 0; index < contents.GetCount(); index++)
                                        {
                                            PdfStream2 stream = DocumentWriter2.UnwrapIndirect(contents[index]) as PdfStream2;
                                            stream.ApplyFilterChain();
                                            CollectReferencedResources(stream, xObjects, usedResources);
                                        }
                                    }
                                    else
                                    {
                                        PdfStream2 stream = DocumentWriter2.UnwrapIndirect(GetDocumentNode().GetValue(StringResolver.Decode(-75671123))) as PdfStream2;
                                        stream.ApplyFilterChain();
                                        CollectReferencedResources(stream, xObjects, usedResources);
                                    }
                                    // Replaces the xObjects sub-dictionary in the cache with
                                    // usedResources, which holds only the references that
                                    // CollectReferencedResources found.
                                    resourceCache.SetEntry(StringResolver.Decode(-75517593), usedResources);
                                    SetResourceDictionary(resourceCache);
                                }
                            }
                        }
                        else if (value is ValueReference)
                        {
                            // The parent's dictionary is adopted when the current cache is empty,
                            // or when the entry counts are equal and the loop finds matching
                            // entries. One cache key missing from the target sets matches to false
                            // and stops the loop. A key that is present but whose value is not
                            // found leaves matches unchanged.
                            bool matches = false;
                            ValueReference reference = value as ValueReference;
                            if (reference != null)
                            {
                                PropertyBag3 target = reference.GetValue() as PropertyBag3;
                                if (target.GetEntries().Count == resourceCache.GetEntries().Count || resourceCache.GetEntries().Count == 0)
                                {
                                    foreach (KeyValuePair<PdfName, PdfObject2> entry in resourceCache.GetEntries())
                                    {
                                        if (target.GetEntries().ContainsKey(entry.Key))
                                        {
                                            if (target.GetEntries().ContainsValue(resourceCache[entry.Key]))
                                            {
                                                matches = true;
                                            }
                                        }
                                        else
                                        {
                                            matches = false;
                                            break;
                                        }
                                    }
                                    if (matches || resourceCache.GetEntries().Count == 0)
                                    {
                                        GetDocumentNode().SetValue(StringResolver.Decode(-75517609), value);
                                        resourceCache = new ImageResourceCache((PropertyBag3)reference.GetValue());
                                    }
                                    SetResourceDictionary(resourceCache);
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Own-entry path. WriteObject resolves the stored value, and the result becomes
                // the cache.
                PdfObject2 resources = GetDocumentNode().GetValue(StringResolver.Decode(-75517609));
                PropertyBag3 resolved = writer.WriteObject(resources) as PropertyBag3;
                resourceCache = new ImageResourceCache(resolved);
                // A different object back from WriteObject means the stored value was not the
                // dictionary itself. The pair is then passed to afbu, and the cache gets
                // Position(-1) unless the writer is deferred.
                if (!ReferenceEquals(resolved, resources))
                {
                    writer.GetDocument().apob().afbu(resolved, resourceCache);
                    if (!writer.IsDeferred())
                    {
                        resourceCache.Position(-1);
                    }
                }
                else
                {
                    // When the stored value already is the dictionary, the node's entry is
                    // replaced by the cache wrapper, so later reads of the entry return the same
                    // object.
                    GetDocumentNode().SetValue(StringResolver.Decode(-75517609), resourceCache);
                }
                SetResourceDictionary(resourceCache);
            }
            // Set on both paths, including when the fallback found nothing to adopt.
            resourcesLoaded = true;
        }
        return resourceCache;
    }

    /// <summary>
    /// Parses the stream's bytes into operations. For each operation whose zlc() equals the decoded
    /// operator, the first operand from zld() has its leading '/' stripped (so "/Im1" becomes
    /// "Im1") and is looked up in source. Only values that are ValueReference are copied into
    /// target under that name.
    /// </summary>
    private void CollectReferencedResources(PdfStream2 stream, PropertyBag3 source, PropertyBag3 target)
    {
        ContentParser parser = new ContentParser(stream.GetBytes());
        ChildList2 operations = parser.Parse();
        if (operations != null)
        {
            for (int index = 0; index < operations.GetChildren().Count; index++)
            {
                if (operations.GetChildren()[index].zlc() == StringResolver.Decode(-75525979))
                {
                    source.ContainsKey2(operations.GetChildren()[index].zld()[0]);
                    ValueReference reference = source.GetValue(operations.GetChildren()[index].zld()[0].TrimStart('/')) as ValueReference;
                    if (reference != null)
                    {
                        target[operations.GetChildren()[index].zld()[0].TrimStart('/')] = reference;
                    }
                }
            }
        }
    }

    public List<PropertyBag3> GetChildren()
    {
        return children;
    }

    public void SetChildren(List<PropertyBag3> value)
    {
        children = value;
    }

    /// <summary>
    /// Takes the first two numbers of the resolved box array as (x, y) and caches them. The array
    /// must resolve. GetSize writes one when none exists.
    /// </summary>
    internal override PointF GetContentOrigin()
    {
        if (contentOrigin == PointF.Empty)
        {
            ObjectArray2 box = GetDocumentNode().Resolve(GetDocument(), StringResolver.Decode(-75623370), StringResolver.Decode(-75609455)) as ObjectArray2;
            float x = (box[0] as NumericValue).FloatValue();
            float y = (box[1] as NumericValue).FloatValue();
            contentOrigin = new PointF(x, y);
        }
        return contentOrigin;
    }

    /// <summary>
    /// Returns the live array, so callers that add to it change the page's recorded keys.
    /// </summary>
    internal ObjectArray2 GetExtraArray()
    {
        return extraArray;
    }

    internal void SetExtraArray(ObjectArray2 value)
    {
        extraArray = value;
    }

    /// <summary>
    /// Handlers are combined into one multicast delegate. Removing a handler that was never added
    /// leaves the list unchanged.
    /// </summary>
    public void AddChanged(EventHandler handler)
    {
        changedHandlers += handler;
    }

    public void RemoveChanged(EventHandler handler)
    {
        changedHandlers -= handler;
    }

    /// <summary>
    /// Walks the resolved annotation array. For entries with one subtype, under an active
    /// encryptor, it runs Write2 on their target's appearance stream. For entries of another
    /// subtype, when a form exists, it registers them with the form. It records every indirect
    /// entry's key and adds qualifying entries to children, then creates a new AnnotationList for
    /// this page.
    /// </summary>
    internal void ApplyContentRefs(List<long> fieldIds)
    {
        isRebuilding = true;
        ObjectArray2 annots = null;
        if (GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
        {
            // WriteObject resolves the entry whether it is stored directly or by reference. A
            // non-array result skips the loop but still builds an empty AnnotationList.
            annots = writer.WriteObject(GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
            PdfDocument3 pdf = GetHost() as PdfDocument3;
            if (annots != null)
            {
                for (int index = 0; index < annots.GetCount(); index++)
                {
                    PropertyBag3 annot = writer.WriteObject(annots[index]) as PropertyBag3;
                    ValueReference reference = annots[index] as ValueReference;
                    // This branch runs only when apod() has an encryptor whose zvu() is true and
                    // the entry is a dictionary with the subtype key.
                    if (pdf.apod() != null
                        && pdf.apod().GetEncryptor() != null && pdf.apod().GetEncryptor().zvu()
                        && annot != null && annot.ContainsKey2(StringResolver.Decode(-75527467)))
                    {
                        PdfName subtype = annot.GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;
                        if (subtype != null && subtype.GetName() == StringResolver.Decode(-75576303))
                        {
                            ValueReference targetReference = annot.GetValue(StringResolver.Decode(-75576724)) as ValueReference;
                            if (targetReference != null)
                            {
                                PropertyBag3 target = targetReference.GetValue() as PropertyBag3;
                                PropertyBag3 appearance = null;
                                if (target != null && target.ContainsKey2(StringResolver.Decode(-75520332)))
                                {
                                    if (target.GetValue(StringResolver.Decode(-75520332)) is PropertyBag3)
                                    {
                                        appearance = target.GetValue(StringResolver.Decode(-75520332)) as PropertyBag3;
                                    }
                                    else if (target.GetValue(StringResolver.Decode(-75520332)) is ValueReference)
                                    {
                                        appearance = (target.GetValue(StringResolver.Decode(-75520332)) as ValueReference).GetValue() as PropertyBag3;
                                    }
                                    if (appearance != null)
                                    {
                                        ValueReference normal = appearance.GetValue(StringResolver.Decode(-75684969)) as ValueReference;
                                        if (normal != null)
                                        {
                                            IKey key = normal.GetKey();
                                            PdfStream2 stream = normal.GetValue() as PdfStream2;
                                            IFlagSource source = stream;
                                            if (source != null)
                                            {
                                                // adtt is filled from a LabelText through advu only
                                                // when a password handler exists and adtt is still
                                                // the empty string. That happens before the stream
                                                // is written with the encryptor and the reference's
                                                // object number.
                                                if (pdf.HasPasswordHandler() && pdf.adtt == string.Empty)
                                                {
                                                    LabelText label = new LabelText();
                                                    pdf.advu(label);
                                                    pdf.adtt = label.GetText();
                                                }
                                                pdf.adwj(pdf.apod().GetEncryptor().zvu());
                                                source.Write2(pdf.apod().GetEncryptor(), key.ith);
                                            }
                                            if (stream != null)
                                            {
                                                stream.ApplyFilterChain();
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    if (annot != null && annot.ContainsKey2(StringResolver.Decode(-75527467)))
                    {
                        PdfName subtype = annot.GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;
                        // The form branch requires both the matching subtype and an AcroForm. When
                        // called from GetRenderer, fieldIds is then non-null, because GetObjectIds
                        // builds its list whenever GetAcroForm() is non-null.
                        if (subtype != null && subtype.GetName().ToString() == StringResolver.Decode(-75578022) && pdf.GetAcroForm() != null)
                        {
                            if (annot.ContainsKey2(StringResolver.Decode(-75609455)))
                            {
                                PropertyBag3 parent = (annot.GetEntries()[new PdfName(StringResolver.Decode(-75609455))] as ValueReference).GetValue() as PropertyBag3;
                                if (parent != null)
                                {
                                    // A parent without the first decoded key is added to mha()
                                    // once, unless this entry's object number is already among
                                    // fieldIds. A parent that has that key but lacks the second
                                    // one instead loses its link from this entry.
                                    if (!parent.ContainsKey2(StringResolver.Decode(-75577849)))
                                    {
                                        if (reference != null && reference.GetKey() != null && !fieldIds.Contains(reference.GetKey().ith) && !pdf.GetAcroForm().mha().Contains(parent))
                                        {
                                            pdf.GetAcroForm().mha().Add(parent);
                                        }
                                    }
                                    else if (!parent.ContainsKey2(StringResolver.Decode(-75619268)))
                                    {
                                        annot.Remove(StringResolver.Decode(-75609455));
                                    }
                                }
                            }
                            else if (!pdf.GetAcroForm().mha().Contains(annot))
                            {
                                // Entries without a parent key are grouped in mgt by their name
                                // string. A name already in mgt gets the entry appended. A new
                                // group is created only when mgw().rkh does not already list that
                                // name.
                                if (pdf.GetAcroForm().mgt == null)
                                {
                                    pdf.GetAcroForm().mgt = new Dictionary<string, List<PropertyBag3>>();
                                }
                                if (annot.ContainsKey2(StringResolver.Decode(-75685771)))
                                {
                                    string name = (annot.GetEntries()[new PdfName(StringResolver.Decode(-75685771))] as TextValue).acky();
                                    if (pdf.GetAcroForm().mgt.ContainsKey(name))
                                    {
                                        pdf.GetAcroForm().mgt[name].Add(annot);
                                    }
                                    else if (!pdf.GetAcroForm().mgw().rkh.Contains(name))
                                    {
                                        List<PropertyBag3> group = new List<PropertyBag3>();
                                        group.Add(annot);
                                        pdf.GetAcroForm().mgt.Add(name, group);
                                    }
                                }
                            }
                        }
                    }
                    // Only indirect entries that carry a key are tracked. Direct annotation
                    // dictionaries are never added to extraArray or children.
                    if (reference != null && reference.GetKey() != null)
                    {
                        if (!extraArray.Contains((PdfObject2)reference.GetKey()))
                        {
                            extraArray.Add((PdfObject2)reference.GetKey());
                        }
                        // When advu() is false, an entry joins children if there is no form, or if
                        // fieldIds is non-null and lacks its object number. When advu() is true,
                        // it joins if it resolved to a dictionary and its number is not in
                        // fieldIds. The Contains check keeps children free of duplicates.
                        if (!pdf.advu())
                        {
                            if ((pdf.GetAcroForm() == null || fieldIds != null && !fieldIds.Contains(reference.GetKey().ith)) && !children.Contains(annot))
                            {
                                children.Add(annot);
                            }
                        }
                        else if (annot != null && reference.GetKey() != null && (fieldIds == null || !fieldIds.Contains(reference.GetKey().ith)) && !children.Contains(annot))
                        {
                            children.Add(annot);
                        }
                    }
                }
            }
        }
        annotations = new AnnotationList(this);
        SetRenderer(annotations);
    }

    /// <summary>
    /// Returns null while there is no form and nothing has been cached. Otherwise it builds the
    /// list once: for each DocumentNode2 in mgw(), the resolved node's key comes from afbu, or from
    /// GetReference when afbu reports notFound. Items of other types are skipped, and the same
    /// number can appear twice.
    /// </summary>
    internal List<long> GetObjectIds()
    {
        PdfDocument3 pdf = GetHost() as PdfDocument3;
        if (objectIds == null && pdf.GetAcroForm() != null)
        {
            objectIds = new List<long>();
            foreach (object item in pdf.GetAcroForm().mgw())
            {
                DocumentNode2 node = item as DocumentNode2;
                if (node != null)
                {
                    PdfObject2 resolved = node.ResolveNode(node.GetProperties(), node.Resolver());
                    bool notFound;
                    IKey key = GetHost().apob().afbu(resolved, out notFound);
                    if (notFound)
                    {
                        key = GetDocument().GetReference(resolved);
                    }
                    objectIds.Add(key.ith);
                }
            }
        }
        return objectIds;
    }

    /// <summary>
    /// Removes the element's annotation, and first any related dictionary it links to under the
    /// decoded key, from the annotation array, from the xref table along with everything they
    /// reference, and from children. The array is marked dirty and written back into the page.
    /// Nothing happens when the page has no annotation array.
    /// </summary>
    internal void ReplaceObject(ContentElement element)
    {
        if (GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
        {
            ObjectArray2 annots = writer.WriteObject(GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
            ValueReference elementReference = new ValueReference(element.GetProperties());
            if (element.GetProperties().ContainsKey2(StringResolver.Decode(-75575358)))
            {
                PropertyBag3 related = null;
                if (element.GetProperties()[new PdfName(StringResolver.Decode(-75575358))] is ValueReference)
                {
                    related = (element.GetProperties()[new PdfName(StringResolver.Decode(-75575358))] as ValueReference).GetValue() as PropertyBag3;
                }
                else
                {
                    related = element.GetProperties()[new PdfName(StringResolver.Decode(-75575358))] as PropertyBag3;
                }
                // Removal from the array matches a newly built ValueReference against the existing
                // entries. The xref entry is dropped only when afbw returns an index other than
                // -1.
                annots.Remove(new ValueReference(related));
                PdfObject2 resolvedRelated = writer.WriteObject(related);
                int relatedIndex = writer.GetXrefTable().afbw(resolvedRelated);
                if (relatedIndex != -1)
                {
                    writer.GetXrefTable().afbv(relatedIndex);
                }
                RemoveXrefEntries(resolvedRelated);
                GetChildren().Remove(related);
            }
            annots.Remove(elementReference);
            annots.MarkDirty();
            PdfObject2 resolved = writer.WriteObject(element.GetProperties());
            int index = writer.GetXrefTable().afbw(resolved);
            if (index != -1)
            {
                writer.GetXrefTable().afbv(index);
            }
            RemoveXrefEntries(resolved);
            GetChildren().Remove(element.GetProperties());
            // SetEntry stores the edited array back on the page so the removal is part of the
            // node's contents.
            GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), annots);
        }
    }

    /// <summary>
    /// Accepts a dictionary or a reference to one. For every entry holding a reference or
    /// dictionary, the resolved value is dropped from the xref table when afbw finds it, and the
    /// walk recurses into it. Two keys are skipped, one of them the parent key, so the walk never
    /// follows those links.
    /// </summary>
    private void RemoveXrefEntries(PdfObject2 value)
    {
        PropertyBag3 dictionary = value as PropertyBag3;
        if (dictionary == null && value is ValueReference)
        {
            dictionary = (value as ValueReference).GetValue() as PropertyBag3;
        }
        if (dictionary != null)
        {
            foreach (KeyValuePair<PdfName, PdfObject2> entry in dictionary.GetEntries())
            {
                if (entry.Value is ValueReference || entry.Value is PropertyBag3)
                {
                    if (entry.Key.GetName() != StringResolver.Decode(-75685735) && entry.Key.GetName() != StringResolver.Decode(-75609455))
                    {
                        PdfObject2 resolved = writer.WriteObject(entry.Value);
                        int index = writer.GetXrefTable().afbw(resolved);
                        if (index != -1)
                        {
                            writer.GetXrefTable().afbv(index);
                        }
                        RemoveXrefEntries(entry.Value);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Stores the bounds, then for a non-empty list reparses the page content and re-emits each
    /// operation that ProcessContentOperation does not handle. When any operation was handled, the
    /// page content is replaced with the rebuilt stream and unused xObjects names are removed. With
    /// a null or empty list only boundsList changes.
    /// </summary>
    internal void ApplyBounds(List<RectangleF> bounds)
    {
        boundsList = bounds;
        if (bounds != null && bounds.Count > 0)
        {
            // The thread culture is switched to invariant so that numbers written and parsed while
            // rebuilding use '.' decimals. The finally block restores it even when processing
            // throws.
            CultureInfo previousCulture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            try
            {
                Matrix transform = null;
                LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);
                GraphicsState3 state = new GraphicsState3();
                // Identity matrix (1,0,0,1,0,0), pushed as the starting graphics state before any
                // operation is processed.
                state.aqiy = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
                GraphicsStack.Push(state);
                using (MemoryStream content = new MemoryStream())
                {
                    GetPageList().akvu(content);
                    content.Position = 0L;
                    ContentParser parser = new ContentParser(content.ToArray());
                    LayoutState = parser.Parse();
                }
                PdfStream2 output = new PdfStream2();
                List<string> usedNames = new List<string>();
                ContentInterpreter2 interpreter = new ContentInterpreter2(output, LayoutState.GetChildren().Count);
                bool modified = false;
                // transform is always null here. usedNames is filled through
                // ProcessContentOperation and later decides which xObjects names survive. An
                // operation for which it returns true is not passed to the interpreter.
                for (int index = 0; index < LayoutState.GetChildren().Count; index++)
                {
                    if (ProcessContentOperation(index, transform, usedNames))
                    {
                        modified = true;
                    }
                    else
                    {
                        interpreter.ProcessOperator(LayoutState, index, null);
                    }
                }
                if (modified)
                {
                    // With a content array, every old item's dictionary gets arpl set and the
                    // array is reduced to one reference to the new stream. With a single stream,
                    // its bytes are replaced in place after one entry is removed from it.
                    if (GetDocumentNode().ContainsKey2(StringResolver.Decode(-75671123)))
                    {
                        ObjectArray2 contents = GetDocumentNode().GetValue(StringResolver.Decode(-75671123)) as ObjectArray2;
                        output.SetNew(true);
                        if (contents != null)
                        {
                            foreach (PdfObject2 item in GetOrCreateContainer())
                            {
                                PropertyBag3 dictionary = AsDictionary(item);
                                if (dictionary != null)
                                {
                                    dictionary.arpl = true;
                                }
                            }
                            contents.Clear();
                            contents.Add(new ValueReference(output));
                        }
                        else
                        {
                            PdfStream2 stream = GetDocumentNode().GetValue(StringResolver.Decode(-75671123)) as PdfStream2;
                            if (stream != null)
                            {
                                stream.ClearContent();
                                stream.GetEntries().Remove(new PdfName(StringResolver.Decode(-75624396)));
                                stream.SetBytes(output.GetBytes());
                                stream.SetNew(true);
                            }
                            GetCurrentRecord().aonl(new PdfContentWriter(stream));
                        }
                    }
                    ImageResourceCache resources = GetResourceCache();
                    if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75517593)))
                    {
                        PropertyBag3 xObjects = resources.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
                        if (xObjects != null)
                        {
                            // The keys are copied into a new list so entries can be removed from
                            // xObjects while looping.
                            foreach (PdfName name in new List<PdfName>(xObjects.GetKeys()))
                            {
                                if (!usedNames.Contains(name.GetName()))
                                {
                                    xObjects.Remove(name.GetName());
                                    xObjects.MarkDirty();
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = previousCulture;
            }
        }
    }

    /// <summary>
    /// Returns a direct dictionary, or the dictionary one reference points to. Any other value
    /// gives null.
    /// </summary>
    private PropertyBag3 AsDictionary(PdfObject2 value)
    {
        PropertyBag3 dictionary = null;
        if (value is PropertyBag3)
        {
            dictionary = value as PropertyBag3;
        }
        else if (value is ValueReference)
        {
            dictionary = (value as ValueReference).GetValue() as PropertyBag3;
        }
        return dictionary;
    }

    /// <summary>
    /// Invokes every subscribed handler with this page as sender. With no subscribers it does
    /// nothing.
    /// </summary>
    protected void OnChanged(EventArgs e)
    {
        if (changedHandlers != null)
        {
            changedHandlers(this, e);
        }
    }

    /// <summary>
    /// Subscribed to the node's changing event. The document is told through apns only when it has
    /// an itemChangedHandler, and this page's Changed is raised in every case.
    /// </summary>
    private void HandleChanging(object sender, ContextEventArgs2 e)
    {
        if (document.itemChangedHandler != null)
        {
            document.apns(this);
        }
        OnChanged(new EventArgs());
    }

    private void HandleChanged(object sender, ContextEventArgs2 e)
    {
    }

    /// <summary>
    /// Builds one MeasuredText per font reference in EntryValues, skipping fonts already cached in
    /// the host's ObjectsByOffset. Each run is sized from the page content and built from a
    /// standard font, a System.Drawing font, or a composite font's descriptor, depending on the
    /// font's subtype. Only runs whose size was found are named, cached and returned.
    /// </summary>
    internal MeasuredText[] CreateTextRuns()
    {
        List<MeasuredText> runs = new List<MeasuredText>();
        LoadResources();
        if (EntryValues != null)
        {
            foreach (ValueReference entry in EntryValues)
            {
                if ((GetHost() as PdfDocument3).ObjectsByOffset.ContainsKey(entry.GetKey().ith))
                {
                    continue;
                }
                bool hasSize = false;
                PropertyBag3 properties = entry.GetValue() as PropertyBag3;
                // 12 is the fallback size. When FindFontResourceName returns null, the size stays
                // 12 and the run still counts as sized.
                float fontSize = 12f;
                PdfName fontName = GetDocument().WriteObject(properties.GetValue(StringResolver.Decode(-75528016))) as PdfName;
                MeasuredText text;
                if (PdfDocument2.conformance != 0)
                {
                    text = new StandardFontMetrics(Standard14Font.Helvetica, 8f, FontStyle2.Regular, true);
                }
                else
                {
                    text = new StandardFontMetrics((StandardFontMetrics)PdfDocument2.GetDefaultFont(), fontSize);
                }
                string resourceName = FindFontResourceName(fontName);
                if (resourceName != null)
                {
                    fontSize = FindFontSize(resourceName);
                }
                // A negative size becomes 12. A size of 0 means the name was not found in the page
                // content, so each PendingLinks stream is scanned in turn until one yields a
                // positive size.
                if (fontSize < 0f)
                {
                    fontSize = 12f;
                }
                if (fontSize == 0f && PendingLinks != null && PendingLinks.Count > 0)
                {
                    foreach (PdfStream2 link in PendingLinks)
                    {
                        link.ApplyFilterChain();
                        MemoryStream buffer = new MemoryStream();
                        link.GetStream().WriteTo(buffer);
                        fontSize = FindFontSize(resourceName, buffer);
                        buffer.Dispose();
                        if (fontSize > 0f)
                        {
                            break;
                        }
                    }
                }
                // A run whose size is still 0 is not added and not cached in ObjectsByOffset, so a
                // later call tries that font again.
                if (fontSize == 0f)
                {
                    hasSize = false;
                    fontSize = 12f;
                }
                else
                {
                    hasSize = true;
                }
                if (properties.ContainsKey2(StringResolver.Decode(-75527467)))
                {
                    PdfName subtype = GetDocument().WriteObject(properties.GetValue(StringResolver.Decode(-75527467))) as PdfName;
                    if (subtype.GetName() == StringResolver.Decode(-75528586))
                    {
                        try
                        {
                            // ParseStandardFont throws ArgumentException for a base name that is
                            // not a Standard14Font value. The catch below then builds metrics from
                            // the default font, named after the font's own family.
                            Standard14Font standardFont = ParseStandardFont(fontName.GetName());
                            FontStyle2 standardStyle = ParseFontStyle(fontName.GetName());
                            if (PdfDocument2.conformance != 0)
                            {
                                text = new StandardFontMetrics(standardFont, fontSize, standardStyle, true);
                            }
                            else
                            {
                                text = new StandardFontMetrics(standardFont, fontSize, standardStyle);
                            }
                        }
                        catch (ArgumentException)
                        {
                            FontProperties2 fontProperties = CreateFontProperties(properties, fontSize, fontName);
                            // Text before the first '+' is dropped. For "ABCDEF+Name" the family
                            // becomes "Name", and with no '+' IndexOf gives -1, so the whole name
                            // is kept.
                            string family = fontName.GetName().Substring(fontName.GetName().IndexOf('+') + 1);
                            FontStyle2 style = FontStyle2.Regular;
                            // Each marker is a decoded string. A match either sets the style or
                            // cuts the family at the marker's first occurrence, dropping the rest.
                            // The later combined-style test overrides whatever the earlier chain
                            // chose.
                            if (family.Contains(StringResolver.Decode(-75567551)))
                            {
                                family = family.Remove(family.IndexOf(StringResolver.Decode(-75567551)));
                            }
                            else if (family.Contains(StringResolver.Decode(-75517922)))
                            {
                                style = FontStyle2.Bold;
                            }
                            else if (family.Contains(StringResolver.Decode(-75518066)))
                            {
                                style = FontStyle2.Italic;
                            }
                            if (family.Contains(StringResolver.Decode(-75518042)))
                            {
                                style = FontStyle2.Bold | FontStyle2.Italic;
                            }
                            if (family.Contains(StringResolver.Decode(-75574353)))
                            {
                                family = family.Remove(family.IndexOf(StringResolver.Decode(-75574353)));
                            }
                            if (family.Contains(StringResolver.Decode(-75688555)))
                            {
                                family = family.Remove(family.IndexOf(StringResolver.Decode(-75688555)));
                            }
                            text = new StandardFontMetrics((StandardFontMetrics)PdfDocument2.GetDefaultFont(), fontSize, style);
                            // The cursor is read before SetContainer replaces the container.
                            // Reattaching it afterwards keeps the default font's cursor under the
                            // new properties.
                            CloneableCursor cursor = text.GetContainer().GetContainer();
                            text.SetContainer(fontProperties);
                            text.GetContainer().fontName = family;
                            text.GetContainer().SetContainer(cursor);
                        }
                    }
                    else if (subtype.GetName() == StringResolver.Decode(-75528598))
                    {
                        FontProperties2 fontProperties = CreateFontProperties(properties, fontSize, fontName);
                        string family = fontName.GetName().Substring(fontName.GetName().IndexOf('+') + 1);
                        FontStyle style = FontStyle.Regular;
                        if (family.Contains(StringResolver.Decode(-75567551)))
                        {
                            family = family.Remove(family.IndexOf(StringResolver.Decode(-75567551)));
                        }
                        else if (family.Contains(StringResolver.Decode(-75517922)))
                        {
                            style = FontStyle.Bold;
                        }
                        else if (family.Contains(StringResolver.Decode(-75518066)))
                        {
                            style = FontStyle.Italic;
                        }
                        if (family.Contains(StringResolver.Decode(-75518042)))
                        {
                            style = FontStyle.Bold | FontStyle.Italic;
                        }
                        if (family.Contains(StringResolver.Decode(-75574353)))
                        {
                            family = family.Remove(family.IndexOf(StringResolver.Decode(-75574353)));
                        }
                        if (family.Contains(StringResolver.Decode(-75688555)))
                        {
                            family = family.Remove(family.IndexOf(StringResolver.Decode(-75688555)));
                        }
                        if (family.Contains(StringResolver.Decode(-75526424)))
                        {
                            family = family.Replace(StringResolver.Decode(-75526424), StringResolver.Decode(-75665965));
                        }
                        // Installed family names are compared after a decoded string is removed
                        // from them. On a match the installed name is used, and without one the
                        // family string is passed to Font as it stands.
                        foreach (FontFamily installed in FontFamily.Families)
                        {
                            string compactName = installed.Name.Replace(StringResolver.Decode(-75665965), string.Empty);
                            if (family.Equals(compactName))
                            {
                                family = installed.Name;
                                break;
                            }
                        }
                        // The run is flagged embedded only when the font dictionary has the
                        // decoded key.
                        bool embedded = false;
                        if (properties.ContainsKey2(StringResolver.Decode(-75528085)))
                        {
                            embedded = true;
                        }
                        text = new PdfFont2(new Font(family, fontSize, style), embedded);
                        CloneableCursor cursor = text.GetContainer().GetContainer();
                        text.SetContainer(fontProperties);
                        text.GetContainer().fontName = family;
                        text.GetContainer().SetContainer(cursor);
                    }
                    else if (subtype.GetName() == StringResolver.Decode(-75528626) && properties.ContainsKey2(StringResolver.Decode(-75528085)))
                    {
                        // Composite path: the descriptor comes from the first descendant font when
                        // one exists, and from the font itself only when there is no descendants
                        // array. Without a descriptor or base name, the default-font run built
                        // earlier is kept.
                        ObjectArray2 descendants = null;
                        if (properties.ContainsKey2(StringResolver.Decode(-75518283)))
                        {
                            descendants = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75518283))) as ObjectArray2;
                        }
                        PropertyBag3 descendant = null;
                        if (descendants != null && descendants.GetCount() > 0)
                        {
                            descendant = DocumentWriter2.UnwrapIndirect(descendants[0]) as PropertyBag3;
                        }
                        PropertyBag3 descriptor = null;
                        if (descendant != null && descendant.ContainsKey2(StringResolver.Decode(-75518369)))
                        {
                            descriptor = DocumentWriter2.UnwrapIndirect(descendant.GetValue(StringResolver.Decode(-75518369))) as PropertyBag3;
                        }
                        else if (descendants == null && properties.ContainsKey2(StringResolver.Decode(-75518369)))
                        {
                            descriptor = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75518369))) as PropertyBag3;
                        }
                        if (descriptor != null)
                        {
                            PdfName baseFont = DocumentWriter2.UnwrapIndirect(descriptor.GetValue(StringResolver.Decode(-75597650))) as PdfName;
                            if (baseFont != null)
                            {
                                FontProperties2 fontProperties = CreateFontProperties(descendant ?? properties, fontSize, baseFont);
                                string family = baseFont.GetName().Substring(baseFont.GetName().IndexOf('+') + 1);
                                FontStyle style = FontStyle.Regular;
                                if (family.Contains(StringResolver.Decode(-75567551)))
                                {
                                    family = family.Remove(family.IndexOf(StringResolver.Decode(-75567551)));
                                }
                                else if (family.Contains(StringResolver.Decode(-75517922)))
                                {
                                    style = FontStyle.Bold;
                                }
                                else if (family.Contains(StringResolver.Decode(-75518066)))
                                {
                                    style = FontStyle.Italic;
                                }
                                if (family.Contains(StringResolver.Decode(-75518042)))
                                {
                                    style = FontStyle.Bold | FontStyle.Italic;
                                }
                                if (family.Contains(StringResolver.Decode(-75574353)))
                                {
                                    family = family.Remove(family.IndexOf(StringResolver.Decode(-75574353)));
                                }
                                if (family.Contains(StringResolver.Decode(-75688555)))
                                {
                                    family = family.Remove(family.IndexOf(StringResolver.Decode(-75688555)));
                                }
                                foreach (FontFamily installed in FontFamily.Families)
                                {
                                    string compactName = installed.Name.Replace(StringResolver.Decode(-75665965), string.Empty);
                                    if (family.Equals(compactName))
                                    {
                                        // System.Drawing.Font throws ArgumentException when a
                                        // family lacks the requested style. A missing style
                                        // therefore falls back to the first available one in the
                                        // order Regular, Italic, Bold, Strikeout, Underline.
                                        if (!installed.IsStyleAvailable(style))
                                        {
                                            if (installed.IsStyleAvailable(FontStyle.Regular))
                                            {
                                                style = FontStyle.Regular;
                                            }
                                            else if (installed.IsStyleAvailable(FontStyle.Italic))
                                            {
                                                style = FontStyle.Italic;
                                            }
                                            else if (installed.IsStyleAvailable(FontStyle.Bold))
                                            {
                                                style = FontStyle.Bold;
                                            }
                                            else if (installed.IsStyleAvailable(FontStyle.Strikeout))
                                            {
                                                style = FontStyle.Strikeout;
                                            }
                                            else if (installed.IsStyleAvailable(FontStyle.Underline))
                                            {
                                                style = FontStyle.Underline;
                                            }
                                        }
                                        family = installed.Name;
                                        break;
                                    }
                                }
                                text = new PdfFont2(new Font(family, fontSize, style), true);
                                CloneableCursor cursor = text.GetContainer().GetContainer();
                                text.SetContainer(fontProperties);
                                text.GetContainer().fontName = family;
                                text.GetContainer().SetContainer(cursor);
                            }
                        }
                    }
                }
                // Cached by the reference's object number, which is what the skip at the top of
                // the loop tests on later calls.
                if (text != null && hasSize)
                {
                    text.SetName(fontName.GetName());
                    (GetHost() as PdfDocument3).ObjectsByOffset.Add(entry.GetKey().ith, text);
                    runs.Add(text);
                }
            }
        }
        return runs.ToArray();
    }

    /// <summary>
    /// Resets the annotation list and clears children, objectIds and EntryValues in place. Callers
    /// holding these lists see them emptied rather than replaced.
    /// </summary>
    internal override void ReleaseResources()
    {
        if (annotations != null)
        {
            annotations.Reset();
        }
        base.ReleaseResources();
        if (children != null)
        {
            children.Clear();
        }
        if (objectIds != null)
        {
            objectIds.Clear();
        }
        if (EntryValues != null)
        {
            EntryValues.Clear();
        }
    }

    /// <summary>
    /// Writes the page content to a buffer, finds the first occurrence of resourceName and reads
    /// the rest of that line split on spaces. Three tokens give the middle one as the size: a line
    /// read from the match as name, 12 and a third token yields 12. Any other token count gives 12,
    /// and no match gives 0.
    /// </summary>
    private float FindFontSize(string resourceName)
    {
        MemoryStream buffer = new MemoryStream();
        GetPageList().akvu(buffer);
        float fontSize = 0f;
        string content = TextValue.acky(buffer.ToArray());
        TextScanner scanner = new TextScanner(content);
        if (content.Contains(resourceName))
        {
            int position = content.IndexOf(resourceName);
            scanner.SetPosition(position);
            string[] parts = scanner.ReadLine().Split(' ');
            if (parts.Length == 3)
            {
                fontSize = float.Parse(parts[1], CultureInfo.InvariantCulture);
            }
            else
            {
                fontSize = 12f;
            }
        }
        return fontSize;
    }

    /// <summary>
    /// Same scan as the overload above, but over a buffer the caller supplies and disposes.
    /// </summary>
    private float FindFontSize(string resourceName, MemoryStream buffer)
    {
        float fontSize = 0f;
        string content = TextValue.acky(buffer.ToArray());
        TextScanner scanner = new TextScanner(content);
        if (content.Contains(resourceName))
        {
            int position = content.IndexOf(resourceName);
            scanner.SetPosition(position);
            string[] parts = scanner.ReadLine().Split(' ');
            if (parts.Length == 3)
            {
                fontSize = float.Parse(parts[1], CultureInfo.InvariantCulture);
            }
            else
            {
                fontSize = 12f;
            }
        }
        return fontSize;
    }

    /// <summary>
    /// Reads tokens while keeping the last three. When the token after current equals the decoded
    /// marker, current is parsed into value and the token before it is returned. For tokens a, b,
    /// 12 and then the marker, the result is value 12 and "b". Without the marker, value stays 0.
    /// </summary>
    internal string ParseLastNumber(string content, out float value)
    {
        // Encoding.ASCII turns non-ASCII characters into '?', so tokens containing them are
        // changed before parsing.
        SeekableStreamReader reader = new SeekableStreamReader(new MemoryStream(Encoding.ASCII.GetBytes(content)));
        reader.SetPosition(0L);
        string current = reader.ReadToken();
        string next = reader.ReadToken();
        string previous = null;
        value = 0f;
        while (next != null && next != string.Empty)
        {
            previous = current;
            current = next;
            next = reader.ReadToken();
            if (next == StringResolver.Decode(-75525749))
            {
                value = (float)double.Parse(current, NumberStyles.Float, CultureInfo.InvariantCulture);
                break;
            }
        }
        return previous;
    }

    /// <summary>
    /// Fills properties only when the font has a descriptor key that resolves to a dictionary.
    /// Otherwise a blank FontProperties2 is returned. lineHeight is the first metric minus the
    /// second: 900 and -200 give 1100. The widths array is read from the font itself, and every
    /// element must be numeric.
    /// </summary>
    private FontProperties2 CreateFontProperties(PropertyBag3 font, float fontSize, PdfName name)
    {
        FontProperties2 properties = new FontProperties2();
        if (font.ContainsKey2(StringResolver.Decode(-75518369)))
        {
            PropertyBag3 descriptor = DocumentWriter2.UnwrapIndirect(font.GetValue(StringResolver.Decode(-75518369))) as PropertyBag3;
            if (descriptor != null)
            {
                if (descriptor.ContainsKey2(StringResolver.Decode(-75597742)))
                {
                    NumericValue left = DocumentWriter2.UnwrapIndirect(descriptor.GetValue(StringResolver.Decode(-75597742))) as NumericValue;
                    if (left != null)
                    {
                        properties.leftSpacingUnits = left.IntValue();
                    }
                }
                if (descriptor.ContainsKey2(StringResolver.Decode(-75597713)))
                {
                    NumericValue right = DocumentWriter2.UnwrapIndirect(descriptor.GetValue(StringResolver.Decode(-75597713))) as NumericValue;
                    if (right != null)
                    {
                        properties.rightSpacingUnits = right.IntValue();
                    }
                }
                properties.fontSize = fontSize;
                properties.lineHeight = properties.leftSpacingUnits - properties.rightSpacingUnits;
                properties.fontStyleName = name.GetName();
                if (font.ContainsKey2(StringResolver.Decode(-75518509)))
                {
                    ObjectArray2 widths = DocumentWriter2.UnwrapIndirect(font.GetValue(StringResolver.Decode(-75518509))) as ObjectArray2;
                    if (widths != null)
                    {
                        int[] values = new int[widths.GetCount()];
                        for (int index = 0; index < widths.GetCount(); index++)
                        {
                            values[index] = (widths[index] as NumericValue).IntValue();
                        }
                        properties.SetContainer(new IntSequence(values));
                    }
                }
                properties.fontName = name.GetName();
            }
        }
        return properties;
    }

    /// <summary>
    /// Takes the text after the first marker and matches it exactly against the decoded suffixes.
    /// No marker, or an unknown suffix, gives Regular.
    /// </summary>
    private FontStyle2 ParseFontStyle(string name)
    {
        int index = name.IndexOf(StringResolver.Decode(-75688555));
        FontStyle2 style = FontStyle2.Regular;
        if (index >= 0)
        {
            string suffix = name.Substring(index + 1, name.Length - index - 1);
            if (suffix == StringResolver.Decode(-75518066) || suffix == StringResolver.Decode(-75518053))
            {
                style = FontStyle2.Italic;
            }
            else if (suffix == StringResolver.Decode(-75517922))
            {
                style = FontStyle2.Bold;
            }
            else if (suffix == StringResolver.Decode(-75518042) || suffix == StringResolver.Decode(-75518025))
            {
                style = FontStyle2.Bold | FontStyle2.Italic;
            }
        }
        return style;
    }

    /// <summary>
    /// The base name is the text before the first marker. One decoded name maps to TimesRoman, and
    /// any other is parsed case-insensitively as a Standard14Font, throwing ArgumentException when
    /// it is not a member.
    /// </summary>
    private Standard14Font ParseStandardFont(string name)
    {
        int index = name.IndexOf(StringResolver.Decode(-75688555));
        Standard14Font font = Standard14Font.Helvetica;
        string baseName = name;
        if (index >= 0)
        {
            baseName = name.Substring(0, index);
        }
        if (baseName == StringResolver.Decode(-75519248))
        {
            font = Standard14Font.TimesRoman;
        }
        else
        {
            font = (Standard14Font)Enum.Parse(typeof(Standard14Font), baseName, true);
        }
        return font;
    }

    /// <summary>
    /// Returns the key of the first font resource whose decoded entry has the same name as
    /// fontName, or null when there is none. This goes through GetResourceCache, so it may trigger
    /// loading. Each entry's value must be a reference to a dictionary.
    /// </summary>
    private string FindFontResourceName(PdfName fontName)
    {
        ImageResourceCache resources = GetResourceCache();
        if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
        {
            if (resources.GetValue(StringResolver.Decode(-75596960)) is PropertyBag3)
            {
                foreach (KeyValuePair<PdfName, PdfObject2> entry in (resources.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3).GetEntries())
                {
                    PropertyBag3 font = (entry.Value as ValueReference).GetValue() as PropertyBag3;
                    if ((GetDocument().WriteObject(font.GetValue(StringResolver.Decode(-75528016))) as PdfName).GetName() == fontName.GetName())
                    {
                        return entry.Key.GetName();
                    }
                }
            }
        }
        return null;
    }
}
