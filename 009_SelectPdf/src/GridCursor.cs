/// <summary>
/// Walks a bitmap one row at a time: SetPosition picks a column and row, and each ReadNext returns
/// a pixel and steps right, with every place outside the image read as 0.
/// </summary>
internal sealed class GridCursor {
    private int currentWidthIndex;
    private int currentLineIndex;

    private int count;
    private int indexCount;

    private BitImage widths;

    internal GridCursor(BitImage w) {
        widths = w;
        count = w.GetWidth();
        indexCount = w.GetHeight();
    }

    internal void SetPosition(int ci, int cl) {
        currentWidthIndex = ci;
        currentLineIndex = cl;
    }

    /// <summary>
    /// Reads the pixel at the current position and moves to the next column.
    /// </summary>
    /// <returns>The pixel value, or 0 outside the image.</returns>
    internal int ReadNext() {
        if (currentLineIndex < 0 || currentLineIndex >= indexCount || currentWidthIndex >= count) {
            return 0;
        }
        // Columns left of the image still advance, so after SetPosition(-2, 0) two reads give 0
        // and the third gives pixel (0, 0).
        if (currentWidthIndex < 0) {
            currentWidthIndex ++;
            return 0;
        }
        int key = widths.GetPixel(currentWidthIndex, currentLineIndex);
        currentWidthIndex ++;
        return key;
    }
}
