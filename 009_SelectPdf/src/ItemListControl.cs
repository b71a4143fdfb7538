/*
 * List-style form field that keeps an option list and a font, exposes its field flags as boolean
 * properties and writes the options into its dictionary: RebuildContent lets the base class build
 * its entries, then WriteOptions adds an array of the item strings under a decoded key.
 */
using System;
using System.Diagnostics;
using System.Drawing;

internal abstract class ItemListControl : DrawableElement2, ILineSource, IFormField2
{
    #region Fields

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    string[] items;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    Font2 dataSource;

    #endregion

    #region Properties

    /// <summary>
    /// Null is rejected; a different instance goes through DrawingHelpers.anbu before being stored,
    /// while assigning the same instance changes nothing.
    /// </summary>
    public Font2 DataSource { get { return dataSource; } set { if (value == null) throw new Exception(StringResolver.Decode(-75901179)); if ((object)dataSource != (object)value) dataSource = DrawingHelpers.anbu(value); } }

    /// <summary>
    /// The setter stores a shallow copy, so later edits to the caller's array leave the options
    /// unchanged, but the getter hands out the stored array itself.
    /// </summary>
    public string[] Items { get { return items; } set { if (value == null) throw new Exception(StringResolver.Decode(-75901179)); items = value.Clone() as string[]; } }

    public bool MultiSelect { get { return (GetFlags() & ComboFlags.MultiSelect) != 0; } set { if (value) SetFlags(GetFlags() | ComboFlags.MultiSelect); else SetFlags(GetFlags() & (~ComboFlags.MultiSelect)); } }

    public bool Sort { get { return (GetFlags() & ComboFlags.Sort) != 0; } set { if (value) SetFlags(GetFlags() | ComboFlags.Sort); else SetFlags(GetFlags() & (~ComboFlags.Sort)); } }

    /// <summary>
    /// Inverted flag: SpellCheck is true when DoNotSpellCheck is clear.
    /// </summary>
    public bool SpellCheck { get { return (GetFlags() & ComboFlags.DoNotSpellCheck) == 0; } set { if (!value) SetFlags(GetFlags() | ComboFlags.DoNotSpellCheck); else SetFlags(GetFlags() & (~ComboFlags.DoNotSpellCheck)); } }

    public bool CommitOnSelectionChange { get { return (GetFlags() & ComboFlags.CommitOnSelChange) != 0; } set { if (value) SetFlags(GetFlags() | ComboFlags.CommitOnSelChange); else SetFlags(GetFlags() & (~ComboFlags.CommitOnSelChange)); } }

    #endregion

    #region Constructors

    /// <summary>
    /// The base constructor runs before these null checks; both values then go through the property
    /// setters, so the same validation and copying apply.
    /// </summary>
    public ItemListControl(PdfPage2 page, RectangleF lngAreaRectangle, string[] lngValues, Font2 lngDataSource) : base(page, lngAreaRectangle)
    {
        if (lngValues == null) throw new Exception(StringResolver.Decode(-75901179));
        if (lngDataSource == null) throw new Exception(StringResolver.Decode(-75901179));

        Items = lngValues;
        DataSource = lngDataSource;
    }

    #endregion

    #region Public Methods
    public override void WriteTo(CompressingWriter lib)
    {
        if (lib == null) throw new Exception(StringResolver.Decode(-75901133));
        if (items == null) items = new string[0];
        base.WriteTo(lib);
    }

    #endregion

    #region Non-Public Methods

    protected internal override string GetDescriptorKey { get { return StringResolver.Decode(-75578323); } }

    /// <summary>
    /// Options are added only after the base class has built its entries.
    /// </summary>
    protected override void RebuildContent()
    {
        base.RebuildContent();

        WriteOptions();
    }

    void WriteOptions()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75578241));
        PdfArray options = new PdfArray();
        // Options are written in Items order; an empty list yields an empty array, and the Sort
        // flag does not reorder them here.
        for (int i = 0, count = Items.Length; i < count; i++)
        {
            TextString text = new TextString(Items[i]);
            options.AddItem(text);
        }
        AddItem(key, options);
    }
    #endregion
}
