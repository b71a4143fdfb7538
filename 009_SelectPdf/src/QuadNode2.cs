/*
 * Quadtree node carrying two convolution filters; each leaf gets a correction equal to the product
 * of the L2 norms of the filters combined along the path down to it. CollectFilters and
 * SetCorrection walk the same path to the first pending leaf, and ComputeCorrection, run by the
 * constructor, repeats the pair until this node is no longer negative; finished interior nodes
 * hold 0.
 */
using System;

internal sealed class QuadNode2 : QuadTreeNode
{
    public QuadNode2 parent, north, east, west, south;
    public ConvolutionFilter firstFilter, secondFilter;
    public float norm;
    // correction costant or negative value if needs re-calculation
    public float correction = -1f;

    public QuadNode2()
    {
    }

    internal QuadNode2(int x, int y, int width, int height, int level, IDeviceCapabilities[] firstFilters, IDeviceCapabilities[] secondFilters) : base(x, y, width, height, level, firstFilters, secondFilters)
    {
        ComputeCorrection();
    }

    /// <summary>
    /// North, east, west and south are set only by Grow, which makes them the new children, and
    /// parent is set by the parent's Grow.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode Parent()
    {
        return parent;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode NorthNeighbor()
    {
        return north;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode EastNeighbor()
    {
        return east;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode WestNeighbor()
    {
        return west;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override QuadTreeNode SouthNeighbor()
    {
        return south;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal override IDeviceCapabilities __nd16feb93fece13d500b45d49()
    {
        return firstFilter;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal override IDeviceCapabilities GetLastPoint()
    {
        return firstFilter;
    }

    internal override QuadTreeNode Grow(IDeviceCapabilities first, IDeviceCapabilities second)
    {
        // A node grows at most once, so a second call throws; the casts throw if either filter is
        // not a ConvolutionFilter.
        if (aaze)
        {
            throw new ArgumentException();
        }

        aaze = true;
        firstFilter = (ConvolutionFilter)(object)first;
        secondFilter = (ConvolutionFilter)(object)second;
        north = new QuadNode2();
        west = new QuadNode2();
        east = new QuadNode2();
        south = new QuadNode2();
        north.parent = this;
        east.parent = this;
        west.parent = this;
        south.parent = this;

        Subdivide();

        return north;
    }

    private void CollectFilters(float[][] filters)
    {
        // Nodes already given a correction are skipped, so the walk only descends into unfinished
        // subtrees, taking the first unfinished child in north, east, west, south order.
        if (correction < 0f)
        {
            if (aaze)
            {
                if (north.correction < 0f)
                {
                    north.CollectFilters(filters);
                    // After the child's filters are gathered, this node's filters are combined on
                    // top; which of the two combining calls each filter uses depends on the
                    // child's direction.
                    filters[0] = firstFilter.__nd0b24add73eafc358adbf8ea(filters[0], null);
                    filters[1] = secondFilter.__nd0b24add73eafc358adbf8ea(filters[1], null);
                }
                else if (east.correction < 0f)
                {
                    east.CollectFilters(filters);
                    filters[0] = firstFilter.ConvolveWithSecond(filters[0], null);
                    filters[1] = secondFilter.__nd0b24add73eafc358adbf8ea(filters[1], null);
                }
                else if (west.correction < 0f)
                {
                    west.CollectFilters(filters);
                    filters[0] = firstFilter.__nd0b24add73eafc358adbf8ea(filters[0], null);
                    filters[1] = secondFilter.ConvolveWithSecond(filters[1], null);
                }
                else if (south.correction < 0f)
                {
                    south.CollectFilters(filters);
                    filters[0] = firstFilter.ConvolveWithSecond(filters[0], null);
                    filters[1] = secondFilter.ConvolveWithSecond(filters[1], null);
                }
            }
            else
            {
                // A leaf starts both filters as the one-tap kernel [1], so a leaf alone gets
                // correction 1.
                filters[0] = new float[1];
                filters[0][0] = 1f;
                filters[1] = new float[1];
                filters[1][0] = 1f;
            }
        }
    }

    private void SetCorrection(float value)
    {
        if (correction < 0f)
        {
            if (aaze)
            {
                if (north.correction < 0f)
                {
                    north.SetCorrection(value);
                }
                else if (east.correction < 0f)
                {
                    east.SetCorrection(value);
                }
                else if (west.correction < 0f)
                {
                    west.SetCorrection(value);
                }
                else if (south.correction < 0f)
                {
                    south.SetCorrection(value);

                    // Only when south, the last child, finishes is this node marked done with 0;
                    // finishing north, east or west just moves the next walk to the following
                    // child.
                    if (south.correction >= 0f)
                    {
                        correction = 0f;
                    }
                }
            }
            else
            {
                correction = value;
            }
        }
    }

    private void ComputeCorrection()
    {
        float[][] filters = new float[2][];

        // Each pass fixes one leaf, so a grown subtree with k pending leaves takes k passes; the
        // loop ends once this node is non-negative.
        while (correction < 0f)
        {
            CollectFilters(filters);

            double sum = 0;

            // Each norm is the square root of the sum of squares: filters [0.6, 0.8] and [1] give
            // 1 times 1, so that leaf gets 1.
            for (int i = filters[0].Length - 1; i >= 0; i--)
            {
                sum += filters[0][i] * filters[0][i];
            }

            float value = (float)Math.Sqrt(sum);
            sum = 0;

            for (int j = filters[1].Length - 1; j >= 0; j--)
            {
                sum += filters[1][j] * filters[1][j];
            }

            value *= (float)Math.Sqrt(sum);

            filters[0] = null;
            filters[1] = null;

            SetCorrection(value);
        }
    }
}
