/*
 * An abstract base that stores five display members: outline, fill, border, shadow and effects.
 * Each member is read by a parameterless overload and replaced by a one-argument overload of the
 * same name.
 */
using System;
using System.Diagnostics;

internal abstract class DisplayState : ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CloneableNode outline;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CloneableNode fill;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Pen2 border;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private MeasuredText shadow;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Bounds effects;

    public CloneableNode Outline()
    {
        return outline;
    }

    public void Outline(CloneableNode a)
    {
        outline = a;
    }

    public CloneableNode Fill()
    {
        return fill;
    }

    public void Fill(CloneableNode a)
    {
        fill = a;
    }

    public Pen2 Border()
    {
        return border;
    }

    public void Border(Pen2 a)
    {
        border = a;
    }

    public MeasuredText Shadow()
    {
        return shadow;
    }

    public void Shadow(MeasuredText a)
    {
        shadow = a;
    }

    internal Bounds Effects()
    {
        return effects;
    }

    internal void Effects(Bounds a)
    {
        effects = a;
    }

    public object Clone()
    {
        // MemberwiseClone copies the five fields one for one without calling Clone on the objects
        // they hold, and the copy keeps the runtime subclass type.
        return MemberwiseClone();
    }
}
