/*
 * Holds a reader's display preferences as typed fields and keeps them in step with a keyed
 * dictionary object. The reading constructor fills the fields from existing entries through the
 * writer, and WriteTo copies the fields back into keys just before the dictionary serializes.
 * Setters store a value and, when a writer is present, queue this object or the catalog to be
 * written again. Page mode and layout are not kept here but are forwarded to the catalog builder.
 * Alongside sit a byte-indexed cache of drawing objects, a node with index and weight tables, and
 * a handler that enqueues itself on a parser's result deque.
 */
using System;

/// <summary>
/// Each setter overload shares its name with the getter of the option before it: the name whose
/// getter returns firstOption sets secondOption, and so on. Pair getters and setters by field, not
/// by name.
/// </summary>
internal sealed class ViewSettings2 : NamedObjectTable, IEditorOptions
{
    /// <summary>
    /// The six flags are each written under their own key; on reading, a missing or non-flag entry
    /// becomes false.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private bool firstOption;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private bool secondOption;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private bool thirdOption;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private bool fourthOption;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private bool fifthOption;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private bool sixthOption;
    /// <summary>
    /// Reads back as UseNone when the entry is absent or its name is not recognised.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private FullScreenExitMode exitMode;
    /// <summary>
    /// LeftToRight is the default and produces no entry when written; only RightToLeft is stored.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private LocalViewerTextOrder textOrder;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private int numericOption;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private ColorMode2 colorMode;
    /// <summary>
    /// Receives page mode and layout, which are delegated to it rather than stored in this object.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private CatalogBuilder catalog;
    /// <summary>
    /// Null after the single-argument constructor, so setters then only change fields; the reading
    /// path depends on it being set.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)] private PdfWriter writer;
    /// <summary>
    /// Creates empty settings for a new document and registers them in the catalog through Attach;
    /// a null catalog throws.
    /// </summary>
    public ViewSettings2(CatalogBuilder a): base()
    {
        if(a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        catalog = a;
        Attach(a);
    }
    
    /// <summary>
    /// Wraps an existing table c and requires both a catalog and a writer. It loads the fields from
    /// c's entries at once and does not call Attach.
    /// </summary>
    public ViewSettings2(CatalogBuilder a, NamedObjectTable c, PdfWriter e): base(c)
    {
        if(a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if(e == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        catalog = a;
        writer = e;
        // Must run after writer is assigned, because every Read helper resolves entries through
        // it.
        ReadEntries();
    }
    
    public ColorMode2 __n0cf1cf1179bbf4d417076835()
    {
        return colorMode;
    }
    public void __n0cf1cf1179bbf4d417076835(ColorMode2 a)
    {
        // The comparison only guards the assignment; the writer append below runs on every call,
        // whether or not the value changed.
        if(colorMode != a)
        {
            colorMode = a;
        }
        // Queues this object so the new value reaches the output; with no writer, the change stays
        // in memory until WriteTo.
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public bool __nc11f3e5e32fa65694624e57a()
    {
        return firstOption;
    }
    public void __n0cf1cf1179bbf4d417076835(bool a)
    {
        if(firstOption != a)
        {
            firstOption = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public int __nf57083c5006c08f14a99120c()
    {
        return numericOption;
    }
    public void __n0cf1cf1179bbf4d417076835(int a)
    {
        if(numericOption != a)
        {
            numericOption = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public bool __n651d6908919b03620d38737c()
    {
        return secondOption;
    }
    /// <summary>
    /// Sets secondOption; see the naming note on the class.
    /// </summary>
    public void __nc11f3e5e32fa65694624e57a(bool a)
    {
        if(secondOption != a)
        {
            secondOption = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public bool __nba89d69e3e271ffe2b2fa3c3()
    {
        return thirdOption;
    }
    public void __n651d6908919b03620d38737c(bool a)
    {
        if(thirdOption != a)
        {
            thirdOption = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public bool __n9c462a475cc84ac029bb25ab()
    {
        return fourthOption;
    }
    public void __nba89d69e3e271ffe2b2fa3c3(bool a)
    {
        if(fourthOption != a)
        {
            fourthOption = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public bool __nea59e4576e5622c09d42f17d()
    {
        return fifthOption;
    }
    public void __n9c462a475cc84ac029bb25ab(bool a)
    {
        if(fifthOption != a)
        {
            fifthOption = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public bool __n35d1d44f43018f5236fd6028()
    {
        return sixthOption;
    }
    public void __nea59e4576e5622c09d42f17d(bool a)
    {
        if(sixthOption != a)
        {
            sixthOption = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public FullScreenExitMode __n68676926147b3f48e54dbe19()
    {
        return exitMode;
    }
    public void __n0cf1cf1179bbf4d417076835(FullScreenExitMode a)
    {
        if(exitMode != a)
        {
            exitMode = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public LocalViewerTextOrder __ne30ebc18306bb7cd20e24cca()
    {
        return textOrder;
    }
    public void __n0cf1cf1179bbf4d417076835(LocalViewerTextOrder a)
    {
        if(textOrder != a)
        {
            textOrder = a;
        }
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)this);
        }
    }
    
    public LocalViewerPageMode __n2a2083ee154ae82373c75dfb()
    {
        return catalog.PageMode();
    }
    /// <summary>
    /// The value lives on the catalog, so the catalog rather than this object is queued for
    /// rewriting.
    /// </summary>
    public void __n0cf1cf1179bbf4d417076835(LocalViewerPageMode a)
    {
        catalog.PageMode(a);
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)catalog);
        }
    }
    
    public LocalViewerPageLayout __n75e8293a0f450ae5ae63acd1()
    {
        return catalog.PageLayout();
    }
    public void __n0cf1cf1179bbf4d417076835(LocalViewerPageLayout a)
    {
        catalog.PageLayout(a);
        if(writer != null)
        {
            writer.AppendToContent((PdfObject)catalog);
        }
    }
    
    /// <summary>
    /// Refreshes the keyed entries from the fields before the base class serializes, so changes
    /// made through setters appear in the output. A null target throws.
    /// </summary>
    public override void WriteTo(CompressingWriter a)
    {
        if(a == null)
        {
            throw new Exception(StringResolver.Decode(-75901133));
        }
        ApplyEntries();
        base.WriteTo(a);
    }
    
    /// <summary>
    /// Each step overwrites its key with the current value, so repeated WriteTo calls write the
    /// same keys again rather than adding new ones.
    /// </summary>
    private void ApplyEntries()
    {
        WriteFirstOption();
        WriteSecondOption();
        WriteThirdOption();
        WriteFourthOption();
        WriteFifthOption();
        WriteSixthOption();
        WriteExitMode();
        WriteTextOrder();
    }
    
    private void WriteFirstOption()
    {
        // Each flag is stored as a ConfigEntry under a name key; ReadEntries looks up the same
        // resolved key for the same field.
        ObjectUri a = ToKey(StringResolver.Decode(-75580829));
        ConfigEntry c = new ConfigEntry(__nc11f3e5e32fa65694624e57a());
        SetKeyed(a, c);
    }
    
    private void WriteSecondOption()
    {
        ObjectUri a = ToKey(StringResolver.Decode(-75580835));
        ConfigEntry c = new ConfigEntry(__n651d6908919b03620d38737c());
        SetKeyed(a, c);
    }
    
    private void WriteFourthOption()
    {
        ObjectUri a = ToKey(StringResolver.Decode(-75580851));
        ConfigEntry c = new ConfigEntry(__n9c462a475cc84ac029bb25ab());
        SetKeyed(a, c);
    }
    
    private void WriteThirdOption()
    {
        ObjectUri a = ToKey(StringResolver.Decode(-75580815));
        ConfigEntry c = new ConfigEntry(__nba89d69e3e271ffe2b2fa3c3());
        SetKeyed(a, c);
    }
    
    private void WriteFifthOption()
    {
        ObjectUri a = ToKey(StringResolver.Decode(-75580780));
        ConfigEntry c = new ConfigEntry(__nea59e4576e5622c09d42f17d());
        SetKeyed(a, c);
    }
    
    private void WriteSixthOption()
    {
        ObjectUri a = ToKey(StringResolver.Decode(-75580741));
        ConfigEntry c = new ConfigEntry(__n35d1d44f43018f5236fd6028());
        SetKeyed(a, c);
    }
    
    private void WriteExitMode()
    {
        ObjectUri a = ToKey(StringResolver.Decode(-75898258));
        FullScreenExitMode r = __n68676926147b3f48e54dbe19();
        // The enum member's own name becomes the value name, so UseOutlines is written as a name
        // spelled UseOutlines; ReadExitMode maps names back to members.
        ObjectUri c = ToKey(r.ToString());
        SetKeyed(a, c);
    }
    
    private void WriteTextOrder()
    {
        // LeftToRight is left out entirely. ReadTextOrder returns LeftToRight for a missing entry,
        // so both directions round-trip.
        if(__ne30ebc18306bb7cd20e24cca() == LocalViewerTextOrder.LeftToRight)
        {
            return;
        }
        ObjectUri a = ToKey(StringResolver.Decode(-75898358));
        // This value key is the same one ReadTextOrder matches to RightToLeft.
        ObjectUri c = ToKey(StringResolver.Decode(-75898342));
        SetKeyed(a, c);
    }
    
    /// <summary>
    /// Registers a WrappedSource around this object under a named entry of the catalog. Unlike the
    /// constructors, a null catalog is ignored here.
    /// </summary>
    public void Attach(CatalogBuilder a)
    {
        if(a != null)
        {
            WrappedSource c = new WrappedSource(this);
            a.SetNamed(StringResolver.Decode(-75592296), (PdfObject)c);
        }
    }
    
    private void ReadEntries()
    {
        // Each key matches the one used by the Write method for the same field, so a table
        // produced by WriteTo reads back to the same values.
        PdfObject a = GetItem(StringResolver.Decode(-75580829));
        firstOption = ReadFlag(a);
        a = GetItem(StringResolver.Decode(-75580835));
        secondOption = ReadFlag(a);
        a = GetItem(StringResolver.Decode(-75580815));
        thirdOption = ReadFlag(a);
        a = GetItem(StringResolver.Decode(-75580851));
        fourthOption = ReadFlag(a);
        a = GetItem(StringResolver.Decode(-75580780));
        fifthOption = ReadFlag(a);
        a = GetItem(StringResolver.Decode(-75580741));
        sixthOption = ReadFlag(a);
        a = GetItem(StringResolver.Decode(-75898258));
        exitMode = ReadExitMode(a);
        a = GetItem(StringResolver.Decode(-75898358));
        textOrder = ReadTextOrder(a);
    }
    
    private bool ReadFlag(PdfObject a)
    {
        // The item is resolved through the writer; anything that does not resolve to a ConfigEntry
        // reads as false.
        ConfigEntry c = (object)writer.WriteObject(a) as ConfigEntry;
        if(c == null)
        {
            return false;
        }
        return c.IsEnabled();
    }
    
    private FullScreenExitMode ReadExitMode(PdfObject a)
    {
        ObjectUri e = (object)writer.WriteObject(a) as ObjectUri;
        // UseNone serves both as the default for a missing entry and as the fallback for an
        // unknown name.
        FullScreenExitMode c = FullScreenExitMode.UseNone;
        if(e != null)
        {
            string i = e.GetPath();
            if(i == StringResolver.Decode(-75894001))
            {
                c = FullScreenExitMode.UseNone;
            }
            else if(i == StringResolver.Decode(-75893995))
            {
                c = FullScreenExitMode.UseOutlines;
            }
            else if(i == StringResolver.Decode(-75893957))
            {
                c = FullScreenExitMode.UseThumbs;
            }
            else if(i == StringResolver.Decode(-75893991))
            {
                c = FullScreenExitMode.UseOC;
            }
            else
            {
                c = FullScreenExitMode.UseNone;
            }
        }
        return c;
    }
    
    private LocalViewerTextOrder ReadTextOrder(PdfObject a)
    {
        ObjectUri e = (object)writer.WriteObject(a) as ObjectUri;
        // LeftToRight is both the default for a missing entry and the fallback for any name other
        // than the two matched.
        LocalViewerTextOrder c = LocalViewerTextOrder.LeftToRight;
        if(e != null)
        {
            string i = e.GetPath();
            if(i == StringResolver.Decode(-75898352))
            {
                c = LocalViewerTextOrder.LeftToRight;
            }
            else if(i == StringResolver.Decode(-75898342))
            {
                c = LocalViewerTextOrder.RightToLeft;
            }
            else
            {
                c = LocalViewerTextOrder.LeftToRight;
            }
        }
        return c;
    }
    
    /// <summary>
    /// Copies every option, including page mode, layout, the numeric option and colour mode, onto
    /// another IEditorOptions. Because setter names are shifted by one option, each call pairs a
    /// setter with the getter of the same field, not of the same name. On a target with a writer,
    /// each call may queue that target again.
    /// </summary>
    protected internal void CopyStateTo(IEditorOptions a)
    {
        if(a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        a.__nc11f3e5e32fa65694624e57a(__n651d6908919b03620d38737c());
        a.__n0cf1cf1179bbf4d417076835(__nc11f3e5e32fa65694624e57a());
        a.__n651d6908919b03620d38737c(__nba89d69e3e271ffe2b2fa3c3());
        a.__n0cf1cf1179bbf4d417076835(__nf57083c5006c08f14a99120c());
        a.__n0cf1cf1179bbf4d417076835(__n75e8293a0f450ae5ae63acd1());
        a.__n0cf1cf1179bbf4d417076835(__n2a2083ee154ae82373c75dfb());
        a.__n0cf1cf1179bbf4d417076835(__ne30ebc18306bb7cd20e24cca());
        a.__nba89d69e3e271ffe2b2fa3c3(__n9c462a475cc84ac029bb25ab());
        a.__n9c462a475cc84ac029bb25ab(__nea59e4576e5622c09d42f17d());
        a.__nea59e4576e5622c09d42f17d(__n35d1d44f43018f5236fd6028());
        a.__n0cf1cf1179bbf4d417076835(__n68676926147b3f48e54dbe19());
        a.__n0cf1cf1179bbf4d417076835(__n0cf1cf1179bbf4d417076835());
    }
    
}

/// <summary>
/// Provides a fixed table of 256 primary and 256 secondary object slots, plus a Graphics drawn on a
/// 1 by 1 bitmap that needs no window or output surface. The cache owns what it stores, and
/// replacing a slot disposes the object that was there before.
/// </summary>
internal sealed class GraphicsCache
{
    private object[] primarySlots;
    private object[] secondarySlots;
    private System.Drawing.Graphics canvas;
    private System.Drawing.Image canvasImage;
    public GraphicsCache(): base()
    {
        // The bitmap exists only to back canvas.
        canvasImage = new System.Drawing.Bitmap(1, 1);
        canvas = System.Drawing.Graphics.FromImage(canvasImage);
        primarySlots = new object[256];
        secondarySlots = new object[256];
    }
    
    public System.Drawing.Graphics Canvas()
    {
        return canvas;
    }
    /// <summary>
    /// Disposes every primary slot and drops the primary array; secondary slots are left as they
    /// are.
    /// </summary>
    public void Reset()
    {
        DisposeSlots();
        if(canvas != null)
        {
            canvas.Dispose();
            canvas = null;
        }
        if(canvasImage != null)
        {
            canvasImage.Dispose();
            canvasImage = null;
        }
    }
    
    public System.Drawing.Font GetFont(int a)
    {
        // Masking keeps any int in 0..255, so indexes wrap instead of throwing. For example, 300
        // becomes 44 and -1 becomes 255.
        a = a & 255;
        // Returns null when the slot is empty or holds an object of another type.
        return GetSlot(a) as System.Drawing.Font;
    }
    
    public System.Drawing.Brush GetBrush(int a)
    {
        a = a & 255;
        return GetSlot(a) as System.Drawing.Brush;
    }
    
    public System.Drawing.Pen GetPen(int a)
    {
        a = a & 255;
        return GetSlot(a) as System.Drawing.Pen;
    }
    
    public void SetPen(int a, System.Drawing.Pen c)
    {
        a = a & 255;
        SetSlot(a, (object)c);
    }
    
    public object GetSlot(int a)
    {
        object c = null;
        a = a & 255;
        if(a >= 0 || a < primarySlots.Length)
        {
            c = primarySlots[a];
        }
        return c;
    }
    
    public void SetSlot(int a, object c)
    {
        a = a & 255;
        if(a >= 0)
        {
            // A null value is ignored, so this cannot clear a slot. A non-null value disposes the
            // previous occupant if it is IDisposable, so callers must stop using an object once it
            // is replaced.
            if(a < primarySlots.Length && c != null)
            {
                IDisposable e = primarySlots[a] as IDisposable;
        if(e != null)
                {
                    e.Dispose();
                }
                primarySlots[a] = c;
            }
        }
    }
    
    public object GetSecondarySlot(int a)
    {
        object c = null;
        a = a & 255;
        if(a >= 0 || a < secondarySlots.Length)
        {
            c = secondarySlots[a];
        }
        return c;
    }
    
    public void SetSecondarySlot(int a, object c)
    {
        a = a & 255;
        if(a >= 0)
        {
            // Same rules as SetSlot: null is ignored, and a replaced disposable is disposed.
            if(a < secondarySlots.Length && c != null)
            {
                IDisposable e = secondarySlots[a] as IDisposable;
        if(e != null)
                {
                    e.Dispose();
                }
                secondarySlots[a] = c;
            }
        }
    }
    
    private void DisposeSlots()
    {
        if(primarySlots != null)
        {
            // Disposes each disposable entry and nulls its slot before the whole array is dropped.
            for(int a = 0, c = primarySlots.Length; a < c; a++)
            {
                IDisposable e = primarySlots[a] as IDisposable;
        if(e != null)
                {
                    e.Dispose();
                }
                primarySlots[a] = null;
            }
            primarySlots = null;
        }
    }
    
}

/// <summary>
/// Holds jagged index and weight arrays as public fields for callers to fill. The override reports
/// the Capacity of the inherited dbs collection.
/// </summary>
internal sealed class LookupTables2 : ABaseNode
{
    public int[][] Indices;
    public float[][] Weights;
    
    public override int __nabe72bffd6213f65f7e53d02()
    {
        return dbs.Capacity;
    }
    
}

internal sealed class VisitorAdapter : CommandHandler
{
    /// <summary>
    /// Appends this same instance to the end of the parser's result deque on every call, so
    /// repeated execution adds repeated references to one object.
    /// </summary>
    public override void Execute(ObjectStreamParser a)
    {
        ObjectStreamParser c = a;
        Deque i = c.GetResult();
        VisitorAdapter p = this;
        i.Append((object)p);
    }
    
}
