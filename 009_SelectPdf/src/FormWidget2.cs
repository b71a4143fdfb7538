/*
 * Builds a form-field widget annotation on a document or page. Init adds a fixed named entry and
 * the Print flag. Each WriteAllState, also reached through Refresh, stores the field-state table
 * and a reference to the owner before the base class writes its own entries.
 */
using System;
using System.Drawing;

internal class FormWidget2 : OwnerBoundControl {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private NamedObjectTable fieldState;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfObject onValue;

    public FormWidget2(Document2 doc, RectangleF bounds) : base(doc, bounds) {
        Init();
    }

    public FormWidget2(PdfPage2 p, RectangleF bounds) : base(p, bounds) {
        Init();
    }

    /// <summary>
    /// The chained constructor runs Init while onValue is still null, so Init's onValue branch does
    /// nothing here and this body adds the entry instead.
    /// </summary>
    public FormWidget2(PdfPage2 p, PdfObject onValue, RectangleF bounds) : this(p, bounds) {
        this.onValue = onValue;
        AddNamedItem(StringResolver.Decode(-75609455), new WrappedSource(onValue));
    }

    /// <summary>
    /// Created empty on the first request and reused afterwards, so entries added to this table are
    /// the ones UpdateFieldState stores.
    /// </summary>
    internal NamedObjectTable GetFieldState() {
        if (fieldState == null) {
            fieldState = new NamedObjectTable();
        }
        return fieldState;
    }

    public void Refresh() {
        WriteAllState();
    }

    public override AnnotationType Style() {
        return AnnotationType.Widget;
    }

    protected override void WriteAllState() {
        UpdateFieldState();
        AddNamedItem(StringResolver.Decode(-75685735), new WrappedSource((object)GetOwner() as PdfObject));
        base.WriteAllState();
    }

    private void Init() {
        AddNamedItem(StringResolver.Decode(-75527467), ToKey(StringResolver.Decode(-75578022)));
        if (onValue != null) {
            AddNamedItem(StringResolver.Decode(-75609455), new WrappedSource(onValue));
        }
        // ORs in Print, keeping any flags the base constructor already set.
        Flags(Flags() | PageContent2.Print);
    }

    private void UpdateFieldState() {
        SetKeyed(ToKey(StringResolver.Decode(-75577383)), GetFieldState());
    }
}
