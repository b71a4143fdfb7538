/*
 * Groups on/off rendering and output options: the permissive ones default to on, embed, subset and
 * flatten to off, with an empty size bound and zero precision.
 */
using System.Drawing;


internal sealed class RenderOptions4
{
    public bool visible = true;

    public bool printable = true;

    public bool editable = true;

    public bool selectable = true;

    public bool resizable = true;

    public bool scalable = true;

    public bool exportable = true;

    public bool embed;

    public bool subset;

    public bool flatten;

    public Size bounds = Size.Empty;

    public int precision;
}
