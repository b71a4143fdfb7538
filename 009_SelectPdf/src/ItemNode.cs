/*
 * Plain mutable node of an item tree with no validation on any field. Children nest through the
 * Children list, which is created with the node and never replaced.
 */
using System.Collections.Generic;

/// <summary>
/// Node of an item tree.
/// </summary>
internal sealed class ItemNode
{
    public string Name;
    public bool IsExpanded;
    public bool IsHidden;
    public NamedObjectTable LeftStyle;
    public int Level;
    public string Title;
    public string Target;
    public NamedObjectTable RightStyle;
    public string Action;
    public bool IsOpen;
    public BufferedPayload Payload;
    public string Destination;
    public PdfObject PdfObject;
    public readonly List<ItemNode> Children = new List<ItemNode>();
}
