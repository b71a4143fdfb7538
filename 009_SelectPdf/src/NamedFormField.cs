/*
 * Named action whose entries are written when it is applied: a null writer throws, then the mode
 * and kind names are added before the base class writes.
 */
using System;

internal sealed class NamedFormField : ActionBase, IFormField, ActionReference
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private eta mode;

    [System.Runtime.CompilerServices.SpecialName]
    public eta GetMode()
    {
        return mode;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void SetMode(eta value)
    {
        mode = value;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override ActionKind GetKind()
    {
        return ActionKind.Named;
    }

    public override void Apply(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new System.Exception();
        }

        WriteEntries();
        base.Apply(writer);
    }

    private void WriteEntries()
    {
        // The S entry is added before T, and both before base.Apply runs.
        WriteMode();

        WriteKind();
    }

    private void WriteKind()
    {
        ObjectUri key = aigu("T");
        // GetKind always returns Named, so T always holds that enum's name.
        ObjectUri value = new ObjectUri(DrawingHelpers.EnumToName(GetKind()));
        aigt(key, value);
    }

    private void WriteMode()
    {
        ObjectUri key = aigu("S");
        ObjectUri value = new ObjectUri(DrawingHelpers.EnumToName(GetMode()));
        aigt(key, value);
    }
}
