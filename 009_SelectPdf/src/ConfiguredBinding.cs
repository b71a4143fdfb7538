/*
 * Wraps a TextRun2 as a ShapeBase alongside a lock flag that this class only stores and reports.
 * Every constructor routes through SetSource, so the held run is never null. The font-only
 * constructor first builds a run with no measured text.
 */
using System;

internal sealed class ConfiguredBinding : ShapeBase
{
    private TextRun2 source;

    private bool locked;

    public ConfiguredBinding(FontData font)
        : this(CreateSource(font))
    {
    }

    public ConfiguredBinding(TextRun2 run)
    {
        SetSource(run);
    }

    public ConfiguredBinding(ElementCollection elements, TextRun2 run)
        : base(elements)
    {
        SetSource(run);
    }

    public TextRun2 GetSource()
    {
        return source;
    }

    public void SetSource(TextRun2 run)
    {
        if (run == null)
        {
            throw new ArgumentNullException("clientOperation");
        }
        source = run;
    }

    public bool IsLocked()
    {
        return locked;
    }

    public void SetLocked(bool value)
    {
        locked = value;
    }

    private static TextRun2 CreateSource(FontData font)
    {
        // The cast on null selects the TextRun2 constructor overload that takes a MeasuredText.
        return new TextRun2(font, (MeasuredText)null);
    }
}
