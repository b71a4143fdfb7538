// element proxy that reads and writes the state and the color of a choice control item
internal class ColorStyleElement : ElementProxy
{
    #region Methods

    // returns true when this item is the selected one
    public bool IsActive()
    {
        // The item's own entry takes precedence. The host's attribute is consulted only when that
        // entry is missing or does not unwrap to a name.
        bool active = false;
        PdfName state = DocumentWriter2.UnwrapIndirect(this.GetSource().GetValue(StringResolver.Decode(-75564402))) as PdfName;
        if (state != null)
        {
            // Any name other than this one decoded value counts as active. ApplyActive writes the
            // same value when it deselects the item.
            active = state.GetName() != StringResolver.Decode(-75576586);
        }
        else
        {
            // Looked up on the host's properties, with the lookup allowed to fall back through the
            // resolver. The item is active when the host's value equals this item's group value.
            PdfName value = DocumentNode2.FindAttributeOrFallback(this.ResolveHost().GetProperties(), this.ResolveHost().Resolver(), StringResolver.Decode(-75685825), false) as PdfName;
            if (value != null)
            {
                active = value.GetName() == ChoiceControlBase.GetGroupValue(this.GetSource(), this.GetCachedType());
            }
        }

        return active;
    }

    // selects or deselects this item
    public void SetActive(bool active)
    {
        // Nothing happens while the lowest bit of the host's export flags is set, or when the item
        // is already in the requested state. This avoids marking the document modified for a
        // no-op.
        if ((1 & (int)this.GetHost().GetExportFlags()) == 0 && active != this.IsActive())
        {
            this.ApplyActive(active);
            this.GetHost().GetDocument().SetModified(true);
        }
    }

    // returns the stored color
    public DeviceColor GetColor()
    {
        return this.ReadStoredColor();
    }

    // stores the color as color components
    public void SetColor(DeviceColor color)
    {
        // If the node cannot be resolved, no colour is stored, but the host is still marked dirty
        // and expanded below when its parent is unlocked.
        PropertyBag3 properties = this.GetHost().ResolveNode(this.GetSource(), this.GetCachedType());
        if (properties != null)
        {
            if (properties.ContainsKey2(StringResolver.Decode(-75577383)))
            {
                // The existing nested dictionary is resolved and edited in place, so other entries
                // it holds are kept and only the component array is replaced.
                PropertyBag3 characteristics = this.GetCachedType().WriteObject(properties.GetValue(StringResolver.Decode(-75577383))) as PropertyBag3;
                ObjectArray2 components = color.ToRgbComponents();
                characteristics[StringResolver.Decode(-75575274)] = components;
            }
            else
            {
                // No nested dictionary exists yet, so one is created holding only the components
                // and attached to the node.
                PropertyBag3 characteristics = new PropertyBag3();
                ObjectArray2 components = color.ToRgbComponents();
                characteristics[StringResolver.Decode(-75575274)] = components;
                properties[StringResolver.Decode(-75577383)] = characteristics;
            }

            this.GetHost().GetDocument().SetModified(true);
        }

        // Redraw flags are only raised while the parent is unlocked. The stored value changes
        // either way.
        if (!this.GetHost().Parent().IsLocked())
        {
            this.GetHost().SetDirty2(true);
            this.GetHost().SetExpanded(true);
        }
    }

    // reads the color from the text style
    public DeviceColor LoadColor()
    {
        PropertyBag3 properties = this.GetHost().ResolveNode(this.GetSource(), this.GetCachedType());
        // Black is the result whenever the node or its text entry cannot be found.
        DeviceColor color = new DeviceColor((byte)0, (byte)0, (byte)0);
        if (properties != null)
        {
            if (properties.ContainsKey2(StringResolver.Decode(-75519733)))
            {
                TextValue text = this.GetCachedType().WriteObject(properties.GetValue(StringResolver.Decode(-75519733))) as TextValue;
                color = this.GetHost().ParseColor(text.GetText());
            }
            else
            {
                // The key is missing directly on the node, so it is resolved with a second decoded
                // key as fallback. A null result keeps the black default.
                TextValue text = properties.Resolve(this.GetCachedType(), StringResolver.Decode(-75519733), StringResolver.Decode(-75609455)) as TextValue;
                if (text != null)
                {
                    color = this.GetHost().ParseColor(text.GetText());
                }
            }
        }

        return color;
    }

    // writes the color into the text style
    public void StoreColor(DeviceColor color)
    {
        PropertyBag3 properties = this.GetHost().ResolveNode(this.GetSource(), this.GetCachedType());
        // Family and size start empty. They are taken from an existing text entry so that a colour
        // change keeps the current font settings.
        string family = null;
        float size = 0f;
        if (properties != null && properties.ContainsKey2(StringResolver.Decode(-75519733)))
        {
            TextValue text = properties.GetValue(StringResolver.Decode(-75519733)) as TextValue;
            family = this.GetHost().ParseFontSize(text.GetText(), out size);
        }
        else if (properties != null && this.GetSource().ContainsKey2(StringResolver.Decode(-75519733)))
        {
            TextValue text = this.GetSource().GetValue(StringResolver.Decode(-75519733)) as TextValue;
            family = this.GetHost().ParseFontSize(text.GetText(), out size);
        }

        // A null family means no existing text was found. The region's text and base size then
        // supply the font part instead.
        if (family != null)
        {
            TextStyle3 style = new TextStyle3();
            style.SetFamily(family);
            style.SetSize(size);
            style.SetColor(color);
            properties[StringResolver.Decode(-75519733)] = new TextValue(style.ToString());
        }
        else if (properties != null)
        {
            TextStyle3 style = new TextStyle3();
            style.SetFamily(this.GetRegion().GetText());
            style.SetSize(this.GetRegion().GetBaseSize());
            style.SetColor(color);
            properties[StringResolver.Decode(-75519733)] = new TextValue(style.ToString());
        }

        this.GetHost().GetDocument().SetModified(true);
        if (!this.GetHost().Parent().IsLocked())
        {
            this.GetHost().SetDirty2(true);
            this.GetHost().SetExpanded(true);
        }
    }

    // updates the selection state of the item and of its group
    private void ApplyActive(bool active)
    {
        // The group value is passed to UpdateSelection before any empty-value substitution below,
        // so the host sees the raw value.
        string groupValue = ChoiceControlBase.GetGroupValue(this.GetSource(), this.GetCachedType());
        (this.ResolveHost() as ChoiceControlBase).UpdateSelection(this, groupValue, active);
        if (active)
        {
            // An empty or null group value would give an empty name, so a fixed decoded name is
            // used instead for all three entries.
            if (groupValue == null || groupValue == string.Empty)
            {
                groupValue = StringResolver.Decode(-75576584);
            }

            // The host's value and both of the item's entries are set to the same name. IsActive
            // then reports true by either of its two paths.
            this.ResolveHost().GetProperties().SetKeyText(StringResolver.Decode(-75685825), groupValue);
            this.GetSource().SetEntry(StringResolver.Decode(-75564402), new PdfName(groupValue));
            this.GetSource().SetEntry(StringResolver.Decode(-75685825), new PdfName(groupValue));
        }
        else
        {
            PdfName current = DocumentWriter2.UnwrapIndirect(this.ResolveHost().GetProperties().GetValue(StringResolver.Decode(-75685825))) as PdfName;
            // The host's value is cleared only if it still names this item's group value, so
            // deselecting one item never clears a selection made by another.
            if (current != null && groupValue == current.GetName())
            {
                this.ResolveHost().GetProperties().Remove(StringResolver.Decode(-75685825));
            }

            // Writes the decoded name that IsActive treats as inactive.
            this.GetSource().SetEntry(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
        }

        this.ResolveHost().SetDirty2(true);
    }

    // reads the color stored as color components
    internal DeviceColor ReadStoredColor()
    {
        PropertyBag3 properties = this.GetHost().ResolveNode(this.GetSource(), this.GetCachedType());
        // A default colour is returned when the node has no nested dictionary or that dictionary
        // has no component array.
        DeviceColor color = default(DeviceColor);
        if (properties != null && properties.ContainsKey2(StringResolver.Decode(-75577383)))
        {
            PropertyBag3 characteristics = this.GetCachedType().WriteObject(properties.GetValue(StringResolver.Decode(-75577383))) as PropertyBag3;
            if (characteristics.ContainsKey2(StringResolver.Decode(-75575274)))
            {
                ObjectArray2 components = characteristics.GetValue(StringResolver.Decode(-75575274)) as ObjectArray2;
                color = this.ToDeviceColor(components);
            }
        }

        return color;
    }

    // converts gray, rgb or cmyk components into a color
    private DeviceColor ToDeviceColor(ObjectArray2 components)
    {
        int count = components.GetCount();
        // Any count other than 1, 3 or 4 leaves this empty colour as the result.
        DeviceColor color = DeviceColor.GetEmpty();
        float[] values = new float[components.GetCount()];
        for (int k = 0, n = components.GetCount(); k < n; k++)
        {
            NumericValue number = this.GetCachedType().WriteObject(components[k]) as NumericValue;
            values[k] = number.FloatValue();
        }

        switch (count)
        {
            case 1:
                // A value in (0, 1] is taken as a fraction. For example, 0.5 uses the float
                // constructor, while 128 is first cast to byte.
                if (values[0] > 0 && values[0] <= 1)
                {
                    color = new DeviceColor(values[0]);
                }
                else
                {
                    // The byte cast truncates, so 200.7 becomes 200 before being passed on as a
                    // float.
                    color = new DeviceColor((float)(byte)values[0]);
                }
                break;
            case 3:
                // One fractional component is enough to treat all three as fractions. [0, 0.5, 1]
                // uses floats, while [0, 128, 255] and an all-zero array use bytes.
                if (values[0] > 0 && values[0] <= 1 || (values[1] > 0 && values[1] <= 1 || values[2] > 0 && values[2] <= 1))
                {
                    color = new DeviceColor(values[0], values[1], values[2]);
                }
                else
                {
                    color = new DeviceColor((byte)values[0], (byte)values[1], (byte)values[2]);
                }
                break;
            case 4:
                // The same rule as the three-component case, applied across all four components.
                if (values[0] > 0 && values[0] <= 1 || (values[1] > 0 && values[1] <= 1 || (values[2] > 0 && values[2] <= 1 || values[3] > 0 && values[3] <= 1)))
                {
                    color = new DeviceColor(values[0], values[1], values[2], values[3]);
                }
                else
                {
                    color = new DeviceColor((byte)values[0], (byte)values[1], (byte)values[2], (byte)values[3]);
                }
                break;
        }

        return color;
    }

    #endregion
}
