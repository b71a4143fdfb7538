/// <summary>
/// Holds per-glyph layout data behind plain accessors and unpacks a packed flag word in ApplyFlags,
/// which is the only code that sets the italic and underline bits.
/// </summary>
internal sealed class GlyphFlags {
	int startOffset;
	int codeUnit;
	bool isItalic;
	bool isUnderline;
	int depth;
	short[] glyphIds;
	int[] cluster;
	int lineCount;
	int maxWidth;

	internal int GetStartOffset() { return startOffset; }
	internal void SetStartOffset(int to) { startOffset = to; }
	internal int GetCodeUnit() { return codeUnit; }
	internal void SetCodeUnit(int to) { codeUnit = to; }
	internal bool IsItalic() { return isItalic; }
	internal int GetDepth() { return depth; }
	internal void SetDepth(int to) { depth = to; }
	internal int GetMaxWidth() { return maxWidth; }
	internal void SetMaxWidth(int to) { maxWidth = to; }
	internal int GetLineCount() { return lineCount; }
	internal void SetLineCount(int to) { lineCount = to; }
	internal short[] GetGlyphIds() { return glyphIds; }
	internal void SetGlyphIds(short[] to) { glyphIds = to; }
	internal bool IsUnderline() { return isUnderline; }
	internal int[] GetCluster() { return cluster; }
	internal void SetCluster(int[] to) { cluster = to; }

	public void ApplyFlags(short symbol)
	{
		// Only the low six bits are kept, so the code unit is 0–63; symbol 85 gives 21.
		this.codeUnit = symbol & 63;
		this.isItalic = ((symbol & 64) == 64);
		isUnderline = ((symbol & 128) == 128);
	}
}
