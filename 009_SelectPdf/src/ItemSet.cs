/*
 * Builds a named table that lists a collection's items as wrapped page references together with
 * their count, and links itself into a catalog. Both constructors store the collection and catalog
 * before calling Initialize, which registers a reference to this table in the catalog and adds a
 * default named entry only when it is missing. WriteTo rebuilds the list and the count on every
 * write, so they match the collection's contents at that moment.
 */
using System;

internal sealed class ItemSet : NamedObjectTable {
    private ElementCollection3 items;
    private CatalogBuilder catalog;

    public ItemSet(ElementCollection3 widgets, CatalogBuilder properties) {
        items = widgets;
        catalog = properties;
        Initialize();
    }

    public ItemSet(NamedObjectTable o, ElementCollection3 widgets, CatalogBuilder properties)
        : base(o) {
        items = widgets;
        catalog = properties;
        Initialize();
    }

    public PdfArray BuildItemList() {
        return BuildItemList((IItemCollection)items);
    }

    public int ItemCount() {
        return items.Count;
    }

    public override void WriteTo(CompressingWriter g) {
        if (g == null) {
            throw new Exception(StringResolver.Decode(-75901133));
        }
        WriteEntries();
        base.WriteTo(g);
    }

    private PdfArray BuildItemList(IItemCollection radios) {
        if (radios == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        PdfArray result = new PdfArray();
        for (int i = 0, count = radios.Count; i < count; i++) {
            // Because of the as cast, items that are not DocumentPage reach WrappedSource as null.
            WrappedSource widget = new WrappedSource(radios[i] as DocumentPage);
            result.AddItem((PdfObject)widget);
        }
        return result;
    }

    private void Initialize() {
        Attach(catalog);
        if (!ContainsName(StringResolver.Decode(-75527449))) {
            ObjectUri centerAlign = ToKey(StringResolver.Decode(-75619008));
            AddNamedItem(StringResolver.Decode(-75527449), (PdfObject)centerAlign);
        }
    }

    private void WriteEntries() {
        SetNamed(StringResolver.Decode(-75619268), (PdfObject)BuildItemList());
        FixedValue xCount = new FixedValue((long)ItemCount());
        SetNamed(StringResolver.Decode(-75619106), (PdfObject)xCount);
    }

    internal void Attach(CatalogBuilder o) {
        // A null catalog is skipped without error.
        if (o != null) {
            WrappedSource props = new WrappedSource(this);
            o.SetNamed(StringResolver.Decode(-75619008), (PdfObject)props);
        }
    }
}
