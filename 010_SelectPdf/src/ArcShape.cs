/*
 * Draws an arc by building an ArcSegment and handing the call to it, the same way in all three
 * drawing forms. Each form sizes a head at 3.5 times iqh and an offset at 5 times iqh. It then
 * asks the base class for an arc offset from the chord length, and subtracts the offset from that
 * value when the value is larger.
 */
using System;
sealed class ArcShape :
	DrawableBase
{
	public override int GetPointCount() { return 1; }

	public override void DrawArc(
		Canvas cr,
		float x1,
		float y1,
		float x2,
		float y2,
		DrawableBase.ArrowDirection direction,
		float extra1,
		float extra2)
	{
		float head = iqh * 3.5f;
		float offset = iqh * 5f;
		float hx = x2 - x1;
		float hy = y2 - y1;
		double len = Math.Sqrt(hx*hx + hy*hy);
		float mpd	= base.ComputeArcOffset(len, head + offset);
		// With iqh 2 the head is 7 and the offset 10; a base result of 25 becomes 15, and the last
		// ArcSegment argument is 10 + 7.5 = 17.5.
		if (mpd > offset)
			mpd	-= offset;
		new ArcSegment(iqk(), iqh, iql(), offset, mpd, offset+mpd/2f).DrawArc(cr,x1,y1,x2,y2,direction,extra1,extra2);
	}

	public override void DrawArcExtended(
		Canvas cr, float	x1, float y1, float	x2, float	y2, float x3,
		float	y3, float	x4, float	y4, DrawableBase.ArrowDirection direction,
		float extra1, float extra2)
	{
		float head = iqh * 3.5f;
		float offset = iqh * 5f;
		float hx = x2-x1;
		float hy = y2-y1;
		double len = Math.Sqrt(hx*hx+hy*hy);
		float	glm	=base.ComputeArcOffset(len, head + offset);
		if(glm > offset)
			glm	-=offset;
		new ArcSegment(iqk(), iqh, iql(), offset,glm,offset+glm/2f).DrawArcExtended(cr,x1,y1,x2,y2,x3,y3,x4,y4,direction,extra1,extra2);
	}

	public override void DrawArcSimple(Canvas cr, float x1, float y1, float x2, float y2, DrawableBase.ArrowDirection direction)
	{
		float head = iqh * 3.5f;
		float offset = iqh * 5f;
		float hx = x2-x1;
		float hy = y2-y1;
		double len = Math.Sqrt(hx*hx+hy*hy);

		float	mpd	=	base.ComputeArcOffset(len, head + offset);
		if(mpd > offset)
			mpd	-=offset;
		new ArcSegment(iqk(), iqh, iql(), offset,mpd,offset+mpd/2f).DrawArcSimple(cr,x1,y1,x2,y2,direction);
	}

	[Obsolete("logic moved to super-class")]
	protected internal override float ComputeArcOffset(double len, float inpsize)
	{
		return base.ComputeArcOffset(len,inpsize);
	}
}
