/*
 * Keeps a path for a file source and writes entries into the action dictionary. Initialize adds a
 * fixed name entry after the base setup, and OnInitialize stores the current path as a text entry.
 * SetPath rejects null and empty values, so the path stays empty until a first valid assignment.
 */
using System;

internal sealed class FileSpecification : FileSource2
{
    private string path = string.Empty;

    public FileSpecification(string value) : base(value)
    {
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public override string Path()
    {
        return this.path;
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public override void SetPath(string value)
    {
        bool flag = value == null;
        if (flag)
        {
            throw new global::System.ArgumentNullException(StringResolver.Decode(-75573786));
        }
        bool flag2 = value.Length == 0;
        if (flag2)
        {
            throw new global::System.ArgumentException(StringResolver.Decode(-75573775));
        }
        bool flag3 = this.path != value;
        if (flag3)
        {
            this.path = value;
        }
    }

    protected override void Initialize()
    {
        base.Initialize();
        this.GetActions().SetEntry(StringResolver.Decode(-75576724), new PdfName(StringResolver.Decode(-75950472)));
    }

    protected override void OnInitialize()
    {
        // The text entry captures the path as it is at this moment, so a later SetPath does not
        // change the entry.
        this.GetActions().SetEntry(StringResolver.Decode(-75684969), new TextValue(this.Path()));
    }
}
