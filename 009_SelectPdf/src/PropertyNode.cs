/*
 * Base class for interactive form fields. Each field's state is kept both in its own fields and,
 * through setters that write only on a real change, in a property dictionary that ISource.Provide
 * hands out directly. Enabled, required and read-only status are folded into one export-flag value
 * that is stored in that dictionary as an int. Both constructors hook a changing handler that
 * either refreshes the ReadOnly bit or copies the default text down to widget dictionaries.
 * CloneFor copies a field to another canvas, either by a shallow clone or by rebuilding it through
 * a subclass factory and then re-applying the original's settings.
 */
using System;
using System.IO;
using System.Drawing;

public abstract class PropertyNode : ISource
{
    // Name of the control
    string name = string.Empty;

    // Parent object
    DocumentCanvas owner;

    // Object flags
    ControlStyle exportFlags;

    /// <summary>
    /// When set, this can make IsDirty, GetAllowsSave, GetAllowsLoad and UpdateReadOnly report true
    /// even while the field's own flags are false.
    /// </summary>
    ScriptSession binding;

    // Element value
    string caption = string.Empty;

    // Can element be exported from pdf document
    bool enabled = true;

    // Readonly
    bool readOnly;

    // Required
    bool required;

    // Default value
    string helpText = string.Empty;

    PropertyBag3 properties = new PropertyBag3();

    bool allowsSave;

    bool allowsLoad;

    int displayOrder;

    internal bool Changed;
    ValueHolder3 definition;
    // Value index for items that have options, for example listboxes
    int index;

    // Indicates form element order
    int sequence;

    bool dirty;

    /// <summary>
    /// True if the own flag is set or, when a binding exists, if that binding is paused.
    /// </summary>
    internal bool IsDirty() { return this.GetBinding() != null ? this.dirty || this.GetBinding().GetIsPaused() : this.dirty; }
    internal void SetDirty(bool value) { this.dirty = value; }

    /// <summary>
    /// The own flag and the binding are ORed together, so SetAllowsSave(false) still yields true
    /// while the binding reports dirty.
    /// </summary>
    public bool GetAllowsSave() { return allowsSave || (GetBinding() != null && GetBinding().GetIsDirty()); }
    public void SetAllowsSave(bool value) { allowsSave = value; }

    internal virtual ControlStyle GetExportFlags() { return exportFlags; }
    /// <summary>
    /// The dictionary entry is written only when the value actually changes, and the whole flag set
    /// is stored as one int.
    /// </summary>
    internal virtual void SetExportFlags(ControlStyle value)
    {
        if (exportFlags != value)
        {
            exportFlags = value;
            properties.SetInt(StringResolver.Decode(-75576905), (int)exportFlags);
        }
    }

    internal PropertyBag3 GetProperties() { return properties; }
    internal void SetProperties(PropertyBag3 value) { properties = value; }
    internal int GetDisplayOrder() { return displayOrder; }
    internal void SetDisplayOrder(int value) { displayOrder = value; }

    public bool GetAllowsLoad() { return this.allowsLoad || (GetBinding() != null && GetBinding().GetIsReady()); }
    public void SetAllowsLoad(bool value) { this.allowsLoad = value; }
    public ValueHolder3 GetDefinition() { return definition; }
    public void SetDefinition(ValueHolder3 value) { definition = value; }

    /// <summary>
    /// The index is recomputed only for an annotation whose owner is a PageElement and whose node
    /// resolves to a key; in every other case the cached index from the last SetIndex is returned.
    /// </summary>
    public int ResolveIndex()
    {
        PdfAnnotation annotation = this as PdfAnnotation;
        PageElement page = GetOwner() as PageElement;
        if (annotation != null && page != null)
        {
            PropertyBag3 node = annotation.ResolveNode(annotation.GetProperties(), annotation.Resolver());
            if (node != null)
            {
                IKey key = page.GetDocument().aqnt(node);
                if (key != null)
                    index = page.GetExtraArray().IndexOf((PdfObject2)key);
            }
        }
        return index;
    }
    /// <summary>
    /// The value is stored first; the selection entry on the page's document node is rebuilt only
    /// for a DocumentNode2 whose owner uses manual layout.
    /// </summary>
    public void SetIndex(int value)
    {
        index = value;
        if (GetOwner() != null)
        {
            if (GetOwner().GetLayoutKind() == LayoutKind.Manual && this is DocumentNode2)
            {
                PdfAnnotation annotation = this as PdfAnnotation;
                PageElement page = GetOwner() as PageElement;
                FormWidgetAnnotation widget = new FormWidgetAnnotation(annotation.GetProperties(), annotation.Resolver(), annotation.Bounds());
                IKey key = page.GetDocument().aqnt(((ISource)widget).Provide());
                int valueIndex = page.GetExtraArray().IndexOf((PdfObject2)key);

                // When the widget's key is not found in the page's extra array, the field's
                // sequence stands in; for example, with sequence 3 the selection is built from
                // key, index and 3.
                if (valueIndex < 0)
                    valueIndex = GetSequence();
                ObjectArray2 selection = GetOwner().GetSelectionModel().rwg(key, index, valueIndex);
                page.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), selection);
            }
        }
    }
    internal int GetSequence() { return sequence; }
    internal void SetSequence(int value) { sequence = value; }
    public virtual string GetName() { return name; }
    /// <summary>
    /// Writes the same dictionary entry that the naming constructor writes, so the stored name
    /// follows each rename.
    /// </summary>
    internal virtual void SetName(string value)
    {
        name = value;
        GetProperties().SetEntry(StringResolver.Decode(-75685771), new TextValue(value));
    }

    public virtual ScriptSession GetBinding() { return binding; }
    /// <summary>
    /// RegisterValidators reads GetBinding, so it runs only after the new binding has been
    /// assigned.
    /// </summary>
    internal void SetBinding(ScriptSession value) { binding = value; RegisterValidators(); }

    // Value
    public virtual string GetCaption() { return caption; }
    /// <summary>
    /// A null value throws, and an unchanged value leaves the dictionary untouched.
    /// </summary>
    public virtual void SetCaption(string value)
    {
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75576930));
        if(caption != value)
        {
            caption = value;
            properties.SetText(StringResolver.Decode(-75573806), caption);
        }
            
    }

    // Export
    public virtual bool IsEnabled() { return enabled; }
    /// <summary>
    /// Enabling takes NoExport's value off the export flags by subtraction, and disabling ORs it
    /// back in; both run only when the enabled state actually changes.
    /// </summary>
    public virtual void SetEnabled(bool value)
    {
        if (enabled != value)
        {
            enabled = value;
            if (enabled)
                this.SetExportFlags((ControlStyle)(GetExportFlags() - (int)ControlStyle.NoExport));
            else this.SetExportFlags(GetExportFlags() | ControlStyle.NoExport);
        }
    }

    // ReadOnly
    public virtual bool IsReadOnly() { return readOnly; }
    /// <summary>
    /// Setting stores only the field; the ReadOnly bit reaches the export flags later, through
    /// UpdateReadOnly. Clearing a set value also clears that bit here, since UpdateReadOnly only
    /// adds it.
    /// </summary>
    public virtual void SetReadOnly(bool value)
    {
        if (readOnly && !value)
            this.SetExportFlags(GetExportFlags() & ~ControlStyle.ReadOnly);
        this.readOnly = value;
    }

    // Required
    public virtual bool IsRequired() { return required; }
    /// <summary>
    /// Setting the value ORs in the Required bit, and clearing it subtracts that bit's value;
    /// nothing happens when the value is unchanged.
    /// </summary>
    public virtual void SetRequired(bool value)
    {
        if (required != value)
        {
            required = value;
            if (required)
                this.SetExportFlags(GetExportFlags() | ControlStyle.Required);
            else 
                this.SetExportFlags(GetExportFlags() - (int)ControlStyle.Required);
        }
    }

    // DefaultValue
    public virtual string GetHelpText() { return helpText; }
    /// <summary>
    /// The value is written under the same key that OnPropertiesChanging reads as the default value
    /// to copy into widgets.
    /// </summary>
    public virtual void SetHelpText(string value)
    {
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75576916));
        if (helpText != value)
        {
            helpText = value;
            properties.SetText(StringResolver.Decode(-75576898), helpText);
        }
    }

    // Parent
    public virtual DocumentCanvas GetOwner() { return owner; }
    internal virtual void SetOwner(DocumentCanvas value) { owner = value; }
  
    // If element is readonly or locked, set the ReadOnly flag
    internal virtual void UpdateReadOnly()
    {
        bool is_locked = GetBinding() != null && GetBinding().IsLoaded();
        if (readOnly || is_locked)
        {
            this.SetExportFlags(GetExportFlags() | ControlStyle.ReadOnly);
        }
    }

    internal abstract void Initialize();

    #region constructors

    /// <summary>
    /// The changing handler is hooked before the name entry is written, so the dictionary already
    /// has its handler on the first write.
    /// </summary>
    public PropertyNode(DocumentCanvas owner, string name)
    {
        WireProperties();
        this.name = name;
        this.owner = owner;
        properties.SetEntry(StringResolver.Decode(-75685771), new TextValue(name));
    }

    /// <summary>
    /// Leaves the name empty, the owner null and the dictionary without a name entry.
    /// </summary>
    internal PropertyNode() { WireProperties(); }

    #endregion

    /// <summary>
    /// A null canvas throws. The document setting behind alpt().apog() chooses between a shallow
    /// clone and a rebuild through a subclass factory, and a field that is not a DocumentNode2 gets
    /// null back on the rebuild path.
    /// </summary>
    internal virtual PropertyNode CloneFor(DocumentCanvas canvas)
    {
        if (canvas == null)
            throw new ArgumentNullException(StringResolver.Decode(-75577012));

        PropertyNode control = null;
        if (((PdfPage4)canvas).GetDocument().alpt().apog() == false)
        {
            // MemberwiseClone runs no constructor, so every field value, including the binding and
            // the definition, is shared with the original.
            control = this.MemberwiseClone() as PropertyNode;
            // Gives the clone a new bag built from the original's, so setting a top-level entry on
            // the clone does not touch the original's dictionary.
            control.SetProperties(new PropertyBag3(GetProperties()));
            control.owner = canvas;
            if (control is ChoiceField)
            {
                ChoiceField choiceField = control as ChoiceField;
                if (choiceField != null && choiceField.GetOptions().adqr() > 0)
                {
                    foreach (LocaleSelection item in choiceField.GetOptions())
                        item.SetCachedEntry(canvas);
                }
            }
            // Only group elements go through the virtual SetOwner, so any override of it runs for
            // them; every other field gets only the owner field set.
            if (control is GroupElement)
                control.SetOwner(canvas);
            // Stores a reference to the target canvas in the clone's dictionary, so the copied
            // dictionary points at its new page.
            control.GetProperties()[StringResolver.Decode(-75685735)] = new ValueReference((ISource)canvas);
        }
        else
        {
            if (this is DocumentNode2)
            {
                PropertyBag3 source = new PropertyBag3(GetProperties());
                // These entries are left out of the copy; the last key removed is the one
                // OnPropertiesChanging reads as the widget array, and the second key is kept only
                // for signature validators.
                source.Remove(StringResolver.Decode(-75609455));
                if ((this as SignatureFieldValidator) == null)
                    source.Remove(StringResolver.Decode(-75685735));

                DocumentNode2 node = this as DocumentNode2;
                source.Remove(StringResolver.Decode(-75619268));

                PropertyBag3 copy = source.CreateCopy(((PdfPage4)canvas).GetDocument().alpt().apod()) as PropertyBag3;

                // Types are tested in order and the first match wins, so a field that matches
                // several checks is built by the earliest one; the final annotation case also
                // requires that the copy lacks a given key.
                if (this is GroupElement)
                    control = (this as GroupElement).CreateChild(copy, canvas as PdfPage4);
                else if (this is ListBinding)
                    control = (this as ListBinding).ifl(copy, canvas as PdfPage4);
                else if (this is ContainerElement)
                    control = (this as ContainerElement).CreateChild(copy, canvas as PdfPage4);
                else if (this is ContainerItem)
                    control = (this as ContainerItem).CreateChild(copy, canvas as PdfPage4);
                else if (this is ChoiceField)
                    control = (this as ChoiceField).CreateChild(copy, canvas as PdfPage4);
                else if (this is SignatureFieldValidator)
                    control = (this as SignatureFieldValidator).CreateSubContext(copy, canvas as PdfPage4);
                else if (this is TextFieldWidget)
                    control = (this as TextFieldWidget).CreateChild(copy, canvas as PdfPage4);
                else if (copy.ContainsKey2(StringResolver.Decode(-75618882)) == false && this is PdfAnnotation)
                    control = (this as PdfAnnotation).Create(copy, canvas as PdfPage4);
                if (control == null)
                    return null;

                // The original's settings are re-applied through the setters so that each one also
                // updates the new dictionary. Calling SetExportFlags after SetEnabled installs the
                // original's full flag set, so the later SetRequired changes the bits only when
                // the clone's own required field differs.
                control.SetAllowsLoad(node.GetAllowsLoad());
                control.SetEnabled(node.IsEnabled());
                control.SetExportFlags(node.GetExportFlags());
                control.SetAllowsSave(node.GetAllowsSave());
                if (control.GetCaption() != null)
                    control.SetCaption(node.GetCaption());

                control.SetRequired(node.IsRequired());

                control.SetDisplayOrder(node.GetDisplayOrder());
                if (node.GetHelpText() != null)
                    control.SetHelpText(node.GetHelpText());
                TextFieldWidget textField = node as TextFieldWidget;
                if (textField != null && textField.Font != null)
                    (control as TextFieldWidget).SetFont(textField.Font);
            }
        }

        return control;
    }

    /// <summary>
    /// Acts only on radio groups: each item that has an action is registered in the binding's
    /// symbol table under a name taken from that item's model. It needs a binding, which SetBinding
    /// provides before calling it.
    /// </summary>
    protected virtual void RegisterValidators()
    {
        RadioGroup group = this as RadioGroup;
        if (group != null)
        {
            for (int i = 0; i < group.GetItems().adqr(); i++)
            {
                CheckableItem childNode = group.GetItems()[i];
                if (childNode.Action() != null)
                    GetBinding().GetSymbolTable().aeov(group.GetItems()[i].Action(), new PdfName(childNode.Model().mzv().aqav()));
            }
        }
    }

    /// <summary>
    /// The live dictionary is returned, not a copy, so callers that change it change this field's
    /// stored state.
    /// </summary>
    PdfObject2 ISource.Provide() { return this.properties; }

    /// <summary>
    /// Called from both constructors, so an override runs before the derived class's constructor
    /// body has executed.
    /// </summary>
    protected virtual void WireProperties()
    {
        this.properties.AddChangingHandler(new FrameHandler(this.OnPropertiesChanging));
    }

    /// <summary>
    /// For anything other than an ElementBinder, a change only refreshes the ReadOnly bit. For an
    /// ElementBinder that has both a widget array and a default value, the default text is pushed
    /// into the widget dictionaries.
    /// </summary>
    void OnPropertiesChanging(object sender, ContextEventArgs2 e)
    {
        if(!(this is ElementBinder))
        {
            this.UpdateReadOnly();
            return;
        }
        if (this.GetProperties() != null && this.GetProperties().ContainsKey2(StringResolver.Decode(-75619268)) && this.GetProperties().ContainsKey2(StringResolver.Decode(-75576898)))
        {
            ObjectArray2 widgets = (this.GetProperties().GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
            if (widgets != null)
            {
                // Entries that are not references, or whose target is not a dictionary, are
                // skipped, and a widget that already holds its own default value keeps it.
                for (int j = 0; j < widgets.GetCount(); j++)
                {
                    ValueReference widgetReference = widgets.GetChildren()[j] as ValueReference;
                    if (widgetReference != (ValueReference)null)
                    {
                        PropertyBag3 widget = widgetReference.GetValue() as PropertyBag3;
                        if (widget != null && !widget.ContainsKey2(StringResolver.Decode(-75576898)))
                        {
                            TextValue defaultValue = (this.GetProperties().GetValue(StringResolver.Decode(-75576898))) as TextValue;
                            if (defaultValue != null)
                                widget.SetText(StringResolver.Decode(-75576898), defaultValue.acky());
                        }
                    }
                }
            }
        }
    }
}
