/*
 * Describes one block of text to be placed on a page, with its position, size, font, colours,
 * alignment, spacing and transparency held in fields behind plain properties. The constructor
 * records position, size, text, font and foreground colour, and decides font embedding from the
 * characters in the text. When the element is bound, BindElement gets a font handle from the
 * render context's font library and copies every setting into text options taken from the
 * graphics. It then draws the stored text either inside a box or from a point, and wraps any
 * failure in HtmlToPdfException.
 */
using System;
using System.Drawing;
using System.Text;

namespace SelectPdf
{
  /// <summary>
  /// Properties only store values and nothing is validated; every setting is read only when
  /// BindElement runs.
  /// </summary>
  public class PdfTextSection : PdfSectionElement
  {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string text;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float x = 0.0f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float y = 0.0f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float width = -1f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float height = -1f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Font font = (Font) null;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Color backColor = System.Drawing.Color.Empty;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Color foreColor = System.Drawing.Color.Empty;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool embedFont = false;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfTextHorizontalAlign horizontalAlign;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfTextVerticalAlign verticalAlign;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool rightToLeft = false;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float characterSpacing = 0.0f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float wordSpacing = 0.0f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float leading = -1f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float direction = 0.0f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float textRise = -1f;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool sizeSpecified = false;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool multiLine;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int transparency = 100;

    /// <summary>
    /// The text goes through the Text setter, so its substitution is in effect from the start,
    /// while x, y, width and height go straight into their fields.
    /// </summary>
    public PdfTextSection(
      float x,
      float y,
      float width,
      float height,
      string text,
      Font font,
      System.Drawing.Color color)
    {
      this.x = x;
      this.y = y;
      this.Text = text;
      this.font = font;
      this.ForeColor = color;
      this.sizeSpecified = true;
      this.width = width;
      this.height = height;
      // Embedding is switched on when the UTF-8 byte count differs from the character count, which
      // happens for any non-ASCII character: "abc" gives 3 bytes for 3 chars and no embedding, "é"
      // gives 2 bytes for 1 char and embedding. The check runs on the raw argument, and null or
      // empty text leaves embedding off.
      if (text != null)
      {
        if (text.Length > 0)
          this.embedFont = Encoding.UTF8.GetByteCount(text) != text.Length;
      }
    }

    public PdfTextHorizontalAlign HorizontalAlign
    {
      get => this.horizontalAlign;
      set => this.horizontalAlign = value;
    }

    public PdfTextVerticalAlign VerticalAlign
    {
      get => this.verticalAlign;
      set => this.verticalAlign = value;
    }

    public bool RightToLeft
    {
      get => this.rightToLeft;
      set => this.rightToLeft = value;
    }

    public float CharacterSpacing
    {
      get => this.characterSpacing;
      set => this.characterSpacing = value;
    }

    public float WordSpacing
    {
      get => this.wordSpacing;
      set => this.wordSpacing = value;
    }

    public float Leading
    {
      get => this.leading;
      set => this.leading = value;
    }

    public float Direction
    {
      get => this.direction;
      set => this.direction = value;
    }

    public float TextRise
    {
      get => this.textRise;
      set => this.textRise = value;
    }

    public System.Drawing.Color BackColor
    {
      get => this.backColor;
      set => this.backColor = value;
    }

    public System.Drawing.Color ForeColor
    {
      get => this.foreColor;
      set => this.foreColor = value;
    }

    /// <summary>
    /// The setter swaps two character sequences for stored replacements and the getter swaps them
    /// back, so the field holds the substituted form while callers see the original. A null value
    /// makes Replace throw, and the catch stores or returns it unchanged. BindElement draws the
    /// stored field, not this property.
    /// </summary>
    public string Text
    {
      get
      {
        try
        {
          return this.text.Replace(MessageCatalog.Decode(-75918181), MessageCatalog.Decode(-75914194)).Replace(MessageCatalog.Decode(-75918191), MessageCatalog.Decode(-75914190));
        }
        catch
        {
          return this.text;
        }
      }
      set
      {
        try
        {
          this.text = value.Replace(MessageCatalog.Decode(-75914194), MessageCatalog.Decode(-75918181)).Replace(MessageCatalog.Decode(-75914190), MessageCatalog.Decode(-75918191));
        }
        catch
        {
          this.text = value;
        }
      }
    }

    public float X
    {
      get => this.x;
      set => this.x = value;
    }

    public float Y
    {
      get => this.y;
      set => this.y = value;
    }

    public float Width
    {
      get => this.width;
      set => this.width = value;
    }

    public float Height
    {
      get => this.height;
      set => this.height = value;
    }

    public Font Font
    {
      get => this.font;
      set => this.font = value;
    }

    public bool EmbedFont
    {
      get => this.embedFont;
      set => this.embedFont = value;
    }

    public int Transparency
    {
      get => this.transparency;
      set => this.transparency = value;
    }

    /// <summary>
    /// Does nothing unless target is a PdfGraphics and renderContext is a PdfRenderContext.
    /// </summary>
    internal override void BindElement(object target, object renderContext)
    {
      PdfGraphics graphics = target as PdfGraphics;
      if (graphics == null)
        return;
      PdfRenderContext context = renderContext as PdfRenderContext;
      if (context == null)
        return;
      // The font is embedded whenever the context reports embedded files, even if EmbedFont is
      // false.
      bool embed = this.embedFont || context.GetEmbedsFiles();
      FontHandle fontHandle;
      try
      {
        fontHandle = context.GetFontLibrary().GetFont(this.font, embed);
      }
      catch (Exception ex)
      {
        // Only the message of the underlying exception is kept, formatted into the new
        // HtmlToPdfException.
        throw new HtmlToPdfException(string.Format(MessageCatalog.Decode(-75913733), (object) ex.Message));
      }
      TextDrawOptions options;
      try
      {
        // The options start from the graphics' current transform, and all text settings are then
        // layered onto them.
        options = graphics.GetTransform();
      }
      catch (Exception ex)
      {
        throw new HtmlToPdfException(string.Format(MessageCatalog.Decode(-75913835), (object) ex.Message));
      }
      options.Set((PdfColor2) this.BackColor);
      options.SetSecondary((PdfColor2) this.ForeColor);
      options.Set(graphics.GetStateAt(this.Transparency));
      // Line breaking is used only when multiLine is set and the size came from the constructor;
      // otherwise text beyond the area is cropped.
      if (this.multiLine && this.sizeSpecified)
        options.Set(TextBreakMode.MultiLineTextBreak);
      else
        options.Set(TextBreakMode.Cropping);
      options.Set(PdfAlignmentConverter.ToLocalTextHorizontalAlign(this.HorizontalAlign));
      options.Set(PdfAlignmentConverter.ToLocalTextVerticalAlign(this.VerticalAlign));
      options.SetRightToLeft(this.RightToLeft);
      options.SetCharacterSpacing(this.CharacterSpacing);
      options.SetWordSpacing(this.WordSpacing);
      options.SetSecondary(this.Leading);
      options.SetDirection(this.Direction);
      options.SetTextRise(this.TextRise);
      // The derived width overwrites the field, so later binds reuse it instead of recomputing:
      // with a visible width of 595 and x of 50, width becomes 545.
      if ((double) this.width < 0.0)
        this.width = graphics.GetVisibleBounds().Width - this.x;
      try
      {
        // A negative height draws from (x, y), limited only by the width; otherwise the text goes
        // into the x, y, width, height box. Both calls pass an empty clip rectangle.
        if ((double) this.height < 0.0)
          graphics.DrawStringAtXYClipped(this.x, this.y, this.width, this.text, fontHandle, options, System.Drawing.RectangleF.Empty);
        else
          graphics.DrawStringInBoxClippedStyled(this.x, this.y, this.width, this.height, this.text, fontHandle, options, System.Drawing.RectangleF.Empty);
      }
      catch (Exception ex)
      {
        throw new HtmlToPdfException(string.Format(MessageCatalog.Decode(-75913875), (object) ex.Message));
      }
    }
  }
}
