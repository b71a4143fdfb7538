/*
 * Holds render states that can be deep-copied into a new list, each cloned in order, or all given
 * one affine transform in place.
 */
using System.Collections.Generic;

internal sealed class BnoList : List<RenderState>
{
    public BnoList Duplicate()
    {
        RenderState p1 = null;
        BnoList blocks = new BnoList();

        foreach (RenderState p2 in this)
        {
            p1 = p2;
            blocks.Add(p1.Clone());
        }
        return blocks;
    }

    public void Duplicate(AffineTransform transform)
    {
        foreach (RenderState state in this)
        {
            state.ApplyTo(transform);
        }
    }
}
