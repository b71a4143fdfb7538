/*
 * Holds fill, stroke and a shown flag, but WriteTo only checks the writer for null and then writes
 * an empty string, so none of these settings reach the output.
 */
using System;

internal sealed class ShapeOutline : PdfObject {
	private PdfConformance2 fillStyle;
	private ColorMode2 strokeStyle;
	private bool shown = true;

	public PdfConformance2 GetFillStyle() { return fillStyle; }
	public void SetFillStyle(PdfConformance2 to) { fillStyle = to; }
	public ColorMode2 GetStrokeStyle() { return strokeStyle; }
	public void SetStrokeStyle(ColorMode2 to) { strokeStyle = to; }
	public bool GetShown() { return shown; }
	public void SetShown(bool to) { shown = to; }

	public void WriteTo(CompressingWriter save)
	{
		if (save == null)
			throw new Exception(StringResolver.Decode(-75901133));
		save.WriteString(string.Empty);
	}
}
