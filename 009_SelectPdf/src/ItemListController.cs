/*
 * Fills in the dictionary of a reset-form action. ApplySettings rejects a null writer, then sets
 * the field list, the flag value and the action type as keyed entries on this object, and only
 * then passes the writer to the base class. Enabled starts as true; true is written as flag 0 and
 * false as 1.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;

internal sealed class ItemListController : ActionBase, fmq, ActionReference
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private IFormField2[] entries;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool enabled;

    public ItemListController()
    {
        enabled = true;
    }

    [SpecialName]
    public bool Enabled()
    {
        return enabled;
    }

    [SpecialName]
    public void Enabled(bool value)
    {
        enabled = value;
    }

    [SpecialName]
    public override ActionKind ResetMode()
    {
        return ActionKind.ResetForm;
    }

    [SpecialName]
    public IFormField2[] Entries()
    {
        return entries;
    }

    [SpecialName]
    public void Entries(IFormField2[] value)
    {
        if (entries != value)
        {
            entries = value;
        }
    }

    public override void ApplySettings(CompressingWriter value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75917539));
        }
        WriteDictionary();
        base.ApplySettings(value);
    }

    private void WriteDictionary()
    {
        WriteFields();
        WriteFlags();
        WriteActionType();
    }

    private void WriteFields()
    {
        // When entries is null or empty, no field entry is written, so the action carries only the
        // flag and the type.
        if (entries != null && entries.Length != 0)
        {
            PdfArray array = new PdfArray();
            IFormField2[] fields = entries;
            foreach (IFormField2 field in fields)
            {
                // The as-cast means a field that is not a DrawableElement2 is passed to
                // WrappedSource as null instead of being skipped.
                DrawableElement2 element = field as DrawableElement2;
                array.AddItem(new WrappedSource(element));
            }
            ObjectUri dictionaryWrapper = ToKey(StringResolver.Decode(-75577849));
            SetKeyed(dictionaryWrapper, array);
        }
    }
    
    private void WriteActionType()
    {
        ObjectUri dictionaryWrapper = ToKey(StringResolver.Decode(-75685778));
        // The type name comes from ResetMode, which always returns ActionKind.ResetForm.
        ObjectUri kw = ToKey(DrawingHelpers.EnumToName(ResetMode()));
        SetKeyed(dictionaryWrapper, kw);
    }

    private void WriteFlags()
    {
        ObjectUri dictionaryWrapper = ToKey(StringResolver.Decode(-75605507));
        FixedValue flags = new FixedValue(!Enabled() ? 1L : 0L);
        SetKeyed(dictionaryWrapper, flags);
    }
}
