/*
 * Keeps a stack of pushed affine transforms over a fixed base transform and returns their combined
 * product. Push and Pop each rebuild the cached product by multiplying every stacked transform, so
 * their cost grows with stack depth.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Text;

internal sealed class ProductStack
{
    private AffineTransform product = AffineTransform.Identity();

    private AffineTransform baseTransform = AffineTransform.Identity();

    private Stack<AffineTransform> transforms = new Stack<AffineTransform>();

    internal ProductStack()
    {
        baseTransform = AffineTransform.Identity();
    }

    internal ProductStack(AffineTransform transform)
    {
        baseTransform = transform;
    }

    /// <summary>
    /// With nothing pushed the base is returned directly, so a stale product left after Clear is
    /// never used.
    /// </summary>
    internal AffineTransform GetProduct()
    {
        if (transforms.Count == 0)
        {
            return baseTransform;
        }
        return product * baseTransform;
    }

    internal void Push(AffineTransform transform)
    {
        transforms.Push(transform);
        AffineTransform combined = AffineTransform.Identity();
        // Stack enumeration starts at the top, so pushing A then B gives B * A here, and
        // GetProduct then returns B * A * base.
        foreach (AffineTransform item in transforms)
        {
            combined *= item;
        }
        product = combined;
    }

    internal void Pop()
    {
        // On an empty stack this throws InvalidOperationException before the product is touched.
        transforms.Pop();
        AffineTransform combined = AffineTransform.Identity();
        foreach (AffineTransform item in transforms)
        {
            combined *= item;
        }
        product = combined;
    }

    internal void Clear()
    {
        transforms.Clear();
    }
}
