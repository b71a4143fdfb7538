/*
 * Keeps a widget annotation's settings in fields and mirrors each change into the annotation's
 * property dictionary under fixed keys. The appearance style, caption options and field parent are
 * created lazily on first get. Setting the appearance style switches the dictionary between the
 * explicit style and a fallback built from the field parent and the shape style.
 */
using System.Drawing;

#nullable disable
internal sealed class FormWidgetAnnotation : Annotation3
{
    private TextStyle3 textStyle;
    private StyleSet captionOptions;
    private ShapeFormat fieldParent;
    private TextAlignment fieldFlags;
    private HighlightMode highlightMode = HighlightMode.Invert;
    private readonly BorderSettings border = new BorderSettings();
    private readonly ShapeStyle shapeStyle = new ShapeStyle();
    private string? fieldValue;
    private AnnotationFlags flags;
    private ResourceHolder appearance;
    private DocumentWriter2 writer;

    internal FormWidgetAnnotation(PropertyBag3 dictionary, DocumentWriter2 writer, RectangleF bounds)
      : base(dictionary, writer)
    {
      this.rqx(dictionary);
      this.writer = writer;
    }

    public ResourceHolder GetAppearanceStyle()
    {
      // The lazily created style is only kept in the field; it reaches the dictionary through
      // SetAppearanceStyle.
      if (this.appearance == null)
        this.appearance = new ResourceHolder();
      return this.appearance;
    }

    public void SetAppearanceStyle(ResourceHolder? style)
    {
      this.appearance = style;
      if (this.appearance != null)
      {
        // A non-null style is stored under one key, and the entry that the fallback uses for the
        // shape style is cleared.
        this.GetProperties().SetWrapped(StringResolver.Decode(-75574937), (ISource) this.appearance);
        this.GetProperties().SetEntry(StringResolver.Decode(-75577383), (PdfObject2) null);
      }
      else
      {
        // The field parent is used only when it has a fill; otherwise the key is cleared. This
        // branch also clears the entry that SetValue writes, and resets fieldValue to match.
        if (this.fieldParent != null && this.fieldParent.GetFillInternal() != null)
          this.GetProperties().SetWrapped(StringResolver.Decode(-75574937), (ISource) this.fieldParent);
        else
          this.GetProperties().SetEntry(StringResolver.Decode(-75574937), (PdfObject2) null);
        this.GetProperties().SetWrapped(StringResolver.Decode(-75577383), (ISource) this.shapeStyle);
        this.GetProperties().SetEntry(StringResolver.Decode(-75564402), (PdfObject2) null);
        this.fieldValue = null;
      }
    }

    public HighlightMode GetHighlightMode() => this.highlightMode;

    public void SetHighlightMode(HighlightMode mode)
    {
      this.highlightMode = mode;
      // There is no equality check here, so every call rewrites the name and marks the dictionary
      // dirty.
      this.GetProperties().SetKeyText(StringResolver.Decode(-75685031), this.GetModeName(this.highlightMode));
      this.GetProperties().MarkDirty();
    }

    public TextAlignment GetFieldFlags() => this.fieldFlags;

    public void SetFieldFlags(TextAlignment alignment)
    {
      // An unchanged value writes nothing and doesn't mark the dictionary dirty.
      if (this.fieldFlags == alignment)
        return;
      this.fieldFlags = alignment;
      this.GetProperties().SetEntry(StringResolver.Decode(-75685724), (PdfObject2) new NumericValue((int) this.fieldFlags));
      this.GetProperties().MarkDirty();
    }

    public StyleSet GetCaptionOptions()
    {
      if (this.captionOptions == null)
      {
        // The first call replaces any existing entry with the new StyleSet; later calls return
        // that same instance.
        this.captionOptions = new StyleSet();
        this.GetProperties().Remove(StringResolver.Decode(-75519770));
        this.GetProperties().SetWrapped(StringResolver.Decode(-75519770), (ISource) this.captionOptions);
        this.GetProperties().MarkDirty();
      }
      return this.captionOptions;
    }

    public ShapeFormat GetFieldParent()
    {
      // Created with this annotation as its owner; it only reaches the dictionary when
      // SetAppearanceStyle(null) runs.
      if (this.fieldParent == null)
        this.fieldParent = new ShapeFormat(this);
      return this.fieldParent;
    }

    public void SetFieldParent(ShapeFormat? format)
    {
      // Only the field changes, compared by reference; the dictionary reflects it at the next
      // SetAppearanceStyle(null).
      if (this.fieldParent == format)
        return;
      this.fieldParent = format;
    }

    internal string? GetValue() => this.fieldValue;

    internal void SetValue(string? text)
    {
      // The negated inequality skips the write when the text is equal by value, including null to
      // null.
      if (!(this.fieldValue != text))
        return;
      this.fieldValue = text;
      this.GetProperties().SetKeyText(StringResolver.Decode(-75564402), text);
    }

    private string GetModeName(HighlightMode mode)
    {
      // Unknown modes get the same name as Invert.
      switch (mode)
      {
        case HighlightMode.Invert:
          return StringResolver.Decode(-75685020);
        case HighlightMode.NoHighlighting:
          return StringResolver.Decode(-75685673);
        case HighlightMode.Outline:
          return StringResolver.Decode(-75685646);
        case HighlightMode.Push:
          return StringResolver.Decode(-75685735);
        default:
          return StringResolver.Decode(-75685020);
      }
    }
}
