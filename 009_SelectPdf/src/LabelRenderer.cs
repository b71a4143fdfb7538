/*
 * Draws a list-style form field and records its appearance. The first item becomes both the value
 * and the caption. A frame or an outline is then painted, and each item is drawn as one clipped
 * line using the pen's color and font. Items may be sorted before drawing, but only after the
 * first item has been read, so the value follows the unsorted order. When the graphics target is a
 * document layout, the color and element content are written into a named appearance entry.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text;

internal sealed class LabelRenderer : ItemListControl, IRenderable, ILineSource, IFormField2
{
	protected override void __n90eb25eb67ae104cbba7be22(Document2 document)
	{
		// An empty item list gives an empty value and caption.
		string text = ((Items().Length != 0) ? Items()[0] : string.Empty);
		SetValue(text);
		SetCaption(text);
		IGraphicsContext graphics = ((!base.HasOverride()) ? base.BuildResult().__n68621ba598d09a307df5dae0()
			.__n4cec917d49e61c81cde69de9() : base.GetSource().__n4cec917d49e61c81cde69de9());
		if (base.PaintStyle().__n259cf5c976ab8c4f6ace55de() == cgl.Right)
		{
			PaintFrame(base.GetSource().__n4cec917d49e61c81cde69de9());
		}
		else
		{
			PaintOutline(base.GetSource().__n4cec917d49e61c81cde69de9());
		}
		DefaultPen pen = new DefaultPen();
		// An empty style color falls back to black.
		pen.__nada73f94f59e20098064ee22(base.PaintStyle().__nba04ccfc640aed7c1ab9ca6d().IsEmpty() ? (ColorValue)Color.Black : base.PaintStyle().__nba04ccfc640aed7c1ab9ca6d());
		pen.abcl(new DefaultPen.FontSpec(StringResolver.Decode(-75525652), true));
		pen.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
		// Lines start 2 units from the left edge. With an override, the builder's offset is added
		// to x and y.
		float x = 2f;
		float y = 0f;
		if (base.HasOverride())
		{
			x += base.GetBuilder().__nf2fe4550fd02de82c9124d3d().X;
			y += base.GetBuilder().__nf2fe4550fd02de82c9124d3d().Y;
		}
		if (base.Sort())
		{
			System.Array.Sort(Items(), Comparer.Default);
		}
		// Lines are drawn only when an override exists. Otherwise only the frame and the
		// appearance entry are produced.
		if (base.HasOverride())
		{
			string[] array = Items();
			foreach (string line in array)
			{
				graphics.DrawStringAtStyledClipped(x, y, line, DataSource(), pen, __n90eb25eb67ae104cbba7be22(base.GetBuilder().__nf2fe4550fd02de82c9124d3d()));
				// Each line moves down by the amount DataSource reports, so three items take three
				// such steps.
				y += DataSource().__nee4557e532b7ff68462d7921();
			}
		}
		DocumentLayout layout = graphics as DocumentLayout;
		if (layout != null)
		{
			RenderContext2 context = layout.GetTransform();
			StringBuilder stringBuilder = new StringBuilder();
			layout.WriteCellPlain(context, base.PaintStyle().__nba04ccfc640aed7c1ab9ca6d(), stringBuilder);
			layout.WriteElementContent(DataSource(), stringBuilder);
			AddNamedItem(StringResolver.Decode(-75519733), new TextString(stringBuilder.ToString()));
		}
	}
}
