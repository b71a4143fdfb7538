/*
 * A quad tree node that holds two bounding boxes, a depth and links to a parent and four other
 * nodes. Grow fills in this node's bounds, creates four fresh nodes that point back to it as their
 * parent, calls Subdivide and returns the north node. The neighbor accessors simply return the
 * nodes created by Grow.
 */
using System;

internal sealed class QuadNode : QuadTreeNode
{
    /// <summary>
    /// Null for a node that was never created by another node's Grow.
    /// </summary>
    private QuadNode parent;
    /// <summary>
    /// The four direction fields stay null until Grow runs on this node.
    /// </summary>
    private QuadNode north;
    private QuadNode east;
    private QuadNode west;
    private QuadNode south;

    public BoundingBox2 lowerBound;

    public BoundingBox2 upperBound;

    public int depth;

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode Parent() => parent;

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode NorthNeighbor() => north;

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode EastNeighbor() => east;

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode WestNeighbor() => west;

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode SouthNeighbor() => south;

    [System.Runtime.CompilerServices.SpecialName]
    internal override IDeviceCapabilities GetFirstPoint() => lowerBound;

    [System.Runtime.CompilerServices.SpecialName]
    internal override IDeviceCapabilities GetLastPoint() => lowerBound;

    internal override QuadTreeNode Grow(IDeviceCapabilities item, IDeviceCapabilities orders)
    {
        // A node may grow only once; a second call throws ArgumentException before any field is
        // changed.
        if (isSubdivided) throw new ArgumentException();
        isSubdivided = true;
        // Both arguments must be BoundingBox2 instances, or the casts throw InvalidCastException
        // after the subdivided flag has been set.
        lowerBound = (BoundingBox2)item;
        upperBound = (BoundingBox2)orders;
        north = new QuadNode();
        east = new QuadNode();
        south = new QuadNode();
        west = new QuadNode();
        north.parent = this;
        east.parent = this;
        west.parent = this;
        south.parent = this;
        // Subdivide is called only after the four nodes exist and point back here.
        Subdivide();
        return north;
    }
}
