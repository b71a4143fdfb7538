/*
 * Declares a getter and setter method pair for each piece of element state: active, enabled,
 * visible, caption, anchor, bounds, dirty, style, context and owner. The one exception is the
 * getter Tooltip, whose setter is named Title.
 */
using System.Drawing;

internal interface IElementState
{
    bool Active();

    void Active(bool value);

    bool Enabled();

    void Enabled(bool value);

    bool Visible();

    void Visible(bool value);

    string Caption();

    void Caption(string value);

    ElementRef Anchor();

    void Anchor(ElementRef value);

    string Tooltip();

    void Title(string value);

    RectangleF Bounds();

    void Bounds(RectangleF value);

    bool Dirty();

    void Dirty(bool value);

    StyleData Style();

    void Style(StyleData value);

    object Context();

    void Context(object value);

    object Owner();

    void Owner(object value);

}
