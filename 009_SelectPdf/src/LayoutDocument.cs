/*
 * Collects everything placed on a page as it is laid out and hands the live collections back to
 * whoever renders it. Shapes, glyph entries, records, keyed texts and linked entries each go into
 * a SortedList ordered by its own comparer, while plain rectangles stay in insertion order. Keyed
 * texts are also indexed by their key string so that a later linked entry can find its target,
 * which means AddKeyedEntry for a key must run before any AddLinkedEntry that names it. The other
 * members are plain values plus two item lists created with the object.
 */
using System.Collections;

internal sealed class LayoutDocument
{
    /// <summary>
    /// Can be replaced wholesale through SetItems, so it may not be the list created here.
    /// </summary>
    private ArrayList items = new ArrayList();
    /// <summary>
    /// Holds four kinds of object (Shape, RectangleHolder, TextElement5, RectangleBox), each stored
    /// as both key and value, so EntryComparer has to order all of them against each other.
    /// </summary>
    private SortedList shapes;
    private SortedList glyphs;
    private SortedList records;
    private ArrayList rects;
    private SortedList linkedEntries;
    private SortedList placedTexts;
    /// <summary>
    /// Maps a key string to the last PlacedText added with that key; a newer AddKeyedEntry with the
    /// same key redirects later links but leaves links already made pointing at the old object.
    /// </summary>
    private Hashtable placedTextsByKey;
    private string firstText;
    private string secondText;
    private string thirdText;
    private int widthLimit;
    private int heightLimit;
    private int padding;
    private int spacing;
    private int depth;
    private int level;
    private int offsetX;
    private int offsetY;
    private double scale;
    private string caption;
    private ItemList2 layout = new ItemList2();
    private ItemCollection5 renderer = new ItemCollection5();

    /// <summary>
    /// Each sorted list gets its own comparer here, and SortedList relies only on that comparer
    /// both for order and for deciding whether two entries count as the same key.
    /// </summary>
    public LayoutDocument()
    {
        shapes = new SortedList(new EntryComparer());
        glyphs = new SortedList(new ShapeZOrderComparer());
        records = new SortedList(new RectangleComparer());
        rects = new ArrayList();
        linkedEntries = new SortedList(new BoundsOrderComparer());
        placedTexts = new SortedList(new FrameOrderComparer());
        placedTextsByKey = new Hashtable();
    }

    /// <summary>
    /// Returns the live list rather than a copy, so changes made by the caller alter this document;
    /// the same holds for every collection getter below.
    /// </summary>
    public SortedList GetShapes()
    {
        return shapes;
    }

    public SortedList GetGlyphs()
    {
        return glyphs;
    }

    public SortedList GetRecords()
    {
        return records;
    }

    public ArrayList GetRects()
    {
        return rects;
    }

    public SortedList GetLinkedEntries()
    {
        return linkedEntries;
    }

    public SortedList GetFnmEntries()
    {
        return placedTexts;
    }

    public ArrayList GetItems()
    {
        return items;
    }

    public void SetItems(ArrayList value)
    {
        items = value;
    }

    public string GetFirstText()
    {
        return firstText;
    }

    public void SetFirstText(string value)
    {
        firstText = value;
    }

    public string GetSecondText()
    {
        return secondText;
    }

    public void SetSecondText(string value)
    {
        secondText = value;
    }

    public string GetThirdText()
    {
        return thirdText;
    }

    public void SetThirdText(string value)
    {
        thirdText = value;
    }

    public int GetWidthLimit()
    {
        return widthLimit;
    }

    public void SetWidthLimit(int value)
    {
        widthLimit = value;
    }

    public int GetHeightLimit()
    {
        return heightLimit;
    }

    public void SetHeightLimit(int value)
    {
        heightLimit = value;
    }

    public int GetOffsetX()
    {
        return offsetX;
    }

    public void SetOffsetX(int value)
    {
        offsetX = value;
    }

    public int GetOffsetY()
    {
        return offsetY;
    }

    public void SetOffsetY(int value)
    {
        offsetY = value;
    }

    public int GetPadding()
    {
        return padding;
    }

    public void SetPadding(int value)
    {
        padding = value;
    }

    public int GetSpacing()
    {
        return spacing;
    }

    public void SetSpacing(int value)
    {
        spacing = value;
    }

    public int GetDepth()
    {
        return depth;
    }

    public void SetDepth(int value)
    {
        depth = value;
    }

    public int GetLevel()
    {
        return level;
    }

    public void SetLevel(int value)
    {
        level = value;
    }

    public ItemList2 GetLayout()
    {
        return layout;
    }

    public ItemCollection5 GetRenderer()
    {
        return renderer;
    }

    public double GetScale()
    {
        return scale;
    }

    public void SetScale(double value)
    {
        scale = value;
    }

    public string GetCaption()
    {
        return caption;
    }

    public void SetCaption(string value)
    {
        caption = value;
    }

    public void AddStyledShape(float value, Alignment4 alignment, System.Drawing.RectangleF bounds, bool flag)
    {
        Shape shape = new(value, alignment, bounds, flag);
        // SortedList.Add throws ArgumentException when the comparer finds an equal key already
        // present, unlike the indexer writes in the keyed, linked and record adders, which replace
        // the existing entry instead.
        shapes.Add(shape, shape);
    }

    public void AddBoxShape(System.Drawing.RectangleF bounds, bool flag)
    {
        RectangleHolder holder = new(bounds, flag);
        shapes.Add(holder, holder);
    }

    public void AddLabel(System.Drawing.RectangleF bounds, string text)
    {
        TextElement5 element = new(bounds, text);
        shapes.Add(element, element);
    }

    /// <summary>
    /// This overload puts a RectangleBox among the sorted shapes; the overload taking only bounds
    /// puts a BoundsHolder2 into the unsorted rects list instead.
    /// </summary>
    public void AddRect(System.Drawing.RectangleF bounds, int value)
    {
        RectangleBox box = new(bounds);
        shapes.Add(box, box);
    }

    public void AddGlyphEntry(System.Drawing.RectangleF bounds, string text, int value)
    {
        TextRegion2 region = new(bounds, text, value);
        glyphs.Add(region, region);
    }

    public void AddKeyedEntry(System.Drawing.RectangleF bounds, string key, int value)
    {
        // Null or empty keys are dropped without error, so such texts can never be the target of a
        // linked entry.
        if (key == null || key.Length == 0)
        {
            return;
        }

        PlacedText placedText = new(bounds, key, value);
        // Indexer assignment overwrites any entry the comparer considers equal rather than
        // throwing.
        placedTexts[placedText] = placedText;
        placedTextsByKey[key] = placedText;
    }

    public void AddLinkedEntry(System.Drawing.RectangleF bounds, string text, string key, int value)
    {
        // A null key would make the Hashtable lookup throw ArgumentNullException, so the method
        // returns before it.
        if (key == null)
        {
            return;
        }

        PlacedText placedText = (PlacedText)placedTextsByKey[key];
        // Hashtable returns null for an unknown key, so a link whose target was not registered
        // earlier through AddKeyedEntry is silently discarded.
        if (placedText == null)
        {
            return;
        }

        // The new entry holds a reference to the PlacedText currently registered under the key.
        PageLayout7 pageLayout = new(bounds, text, key, placedText, value);
        linkedEntries[pageLayout] = pageLayout;
    }

    public void AddRecord(string name, System.Drawing.RectangleF bounds, string first, string second, string third, string fourth, int value)
    {
        TextItem textItem = new(name, bounds, first, second, third, fourth, value);
        records[textItem] = textItem;
    }

    public void AddRect(System.Drawing.RectangleF bounds)
    {
        BoundsHolder2 holder = new(bounds);
        // rects is a plain ArrayList, so it keeps insertion order and keeps duplicates.
        rects.Add(holder);
    }

    public void AddToLayout(LayoutBox2 box)
    {
        layout.AddItem(box);
    }

    public void AddToRenderer(LayoutInfo2 info)
    {
        renderer.AddItem(info);
    }
}
