/*
 * Collects element style settings as values under integer keys in one dictionary and returns the
 * object cast to T_Self from every setter, so calls can be chained on the concrete builder type.
 * Most setters write a single key. The padding, border and spacing setters write several keys
 * through one shared path, and AddItem grows one key from a single value into a list. The Get
 * methods only read values back; ReadFallback supplies zero point dimensions for keys 43 through
 * 50 and null for every other key. Keys shared by several setters keep whichever value was written
 * last.
 */
using System;
using System.Collections.Generic;

internal abstract partial class StyleBuilder2<T_Self> : IElementSource where T_Self : IElementSource
{
    /// <summary>
    /// Per-instance store of boxed values, created empty with each builder. Getters and setters act
    /// only on the key they are given.
    /// </summary>
    protected internal IDictionary<int, object> attributes = new Dictionary<int, object>();

    /// <summary>
    /// Each setter returns (T_Self)(object)this, which throws InvalidCastException unless the
    /// concrete subclass is itself T_Self or derives from it.
    /// </summary>
    protected StyleBuilder2()
    {
    }

    /// <summary>
    /// Reports only whether the key is present, not its value, so a key that holds null still gives
    /// true.
    /// </summary>
    public virtual bool Get(int prop)
    {
        return ContainsKey(prop);
    }

    public virtual bool ContainsKey(int prop)
    {
        return attributes.ContainsKey(prop);
    }

    /// <summary>
    /// Gets a property value.
    /// </summary>
    /// <typeparam name="T">Type of property value.</typeparam>
    /// <param name="prop">Property.</param>
    /// <returns>Property value.</returns>
    public virtual T Get<T>(int prop)
    {
        // Hands the generic read to ContainsKey<T>, so any cast or missing-key behaviour comes
        // from that method.
        return ContainsKey<T>(prop);
    }

    public virtual T ReadFallback<T>(int prop)
    {
        // The range is inclusive, so keys 43, 50 and every key in between get a zero point
        // dimension.
        if (prop >= 43 && prop <= 50)
        {
            return (T)(object)Dimension.CreatePointValue(0f);
        }

        // For any other key the result is null, so T must be a reference or nullable type here, or
        // the unboxing cast throws.
        return (T)(object)null;
    }

    #region Set property

    public virtual T_Self SetRectangle(float left, float top, float bottom, float right)
    {
        // Key 52 records which shape of edge settings was written last: this method writes 2 and
        // SetOffset writes 4. Both methods also write keys 34 and 14.
        SetProperty(52, 2);
        SetProperty(34, left);
        SetProperty(54, bottom);
        SetProperty(73, top);
        SetProperty(14, right);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetPadding(float horizontalMargins, float verticalMargins, float value)
    {
        // Wraps the float as a point Dimension so that padding and SetOffset store the same type
        // under key 77.
        SetOffset(horizontalMargins, verticalMargins, Dimension.CreatePointValue(value));
        return (T_Self)(object)this;
    }

    public virtual T_Self SetOffset(float horizontalMargins, float verticalMargins, Dimension value)
    {
        // Keys 54 and 73 from SetRectangle are left in place here; only keys 52, 34, 14 and 77 are
        // replaced.
        SetProperty(52, 4);
        SetProperty(34, horizontalMargins);
        SetProperty(14, verticalMargins);
        SetProperty(77, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetSpacing(int mode, float horizontalMargins, float verticalMargins, float value)
    {
        // The mode goes under key 51 after the padding keys. SetBorder also writes key 51, so it
        // and this method overwrite each other's mode.
        SetPadding(horizontalMargins, verticalMargins, value);
        SetProperty(51, mode);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetBorder(int mode, float horizontalMargins, float verticalMargins, Dimension value)
    {
        SetOffset(horizontalMargins, verticalMargins, value);
        SetProperty(51, mode);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetBrush(System.Nullable<Brush> value)
    {
        SetProperty(28, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetTransform(FontCache value)
    {
        // SetTransform, SetTags and SetLabel all write key 20, so the last of these calls replaces
        // the others' values.
        SetProperty(20, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetTags(string[] value)
    {
        SetProperty(20, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetLabel(string value)
    {
        SetProperty(20, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetImage(ColorValue2 value)
    {
        return SetImageScaled(value, 1f);
    }

    public virtual T_Self SetImageScaled(ColorValue2 value, float scale)
    {
        // A null value stores null under key 21 instead of a BrushStyle. SetImage reaches this
        // method with a scale of 1.
        BrushStyle style = value != null ? new BrushStyle(value, scale) : null;
        SetProperty(21, style);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetRadius(float value)
    {
        var radius = Dimension.CreatePointValue(value);
        SetProperty(24, radius);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetAlignment(System.Nullable<Alignment> value)
    {
        SetProperty(70, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetWeight(float value)
    {
        SetProperty(15, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetHeight(float value)
    {
        SetProperty(78, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetLayout(LayoutSettings value)
    {
        SetProperty(22, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetSprite(ColorValue2 value)
    {
        return SetSpriteScaled(value, 1f);
    }

    public virtual T_Self SetSpriteScaled(ColorValue2 value, float scale)
    {
        // SetSprite, SetSpriteScaled and SetSpriteSlice all end here. Scale defaults to 1 and each
        // inset defaults to 0, for example SetSpriteSlice(v, 2, 3, 4, 5) stores a SpriteStyle with
        // scale 1 and insets 2, 3, 4 and 5.
        return SetSpriteInset(value, scale, 0f, 0f, 0f, 0f);
    }

    public virtual T_Self SetSpriteSlice(ColorValue2 value, float left, float top, float right, float bottom)
    {
        return SetSpriteInset(value, 1f, left, top, right, bottom);
    }

    public virtual T_Self SetSpriteInset(ColorValue2 value, float scale, float left, float top, float right, float bottom)
    {
        SpriteStyle style = value != null ? new SpriteStyle(value, scale, left, top, right, bottom) : null;
        SetProperty(6, style);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetItem(BackgroundLayer value)
    {
        // SetItem and SetItems share key 90, so the key holds either one BackgroundLayer or a
        // list, depending on which was called last.
        SetProperty(90, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetItems(IList<BackgroundLayer> value)
    {
        SetProperty(90, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetShadow(DrawableBase value)
    {
        // The five DrawableBase effects each use their own key, 9 to 13, so they can be set
        // together.
        SetProperty(9, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetOutline(DrawableBase value)
    {
        SetProperty(13, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetBevel(DrawableBase value)
    {
        SetProperty(12, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetGlow(DrawableBase value)
    {
        SetProperty(10, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetBlur(DrawableBase value)
    {
        SetProperty(11, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetEffect(DimensionPair value)
    {
        SetProperty(101, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetAnimation(DimensionPair value)
    {
        SetProperty(113, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetTransition(DimensionPair value)
    {
        SetProperty(112, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetTrigger(DimensionPair value)
    {
        SetProperty(110, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetCondition(DimensionPair value)
    {
        SetProperty(111, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetFont(IAccessChecker value)
    {
        SetProperty(62, value);
        return (T_Self)(object)this;
    }

    public virtual IAccessChecker GetFont()
    {
        return Get<IAccessChecker>(62);
    }

    public virtual System.Nullable<int> GetMaxLength()
    {
        // Reads key 71 as a nullable int, so the setter's boxed int reads back with its value.
        return Get<System.Nullable<int>>(71);
    }

    public virtual T_Self SetMaxLength(int value)
    {
        SetProperty(71, value);
        return (T_Self)(object)this;
    }

    public virtual ColorValue2 GetBackground()
    {
        return Get<ColorValue2>(63);
    }

    public virtual T_Self SetBackground(ColorValue2 value)
    {
        SetProperty(63, value);
        return (T_Self)(object)this;
    }

    public virtual System.Nullable<float> GetOpacity()
    {
        return Get<System.Nullable<float>>(64);
    }

    public virtual T_Self SetOpacity(float value)
    {
        SetProperty(64, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self Enable()
    {
        // Only true is ever written to key 8 here, and Show likewise writes only true to key 31.
        SetProperty(8, true);
        return (T_Self)(object)this;
    }

    public virtual T_Self Show()
    {
        SetProperty(31, true);
        return (T_Self)(object)this;
    }

    public virtual T_Self UseDefaultStyle()
    {
        // Adds a mapping with no value, a = 0.75 and d = 0.29166666, under key 74. It adds to any
        // existing mappings rather than replacing them.
        return AddImage(null, 0.75f, 0f, 0f, 0.29166666f, 0);
    }

    public virtual T_Self UseCompactStyle()
    {
        return AddImage(null, 0.75f, 0f, 0f, -0.125f, 0);
    }

    public virtual T_Self SetPosition(float x, float y)
    {
        // Passes x as the mapping's a and y as its c, leaving b and d at 0 and mode at 0.
        return AddImage(null, x, 0f, y, 0f, 0);
    }

    public virtual T_Self AddImage(ColorValue2 value, float a, float b, float c, float d, int mode)
    {
        // Fixes the scale at 1 before adding the mapping.
        return AddItem(value, 1f, a, b, c, d, mode);
    }

    public virtual T_Self AddItem(ColorValue2 value, float scale, float a, float b, float c, float d, int mode)
    {
        AxisMapping mapping = new AxisMapping(value, scale, a, b, c, d, mode);
        // Key 74 grows with each call. The first call stores one AxisMapping, the second replaces
        // it with a new list holding both, and later calls append to that list in place.
        object existing = Get<object>(74);
        // Any IList already under the key is appended to, including one that was stored there
        // directly.
        if (existing is System.Collections.IList)
        {
            ((System.Collections.IList)existing).Add(mapping);
        }
        else if (existing is AxisMapping)
        {
            IList<AxisMapping> mappings = new List<AxisMapping>();
            mappings.Add((AxisMapping)existing);
            mappings.Add(mapping);
            SetProperty(74, mappings);
        }
        else
        {
            // Also reached when key 74 holds null or a value of some other type, which is then
            // replaced by the single new mapping.
            SetProperty(74, mapping);
        }

        return (T_Self)(object)this;
    }

    public virtual T_Self SetLayoutMode(System.Nullable<LayoutMode> value)
    {
        SetProperty(7, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetTemplate(Template value)
    {
        SetProperty(30, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetDirection(System.Nullable<Direction> value)
    {
        SetProperty(23, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetTitle(string value)
    {
        SetProperty(17, value);
        return (T_Self)(object)this;
    }

    public virtual T_Self SetWidth(System.Nullable<float> value)
    {
        // Key 92 accepts null, so passing null stores null instead of a width.
        SetProperty(92, value);
        return (T_Self)(object)this;
    }
    #endregion
}
