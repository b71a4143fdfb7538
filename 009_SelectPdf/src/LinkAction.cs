/*
 * Named PDF object that carries a parent, a layer, an enabled flag and a name. ApplyTo is the
 * output step: it rejects a null writer, then writes the name wrapped by Wrap as a single string.
 */
using System;

internal sealed class LinkAction : PdfObject
{
    private string _name;
    private PdfConformance2 _parent;
    private ColorMode2 _layer;
    private bool _enabled = true;

    protected LinkAction()
    {
    }

    protected LinkAction(string name)
    {
        // Only this constructor rejects null; SetName accepts it, and Wrap then concatenates it as
        // empty text.
        if (name == null)
            throw new Exception(StringResolver.Decode(-75898837));

        _name = name;
    }

    public PdfConformance2 GetParent()
    {
        return _parent;
    }

    public void SetParent(PdfConformance2 value)
    {
        _parent = value;
    }

    public ColorMode2 GetLayer()
    {
        return _layer;
    }

    public void SetLayer(ColorMode2 value)
    {
        _layer = value;
    }

    public bool GetEnabled()
    {
        return _enabled;
    }

    public void SetEnabled(bool value)
    {
        _enabled = value;
    }

    public string Name()
    {
        return _name;
    }

    public void SetName(string value)
    {
        if (_name != value)
        {
            _name = value;
        }
    }

    public static string Wrap(string fieldName)
    {
        // For a name N the result is the first fixed string, then N, then the second fixed string.
        return StringResolver.Decode(-75898420) + fieldName + StringResolver.Decode(-75751888);
    }

    public void ApplyTo(CompressingWriter writer)
    {
        if (writer == null)
            throw new Exception(StringResolver.Decode(-75901133));

        writer.WriteString(Wrap(Name()));
    }
}
