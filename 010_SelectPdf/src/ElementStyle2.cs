/// <summary>
/// Holds one element's visual style settings and fills them from attribute data. Apply wraps an
/// AttributeSet in a SettingsBuilder, adds a context when the set exposes one, and hands both to
/// ApplySourceWithQuery; ApplySource does the same with no context. ApplySourceWithQuery reads
/// every setting in a fixed order and overwrites a field only when the builder returns a non-null
/// value. Successive sources therefore layer over each other, and settings a source leaves out keep
/// their earlier values. Many settings, such as fill, stroke, overlay, the flags and the edge
/// values, have only getters and change only through that loading path. The transform is combined
/// through MergeTransform rather than replaced.
/// </summary>
public class ElementStyle2
{
    float width;
    float depth;
    float alpha;
    /// <summary>
    /// Rebuilt from the context only when a loaded paint list carries a different AttributeSet
    /// object from the one this paint was built from.
    /// </summary>
    FontCache paint;
    float weight;
    private int repeat;
    float rotation;
    int zIndex;
    int columns;
    bool isClipped;
    bool isItalic;
    bool isUnderlined;
    bool isEnabled;
    int priority;

    /// <summary>
    /// These fields stay null until a source supplies them, and there is no setter, so a loaded
    /// value can never be cleared back to null.
    /// </summary>
    Value fill, stroke, shadow, glow, outline, highlight, hover;
    /// <summary>
    /// Nullable, so an unset miter limit stays distinct from zero; the loader stores the nullable
    /// exactly as read.
    /// </summary>
    float? miterLimit;
    Value overlay;
    /// <summary>
    /// Never reset here: every change goes through MergeTransform, which passes the current value
    /// on to absz.
    /// </summary>
    Transform transform;
    ColorValue2 endAnimation;
    ColorValue2 startAnimation;
    float scale;
    bool isHidden;
    float opacity;
    float spacing;
    NodeList layout;
    AttributeKey pattern;
    Value background, foreground;
    float leading, trailing, tolerance;

    public virtual void Apply(AttributeSet attributes)
    {
        // adqh() is tested before iji() is called on it, so an attribute set without one loads
        // with a null context.
        ApplySourceWithQuery(new SettingsBuilder(attributes), attributes.adqh() != null ? attributes.adqh().iji() : null);
    }

    public virtual Transform GetTransform()
    {
        return transform;
    }

    public virtual void SetTransform(float a, float b, float c, float d, float e, float f)
    {
        // Goes through MergeTransform, so the held transform is handed to absz together with the
        // new one instead of being overwritten.
        MergeTransform(new Transform(a, b, c, d, e, f));
    }

    public virtual void MergeTransform(Transform value)
    {
        // On the first merge the current transform is still its field default; whatever absz
        // returns becomes the new field value.
        transform = value.absz(transform);
    }

    public virtual ColorValue2 StartAnimation()
    {
        return startAnimation;
    }

    public virtual void StartAnimation(ColorValue2 value)
    {
        startAnimation = value;
    }

    public virtual ColorValue2 EndAnimation()
    {
        return endAnimation;
    }

    public virtual void EndAnimation(ColorValue2 value)
    {
        endAnimation = value;
    }

    public virtual float Opacity()
    {
        return opacity;
    }

    public virtual void Opacity(float value)
    {
        opacity = value;
    }

    public virtual int ZIndex()
    {
        return zIndex;
    }

    public virtual void ZIndex(int value)
    {
        zIndex = value;
    }

    public virtual int Columns()
    {
        return columns;
    }

    public virtual void Columns(int value)
    {
        columns = value;
    }

    public virtual float Spacing()
    {
        return spacing;
    }

    public virtual void Spacing(float value)
    {
        spacing = value;
    }

    public virtual NodeList Layout()
    {
        return layout;
    }

    public virtual void Layout(NodeList value)
    {
        layout = value;
    }

    public virtual AttributeKey Pattern()
    {
        return pattern;
    }

    public virtual void Pattern(AttributeKey value)
    {
        pattern = value;
    }

    public virtual float Weight()
    {
        return weight;
    }

    public virtual void Weight(float value)
    {
        weight = value;
    }

    public virtual FontCache Paint()
    {
        return paint;
    }

    public virtual void Paint(FontCache value)
    {
        paint = value;
    }

    public virtual int Repeat()
    {
        return repeat;
    }

    public virtual void Repeat(int value)
    {
        repeat = value;
    }

    public virtual float Rotation()
    {
        return rotation;
    }

    public virtual void Rotation(float value)
    {
        rotation = value;
    }

    public virtual float Tolerance()
    {
        return tolerance;
    }

    public virtual void Tolerance(float value)
    {
        tolerance = value;
    }

    public virtual void Depth(float value)
    {
        depth = value;
    }

    public virtual float Depth()
    {
        return depth;
    }

    public virtual void Width(float value)
    {
        width = value;
    }

    public virtual float Width()
    {
        return width;
    }

    public virtual float Alpha()
    {
        return alpha;
    }

    public virtual void Alpha(float value)
    {
        alpha = value;
    }

    public virtual float Scale()
    {
        return scale;
    }

    public virtual void Scale(float value)
    {
        scale = value;
    }

    public virtual bool IsUnderlined()
    {
        return isUnderlined;
    }

    public virtual bool IsEnabled()
    {
        return isEnabled;
    }

    public virtual int Priority()
    {
        return priority;
    }

    /// <summary>
    /// Like the other getters without a setter, these return null, false or zero until a source has
    /// supplied the setting.
    /// </summary>
    public virtual Value Fill() { return fill; }

    public virtual Value Stroke() { return stroke; }

    public virtual Value Shadow() { return shadow; }

    public virtual Value Glow() { return glow; }

    public virtual Value Outline() { return outline; }

    public virtual Value Highlight() { return highlight; }

    public virtual Value Hover() { return hover; }

    public virtual float? MiterLimit()
    {
        return miterLimit;
    }

    public virtual bool IsClipped()
    {
        return isClipped;
    }

    public virtual Value Background()
    {
        return background;
    }

    public virtual Value Foreground()
    {
        return foreground;
    }

    public virtual float Leading()
    {
        return leading;
    }

    public virtual float Trailing()
    {
        return trailing;
    }

    public virtual bool IsItalic()
    {
        return isItalic;
    }

    public virtual bool IsHidden()
    {
        return isHidden;
    }

    public virtual Value Overlay()
    {
        return overlay;
    }

    public virtual void ApplySource(SettingsBuilder source)
    {
        // Loads with no context; the context is read only when a paint list arrives that needs a
        // new paint.
        ApplySourceWithQuery(source, (Context)null);
    }

    internal virtual void ApplySourceWithQuery(SettingsBuilder source, Context context)
    {
        // Every block below keeps the same rule: a null read means the setting is absent and the
        // field keeps its value.
        float? opacityValue = source.ReadFloatOne();
        if (opacityValue != null)
        {
            opacity = opacityValue.Value;
        }

        int? zIndexValue = source.ReadIntOne();
        if (zIndexValue != null)
        {
            zIndex = zIndexValue.Value;
        }

        int? columnsValue = source.ReadIntTwo();
        if (columnsValue != null)
        {
            columns = columnsValue.Value;
        }

        float? spacingValue = source.ReadFloatTwo();
        if (spacingValue != null)
        {
            spacing = spacingValue.Value;
        }

        NodeList layoutValue = source.ReadListOne();
        if (layoutValue != null)
        {
            layout = layoutValue;
        }

        AttributeKey patternValue = source.ReadSettingKey();
        if (patternValue != null)
        {
            pattern = patternValue;
        }

        bool? underlinedValue = source.ReadBoolOne();
        if (underlinedValue != null)
        {
            isUnderlined = underlinedValue.Value;
        }

        bool? enabledValue = source.ReadBoolTwo();
        if (enabledValue != null)
        {
            isEnabled = enabledValue.Value;
        }

        int? priorityValue = source.ReadIntThree();
        if (priorityValue != null)
        {
            priority = priorityValue.Value;
        }

        NodeList paintValue = source.ReadListTwo();
        if (paintValue != null)
        {
            // Element 0 of the list is read as an attribute set and element 1 as an optional
            // number.
            AttributeSet fontAttributes = paintValue.wlc(0);
            // Compares by reference, not equality, so reloading the same AttributeSet object
            // reuses the existing paint. With a context, context.hvq runs only when there is no
            // paint yet or the set object has changed; without one the paint is kept.
            if (context != null && (paint == null || !ReferenceEquals(paint.lqq(), fontAttributes)))
            {
                paint = context.hvq(fontAttributes);
            }
            NumberValue weightValue = paintValue.wlf(1);
            // A missing weight keeps the previous weight, even when the paint was just rebuilt.
            if (weightValue != null)
            {
                weight = weightValue.ida();
            }
        }

        Value fillValue = source.ReadValueOne();
        if (fillValue != null)
        {
            fill = fillValue;
        }

        Value strokeValue = source.ReadValueTwo();
        if (strokeValue != null)
        {
            stroke = strokeValue;
        }

        Value shadowValue = source.ReadValueThree();
        if (shadowValue != null)
        {
            shadow = shadowValue;
        }

        Value glowValue = source.ReadValueFour();
        if (glowValue != null)
        {
            glow = glowValue;
        }

        Value outlineValue = source.ReadValueFive();
        if (outlineValue != null)
        {
            outline = outlineValue;
        }

        Value highlightValue = source.ReadValueSix();
        if (highlightValue != null)
        {
            highlight = highlightValue;
        }

        Value hoverValue = source.ReadValueSeven();
        if (hoverValue != null)
        {
            hover = hoverValue;
        }

        // Overlay has no dedicated reader on the builder; it is looked up directly by key on the
        // builder's lqq() result.
        Value overlayValue = source.lqq().tja(AttributeKey.aewl);
        if (overlayValue != null)
        {
            overlay = overlayValue;
        }

        float? toleranceValue = source.ReadFloatThree();
        if (toleranceValue != null)
        {
            tolerance = toleranceValue.Value;
        }

        float? miterLimitValue = source.ReadFloatFour();
        if (miterLimitValue != null)
        {
            // Stores the nullable itself, unlike the other float settings, which store .Value.
            miterLimit = miterLimitValue;
        }

        bool? clippedValue = source.ReadBoolThree();
        if (clippedValue != null)
        {
            isClipped = clippedValue.Value;
        }

        Value backgroundValue = source.ReadValueEight();
        if (backgroundValue != null)
        {
            background = backgroundValue;
        }

        Value foregroundValue = source.ReadValueNine();
        if (foregroundValue != null)
        {
            foreground = foregroundValue;
        }

        float? edgeValue = source.ReadFloatFive();
        if (edgeValue != null)
        {
            leading = edgeValue.Value;
        }
        // The same variable is reused: the first read feeds leading and the second feeds trailing.
        edgeValue = source.ReadFloatSix();
        if (edgeValue != null)
        {
            trailing = edgeValue.Value;
        }

        bool? italicValue = source.ReadBoolFour();
        if (italicValue != null)
        {
            isItalic = italicValue.Value;
        }

        bool? hiddenValue = source.ReadBoolFive();
        if (hiddenValue != null)
        {
            isHidden = hiddenValue.Value;
        }
    }
}
