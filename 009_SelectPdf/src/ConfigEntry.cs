/*
 * Holds an enabled flag, a visibility flag and two settings parts, and writes one of two labels,
 * chosen by the enabled flag, to a CompressingWriter. A new entry is visible and is disabled
 * unless the constructor enables it.
 */
using System;

/// <summary>
/// A serializable setting that writes itself as a label
/// </summary>
[Serializable]
internal sealed class ConfigEntry : PdfObject
{
    private bool _enabled;
    private PdfConformance2 _inputPart;
    private ColorMode2 _outputPart;
    private bool _visible = true;

    public ConfigEntry()
    {
    }

    public ConfigEntry(bool enabled)
    {
        _enabled = enabled;
    }

    public static string KeyName = StringResolver.Decode(-75898854);

    public PdfConformance2 InputPart
    {
        get { return _inputPart; }
        set { _inputPart = value; }
    }

    public ColorMode2 OutputPart
    {
        get { return _outputPart; }
        set { _outputPart = value; }
    }

    public bool IsVisible
    {
        get { return _visible; }
        set { _visible = value; }
    }

    public bool IsEnabled()
    {
        return _enabled;
    }

    public void IsEnabled(bool value)
    {
        if (value != _enabled)
            _enabled = value;
    }

    /// <summary>
    /// Static, so a label can be picked without an instance; true and false each map to one fixed
    /// resolved string.
    /// </summary>
    public static string SelectLabel(bool enabled)
    {
        if (enabled)
            return StringResolver.Decode(-75673253);
        return StringResolver.Decode(-75673265);
    }

    public void ApplyTo(CompressingWriter writer)
    {
        // A null writer throws before anything is written; otherwise exactly one label is written.
        if (writer == null)
            throw new Exception(StringResolver.Decode(-75901133));

        writer.WriteString(SelectLabel(IsEnabled()));
    }
}
