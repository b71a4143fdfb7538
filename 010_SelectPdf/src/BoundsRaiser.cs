/*
 * Grows the owner's width and height to the given sizes, never shrinking either one.
 */
using System;

internal sealed class BoundsRaiser : Node2
{
	public override void SetWidth(float width)
	{
		Owner.wzl(Math.Max(Owner.wzl(), width));
	}

	public override void SetHeight(float height)
	{
		Owner.wzm(Math.Max(Owner.wzm(), height));
	}
}
