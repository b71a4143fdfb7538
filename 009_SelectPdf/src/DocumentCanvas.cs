/*
 * Models a PDF page canvas over the page dictionary given to the constructor: it lazily builds the
 * annotation and selection lists, writes layout and rotation entries into that dictionary, and
 * caches a rendered snapshot that is recaptured when annotations, elements or the dirty flag
 * change. Content edits start from BuildSlots, which pairs each bounds rectangle with a capture
 * tile and an image. BindContent and RelocateContent then walk the /StructParent tree of the
 * resource dictionary for a /StructElem matching a tile and swap its entry for a reference to the
 * new content. PdfPage4 instances edit the parent dictionary in place, while PageElement instances
 * rewrite the object by number through AttachElement. RelocateContent also offers the replacement
 * to adjacent pages when the tile runs past the page bottom.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

public abstract partial class DocumentCanvas : ISource {
    bool isExportingText = false;
    internal List<string> ExtractedKeys = new List<string>();
    /// <summary>
    /// -1 means nothing is selected; GetSelectedIndex then creates an annotation and selects it.
    /// </summary>
    int selectedIndex = -1;
    /// <summary>
    /// Set once by the constructor and never null afterwards; Artifact, Rotate and /ParentTree are
    /// written into this dictionary.
    /// </summary>
    PropertyBag3 pageDictionary;
    ImageResourceCache layoutEngine = null;
    AnnotationList2 pageList;
    AnnotationList elements;
    List<PdfName> entryKeys;
    internal List<PdfObject2> EntryValues;
    /// <summary>
    /// Last captured snapshot; GetCachedSnapshot replaces it when any of the cached values below no
    /// longer match.
    /// </summary>
    PdfPage3 cachedBuffer = null;
    /// <summary>
    /// Set by SetSelectedIndex, BindContent and RelocateContent; forces the next GetCachedSnapshot
    /// call to recapture.
    /// </summary>
    bool isDirty = false;
    /// <summary>
    /// Compared against CountElements() to detect element changes since the last capture.
    /// </summary>
    int cachedHash;
    /// <summary>
    /// Compared against the page-list count to detect added or removed annotations.
    /// </summary>
    int cachedCount;
    /// <summary>
    /// Maps a tile's Index to its Label; BindContent fills it from the tiles and clears it once a
    /// match is made.
    /// </summary>
    Dictionary<int, string> labelMap = new Dictionary<int, string>();
    /// <summary>
    /// Compared against the byte length of the serialized annotations to detect annotation edits.
    /// </summary>
    long cachedLength = 0;
    /// <summary>
    /// Set by FindMatchingEntry whenever it descends into a nested /StructParent dictionary.
    /// </summary>
    bool hasNestedEntry = false;
    bool isRendering = false;
    static object syncLock = new object();
    int nestingDepth;
    internal List<PdfStream2> PendingLinks;
    /// <summary>
    /// Selects which branch of AttachElement decides the new flag on the rewritten stream.
    /// </summary>
    internal bool isTemplateMode;
    LayoutKind layoutKind;
    RotationAngle rotationSetting;
    internal bool isFrozen;
    internal bool IsRendering;
    List<FontMetricsReader> FontList = new List<FontMetricsReader>();
    List<bool> ImageFlags = new List<bool>();
    PageMetadataReader resourceMerger = new PageMetadataReader();
    /// <summary>
    /// Filled by BuildSlots only while it is null; once set it is returned unchanged by every later
    /// call.
    /// </summary>
    internal CaptureTile[] ImageEntries = null;
    /// <summary>
    /// Layout state and info are dropped by ClearCaches after each BuildSlots fill.
    /// </summary>
    internal ChildList2 LayoutState = null;
    internal PropertyBag LayoutInfo = null;
    /// <summary>
    /// One rectangle per tile; BuildSlots walks this list in order to assign tile bounds.
    /// </summary>
    List<RectangleF> Bounds = new List<RectangleF>();
    internal List<RectangleF> boundsList;
    float baseOffset;
    char[] delimiters = new char[] {
        '(',
        ')',
        '[',
        ']',
        '<',
        '>'
    };
    ArrayList ImageList = new ArrayList();
    List<CaptureTile> ImageEntryList = new List<CaptureTile>();
    List<string> ImageNames = new List<string>();
    internal Stack<GraphicsState3> GraphicsStack = new Stack<GraphicsState3>();
    Stack<System.Drawing.Drawing2D.GraphicsState> graphicsStateStack = new Stack<System.Drawing.Drawing2D.GraphicsState>();
    float gapSize;
    string fontKey;
    bool isRenderPass = false;
    string currentText;
    float defaultWidth = 100;
    float fontSize;
    AffineTransform currentMatrix;
    AffineTransform footerStyle;
    internal AffineTransform ParentTransform = AffineTransform.Identity();
    public abstract SizeF GetPageSize();
    internal abstract PointF GetContentOrigin();
    internal int Padding;
    int defaultCapacity = 100;
    int lastChar;
    EmbeddedFont2 frameInfo;
    internal Dictionary<int, int> indexMap;
    double charWidth;
    float fontScale = 0.001f;
    double scaleY;
    AffineTransform bodyStyle;
    DpiConverter styleResolver;
    ProductStack graphics;
    System.Drawing.Graphics graphics2;
    bool hasSavedState = false;
    PointF origin = PointF.Empty;
    bool isBoundsValid = false;
    RectangleF contentBounds;
    RectangleF bounds;
    float cursorX;
    string lastText = string.Empty;
    bool hasCustomSize = false;
    bool addSpaceBetween;
    bool isBusy;
    bool isJustified;
    bool inTextBlock;
    bool isEnabled;
    bool hasPendingIndent;
    /// <summary>
    /// Takes the page dictionary that all later reads and writes go through; a null argument throws
    /// ArgumentNullException.
    /// </summary>
    internal DocumentCanvas(PropertyBag3 a) {
        graphics = new ProductStack();
        if( graphics != null)
            graphics.Clear();
        if(a == null)
            throw new ArgumentNullException("File cannot be null.");
        pageDictionary = a;
    }
    /// <summary>
    /// Fills the tiles once: tileIndex advances for every bounds rectangle, imageIndex only for
    /// dirty tiles, so the rendered images are consumed one per dirty tile. Example: dirty flags
    /// false, true, true give tile 0 a null image, tile 1 images[0] and tile 2 images[1].
    /// </summary>
    public CaptureTile[] BuildSlots() {
        if(ImageEntries == null) {
            try {
                // Renders the images consumed by dirty tiles; the returned array is indexed by
                // imageIndex, not by tile position.
                System.Drawing.Image[] images = RenderImages(true);
                int tileIndex = 0;
                int imageIndex = 0;
                foreach(var v in Bounds) {
                    // Clean tiles get bounds and an index equal to their position but no image.
                    if(ImageEntries[tileIndex].IsDirty() == false) {
                        ImageEntries[tileIndex].Bounds(v);
                        ImageEntries[tileIndex].Image((System.Drawing.Image)null);
                        ImageEntries[tileIndex].Index(tileIndex);
                        tileIndex++;
                    }
                    else if(ImageEntries[tileIndex].IsDirty() == true) {
                        System.Drawing.Image img = images[imageIndex];
                        ImageEntries[tileIndex].Bounds(v);
                        ImageEntries[tileIndex].Image(img);
                        ImageEntries[tileIndex].Index(tileIndex);
                        tileIndex++;
                        imageIndex++;
                    }
                }
            }
            catch(Exception) {
                ClearCaches();
                throw;
            }
            // Layout caches are released after every fill attempt, successful or not.
            ClearCaches();
            return ImageEntries;
        }
        return ImageEntries;
    }
    /// <summary>
    /// Empties the entries and children collections returned by the getters before dropping the
    /// references.
    /// </summary>
    void ClearCaches() {
        if(LayoutInfo != null)
            LayoutInfo.GetEntries().Clear();
        LayoutInfo = null;
        if(LayoutState != null)
            LayoutState.GetChildren().Clear();
        LayoutState = null;
    }
    GraphicsState3 PeekElement() {
        return GraphicsStack.Peek();
    }
    public PageCanvas GetCurrentRecord() {
        return GetCurrentPage().GetAppearance();
    }
    internal bool IsRendering2() {
        return isRendering;
    }
    internal void SetRendering(bool a) {
        isRendering = a;
    }
    public AnnotationList2 GetPageList() {
        if(pageList == null) {
            pageList = new AnnotationList2(this);
        }
        return pageList;
    }
    public AnnotationList GetSelectionModel() {
        (this as PageElement).GetRenderer();
        // Because && binds tighter than ||, the list is rebuilt when it is null, or when its store
        // is empty while the list itself still reports items.
        if(elements == null || elements.GetStore().GetCount() == 0 && elements.GetCount() != 0) {
            elements = new AnnotationList(this as PageElement);
        }
        return elements;
    }
    public LayoutKind GetLayoutKind() {
        return layoutKind;
    }
    /// <summary>
    /// LayoutKind.None leaves the Artifact entry untouched; Row writes /TR, Column /TD and
    /// Structure /Structure.
    /// </summary>
    public void SetLayoutKind(LayoutKind kind) {
        layoutKind = kind;
        if(layoutKind != LayoutKind.None) {
            string text = string.Empty;
            if(layoutKind == LayoutKind.Row) {
                text = "/TR";
            }
            if(layoutKind == LayoutKind.Column) {
                text = "/TD";
            }
            if(layoutKind == LayoutKind.Structure) {
                text = "/Structure";
            }
            GetDocumentNode()["Artifact"] = new PdfName(text);
        }
    }
    /// <summary>
    /// Lazily creates and selects an annotation when the list is empty or nothing is selected, so
    /// GetCurrentPage always has an entry to index.
    /// </summary>
    public int GetSelectedIndex() {
        if(GetPageList().GetCount() == 0 || selectedIndex == -1) {
            Annotation2 annotation = GetPageList().CreateAnnotation();
            selectedIndex = GetPageList().IndexOf(annotation);
        }
        return selectedIndex;
    }
    /// <summary>
    /// Accepts only 0 through count minus 1 and marks the canvas dirty so the next snapshot is
    /// recaptured.
    /// </summary>
    public void SetSelectedIndex(int a) {
        if(a < 0 || a > GetPageList().GetCount() - 1)
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75595097), StringResolver.Decode(-75595086));
        selectedIndex = a;
        isDirty = true;
    }
    public Annotation2 GetCurrentPage() {
        return GetPageList()[GetSelectedIndex()];
    }
    /// <summary>
    /// Normalizes /ParentTree into an array: a direct array is returned; a reference to an array is
    /// resolved; a reference to a stream is wrapped in a new one-element array that is stored back;
    /// anything else, or a missing entry, is replaced with a new empty array.
    /// </summary>
    internal ObjectArray2 GetOrCreateContainer() {
        PdfObject2 value = pageDictionary.GetValue("/ParentTree");
        ObjectArray2 array = value as ObjectArray2;
        ValueReference reference = value as ValueReference;
        if(reference != null) {
            array = reference.GetValue() as ObjectArray2;
            if(array == null) {
                PdfStream2 stream = reference.GetValue() as PdfStream2;
                if (stream != null) {
                    array = new ObjectArray2();
                    array.Add(new ValueReference((PdfObject2)stream));
                    pageDictionary["/ParentTree"] = array;
                }
            }
        }
        if (array == null) {
            array = new ObjectArray2();
            pageDictionary["/ParentTree"] = array;
        }
        return array;
    }
    public PropertyBag3 GetDocumentNode() {
        return pageDictionary;
    }
    /// <summary>
    /// Rereads the rotation through GetRotation2 on every call and keeps the last value in
    /// rotationSetting.
    /// </summary>
    public RotationAngle GetRotation() {
        rotationSetting = GetRotation2();
        return rotationSetting;
    }
    /// <summary>
    /// Only PageElement instances write Rotate; the enum value times 90 is reduced modulo 360, so
    /// an underlying value of 5 gives 450 and is stored as 90.
    /// </summary>
    public void SetRotation(RotationAngle angle) {
        if(this is PageElement) {
            rotationSetting = angle;
            int fullTurn = 360;
            int degrees = ((int)rotationSetting) * 90;
            if(degrees >= 360) {
                degrees = degrees % fullTurn;
            }
            NumericValue value = new NumericValue(degrees);
            GetDocumentNode()["Rotate"] = value;
        }
    }
    internal Orientation GetFrameLayout() {
        return GetOrientation();
    }
    /// <summary>
    /// Serializes the annotations into a throwaway memory stream only to compare its length with
    /// cachedLength; a capture also happens when dirty, when no buffer or an empty buffer is
    /// cached, or when the annotation or element counts differ.
    /// </summary>
    internal PdfPage3 GetCachedSnapshot() {
        bool changed = false;
        MemoryStream stream = new MemoryStream();
        try {
            GetPageList().WriteAnnotations(stream);
            if(cachedLength != stream.Length)
                changed = true;
        }
        finally {
            stream.Dispose();
        }
        if(cachedBuffer == null || cachedBuffer.aelt.GetBytes().Length == 0 || (cachedCount != (pageList == null ? 0 : pageList.GetCount()) || cachedHash != CountElements()))
            changed = true;
        if(isDirty | changed)
            cachedBuffer = CaptureRenderSnapshot();
        return cachedBuffer;
    }
    internal int GetNestingDepth() {
        return nestingDepth;
    }
    /// <summary>
    /// Always clears the stream content, marking it dirty first only when the owner's apnz().mkd()
    /// returns true. For a PageElement with checkHost false the host is not queried; other types
    /// leave the stream untouched.
    /// </summary>
    void ClearStream(PdfStream2 stream, bool checkHost) {
        if(this is PdfPage4) {
            if((this as PdfPage4).GetRootContent().apnz().mkd()) {
                stream.MarkDirty();
                stream.ClearContent();
            }
            else
                stream.ClearContent();
        }
        else if(this is PageElement) {
            if(checkHost && (this as PageElement).GetHost().apnz().mkd()) {
                stream.MarkDirty();
                stream.ClearContent();
            }
            else
                stream.ClearContent();
        }
    }
    /// <summary>
    /// Metafile content is rejected before the null and index checks. isDirty is set before any
    /// lookup, so even a failed attempt forces the next snapshot to be recaptured.
    /// </summary>
    public void BindContent(int pageIndex, ImageSource2 content) {
        if(content is MetafileDrawing)
            throw new NotSupportedException("Editing tagged pdf is not supported.");
        if(pageIndex < 0)
            throw new ArgumentException("PageIndex must be non negative.");
        if(content == null)
            throw new System.NullReferenceException("Drawable cannot be null. Create an image or add a new TextBlock.");
        isDirty = true;
        try {
            CaptureTile[] tiles = BuildSlots();
            content.Prepare();
            ValueReference reference = new ValueReference((ISource)content);
            ImageResourceCache resources = GetResourceDictionary();
            for(int k = 0; k < tiles.Length; k++) {
                // Only the first label seen for each tile index is recorded.
                if(!labelMap.ContainsKey(tiles[k].Index()))
                    labelMap.Add(tiles[k].Index(), tiles[k].Label());
            }
            // pageIndex must be one of the tile Index values; for tiles filled by BuildSlots these
            // equal array positions, so the check also keeps tiles[pageIndex] in range.
            if(!labelMap.ContainsKey(pageIndex))
                throw new ArgumentException("Page index out of range.");
            // Nothing is replaced unless the resource dictionary has a /StructParent entry holding
            // a dictionary or a reference to one.
            if(resources.ContainsKey2("/StructParent")) {
                if(resources.GetValue("/StructParent") is PropertyBag3 || resources.GetValue("/StructParent") is ValueReference) {
                    PropertyBag3 parent = resources.GetValue("/StructParent") as PropertyBag3;
                    if(resources.GetValue("/StructParent") is ValueReference)
                        if(parent == null) {
                            PropertyBag3 resolved = (resources.GetValue("/StructParent") as ValueReference).GetValue() as PropertyBag3;
                            parent = resolved;
                        }
                    PropertyBag3 pending = new PropertyBag3();
                    // FindMatchingEntry searches nested levels itself, so one pass over parent's
                    // entries is enough; parent then becomes null to end the while loop.
                    while(parent != null && parent != null) {
                        foreach(var item in parent.GetEntries()) {
                            PropertyBag3 element;
                            bool found = false;
                            var entry = item;
                            // Searches this entry and its nested /K children for a /StructElem
                            // whose stripped key equals the tile label and whose decoded size
                            // equals the tile image size.
                            entry = FindMatchingEntry(entry, tiles[pageIndex].Label(), (SizeF)tiles[pageIndex].Image().Size, out found);
                            // A reference entry is resolved to its dictionary while parent stays
                            // the dictionary being walked, so parent.GetValue(label) below still
                            // yields the ValueReference and its object number.
                            if(entry.Value is ValueReference) {
                                element = (entry.Value as ValueReference).GetValue() as PropertyBag3;
                            }
                            else {
                                element = entry.Value as PropertyBag3;
                            }
                            // Replacement requires both a match from FindMatchingEntry and a /Type
                            // of /StructElem on the resolved element.
                            if(element.ContainsKey2("/Type") & found && (element.GetValue("/Type") as PdfName).GetName() == "/StructElem") {
                                resources.GetValue("/StructParent");
                                string label = entry.Key.ToString();
                                label = StripMarker(label);
                                FaxImageDecoder decoder = new FaxImageDecoder(element, new FontMetricsReader());
                                // The decoder's Y resolution is used as width and its X resolution
                                // as height, matching the order FindMatchingEntry compares.
                                SizeF size = new SizeF(decoder.GetYResolution(), decoder.GetXResolution());
                                if(tiles[pageIndex].Label() == label && (SizeF)tiles[pageIndex].Image().Size == size) {
                                    foreach(CaptureTile tile in tiles) {
                                        found = true;
                                        if(tiles[pageIndex].Image() != null) {
                                            // The object number comes from the reference stored
                                            // under the stripped label and identifies the object
                                            // AttachElement rewrites.
                                            long objectNumber = (parent.GetValue(label) as ValueReference).GetKey().ith;
                                            int counter = 0;
                                            foreach(var pair in pending.GetEntries()) {
                                                if(counter == pending.CountEntries() - 1)
                                                    parent = pending.GetValue(pair.Key.GetName()) as PropertyBag3;
                                                counter++;
                                            }
                                            pending.Clear5();
                                            // Old stream content is cleared with checkHost false,
                                            // so a PageElement never marks it dirty here.
                                            if((entry.Value as ValueReference).GetValue() is PdfStream2) {
                                                PdfStream2 stream = (entry.Value as ValueReference).GetValue() as PdfStream2;
                                                ClearStream(stream, false);
                                            }
                                            float height = tiles[pageIndex].Image().Height;
                                            RectangleF area = tiles[pageIndex].Bounds();
                                            float top = area.Top;
                                            SizeF pageSize = GetPageSize();
                                            // The fit test subtracts the tile's top plus image
                                            // height from the page height; page 792, top 700 and
                                            // height 100 give -8, so the tile overflows. In this
                                            // method both outcomes perform the same replacement.
                                            if(pageSize.Height - (top + height) >= 0) {
                                                // PdfPage4 swaps the key's value in the parent
                                                // dictionary; PageElement leaves the parent entry
                                                // and rewrites the numbered object through
                                                // AttachElement instead.
                                                if(this is PdfPage4) {
                                                    parent.GetEntries().Remove(entry.Key);
                                                    parent.GetEntries().Add(entry.Key, reference);
                                                    parent.MarkDirty();
                                                    break;
                                                }
                                                else if(this is PageElement) {
                                                    AttachElement(objectNumber, reference);
                                                }
                                                break;
                                            }
                                            else {
                                                if(this is PdfPage4) {
                                                    parent.GetEntries().Remove(entry.Key);
                                                    parent.GetEntries().Add(entry.Key, reference);
                                                    parent.MarkDirty();
                                                    break;
                                                }
                                                else if(this is PageElement) {
                                                    AttachElement(objectNumber, reference);
                                                }
                                                break;
                                            }
                                        }
                                        // Reached only when the matched tile has no image; the fit
                                        // test then uses the tile bounds height instead of an
                                        // image height.
                                        long referenceNumber = (entry.Value as ValueReference).GetKey().ith;
                                        if((entry.Value as ValueReference).GetValue() is PdfStream2) {
                                            PdfStream2 stream = (entry.Value as ValueReference).GetValue() as PdfStream2;
                                            ClearStream(stream, false);
                                        }
                                        float tileHeight = tiles[pageIndex].Bounds().Height;
                                        float tileTop = tiles[pageIndex].Bounds().Top;
                                        SizeF currentSize = GetPageSize();
                                        if((currentSize.Height - (tileTop + tileHeight)) >= 0) {
                                            if(this is PdfPage4) {
                                                parent.GetEntries().Remove(entry.Key);
                                                parent.GetEntries().Add(entry.Key, reference);
                                                parent.MarkDirty();
                                                break;
                                            }
                                            else if(this is PageElement) {
                                                AttachElement(referenceNumber, reference);
                                            }
                                            break;
                                        }
                                        else {
                                            if(this is PdfPage4) {
                                                parent.GetEntries().Remove(entry.Key);
                                                parent.GetEntries().Add(entry.Key, reference);
                                                parent.MarkDirty();
                                                break;
                                            }
                                            else if(this is PageElement) {
                                                AttachElement(referenceNumber, reference);
                                            }
                                            break;
                                        }
                                    }
                                }
                            }
                            // A match ends the search: parent becomes null to stop the while loop,
                            // and labelMap is cleared so the next call rebuilds it from fresh
                            // tiles.
                            if(found) {
                                parent = null;
                                labelMap.Clear();
                                break;
                            }
                        }
                        parent = null;
                    }
                }
            }
        }
        catch(Exception ex) {
            // Failures propagate to the caller.
            if(ex is ArgumentException) {
                throw ex;
            }
            throw;
        }
    }
    /// <summary>
    /// Recursive search. An entry matches when it resolves to a /StructElem whose stripped key
    /// equals label and whose decoded size equals size. Nested /K children with a /StructParent are
    /// then searched, and their result replaces keyValue and found even when this level already
    /// matched. With no match the original entry is returned.
    /// </summary>
    KeyValuePair<PdfName, PdfObject2> FindMatchingEntry(KeyValuePair<PdfName, PdfObject2> entry, string label, SizeF size, out bool found) {
        found = false;
        KeyValuePair<PdfName, PdfObject2> keyValue = entry;
        PropertyBag3 element = new PropertyBag3();
        if(entry.Value is ValueReference)
            element = (entry.Value as ValueReference).GetValue() as PropertyBag3;
        else
            element = entry.Value as PropertyBag3;
        // The size is built with Y resolution as width and X resolution as height, the same order
        // the callers use.
        if(element.ContainsKey2("/Type") && (element.GetValue("/Type") as PdfName).GetName() == "/StructElem") {
            string name = entry.Key.ToString();
            name = StripMarker(name);
            FaxImageDecoder decoder = new FaxImageDecoder(element, new FontMetricsReader());
            SizeF sf = new SizeF(decoder.GetYResolution(), decoder.GetXResolution());
            if(name == label) {
                if(sf == size) {
                    found = true;
                    keyValue = entry;
                }
            }
        }
        if(element.ContainsKey2("/K")) {
            if(element.GetValue("/K") is ValueReference) {
                element = (element.GetValue("/K") as ValueReference).GetValue() as PropertyBag3;
            }
            else
                element = element.GetValue("/K") as PropertyBag3;
            // A /StructParent under /K marks the tree as nested; a child with /Type is searched as
            // one element under the current key, otherwise each of its entries is searched until
            // one matches.
            if(element != null && element.ContainsKey2("/StructParent")) {
                hasNestedEntry = true;
                PropertyBag3 child = element.GetValue("/StructParent") as PropertyBag3;
                if(child.ContainsKey2("/Type")) {
                    KeyValuePair<PdfName, PdfObject2> nested = new KeyValuePair<PdfName, PdfObject2>(entry.Key, child);
                    keyValue = FindMatchingEntry(nested, label, size, out found);
                }
                else
                {
                    foreach (var pair in child.GetEntries())
                    {
                        keyValue = FindMatchingEntry(pair, label, size, out found);
                        if (found)
                            break;
                    }
                }
            }
        }
        return keyValue;
    }
    /// <summary>
    /// Rewrites an existing object in place: it is fetched by number with generation 0, cleared,
    /// and filled with the source dictionary's entries, so every reference to that object number
    /// sees the new content.
    /// </summary>
    internal void AttachElement(long objectNumber, ValueReference source) {
        // The writer comes from the PdfPage4 page root or the PageElement document, falling back
        // to the host's apod() when that is null.
        DocumentWriter2 writer = (this is PdfPage4) ? ((this as PdfPage4).GetPageRoot()) : ((this as PageElement).GetDocument());
        if(writer == null)
            writer = ((this as PageElement).GetHost() as PdfDocument3).apod();
        IKey key = new IKey(objectNumber, 0);
        PropertyBag3 target = writer.WriteObject(key) as PropertyBag3;
        target.Clear5();
        PropertyBag3 values = source.GetValue() as PropertyBag3;
        PdfStream2 sourceStream = source.GetValue() as PdfStream2;
        foreach(var pair in values.GetEntries()) {
            target.GetEntries().Add(pair.Key, pair.Value);
        }
        target.MarkDirty();
        PdfStream2 stream = target as PdfStream2;
        // In template mode, a dictionary under the decoded key is replaced by a two-element array
        // of a new empty dictionary and that dictionary, and the stream is flagged new with its
        // filter removed on save; otherwise it is flagged not new.
        if (isTemplateMode)
        {
            if(target.ContainsKey2(StringResolver.Decode(-75600998)))
            {
                PropertyBag3 page = target.GetValue(StringResolver.Decode(-75600998)) as PropertyBag3;
                if(page != null)
                {
                    ObjectArray2 array = new ObjectArray2();
                    array.Add(new PropertyBag3());
                    array.Add(page);
                    target.SetEntry(StringResolver.Decode(-75600998), array);
                    stream.SetNew(true);
                    stream.removeFilterOnSave = true;
                }
                else
                {
                    stream.SetNew(false);
                }
            }
            else
            {
                stream.SetNew(false);
            }
        }
        else if(target.ContainsKey2(StringResolver.Decode(-75501114)))
        {
            stream.SetNew(false);
        }
        else
        {
            stream.SetNew(true);
        }
        // The source stream's bytes are written last, after the dictionary entries and flags are
        // set.
        stream.SetBytes(sourceStream.GetBytes());
    }
    /// <summary>
    /// Like BindContent, but matches a /StructElem only by its stripped key equal to a, with no
    /// size check. It clears old streams with the host check and, when the tile overflows the page
    /// bottom, also offers the replacement to neighbouring pages.
    /// </summary>
    internal void RelocateContent(string a, ImageSource2 c) {
        if( c is MetafileDrawing )
            throw new NotSupportedException("Editing tagged pdf is not supported.");
        if(c == null)
            throw new System.NullReferenceException("Drawable cannot be null. Create an image or add a new TextBlock.");
        isDirty = true;
        try
        {
            CaptureTile[] tiles = BuildSlots();
            c.Prepare();
            ValueReference reference = new ValueReference((ISource)c);
            ImageResourceCache resources = GetResourceDictionary();
            // A missing /StructParent, or one that resolves to no dictionary, leaves the tree
            // unchanged.
            if(resources.ContainsKey2("/StructParent")) {
                PropertyBag3 root = null;
                if(resources.GetValue("/StructParent") is PropertyBag3)
                    root = resources.GetValue("/StructParent") as PropertyBag3;
                else if(resources.GetValue("/StructParent") is ValueReference)
                    root = (resources.GetValue("/StructParent") as ValueReference).GetValue() as PropertyBag3;
                if(root != null) {
                    PropertyBag3 parent = root;
                    PropertyBag3 pending = new PropertyBag3();
                    while(parent != null && parent != null) {
                        PropertyBag3 current = parent;
                        foreach(var entry in parent.GetEntries()) {
                            PropertyBag3 element;
                            bool found = false;
                            if(entry.Value is ValueReference)
                                element = (entry.Value as ValueReference).GetValue() as PropertyBag3;
                            else
                                element = entry.Value as PropertyBag3;
                            if(element.ContainsKey2("/Type") && (element.GetValue("/Type") as PdfName).GetName() == "/StructElem") {
                                resources.GetValue("/StructParent");
                                string label = entry.Key.ToString();
                                foreach(CaptureTile tile in tiles) {
                                    label = StripMarker(label);
                                    // A tile matches only when its label equals both the entry's
                                    // stripped key and the requested label a.
                                    if(tile.Label() == label && label == a) {
                                        found = true;
                                        if(tile.Image() != null) {
                                            // The object number is read before the entry is
                                            // removed, because the lookup goes through parent's
                                            // entry under that label.
                                            long objectNumber = (parent.GetValue(label) as ValueReference).GetKey().ith;
                                            int counter = 0;
                                            // pending records each nested dictionary descended
                                            // into; on a match its last entry becomes parent, so
                                            // the edit lands in the most recently entered level.
                                            foreach(var pair in pending.GetEntries()) {
                                                if(counter == pending.CountEntries() - 1)
                                                    parent = pending.GetValue(pair.Key.GetName()) as PropertyBag3;
                                                counter++;
                                            }
                                            pending.Clear5();
                                            if((entry.Value as ValueReference).GetValue() is PdfStream2) {
                                                PdfStream2 stream = (entry.Value as ValueReference).GetValue() as PdfStream2;
                                                ClearStream(stream, true);
                                            }
                                            // The old entry is removed before the fit test so both
                                            // paths re-add the same key pointing at the new
                                            // content.
                                            parent.GetEntries().Remove(entry.Key);
                                            float height = tile.Image().Height;
                                            RectangleF area = tile.Bounds();
                                            float top = area.Top;
                                            SizeF pageSize = GetPageSize();
                                            if(pageSize.Height - (top + height) >= 0) {
                                                parent.GetEntries().Add(entry.Key, reference);
                                                parent.MarkDirty();
                                                break;
                                            }
                                            parent.GetEntries().Add(entry.Key, reference);
                                            parent.MarkDirty();
                                            // On overflow the local entry is still replaced, and
                                            // the same key and object number are also offered to
                                            // an adjacent page.
                                            ReplaceOnNeighbourPage(entry.Key.ToString(), reference, objectNumber);
                                            break;
                                        }
                                        if((entry.Value as ValueReference).GetValue() is PdfStream2) {
                                            PdfStream2 stream = (entry.Value as ValueReference).GetValue() as PdfStream2;
                                            ClearStream(stream, true);
                                        }
                                        // Reached only when the matched tile has no image; the fit
                                        // test then uses the tile bounds height.
                                        long referenceNumber = (entry.Value as ValueReference).GetKey().ith;
                                        parent.GetEntries().Remove(entry.Key);
                                        float tileHeight = tile.Bounds().Height;
                                        float tileTop = tile.Bounds().Top;
                                        SizeF currentSize = GetPageSize();
                                        if((currentSize.Height - (tileTop + tileHeight)) >= 0) {
                                            parent.GetEntries().Add(entry.Key, reference);
                                            parent.MarkDirty();
                                            break;
                                        }
                                        parent.GetEntries().Add(entry.Key, reference);
                                        parent.MarkDirty();
                                        ReplaceOnNeighbourPage(entry.Key.ToString(), reference, referenceNumber);
                                        break;
                                    }
                                }
                            }
                            // Descends into /K: a /StructParent there becomes the next parent,
                            // walked on the next pass of the while loop, and is recorded in
                            // pending under the current key.
                            if(!found && element.ContainsKey2("/K")) {
                                if(element.GetValue("/K") is ValueReference) {
                                    element = (element.GetValue("/K") as ValueReference).GetValue() as PropertyBag3;
                                }
                                else
                                    element = element.GetValue("/K") as PropertyBag3;
                                if(element != null && element.ContainsKey2("/StructParent")) {
                                    parent = element.GetValue("/StructParent") as PropertyBag3;
                                    PropertyBag3.PutValue(pending, entry.Key.GetName(), parent);
                                }
                            }
                            else if(found) {
                                parent = null;
                                break;
                            }
                        }
                        if(parent == current)
                            parent = null;
                    }
                }
            }
        }
        catch(Exception ex) {
            if(ex is ArgumentException) {
                throw ex;
            }
            throw;
        }
    }
    /// <summary>
    /// Only PageElement instances look at other pages. Before the last page it tries the next page,
    /// then the previous one if that fails and one exists. On the last page it tries only the
    /// previous page. Example: with 5 pages, index 2 tries 3 then 1, and index 4 tries only 3; a
    /// single page tries nothing.
    /// </summary>
    void ReplaceOnNeighbourPage(string key, ValueReference reference, long objectNumber) {
        if(!(this is PageElement))
            return;
        var pages = ((this as PageElement).GetHost() as PdfDocument3).GetPages();
        // index and count come from mqn and mqo on the host's page collection.
        int index = pages.mqn(this);
        int count = pages.mqo();
        if(index < pages.mqo() - 1) {
            PageElement neighbour = pages[index + 1] as PageElement;
            if(TryReplaceBlock(neighbour, key, reference, objectNumber) || index <= 0)
                return;
            neighbour = pages[index - 1] as PageElement;
            TryReplaceBlock(neighbour, key, reference, objectNumber);
            return;
        }
        if(index <= 0)
            return;
        PageElement previous = pages[index - 1] as PageElement;
        if(TryReplaceBlock(previous, key, reference, objectNumber) || index >= count - 1)
            return;
        previous = pages[index + 1] as PageElement;
        TryReplaceBlock(previous, key, reference, objectNumber);
    }
}
