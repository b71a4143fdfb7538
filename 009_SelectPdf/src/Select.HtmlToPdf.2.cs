/*
 * Provides several internal pieces of the PDF writer. A form-field border annotation reads its
 * border settings from its property dictionary and renders an appearance stream. A path operator
 * turns twelve popped integers into two curves, an embedded-file element exposes and links a file
 * reference, a name-to-code table is loaded from binary font data, an array type tracks changes,
 * and an abstract key compares only by a boolean. CellBorderElement.Draw builds its appearance
 * through CreateAppearance, which reloads the shared border field through GetBorderStyle and then
 * calls AdjustForBorder and DrawBorder to set dashes, shrink the rectangle and paint. ObjectArray2
 * holds the numbers and references those elements read, sets a dirty flag on structural changes
 * and caches one copy per writer.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Annotation whose border width, style and dash length live in a sub-dictionary of its properties;
/// the border field is reloaded from that dictionary on every GetBorderStyle call and written back
/// as a wrapped value.
/// </summary>
sealed class CellBorderElement : Annotation3
{
    /// <summary>
    /// Writer that LoadBorderStyle uses to resolve the stored border entry into a dictionary;
    /// assigned once in the constructor.
    /// </summary>
    private DocumentWriter2 document;
    /// <summary>
    /// Reset to false at the end of every Draw.
    /// </summary>
    private bool postProcessing;
    /// <summary>
    /// Shared border settings; LoadBorderStyle changes this instance in place, so any setting
    /// missing from the dictionary keeps the value left by an earlier SetBorderStyle or load.
    /// </summary>
    private AnnotationBorder border = new AnnotationBorder();

    /// <summary>
    /// A null name throws before the return dictionary is registered or the writer is stored.
    /// </summary>
    internal CellBorderElement(PropertyBag3 properties, DocumentWriter2 doc, RectangleF r, string name) : base(properties, doc)
    {
        if (name == null) throw new ArgumentNullException(StringResolver.Decode(-75578878));
        AddReturnDic(properties);

        document = doc;

        SetName(name);
    }

    /// <summary>
    /// Creates the start selection set on first use and returns the same instance afterwards; the
    /// true argument is what separates it from the set built by GetEndBorder.
    /// </summary>
    public SelectionSet GetStartBorder()
    {
        if (startBorder == null)
            startBorder = new SelectionSet(GetOwner(), GetProperties(), true);

        return startBorder;
    }

    /// <summary>
    /// Same lazy pattern as GetStartBorder, passing false.
    /// </summary>
    public SelectionSet GetEndBorder()
    {
        if (endBorder == null)
            endBorder = new SelectionSet(GetOwner(), GetProperties(), false);

        return endBorder;
    }

    /// <summary>
    /// Always reloads from the property dictionary instead of returning the cached field, then
    /// stores the result back under the same key. CreateAppearance calls this several times per
    /// render, and each call repeats the load.
    /// </summary>
    public AnnotationBorder GetBorderStyle()
    {
        border = LoadBorderStyle();
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);

        return border;
    }

    /// <summary>
    /// Replaces the shared border object and writes it under the same key that LoadBorderStyle
    /// reads.
    /// </summary>
    public void SetBorderStyle(AnnotationBorder value)
    {
        border = value;
        GetProperties().SetWrapped(StringResolver.Decode(-75575025), border);
    }

    /// <summary>
    /// Reads width, style name and dash entries from the border sub-dictionary when its key is
    /// present; otherwise returns the border unchanged.
    /// </summary>
    private AnnotationBorder LoadBorderStyle()
    {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            // The stored value goes through the writer to obtain the dictionary it resolves to.
            PropertyBag3 borderDict = document.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;

            if (borderDict.ContainsKey2(StringResolver.Decode(-75685414)))
            {
                // IntValue truncates the stored width to an int.
                border.SetWidth((borderDict.GetValue(StringResolver.Decode(-75685414)) as NumericValue).IntValue());
            }
            if (borderDict.ContainsKey2(StringResolver.Decode(-75685778)))
            {
                PdfName style = borderDict.GetValue(StringResolver.Decode(-75685778)) as PdfName;
                border.SetStyle(ParseBorderStyle(style.GetName().ToString()));
            }
            if (borderDict.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                ObjectArray2 dashArray = borderDict.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;
                // Only the first dash entry is kept. The array is rewritten in place to two equal
                // entries, so a stored pattern of 3, 5, 7 becomes 3, 3 and the border's dash
                // length is 3.
                int dashLength = (dashArray[0] as NumericValue).IntValue();
                dashArray.Clear();
                dashArray.Insert(0, new NumericValue(dashLength));
                dashArray.Insert(1, new NumericValue(dashLength));
                border.SetDashLength(dashLength);
            }
        }
        return border;
    }

    /// <summary>
    /// Compares the name against each decoded style name in turn; any name that matches none of
    /// them yields Solid.
    /// </summary>
    private BorderStyle2 ParseBorderStyle(string name)
    {
        BorderStyle2 style = BorderStyle2.Solid;

        if (name == StringResolver.Decode(-75685778))
        {
            style = BorderStyle2.Solid;
        }
        else if (name == StringResolver.Decode(-75684883))
        {
            style = BorderStyle2.Dashed;
        }
        else if (name == StringResolver.Decode(-75685317))
        {
            style = BorderStyle2.Beveled;
        }
        else if (name == StringResolver.Decode(-75685020))
        {
            style = BorderStyle2.Inset;
        }
        else if (name == StringResolver.Decode(-75685872))
        {
            style = BorderStyle2.Underline;
        }
        return style;
    }

    /// <summary>
    /// Clamps to the page, then builds an appearance when the element is locked, flattening is
    /// enabled or it is dirty. Locked or flattened elements paint straight onto the owner's canvas.
    /// Otherwise a non-null appearance is attached as a child and referenced from the properties.
    /// Visible elements then draw their content.
    /// </summary>
    protected override void Draw()
    {
        ClampToPage();

        if (IsLocked() || (GetOwner().GetSettings().IsFlattenEnabled() || IsDirty()))
        {
            PdfPage3 appearance = CreateAppearance();
            if (IsLocked() || GetOwner().GetSettings().IsFlattenEnabled())
            {
                // The appearance can be null here when the element is not dirty; DrawAppearance
                // then falls back to a stored or regenerated appearance.
                DrawAppearance((DocumentCanvas)GetOwner(), appearance);
            }
            else if (appearance != null)
            {
                // Reached only with a page from CreateAppearance, which returns one only for dirty
                // elements.
                Children().Add(appearance);
                GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference(Children()));
            }
        }
        if (IsVisible())
        {
            DrawContent();
        }
        postProcessing = false;
    }

    /// <summary>
    /// Chooses what to paint. With no page passed, it uses a stored stream under the appearance key
    /// and its nested entry, regenerating when the nested entry is missing; with no stored key, it
    /// regenerates; a page that is passed in is painted directly. Every path runs PrepareAppearance
    /// on the page dictionary and hands the result to DrawSelf.
    /// </summary>
    private void DrawAppearance(DocumentCanvas canvas, PdfPage3 page)
    {
        bool hasAppearance = GetProperties().ContainsKey2(StringResolver.Decode(-75574937));

        if (hasAppearance && page == null)
        {
            PropertyBag3 appearanceDict = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
            // A stored appearance entry that does not resolve to a dictionary means nothing is
            // drawn.
            if (appearanceDict == null)
                return;

            appearanceDict = DocumentWriter2.UnwrapIndirect(appearanceDict.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3;
            if (appearanceDict == null)
            {
                // SetRegenerate runs before CreateAppearance, which builds a page only when
                // IsDirty reports true.
                SetRegenerate(true);
                page = CreateAppearance();
                if (page != null)
                {
                    bool regenerated = PrepareAppearance((PropertyBag3)page.dictionary);
                    DrawSelf(page, regenerated);
                }
                return;
            }

            PdfStream2 stream = appearanceDict as PdfStream2;
            // A nested entry that is a dictionary but not a stream cannot be wrapped as a page, so
            // drawing stops.
            if (stream == null)
                return;

            page = new PdfPage3(stream);
            bool prepared = PrepareAppearance(appearanceDict);
            DrawSelf(page, prepared);
        }
        else if (!hasAppearance && page == null)
        {
            SetRegenerate(true);
            page = CreateAppearance();
            if (page != null)
            {
                bool regenerated = PrepareAppearance((PropertyBag3)page.dictionary);
                DrawSelf(page, regenerated);
            }
        }
        else
        {
            bool prepared = PrepareAppearance((PropertyBag3)page.dictionary);
            DrawSelf(page, prepared);
        }
    }

    /// <summary>
    /// Returns null unless the element is dirty. Otherwise it builds a page the size of the
    /// element's rectangle and sets up a render state with the border pen, fill colour and optional
    /// stroke brush. It then shrinks the drawing rectangle for insets and border and paints a
    /// rounded or plain border, inside a pushed state when opacity is below one.
    /// </summary>
    private PdfPage3 CreateAppearance()
    {
        if (IsDirty())
        {
            RenderState2 state = new RenderState2();
            PageCanvas canvas;
            PdfPage3 page;
            // Half the border width keeps the stroke inside the rectangle; a width of 3 gives 1.5.
            float halfWidth = GetBorderStyle().GetWidth() / 2f;
            Pen2 pen = new Pen2(FillColor(), (float)GetBorderStyle().GetWidth());
            CloneableNode strokeBrush = null;
            // The origin is 0,0 because appearance coordinates are local to the element.
            RectangleF bounds = new RectangleF(0f, 0f, GetRectangle().Width, GetRectangle().Height);

            page = new PdfPage3(bounds);
            RegisterAppearance((PropertyBag3)page.dictionary);
            // When this key is present, autoStart is turned off and the border is painted through
            // DrawBorder instead of a plain rectangle fill.
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
            {
                page.autoStart = false;
            }
            canvas = page.GetOrCreateWriter();

            // An ARGB of zero counts as no stroke colour, so strokeBrush stays null and the
            // state's current brush is null.
            if (StrokeColor().GetArgb() != 0)
            {
                strokeBrush = new ColorStyle(StrokeColor());
            }
            // The pen is installed only for a positive width; a zero-width border leaves the
            // layout unset.
            if (GetBorderStyle().GetWidth() > 0)
            {
                state.SetLayout(pen);
            }
            state.SetPrevious(new ColorStyle(FillColor()));
            state.SetCurrent(strokeBrush);

            RectangleF inner = AdjustForBorder(pen, bounds, halfWidth);

            // Opacity below one is written inside a pushed state so it does not carry into later
            // drawing; the pop below uses the same test, which keeps the push and pop paired.
            if (Opacity() < 1f)
            {
                canvas.PushState();
                canvas.WriteFontSize(Opacity());
            }
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75519971)))
            {
                DrawBorder(inner, halfWidth, canvas, state);
            }
            else
            {
                // The fill starts halfWidth in from the left and is one full width narrower, so
                // width 2 on a 100-wide rectangle spans x 1 to 99.
                BorderPainter.DrawPatternRectFill(canvas, state, inner.X + halfWidth, inner.Y, inner.Width - GetBorderStyle().GetWidth(), inner.Height);
            }
            if (Opacity() < 1f)
            {
                canvas.PopState();
            }
            return page;
        }
        return null;
    }

    /// <summary>
    /// Builds a rectangle path inset horizontally by half the border width and reads a radius from
    /// the first entry of the array that AdjustForBorder reads as insets. A positive radius draws a
    /// rounded outline from the path points; otherwise it uses the same plain fill as
    /// CreateAppearance.
    /// </summary>
    private void DrawBorder(RectangleF rect, float halfWidth, PageCanvas canvas, RenderState2 state)
    {
        GraphicsPath path = new GraphicsPath();
        RectangleF borderRect = new RectangleF(rect.X + halfWidth, rect.Y, rect.Width - GetBorderStyle().GetWidth(), rect.Height);
        path.AddRectangle(borderRect);
        PointF[] points = path.PathPoints;
        path.Dispose();

        float radius = 0f;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575528)))
        {
            ObjectArray2 radii = GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75575528))] as ObjectArray2;
            if (radii != null)
            {
                radius = (radii.GetChildren()[0] as NumericValue).FloatValue();
            }
        }

        if (radius > 0f)
        {
            // The rounded outline uses the state's current brush and layout pen with the four
            // corner points of the path.
            BuildOutline(canvas, state.GetCurrent(), state.GetLayout(), radius, 0.833f, points, true);
            return;
        }
        BorderPainter.DrawPatternRectFill(canvas, state, rect.X + halfWidth, rect.Y, rect.Width - GetBorderStyle().GetWidth(), rect.Height);
    }

    /// <summary>
    /// Applies a dash pattern to the pen when the border dictionary has a dash array, and returns
    /// the rectangle shrunk for the border and the optional four-entry inset array.
    /// </summary>
    private RectangleF AdjustForBorder(Pen2 pen, RectangleF rect, float halfWidth)
    {
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75575025)))
        {
            PropertyBag3 borderDict = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75575025))) as PropertyBag3;
            if (borderDict != null && borderDict.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                ObjectArray2 dashes = borderDict.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2;
                if (dashes != null)
                {
                    // Every dash entry is copied as a float; after LoadBorderStyle has rewritten
                    // the array, the pattern is two equal values.
                    float[] pattern = new float[dashes.GetCount()];
                    for (int i = 0; i < dashes.GetCount(); i++)
                    {
                        pattern[i] = (dashes.GetChildren()[i] as NumericValue).FloatValue();
                    }
                    pen.DashStyle(DashKind.Dash);
                    pen.DashPattern(pattern);
                }
            }
        }

        // With insets honoured and present, left shifts X, top plus halfWidth shifts Y, width
        // loses the left and right insets, and height loses the border width plus the top and
        // bottom insets.
        if (!ignoreInsets && GetProperties().GetValue(StringResolver.Decode(-75575528)) != null)
        {
            ObjectArray2 insets = GetProperties().GetValue(StringResolver.Decode(-75575528)) as ObjectArray2;
            if (insets != null)
            {
                // Example: a 100 by 50 rectangle with border width 2 and insets 1, 2, 3, 4 gives X
                // 1, Y 3, width 96 and height 42.
                NumericValue left = insets.GetChildren()[0] as NumericValue;
                NumericValue top = insets.GetChildren()[1] as NumericValue;
                NumericValue right = insets.GetChildren()[2] as NumericValue;
                NumericValue bottom = insets.GetChildren()[3] as NumericValue;
                rect.X = rect.X + left.FloatValue();
                rect.Y = rect.Y + halfWidth + top.FloatValue();
                rect.Width = rect.Width - (left.FloatValue() + right.FloatValue());
                rect.Height = rect.Height - GetBorderStyle().GetWidth();
                rect.Height = rect.Height - (top.FloatValue() + bottom.FloatValue());
            }
        }
        else
        {
            // Without insets only Y and height change, and height comes from the element's
            // rectangle: height 50 with width 2 gives Y 1 and height 48.
            rect.Y = rect.Y + halfWidth;
            rect.Height = GetRectangle().Height - GetBorderStyle().GetWidth();
        }
        return rect;
    }
}

/// <summary>
/// Path operator that pops twelve integers from the interpreter's pending operands and appends two
/// curves; the first six values popped feed the first curve and the next six feed the second.
/// </summary>
sealed class TransformSerializer : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
        int dx1 = interpreter.Pending().PopInt();
        int dy1 = interpreter.Pending().PopInt();
        int dx2 = interpreter.Pending().PopInt();
        int dy2 = interpreter.Pending().PopInt();
        int dx3 = interpreter.Pending().PopInt();
        int dy3 = interpreter.Pending().PopInt();
        int dx4 = interpreter.Pending().PopInt();
        int dy4 = interpreter.Pending().PopInt();
        int dx5 = interpreter.Pending().PopInt();
        int dy5 = interpreter.Pending().PopInt();
        int dx6 = interpreter.Pending().PopInt();
        int dy6 = interpreter.Pending().PopInt();
        // Clearing leaves no leftover operands for the next operator.
        interpreter.Pending().Clear();

        PathBuilder2.AddCurve(interpreter, dx1, dy1, dx2, dy2, dx3, dy3);
        PathBuilder2.AddCurve(interpreter, dx4, dy4, dx5, dy5, dx6, dy6);
    }
}

/// <summary>
/// Wraps a FileSource built from a path. Size, text and filter list go through the file source's
/// container, Name is the file path, and Draw links the file source and the optional PageLifecycle
/// into the properties.
/// </summary>
sealed class TextStyleElement : NamedElementBase
{
    /// <summary>
    /// Optional; written to the properties during Draw only when non-null.
    /// </summary>
    private PageLifecycle colorScheme;
    private FileSource fileSource;

    /// <summary>
    /// A null path throws before the FileSource is created, so fileSource is non-null after
    /// construction.
    /// </summary>
    public TextStyleElement(RectangleF bounds, string path) : base(bounds)
    {
        if (path == null) throw new ArgumentNullException(StringResolver.Decode(-75573781));

        fileSource = new FileSource(path);
    }

    /// <summary>
    /// Delegates to the container's FilterChain; the accessors below all read or write that same
    /// container.
    /// </summary>
    public ItemList GetAlignment()
    {
        return fileSource.GetContainer().FilterChain();
    }

    public int GetSize()
    {
        return fileSource.GetContainer().Predictor();
    }

    public void SetSize(int size)
    {
        fileSource.GetContainer().Predictor(size);
    }

    public string GetText()
    {
        return fileSource.GetContainer().FileName();
    }

    public void SetText(string text)
    {
        fileSource.GetContainer().FileName(text);
    }

    public PageLifecycle GetColorScheme()
    {
        return colorScheme;
    }

    public void SetColorScheme(PageLifecycle scheme)
    {
        colorScheme = scheme;
    }

    public override string Name()
    {
        return fileSource.GetPath();
    }

    /// <summary>
    /// Rejects null and empty names, changes the path only when it differs, and creates a
    /// FileSource when none exists.
    /// </summary>
    public override void Name(string value)
    {
        if (value == null) throw new ArgumentNullException(StringResolver.Decode(-75573786));
        if (value.Length == 0) throw new ArgumentException(StringResolver.Decode(-75573775));

        if (fileSource != null)
        {
            if (fileSource.GetPath() != value)
            {
                fileSource.SetPath(value);
            }
        }
        else
        {
            fileSource = new FileSource(value);
        }
    }

    /// <summary>
    /// After base initialization, sets one entry in the properties to a name value.
    /// </summary>
    protected override void Initialize()
    {
        base.Initialize();
        GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75519481)));
    }

    /// <summary>
    /// Base drawing runs first; then an indirect reference to the file source is stored, and a
    /// reference to the colour scheme is added only when one was set.
    /// </summary>
    protected override void Draw()
    {
        base.Draw();
        GetProperties().SetEntry(StringResolver.Decode(-75573869), new ValueReference(fileSource));
        if (colorScheme != null)
        {
            GetProperties()[StringResolver.Decode(-75573847)] = new ValueReference(colorScheme);
        }
    }
}

/// <summary>
/// Maps glyph names to codes. ReadFrom reads the base data, a count, that many ids, and then enough
/// extra name strings to cover the highest id above the standard range; BuildMap pairs each
/// position with its name.
/// </summary>
sealed class StringIndexMap : CodeReader
{
    private Dictionary<string, ushort> codes;

    /// <summary>
    /// Position i becomes the code for the name that ids[i] selects. Ids below CodeNames.Length
    /// index the standard names; higher ids index the extra names after subtracting that length, so
    /// with 10 standard names id 12 selects names[2]. A repeated name keeps its last position.
    /// </summary>
    private void BuildMap(ushort[] ids, string[] names)
    {
        codes = new Dictionary<string, ushort>(ids.Length);
        for (int i = 0; i < ids.Length; i++)
        {
            ushort id = ids[i];
            if (id < CodeNames.Length)
            {
                codes[CodeNames[id]] = (ushort)i;
            }
            else
            {
                id = (ushort)(id - CodeNames.Length);
                codes[names[id]] = (ushort)i;
            }
        }
    }

    /// <summary>
    /// Unknown names return 0, the same value as the code stored at position 0.
    /// </summary>
    public override ushort GetCode(string name)
    {
        ushort code;
        if (codes.TryGetValue(name, out code))
        {
            return code;
        }
        return 0;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        base.ReadFrom(reader);

        // maxId starts at the last standard index, so when no id is larger, no extra strings are
        // read.
        ushort count = reader.ReadUInt16();
        ushort[] ids = new ushort[count];
        int maxId = CodeMap.Count - 1;
        for (int i = 0; i < count; i++)
        {
            ids[i] = reader.ReadUInt16();
            if (ids[i] > maxId)
            {
                maxId = ids[i];
            }
        }

        // Example: with CodeMap.Count 10 and a highest id of 12, extraCount is 3 and three strings
        // follow; when every id is below 10, extraCount is 0.
        int extraCount = maxId - CodeMap.Count + 1;
        string[] names = new string[extraCount];
        for (int i = 0; i < extraCount; i++)
        {
            names[i] = reader.ReadString();
        }
        BuildMap(ids, names);
    }
}

/// <summary>
/// PDF array of PdfObject2 items. It sets a dirty flag when items are added, inserted, removed or
/// cleared, writes itself through an IValueAccessor, reads four numbers as a rectangle and caches
/// one deep copy per writer.
/// </summary>
public sealed class ObjectArray2 : PdfObject2, IEnumerable, ITrackedObject
{
    /// <summary>
    /// Backing list; GetChildren returns it directly, so edits made through that list do not set
    /// the dirty flag.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<PdfObject2> items;
    /// <summary>
    /// Set by MarkDirty and cleared only by ClearDirty when called from a PdfObjectParser or from
    /// this array.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool dirty;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Holder kind;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool hidden;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int depth;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DocumentWriter2 owner;
    /// <summary>
    /// Last copy produced by CopyFor; the copy's owner records the writer it was made for.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectArray2 cache;
    /// <summary>
    /// When true, CopyFor ignores the cache and rebuilds.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool frozen;
    /// <summary>
    /// Defaults to -1 until Index is set.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int index = -1;

    public ObjectArray2()
    {
        items = new List<PdfObject2>();
    }

    /// <summary>
    /// Copies the list of item references, not the items themselves; the new array starts with its
    /// dirty flag unset and all other fields at their defaults.
    /// </summary>
    public ObjectArray2(ObjectArray2 source)
    {
        items = new List<PdfObject2>(source.items);
    }

    /// <summary>
    /// Each array is added as a shallow copy; the Add calls set this array's dirty flag.
    /// </summary>
    public ObjectArray2(List<ObjectArray2> arrays) : this()
    {
        foreach (ObjectArray2 array in arrays)
        {
            Add(new ObjectArray2(array));
        }
    }

    /// <summary>
    /// The numeric constructors wrap each value in NumericValue through Add, so a non-empty result
    /// starts dirty and an empty input leaves it clean.
    /// </summary>
    public ObjectArray2(int[] values) : this()
    {
        foreach (int value in values)
        {
            Add(new NumericValue(value));
        }
    }

    public ObjectArray2(float[] values) : this()
    {
        foreach (float value in values)
        {
            Add(new NumericValue(value));
        }
    }

    public ObjectArray2(double[] values) : this()
    {
        foreach (double value in values)
        {
            Add(new NumericValue(value));
        }
    }

    /// <summary>
    /// Throws ArgumentOutOfRangeException for any position outside 0 to count minus 1.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public PdfObject2 this[int position]
    {
        get
        {
            if (position < 0 || position >= GetCount())
            {
                throw new ArgumentOutOfRangeException(StringResolver.Decode(-75581125), StringResolver.Decode(-75564050));
            }
            return items[position];
        }
    }

    public int GetCount()
    {
        return items.Count;
    }

    public Holder Kind()
    {
        return kind;
    }

    public void Kind(Holder value)
    {
        kind = value;
    }

    public bool Hidden()
    {
        return hidden;
    }

    public void Hidden(bool value)
    {
        hidden = value;
    }

    public int Depth()
    {
        return depth;
    }

    public void Depth(int value)
    {
        depth = value;
    }

    public int Index()
    {
        return index;
    }

    public void Index(int value)
    {
        index = value;
    }

    public List<PdfObject2> GetChildren()
    {
        return items;
    }

    public DocumentWriter2 GetOwner()
    {
        return owner;
    }

    public PdfObject2 Cache()
    {
        return cache;
    }

    public bool IsFrozen()
    {
        return frozen;
    }

    public void SetFrozen(bool value)
    {
        frozen = value;
    }

    /// <summary>
    /// Stores Left, Top, Right, Bottom in that order; GetBounds turns these back into a normalized
    /// rectangle.
    /// </summary>
    public static ObjectArray2 FromRectangle(RectangleF rect)
    {
        return new ObjectArray2(new float[] { rect.Left, rect.Top, rect.Right, rect.Bottom });
    }

    public static ObjectArray2 FromRectangle(Rectangle rect)
    {
        return new ObjectArray2(new int[] { rect.Left, rect.Top, rect.Right, rect.Bottom });
    }

    internal void Add(PdfObject2 item)
    {
        if (item == null) throw new ArgumentNullException(StringResolver.Decode(-75618577));

        items.Add(item);
        MarkDirty();
    }

    /// <summary>
    /// Items before a null entry are already added when the null throws, and the dirty flag is not
    /// set in that case; an empty array leaves the flag unchanged.
    /// </summary>
    internal void AddRange(PdfObject2[] newItems)
    {
        foreach (PdfObject2 item in newItems)
        {
            if (item == null) throw new ArgumentNullException(StringResolver.Decode(-75581130));

            items.Add(item);
        }
        if (newItems.Length != 0)
        {
            MarkDirty();
        }
    }

    public bool Contains(PdfObject2 item)
    {
        return items.Contains(item);
    }

    public void Insert(int position, PdfObject2 item)
    {
        items.Insert(position, item);
        MarkDirty();
    }

    public int IndexOf(PdfObject2 item)
    {
        return items.IndexOf(item);
    }

    /// <summary>
    /// Sets the dirty flag even when the item was not in the list.
    /// </summary>
    public void Remove(PdfObject2 item)
    {
        if (item == null) throw new ArgumentNullException(StringResolver.Decode(-75581747));

        items.Remove(item);
        MarkDirty();
    }

    /// <summary>
    /// Rewrites leading positions from a snapshot, where position i takes the original item at
    /// order[i]. How many positions are rewritten depends on ItemCollection.FirstDuplicate and on
    /// whether order is shorter or longer than the array.
    /// </summary>
    internal void Reorder(int[] order)
    {
        int length = order.Length;
        // The snapshot is taken before any writes so that later assignments read original
        // positions; an item that is not a ValueReference becomes null here.
        ValueReference[] references = new ValueReference[GetCount()];
        int[] used = new int[GetCount()];

        for (int i = 0; i < GetCount(); i++)
        {
            references[i] = items[i] as ValueReference;
        }

        if (length <= GetCount())
        {
            // A nonzero FirstDuplicate limits the rewrite to that many leading positions.
            if (ItemCollection.FirstDuplicate != 0)
            {
                for (int i = 0; i < ItemCollection.FirstDuplicate; i++)
                {
                    items[i] = references[order[i]];
                    used[order[i]] = 1;
                }
            }
            else
            {
                // Example: with references A, B, C and order 2, 0, 1, the positions become C, A, B
                // and all three indices are marked used.
                for (int i = 0; i < length; i++)
                {
                    items[i] = references[order[i]];
                    used[order[i]] = 1;
                }
            }
        }
        // When order is longer than the array, only its first GetCount entries are used.
        if (length > GetCount())
        {
            for (int i = 0; i < GetCount(); i++)
            {
                items[i] = references[order[i]];
                used[order[i]] = 1;
            }
        }

        // Each unused original index below the limit removes one item at FirstDuplicate, or at the
        // order length when FirstDuplicate is zero, so the removal position stays fixed while the
        // list shrinks.
        if (GetCount() != length)
        {
            int limit;
            if (ItemCollection.IsNested == 1)
            {
                limit = ItemCollection.ResultCount;
            }
            else
            {
                limit = ItemCollection.RootCount;
            }
            for (int i = 0; i < limit; i++)
            {
                if (used[i] == 0)
                {
                    if (ItemCollection.FirstDuplicate != 0)
                    {
                        RemoveAt(ItemCollection.FirstDuplicate);
                    }
                    else
                    {
                        RemoveAt(length);
                    }
                }
            }
        }
        MarkDirty();
    }

    public void RemoveAt(int position)
    {
        items.RemoveAt(position);
        MarkDirty();
    }

    public void Clear()
    {
        items.Clear();
        MarkDirty();
    }

    /// <summary>
    /// Needs at least four entries that resolve to numbers. It takes the minimum corner and the
    /// absolute extents, so either corner order works: 10, 20, 0, 5 gives X 0, Y 5, width 10 and
    /// height 15.
    /// </summary>
    public RectangleF GetBounds()
    {
        if (GetCount() < 4) throw new InvalidOperationException(StringResolver.Decode(-75581736));

        float x1 = NumberAt(0).FloatValue();
        float y1 = NumberAt(1).FloatValue();
        float x2 = NumberAt(2).FloatValue();
        float y2 = NumberAt(3).FloatValue();

        return new RectangleF(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x1 - x2), Math.Abs(y1 - y2));
    }

    /// <summary>
    /// Writes an opening label, each item with a separator label only between items, and a closing
    /// label, so an empty array writes just the two enclosing labels.
    /// </summary>
    public void WriteTo(IValueAccessor accessor)
    {
        if (accessor == null) throw new ArgumentNullException(StringResolver.Decode(-75581698));

        accessor.SetLabel(StringResolver.Decode(-75684667));
        for (int i = 0, count = GetCount(); i < count; i++)
        {
            this[i].WriteTo(accessor);
            if (i + 1 != count)
            {
                accessor.SetLabel(StringResolver.Decode(-75665965));
            }
        }
        accessor.SetLabel(StringResolver.Decode(-75684651));
    }

    public IEnumerator GetEnumerator()
    {
        return items.GetEnumerator();
    }

    public void MarkDirty()
    {
        dirty = true;
    }

    public bool IsDirty()
    {
        return dirty;
    }

    /// <summary>
    /// Any other caller leaves the flag set.
    /// </summary>
    public void ClearDirty(object source)
    {
        if (source is PdfObjectParser || ReferenceEquals(source, this))
        {
            dirty = false;
        }
    }

    /// <summary>
    /// Resolves an indirect entry before the type check; a non-numeric entry throws the same
    /// exception type as a short array.
    /// </summary>
    private NumericValue NumberAt(int position)
    {
        NumericValue number = DocumentWriter2.UnwrapIndirect(this[position]) as NumericValue;
        if (number == null) throw new InvalidOperationException(StringResolver.Decode(-75581736));

        return number;
    }

    /// <summary>
    /// Returns the cached copy when it was made for the same writer and the array is not frozen.
    /// Otherwise it deep-copies each item for the writer, records the writer as the copy's owner
    /// and replaces the cache. The new copy starts dirty because it is filled through Add.
    /// </summary>
    public PdfObject2 CopyFor(DocumentWriter2 writer)
    {
        if (cache != null && ReferenceEquals(cache.GetOwner(), writer) && !IsFrozen())
        {
            return cache;
        }
        cache = null;

        ObjectArray2 copy = new ObjectArray2();
        foreach (PdfObject2 item in items)
        {
            copy.Add(item.CopyFor(writer));
        }
        copy.owner = writer;
        cache = copy;
        return copy;
    }
}

/// <summary>
/// Abstract key whose equality and hash depend only on the boolean flag, so any two FlaggedKey
/// instances with the same flag are equal and hash alike, whatever their subclass.
/// </summary>
abstract class FlaggedKey : ByteSource2
{
    private readonly bool flag;

    protected FlaggedKey(bool value)
    {
        flag = value;
    }

    internal bool GetFlag()
    {
        return flag;
    }

    /// <summary>
    /// Null and objects that are not FlaggedKey compare unequal.
    /// </summary>
    public override bool Equals(object o)
    {
        FlaggedKey other = o as FlaggedKey;
        if (other == null)
        {
            return false;
        }
        return IsSameFlag(other);
    }

    protected bool IsSameFlag(FlaggedKey other)
    {
        return flag == other.flag;
    }

    public override int GetHashCode()
    {
        return flag.GetHashCode();
    }
}
