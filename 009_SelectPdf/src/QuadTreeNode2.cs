/*
 * Quad-tree node over an integer rectangle; FindLeafAt checks the point against this node's
 * bounds, then descends through split nodes, picking a quadrant by comparing the point with the
 * bottomRight child's origin, until it reaches an unsplit node.
 */
using System;

internal abstract class QuadTreeNode2
{
    public int X;
    public int Y;
    public int Width;
    public int Height;
    internal QuadTreeNode2 topLeft;
    internal QuadTreeNode2 topRight;
    internal QuadTreeNode2 bottomLeft;
    internal QuadTreeNode2 bottomRight;
    internal bool isSplit;

    public QuadTreeNode2(int x, int y, int width, int height)
    {
        this.X = x;
        this.Y = y;
        this.Width = width;
        this.Height = height;
    }

    public virtual QuadTreeNode2 FindLeafAt(int x, int y)
    {
        // Bounds are half-open: a node at X=0 with Width=8 accepts x from 0 to 7. Only the
        // starting node is checked, so the children are expected to tile their parent.
        if (x < this.X || y < this.Y || x >= this.X + this.Width || y >= this.Y + this.Height) throw new ArgumentException();
        QuadTreeNode2 lngDisplayModelTreeNode = this;
        while (lngDisplayModelTreeNode.isSplit == true)
        {
            // A split node must have all four children set; bottomRight's X and Y act as the split
            // point, e.g. split at (4,4), point (5,2) goes to bottomLeft.
            QuadTreeNode2 lngNodeLocation = lngDisplayModelTreeNode.bottomRight;
            if (x < lngNodeLocation.X)
            {
                if (y < lngNodeLocation.Y) lngDisplayModelTreeNode = lngDisplayModelTreeNode.topLeft;
                else lngDisplayModelTreeNode = lngDisplayModelTreeNode.topRight;
            }
            else
            {
                if (y < lngNodeLocation.Y) lngDisplayModelTreeNode = lngDisplayModelTreeNode.bottomLeft;
                else lngDisplayModelTreeNode = lngDisplayModelTreeNode.bottomRight;
            }
        }
        return lngDisplayModelTreeNode;
    }
}
