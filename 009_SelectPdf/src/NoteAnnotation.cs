/*
 * Represents a text-type annotation that carries an icon, Note by default, and a locked flag.
 * WriteTo rejects a null writer, then adds the flag and the icon's enum name as named entries
 * before the base class writes the object, so both are included in the output.
 */
using System;

using System.Drawing;

internal sealed class NoteAnnotation : OwnerBoundControl, IStyled, IHasKind
{
    public NoteAnnotation(RectangleF a, PdfPage2 c) : base(c, a)
    {
        InitializeDefaults();
    }

    public NoteAnnotation(RectangleF a, PdfPage2 c, string e) : base(c, a, e)
    {
        InitializeDefaults();
    }

    #region Protected Methods (1) 

    /// <summary>
    /// Always reports the Text annotation type, whichever icon is set.
    /// </summary>
    public override AnnotationType Style()
    {
        return AnnotationType.Text;
    }

    #endregion Protected Methods 

    #region Private Methods (2) 

    private void InitializeDefaults()
    {
        icon = LocalAnnotationIcon.Note;
    }

    private void WriteEntries()
    {
        ConfigEntry tx = new ConfigEntry(IsLocked());
        AddNamedItem(StringResolver.Decode(-75685308), tx);
        // The icon is stored under its enum member name as produced by ToString.
        ObjectUri l = new ObjectUri(Icon().ToString());
        AddNamedItem(StringResolver.Decode(-75528125), l);
    }

    #endregion Private Methods 

    public bool IsLocked()
    {
        return locked;
    }

    #region Public Members (5) 

    public void IsLocked(bool a)
    {
        if (locked != a)
            locked = a;
    }

    public LocalAnnotationIcon Icon()
    {
        return icon;
    }

    public void Style(LocalAnnotationIcon a)
    {
        if (icon != a)
            icon = a;
    }
    #region MyRegion

    public override void WriteTo(CompressingWriter a)
    {
        if (a == null)
            throw new System.Exception(StringResolver.Decode(-75901133));
        // Entries are added before base.WriteTo so that the base class writes them out with the
        // object.
        WriteEntries();
        base.WriteTo(a);
    }

    #endregion MyRegion
    #endregion Public Members 
    #region Private Fields (2) 

    private bool locked;
    private LocalAnnotationIcon icon;

    #endregion Private Fields 
}
