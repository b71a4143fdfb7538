/*
 * Rebuilds each image component of a tile from its wavelet subband tree and hands out windows into
 * the rebuilt data. On the first request for a component in a tile, CombineState picks integer or
 * float samples from the root filter. It then runs ReconstructTree, which copies decoded code
 * blocks into the leaves and applies inverse horizontal and vertical filtering on the way up. The
 * result is cached per component, and later requests only set offsets into the cached array.
 * Normalize and SetPrimaryOffsetAt reload the per-component levels and clear the cache, so they
 * must run before the first component of a new tile is read. SetPrimaryOffsetAt also counts the
 * tile's code blocks.
 */
using System;
using System.Collections.Generic;

/// <summary>
/// Rebuilds tile components from their wavelet subband trees.
/// </summary>
internal sealed class WaveletTileDecoder : NodeFactory
{
    /// <summary>
    /// Sample kind codes, compared with the values that filters and PixelFormat2 instances report
    /// for their data type.
    /// </summary>
    private const int IntData = 3;
    private const int FloatData = 4;

    /// <summary>
    /// Sum of code blocks over all components and counted levels of the current tile; rebuilt by
    /// SetPrimaryOffsetAt.
    /// </summary>
    private int codeBlockCount;
    private IMeasure source;
    private int dataKind;
    /// <summary>
    /// Fully rebuilt component per index for the current tile, or null when not yet built.
    /// </summary>
    private PixelFormat2[] reconstructed;
    /// <summary>
    /// Level of each component's subband tree root, used as the depth limit in ReconstructTree.
    /// </summary>
    private int[] levels;
    /// <summary>
    /// Per tile index, one reversibility flag per component, filled lazily by AreLinked.
    /// </summary>
    private Dictionary<int, bool[]> reversible = new Dictionary<int, bool[]>();

    internal WaveletTileDecoder(IMeasure a, ParameterSet2 c) :
        base(a, c)
    {
        this.source = a;
        int count = ((IVector)a).GetComponentCount();
        this.reconstructed = new PixelFormat2[count];
        this.levels = new int[count];
    }

    /// <summary>
    /// A tree counts as reversible only if every inner node's horizontal (lowerBound) and vertical
    /// (upperBound) filter is reversible. Leaves carry no filter and return true, and the check
    /// stops at the first irreversible subtree.
    /// </summary>
    private bool IsTreeReversible(QuadTreeNode a)
    {
        if (!a.HasChildren)
        {
            return true;
        }
        if (!this.IsTreeReversible(a.NorthNeighbor()))
        {
            return false;
        }
        return this.IsTreeReversible(a.EastNeighbor()) &&
            this.IsTreeReversible(a.WestNeighbor()) &&
            this.IsTreeReversible(a.SouthNeighbor()) &&
            ((QuadNode)a).lowerBound.IsReversible() &&
            ((QuadNode)a).upperBound.IsReversible();
    }

    public override bool AreLinked(int a, int c)
    {
        bool[] flags;
        // A missing or null entry triggers computing the flags for every component of tile a at
        // once, so later queries for that tile are lookups.
        if (!this.reversible.TryGetValue(a, out flags) || flags == null)
        {
            flags = new bool[GetNumComponents()];
            this.reversible[a] = flags;
            for (int i = flags.Length - 1; i >= 0; i--)
            {
                flags[i] = this.IsTreeReversible(((IDimensional)this.source).GetSubbandTree(a, i));
            }
        }
        return flags[c];
    }

    public override int ComputeLimit(int a)
    {
        return this.source.Measure2(a);
    }

    public override int Rotate(int a)
    {
        return this.source.Scale(a);
    }

    public override PixelFormat2 CombineState(PixelFormat2 a, int c)
    {
        // The tile comes from Capacity(), so the cache below belongs to whatever tile the base
        // currently reports.
        int tile = Capacity();
        // A root without a horizontal filter, such as an undecomposed tree, is treated as integer
        // data.
        if (((IDimensional)this.source).GetSubbandTree(tile, c).HorizontalFilter() == null)
        {
            this.dataKind = IntData;
        }
        else
        {
            this.dataKind = ((IDimensional)this.source).GetSubbandTree(tile, c).HorizontalFilter().GetDataType();
        }
        // The whole component is rebuilt only on the first request after a tile change; later
        // windows share the cached array.
        if (this.reconstructed[c] == null)
        {
            int kind = this.dataKind;
            if (kind == IntData)
            {
                this.reconstructed[c] = new IntMatrix(0, 0, GetFirstValueAt(tile, c), GetSecondValueAt(tile, c));
            }
            else if (kind == FloatData)
            {
                this.reconstructed[c] = new FloatGrid(0, 0, GetFirstValueAt(tile, c), GetSecondValueAt(tile, c));
            }
            this.ReconstructTree(this.reconstructed[c], ((IDimensional)this.source).GetSubbandTree(tile, c), c);
        }
        // If the caller's holder has the other sample type, a new holder of the right type is made
        // with the same position and size.
        if (a.GetKind() != this.dataKind)
        {
            if (this.dataKind == IntData)
            {
                a = new IntMatrix(a.left, a.top, a.stride, a.height);
            }
            else
            {
                a = new FloatGrid(a.left, a.top, a.stride, a.height);
            }
        }
        a.SetValue(this.reconstructed[c].GetValue());
        // Points the window into the full component: with a component stride of 64, top 2 and left
        // 3, the offset is 64*2+3 = 131. bytesPerPixel is then set to the component stride, and it
        // is used as the row step.
        a.offset = this.reconstructed[c].stride * a.top + a.left;
        a.bytesPerPixel = this.reconstructed[c].stride;
        a.progressive = false;
        return a;
    }

    public override PixelFormat2 MergeState(PixelFormat2 a, int c)
    {
        object data = null;
        int kind = a.GetKind();
        if (kind == IntData)
        {
            int[] ints = (int[])a.GetValue();
            // A caller array that is missing or smaller than stride*height is replaced by a new
            // one of that size.
            if (ints == null || ints.Length < a.stride * a.height)
            {
                ints = new int[a.stride * a.height];
            }
            data = ints;
        }
        else if (kind == FloatData)
        {
            float[] floats = (float[])a.GetValue();
            if (floats == null || floats.Length < a.stride * a.height)
            {
                floats = new float[a.stride * a.height];
            }
            data = floats;
        }
        // After CombineState attaches the cached component, the window is copied into the buffer
        // chosen above, which is put back in its place with offset 0 and the window width as row step.
        a = this.CombineState(a, c);
        object cached = a.GetValue();
        for (int i = 0; i < a.height; i++)
        {
            Array.Copy((Array)cached, a.offset + i * a.bytesPerPixel, (Array)data, i * a.stride, a.stride);
        }
        a.SetValue(data);
        a.offset = 0;
        a.bytesPerPixel = a.stride;
        return a;
    }

    private void Reconstruct2D(PixelFormat2 a, QuadNode c, int e)
    {
        // An empty subband has nothing to filter, and would give a zero-length buffer.
        if (c.Width == 0 || c.Height == 0)
        {
            return;
        }
        object data = a.GetValue();
        int originX = c.OriginX;
        int originY = c.OriginY;
        int width = c.Width;
        int height = c.Height;
        object buffer = null;
        int kind = c.HorizontalFilter().GetDataType();
        if (kind == IntData)
        {
            // One scratch buffer sized to the longer side serves both the row pass and the column
            // pass.
            buffer = new int[width >= height ? width : height];
        }
        else if (kind == FloatData)
        {
            buffer = new float[width >= height ? width : height];
        }

        // Offset of the node's top-left sample in the target, whose origin is (a.left, a.top).
        int offset = (originY - a.top) * a.stride + originX - a.left;
        // Even CellX: low-pass samples sit first, taking (width+1)/2 places, followed by width/2
        // high-pass samples; width 5 gives 3 then 2. Odd CellX puts the width/2 high-pass samples
        // first. Each row is copied out first because synthesis writes back into the same row.
        if (c.CellX % 2 == 0)
        {
            for (int i = 0; i < height; i++, offset += a.stride)
            {
                Array.Copy((Array)data, offset, (Array)buffer, 0, width);
                c.lowerBound.SynthesizeLowPass(buffer, 0, (width + 1) / 2, 1, buffer, (width + 1) / 2, width / 2, 1, data, offset, 1);
            }
        }
        else
        {
            for (int i = 0; i < height; i++, offset += a.stride)
            {
                Array.Copy((Array)data, offset, (Array)buffer, 0, width);
                c.lowerBound.SynthesizeHighPass(buffer, 0, width / 2, 1, buffer, width / 2, (width + 1) / 2, 1, data, offset, 1);
            }
        }

        offset = (originY - a.top) * a.stride + originX - a.left;
        // The column pass takes its sample type from GetLastPoint's filter.
        kind = c.GetLastPoint().GetDataType();
        switch (kind)
        {
            case IntData:
                int[] intSource = (int[])data;
                int[] intColumn = (int[])buffer;
                for (int column = 0; column < width; column++, offset++)
                {
                    // Copies one column into the buffer from the bottom row up. CellY parity then
                    // chooses the same low/high split as in the row pass, and the output is
                    // written back with a.stride as step.
                    int k = offset + (height - 1) * a.stride;
                    for (int i = height - 1; i >= 0; i--, k -= a.stride)
                    {
                        intColumn[i] = intSource[k];
                    }
                    if (c.CellY % 2 == 0)
                    {
                        c.upperBound.SynthesizeLowPass(buffer, 0, (height + 1) / 2, 1, buffer, (height + 1) / 2, height / 2, 1, data, offset, a.stride);
                    }
                    else
                    {
                        c.upperBound.SynthesizeHighPass(buffer, 0, height / 2, 1, buffer, height / 2, (height + 1) / 2, 1, data, offset, a.stride);
                    }
                }
                return;

            case FloatData:
                float[] floatSource = (float[])data;
                float[] floatColumn = (float[])buffer;
                for (int column = 0; column < width; column++, offset++)
                {
                    int k = offset + (height - 1) * a.stride;
                    for (int i = height - 1; i >= 0; i--, k -= a.stride)
                    {
                        floatColumn[i] = floatSource[k];
                    }
                    if (c.CellY % 2 == 0)
                    {
                        c.upperBound.SynthesizeLowPass(buffer, 0, (height + 1) / 2, 1, buffer, (height + 1) / 2, height / 2, 1, data, offset, a.stride);
                    }
                    else
                    {
                        c.upperBound.SynthesizeHighPass(buffer, 0, height / 2, 1, buffer, height / 2, (height + 1) / 2, 1, data, offset, a.stride);
                    }
                }
                return;
        }
    }

    private void ReconstructTree(PixelFormat2 a, QuadNode c, int e)
    {
        // A leaf holds coded data: each of its Value.X by Value.Y code blocks is fetched from the
        // source and copied row by row to its own position (block.left, block.top) in the target.
        if (!c.HasChildren)
        {
            if (c.Width == 0 || c.Height == 0)
            {
                return;
            }
            PixelFormat2 block;
            if (this.dataKind == IntData)
            {
                block = new IntMatrix();
            }
            else
            {
                block = new FloatGrid();
            }
            IntPoint blockCount = c.Value;
            object target = a.GetValue();
            for (int row = 0; row < blockCount.Y; row++)
            {
                for (int column = 0; column < blockCount.X; column++)
                {
                    block = this.source.CreateReversed(e, row, column, c, block);
                    object blockData = block.GetValue();
                    for (int k = block.height - 1; k >= 0; k--)
                    {
                        // Source rows advance by block.bytesPerPixel starting at block.offset;
                        // block.stride samples are copied per row.
                        Array.Copy((Array)blockData, block.offset + k * block.bytesPerPixel, (Array)target, (block.top + k) * a.stride + block.left, block.stride);
                    }
                }
            }
            return;
        }
        // The low-pass child is always rebuilt first, because synthesis at this node needs all
        // four children in place.
        this.ReconstructTree(a, (QuadNode)c.NorthNeighbor(), e);
        // Nodes above the limit Row2 - ItemCount + levels[e] are not synthesized, and only their
        // low-pass branch is followed. Lowering that limit yields a smaller, lower-resolution
        // image.
        if (c.Level <= Row2 - ItemCount + this.levels[e])
        {
            this.ReconstructTree(a, (QuadNode)c.EastNeighbor(), e);
            this.ReconstructTree(a, (QuadNode)c.WestNeighbor(), e);
            this.ReconstructTree(a, (QuadNode)c.SouthNeighbor(), e);
            this.Reconstruct2D(a, c, e);
        }
    }

    public override int Position(int a)
    {
        return RangeBounds.Upper;
    }

    public override void SetPrimaryOffsetAt(int a, int c)
    {
        // The base moves to the new position first, and the source's Normalize result is then
        // taken as the current tile.
        base.SetPrimaryOffsetAt(a, c);
        QuadNode node;
        QuadNode tree;
        int count = ((IVector)this.source).GetComponentCount();
        int tile = ((IVector)this.source).Normalize();
        for (int i = 0; i < count; i++)
        {
            this.levels[i] = ((IDimensional)this.source).GetSubbandTree(tile, i).Level;
        }
        if (this.reconstructed != null)
        {
            for (int i = this.reconstructed.Length - 1; i >= 0; i--)
            {
                this.reconstructed[i] = null;
            }
        }
        // Counts code blocks over levels 0 through Row2 - ItemCount + tree.Level. Level 0 has the
        // single node (0,0); each higher level adds subbands 1 to 3. For example, a limit of 1
        // with 2x2 blocks everywhere gives 4 + 3*4 = 16 blocks per component.
        this.codeBlockCount = 0;
        for (int k = 0; k < count; k++)
        {
            tree = ((IDimensional)this.source).GetSubbandTree(tile, k);
            for (int i = 0; i <= Row2 - ItemCount + tree.Level; i++)
            {
                if (i == 0)
                {
                    node = (QuadNode)tree.FindNode(0, 0);
                    if (node != null)
                    {
                        this.codeBlockCount += node.Value.X * node.Value.Y;
                    }
                }
                else
                {
                    node = (QuadNode)tree.FindNode(i, 1);
                    if (node != null)
                    {
                        this.codeBlockCount += node.Value.X * node.Value.Y;
                    }
                    node = (QuadNode)tree.FindNode(i, 2);
                    if (node != null)
                    {
                        this.codeBlockCount += node.Value.X * node.Value.Y;
                    }
                    node = (QuadNode)tree.FindNode(i, 3);
                    if (node != null)
                    {
                        this.codeBlockCount += node.Value.X * node.Value.Y;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Same refresh as SetPrimaryOffsetAt, without the code block count.
    /// </summary>
    public override void Normalize()
    {
        base.Normalize();
        int count = ((IVector)this.source).GetComponentCount();
        int tile = ((IVector)this.source).Normalize();
        for (int i = 0; i < count; i++)
        {
            this.levels[i] = ((IDimensional)this.source).GetSubbandTree(tile, i).Level;
        }
        if (this.reconstructed != null)
        {
            for (int i = this.reconstructed.Length - 1; i >= 0; i--)
            {
                this.reconstructed[i] = null;
            }
        }
    }
}
