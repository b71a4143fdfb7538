/*
 * Declares queries that take an ElementNode and a RectangleF. They return bounds, named results,
 * element lists or a single match, and some overloads narrow the search by names and an
 * ITextStyle. QueryRoot and GetRootElement take no node.
 */
using System.Drawing;

internal interface IElementQuery
{
    IStyleList QueryRoot();

    ElementRef GetRootElement();

    BoundsResult QueryBounds(ElementNode node, RectangleF bounds);

    NamedResults QueryBoundsWithNames(ElementNode node, RectangleF bounds, string[] names);

    NamedResults QueryBoundsWithOptions(ElementNode node, RectangleF bounds, string[] names, ITextStyle style);

    ElementList QueryElements(ElementNode node, RectangleF bounds, string[] names);

    ElementList QueryElements(ElementNode node, RectangleF bounds, string[] names, ITextStyle style);

    /// <summary>
    /// QueryFirst and QueryMatch each take one name string, while the list and bounds queries take
    /// a names array.
    /// </summary>
    FirstMatch QueryFirst(ElementNode node, RectangleF bounds, string name);

    FirstMatch QueryFirstWithOptions(ElementNode node, RectangleF bounds, string name, ITextStyle style);

    ElementMatch QueryMatch(ElementNode node, RectangleF bounds, string name);

    ElementMatch QueryMatch(ElementNode node, RectangleF bounds, string name, ITextStyle style);

    ContextHandle QueryContext(ElementNode node);

    ContextHandle QueryContextFor(ElementNode node, ElementRef element);

    void Close( );

}
