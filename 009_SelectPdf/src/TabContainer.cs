/*
 * Manages a group of radio-style option widgets, each bound to a page, and tracks which one is
 * selected. AddPage creates the widgets and marks the first one added as on, and SelectPage moves
 * the on state between widgets while keeping selectedIndex in step. Before the document is
 * written, RebuildContent stores the selected widget's key and an array of all widgets as named
 * entries. ConnectHost registers LoadFromSource as a before-write handler; AttachHost removes it
 * and unbinds every widget.
 */
using System.Drawing;

internal sealed class TabContainer : DrawableElement2, IContainer, IFormField2
{
    /// <summary>
    /// Index of the widget currently switched on. It is set to 0 when the first widget is added and
    /// changed only by SelectPage(int).
    /// </summary>
    private int selectedIndex;

    public TabContainer(PdfPage2 a) : base(a, RectangleF.Empty)
    {
        // The second call reads back the flags written by the first, so the group ends up with
        // NoToggleToOff and Radio set and Pushbutton cleared.
        SetFlags(GetFlags() | ComboFlags.NoToggleToOff | ComboFlags.Radio);
        SetFlags(GetFlags() & ~ComboFlags.Pushbutton);
    }

    public IWidget this[string name]
    {
        get
        {
            // Scans from the first item and returns the first widget whose ResourceKey equals
            // name.
            IWidget result = null;
            int i = 0;
            for (result = null; i < GetItems().Count && (result = (GetItems()[i] as IWidget)).ResourceKey() != name; result = null)
                i++;
            return result;
        }
    }

    public IWidget PageAt(int a)
    {
        // Both out-of-range cases, a >= Count and a < 0, throw the same message.
        if (a >= GetItems().Count)
            throw new System.Exception(StringResolver.Decode(-75892222));
        if (a < 0)
            throw new System.Exception(StringResolver.Decode(-75892222));
        return GetItems()[a] as IWidget;
    }

    public int PageCount()
    {
        return GetItems().Count;
    }

    #region Overridden Methods (6) 

    protected internal override string GetDescriptorKey()
    {
        return StringResolver.Decode(-75577211);
    }

    protected override void RebuildContent()
    {
        ((NamedObjectTable)this)[StringResolver.Decode(-75618882)] = (PdfObject)ToKey(StringResolver.Decode(-75577211));
        // Runs before BuildItemArray and indexes the item list at selectedIndex, so at least one
        // widget must have been added.
        SetSelectedValue();
        BuildItemArray();
    }

    protected override void __n90eb25eb67ae104cbba7be22(Document2 a)
    {
        // Draws the frame of every widget in the group, in item order.
        foreach (CropCircleWidget def in GetItems())
            def.DrawFrame();
    }

    public override void ConnectHost(Document2 a)
    {
        a.AddBeforeWriteHandler(new Callback(LoadFromSource));
    }

    public override void AttachHost(Document2 a)
    {
        a.RemoveBeforeWriteHandler(new Callback(LoadFromSource));
        foreach (CropCircleWidget action in GetItems())
            action.Unbind();
    }

    protected override void __n90eb25eb67ae104cbba7be22(FormWidget2 a)
    {
    }

    #endregion Overridden Methods 

    public IWidget AddPage(RectangleF a, string c)
    {
        if (c == null)
            throw new System.Exception(StringResolver.Decode(-75901179));
        // Places the new widget on the group's own source page.
        return AddPage(a, c, GetSource());
    }

    public IWidget AddPage(RectangleF a, string c, PdfPage2 e)
    {
        if (c == null)
            throw new System.Exception(StringResolver.Decode(-75901179));
        if (e == null)
            throw new System.Exception(StringResolver.Decode(-75901179));
        CropCircleWidget s = new CropCircleWidget(e, this, a, c);
        // Only the first widget added is switched on; later ones stay off until SelectPage chooses
        // them.
        if (GetItems().Count < 1)
        {
            selectedIndex = 0;
            s.SetAlternate(true);
        }
        GetItems().Add(s);
        return s;
    }

    public void SelectPage(int a)
    {
        // Example: with three widgets and selectedIndex 0, SelectPage(2) switches item 2 on and
        // item 0 off, then sets selectedIndex to 2.
        if (a < 0 || a >= GetItems().Count)
            throw new System.Exception(StringResolver.Decode(-75892187));
        if (a == selectedIndex)
            return;
        (GetItems()[a] as CropCircleWidget).SetAlternate(true);
        (GetItems()[selectedIndex] as CropCircleWidget).SetAlternate(false);
        selectedIndex = a;
    }

    public void SelectPage(string a)
    {
        // Linear search by ResourceKey. If no widget matches, the selection is left unchanged and
        // no error is raised.
        int i = 0;
        bool j = false;
        for (i = 0; i < GetItems().Count; i++)
        {
            if ((GetItems()[i] as CropCircleWidget).ResourceKey() == a)
            {
                j = true;
                break;
            }
        }
        if (j)
            SelectPage(i);
    }

    public void SelectPage(IWidget a)
    {
        if (a == null)
            throw new System.Exception(StringResolver.Decode(-75901179));
        // The widget must already belong to this group; its position in the list becomes the index
        // passed on.
        if (GetItems().Contains(a as PdfObject) == false)
            throw new System.Exception(StringResolver.Decode(-75891750));
        SelectPage(GetItems().IndexOf(a as PdfObject));
    }

    #region Private Members (2)

    private void BuildItemArray()
    {
        PdfArray l = new PdfArray();
        for (int i = 0; i < GetItems().Count; i++)
        {
            // Each widget is wrapped and appended in list order, so the array's order matches the
            // item indices.
            WrappedSource ea = new WrappedSource(GetItems()[i] as PdfObject);
            l.AddItem(ea);
        }
        AddNamedItem(StringResolver.Decode(-75619268), l);
    }

    private void SetSelectedValue()
    {
        // The selected widget's ResourceKey is written under two separate named entries.
        SetNamed(StringResolver.Decode(-75685825), ToKey((GetItems()[selectedIndex] as CropCircleWidget).ResourceKey()));
        SetNamed(StringResolver.Decode(-75564225), ToKey((GetItems()[selectedIndex] as CropCircleWidget).ResourceKey()));
    }

    #endregion Private Members
}
