/// <summary>
/// Describes one background layer: content, color, repetition, position and boxes.
/// </summary>
internal sealed class BackgroundLayer
{
    #region Fields

    /// <summary>
    /// Holds either an image (ElementWrapper3) or a gradient (GradientContent); content of any
    /// other type is returned by neither getter.
    /// </summary>
    protected internal BackgroundImage Content;
    /// <summary>
    /// Set at construction from the negated ejx and ejy of the repeat spec, and left false when no
    /// spec is given. The fields can be changed afterwards, and GetEffectiveRepeat picks up such
    /// changes.
    /// </summary>
    protected internal bool RepeatsHorizontally;
    protected internal bool RepeatsVertically;
    protected internal Position Position;
    private RepeatSpec m_repeat;
    private readonly ColorValue m_color;
    private readonly DeferredState m_insets;
    private readonly BoxArea m_clipBox;
    private readonly BoxArea m_originBox;
    /// <summary>
    /// Starts as DefaultAttachment and is replaced only by a non-null constructor argument. Static
    /// fields are initialized before any instance exists, so this initializer never sees null.
    /// </summary>
    private FieldKey m_attachment = DefaultAttachment;

    private static readonly FieldKey DefaultAttachment = FieldKey.Option01;

    #endregion

    #region Constructors

    /// <summary>
    /// The constructor is private, so only code in this class and its nested Builder can create
    /// instances.
    /// </summary>
    private BackgroundLayer(BackgroundImage content, RepeatSpec repeat, ColorValue color, DeferredState insets, Position position, FieldKey attachment, BoxArea clipBox, BoxArea originBox)
    {
        Content = content;
        if (repeat != null)
        {
            RepeatsHorizontally = !repeat.ejx();
            RepeatsVertically = !repeat.ejy();
        }
        m_repeat = repeat;
        m_color = color;
        m_insets = insets;
        Position = position;
        if (attachment != null)
        {
            m_attachment = attachment;
        }
        m_clipBox = clipBox;
        m_originBox = originBox;
    }

    #endregion

    #region Methods

    public ElementWrapper3 GetImage()
    {
        if (Content is ElementWrapper3)
        {
            return (ElementWrapper3)Content;
        }
        return null;
    }

    public GradientContent GetGradient()
    {
        if (Content is GradientContent)
        {
            return (GradientContent)Content;
        }
        return null;
    }

    public ColorValue GetColor()
    {
        return m_color;
    }

    public Position GetPosition()
    {
        return Position;
    }

    public bool HasBackgroundContent()
    {
        if (Content is GradientContent || Content is ElementWrapper3)
        {
            return true;
        }
        // A layer without an image or a gradient still counts as having content when a position is
        // set.
        return Position != null;
    }

    public bool GetRepeatsHorizontally()
    {
        return RepeatsHorizontally;
    }

    public bool GetRepeatsVertically()
    {
        return RepeatsVertically;
    }

    public DeferredState GetInsets()
    {
        return m_insets;
    }

    /// <summary>
    /// The width and the intrinsic width both read wpo from the content, and both heights read wpp;
    /// a null content throws NullReferenceException.
    /// </summary>
    public float GetWidth()
    {
        return (float)Content.wpo();
    }

    public float GetHeight()
    {
        return (float)Content.wpp();
    }

    public float GetIntrinsicWidth()
    {
        return (float)Content.wpo();
    }

    public float GetIntrinsicHeight()
    {
        return (float)Content.wpp();
    }

    /// <summary>
    /// When a flag equals the raw ejx or ejy value, it was changed after construction, because the
    /// constructor stores the negation. That axis is then rebuilt as REPEAT or NO_REPEAT, while the
    /// other axis keeps its ejw or ejv value. For example, ejx false gives RepeatsHorizontally
    /// true; setting the flag to false makes the two equal, and the horizontal kind becomes
    /// NO_REPEAT. m_repeat must not be null here.
    /// </summary>
    public RepeatSpec GetEffectiveRepeat()
    {
        if (RepeatsHorizontally == m_repeat.ejx())
        {
            m_repeat = new RepeatSpec(RepeatsHorizontally ? RepeatSpec.RepeatKind.REPEAT : RepeatSpec.RepeatKind.NO_REPEAT, m_repeat.ejw());
        }
        if (RepeatsVertically == m_repeat.ejy())
        {
            m_repeat = new RepeatSpec(m_repeat.ejv(), RepeatsVertically ? RepeatSpec.RepeatKind.REPEAT : RepeatSpec.RepeatKind.NO_REPEAT);
        }
        return m_repeat;
    }

    public FieldKey GetAttachment()
    {
        return m_attachment;
    }

    public BoxArea GetClipBox()
    {
        return m_clipBox;
    }

    public BoxArea GetOriginBox()
    {
        return m_originBox;
    }

    #endregion

    #region Builder

    /// <summary>
    /// Holds defaults for every part of a layer: a new color, a new repeat spec, the default
    /// attachment, new insets and the padding box as origin, while content, position and clip box
    /// start out null.
    /// </summary>
    public sealed class Builder
    {
        private BackgroundImage m_content;
        private Position m_position;
        private BoxArea m_clipBox;
        private ColorValue m_color = new ColorValue();
        private RepeatSpec m_repeat = new RepeatSpec();
        private FieldKey m_attachment = BackgroundLayer.DefaultAttachment;
        private DeferredState m_insets = new DeferredState();
        private BoxArea m_originBox = BoxArea.PADDING_BOX;

        public Builder()
        {
        }
    }

    #endregion
}
