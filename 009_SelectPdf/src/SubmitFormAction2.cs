/*
 * Models a submit-form action whose target, field list and flag bits are kept in fields and only
 * become dictionary entries when the action is written. WriteTo checks the writer, calls
 * PrepareEntries to store the field array, action type, target and flags under their keys, and
 * then lets ActionBase write the result. Include is a view over the IncludeExclude bit of the
 * flags rather than separate state.
 */
using System;
using System.Diagnostics;


internal sealed class SubmitFormAction2 : ActionBase, bnp, ActionReference
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string uri;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private brk flags;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private IFormField2[] fields;

    [System.Runtime.CompilerServices.SpecialName]
    public brk Flags()
    {
        return flags;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void Flags(brk value)
    {
        if (flags != value)
        {
            flags = value;
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public string Uri()
    {
        return uri;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void Uri(string value)
    {
        if (uri != value)
        {
            uri = value;
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override ActionKind ActionType()
    {
        return ActionKind.SubmitForm;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public IFormField2[] Fields()
    {
        return fields;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void Fields(IFormField2[] value)
    {
        if (fields != value)
        {
            fields = value;
        }
    }

    /// <summary>
    /// True when the IncludeExclude bit is clear, so an action with zero flags reports true; the
    /// setter below sets or clears only that bit and leaves every other flag bit as it is.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public bool Include()
    {
        return (flags & brk.IncludeExclude) == 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void Include(bool value)
    {
        if (value)
        {
            flags &= ~brk.IncludeExclude;
            return;
        }
        flags |= brk.IncludeExclude;
    }

    /// <summary>
    /// Entries are rebuilt from the current fields on every call, so property changes made after an
    /// earlier write appear in the next one; a null writer throws before anything is stored.
    /// </summary>
    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception(StringResolver.Decode(-75917539));
        }
        PrepareEntries();
        base.WriteTo(writer);
    }

    private void PrepareEntries()
    {
        WriteFields();
        WriteActionType();
        WriteUri();
        WriteFlags();
    }

    /// <summary>
    /// A null or empty field list adds no entry; otherwise each field is wrapped as a
    /// DrawableElement2 reference, in array order.
    /// </summary>
    private void WriteFields()
    {
        if (fields != null && fields.Length != 0)
        {
            PdfArray array = new PdfArray();
            ObjectUri key;
            for (int i = 0; i < fields.Length; i++)
            {
                DrawableElement2 field = fields[i] as DrawableElement2;
                array.AddItem(new WrappedSource(field));
            }
            key = ToKey(StringResolver.Decode(-75577849));
            SetKeyed(key, array);
        }
    }

    private void WriteFlags()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75605507));
        // The flag enum is stored as a plain number, taken as int and widened to long.
        FixedValue value = new FixedValue((long)(int)flags);
        SetKeyed(key, value);
    }

    private void WriteActionType()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75685778));
        // The type name comes from the enum member returned by ActionType, which here is always
        // SubmitForm.
        ObjectUri value = ToKey(DrawingHelpers.EnumToName(ActionType()));
        SetKeyed(key, value);
    }

    private void WriteUri()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75684969));
        // The target is not stored as a bare string: a nested table holding a type entry and the
        // target as a TextString is built and stored on the action.
        NamedObjectTable table = new NamedObjectTable();
        ObjectUri typeKey = ToKey(StringResolver.Decode(-75576724));
        ObjectUri typeValue = ToKey(StringResolver.Decode(-75950472));
        table.SetKeyed(typeKey, typeValue);
        TextString value = new TextString(Uri());
        table.SetKeyed(key, value);
        SetKeyed(key, table);
    }
}
