/*
 * Scans a block of page drawing commands from the start of a seekable reader, keeps the candidate
 * transform lines, and turns their numbers into a text position and size. The constructor runs the
 * steps in order. CollectTransformLines fills transformLines and nativeLine. ParseTransforms reads
 * the offsets, then either the matrices (two lines) or a box (one line). Only when exactly two
 * lines were kept does the constructor finish with ApplyTextMatrix or ApplyPageSize. The
 * parameterless constructor leaves every result at zero, and all number parsing uses the invariant
 * culture.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;

/// <summary>
/// Internal wrapper for native markers
/// </summary>
internal sealed class FontMetricsReader
{
    // Constructors

    public FontMetricsReader()
    {

    }

    public FontMetricsReader(SeekableStreamReader extractedBlock, string startMarker, SizeF pageSize)
    {
        this.reader = extractedBlock;
        this.startMarker = startMarker;
        this.pageSize = pageSize;

        // The returned list is the transformLines field itself, so ParseTransforms receives the
        // same lines it also reads through the field.
        List<string> startO = this.CollectTransformLines();

        this.ParseTransforms(startO);

        // With one kept line, ParseTransforms has already set the bounds. With none or more than
        // two, nothing sets them and they stay zero.
        if (this.transformLines.Count == 2)
        {
            // A parsed text matrix takes priority. Page-size placement runs only when
            // ParseTransforms left all four bounds at zero, so bounds that the two-line branch set
            // directly are not overwritten.
            if (this.textMatrix != null)
                this.ApplyTextMatrix();
            else if (this.left == 0 && this.top == 0 && this.width == 0 && this.height == 0)
                this.ApplyPageSize(pageSize);
        }
    }
    // Properties

    /// <summary>
    /// Gets the X position from the transform markers.
    /// </summary>
    public float Left() => this.left;

    /// <summary>
    /// Gets the Y position from the transform markers.
    /// </summary>
    public float Top() => this.top;

    /// <summary>
    /// Gets the height from the transform markers.
    /// </summary>
    public float Height() => this.height;

    /// <summary>
    /// Gets the width from the transform markers.
    /// </summary>
    public float Width() => this.width;

    /// <summary>
    /// Gets the X offset from the optional cropbox markers.
    /// </summary>
    public float OffsetX() => this.offsetX;

    /// <summary>
    /// Gets the Y offset from the optional cropbox markers.
    /// </summary>
    public float OffsetY() => this.offsetY;

    // Methods

    private List<string> CollectTransformLines()
    {
        // Locate markers
        this.reader.SetPosition(0);
        // Reading restarts at position 0, so lines read earlier through the same reader do not
        // shift the scan.
        string line = this.reader.ReadLine();

        // Remembers the last candidate line whose first number is exactly 1, but only while
        // nothing has been collected. It becomes the fallback line after the loop.
        string textCropBox = string.Empty;

        // False only for the line right after one containing the marker tested further down, and
        // that following line is what gets stored in nativeLine.
        bool outTextBlock = true;
        bool foundTransform = false;
        // Starts true so the very first line can never set foundTransform. It is cleared after
        // every line, so the check only affects the first.
        bool lastTransform = true;

        // The condition keeps going while the line is non-empty or bytes remain. The exits that
        // matter are the breaks at the bottom of the loop.
        while (line != string.Empty || this.reader.GetBaseStream().Position < this.reader.GetBaseStream().Length)
        {
            if (line.Contains(StringResolver.Decode(-75571336)))
            {
                // Keeps the last two lines holding this marker: the old currentLine moves to
                // previousLine before being replaced, unless it was still empty.
                if (this.currentLine != string.Empty)
                    this.previousLine = this.currentLine;

                this.currentLine = line;
            }

            // Once set, foundTransform stays true for the rest of the scan.
            if (line.Contains(StringResolver.Decode(-75685716)) && !lastTransform)
                foundTransform = true;

            // Drops everything collected so far, so only candidate lines after the last such
            // marker survive.
            if (line.Contains(StringResolver.Decode(-75685724)))
                this.transformLines.Clear();

            // After foundTransform is set, the first candidate needs exactly seven tokens to be
            // kept. Any later candidate is added whatever its token count.
            if (foundTransform && line.Contains(StringResolver.Decode(-75571338)))
            {
                if (this.transformLines.Count == 0)
                {
                    // get transform line
                    string[] strValuesConvert = line.Split(new string[] { StringResolver.Decode(-75665965), StringResolver.Decode(-75685716) }, StringSplitOptions.RemoveEmptyEntries);

                    // Six numbers plus the trailing token. While the list is empty, lines of any
                    // other length are skipped.
                    if (strValuesConvert.Length == 7)
                    {
                        // A failed TryParse leaves the value at 0 without an error, and later
                        // comparisons treat it like any other number.
                        _ = float.TryParse(strValuesConvert[0], NumberStyles.Float, CultureInfo.InvariantCulture, out float x1);
                        _ = float.TryParse(strValuesConvert[1], NumberStyles.Float, CultureInfo.InvariantCulture, out float x2);
                        _ = float.TryParse(strValuesConvert[2], NumberStyles.Float, CultureInfo.InvariantCulture, out float x3);
                        _ = float.TryParse(strValuesConvert[3], NumberStyles.Float, CultureInfo.InvariantCulture, out float x4);
                        _ = float.TryParse(strValuesConvert[4], NumberStyles.Float, CultureInfo.InvariantCulture, out float x5);
                        _ = float.TryParse(strValuesConvert[5], NumberStyles.Float, CultureInfo.InvariantCulture, out float x6);

                        // Bounds are computed only when the current line does not carry 1 in both
                        // its first and fourth numbers.
                        if (x1 != 1.0 || x4 != 1.0)
                        {
                            if (textCropBox != null)
                            {
                                // get cropbox line
                                string[] strValuesMediaBox = textCropBox.Split(new string[] { StringResolver.Decode(-75665965), StringResolver.Decode(-75685716) }, StringSplitOptions.RemoveEmptyEntries);

                                // An empty textCropBox splits into no tokens, so this test fails
                                // and scaledBounds is left untouched.
                                if (strValuesMediaBox.Length >= 6)
                                {
                                    _ = float.TryParse(strValuesMediaBox[0], NumberStyles.Float, CultureInfo.InvariantCulture, out float w1);
                                    _ = float.TryParse(strValuesMediaBox[1], NumberStyles.Float, CultureInfo.InvariantCulture, out float w2);
                                    _ = float.TryParse(strValuesMediaBox[2], NumberStyles.Float, CultureInfo.InvariantCulture, out float w3);
                                    _ = float.TryParse(strValuesMediaBox[3], NumberStyles.Float, CultureInfo.InvariantCulture, out float w4);
                                    _ = float.TryParse(strValuesMediaBox[4], NumberStyles.Float, CultureInfo.InvariantCulture, out float w5);
                                    _ = float.TryParse(strValuesMediaBox[5], NumberStyles.Float, CultureInfo.InvariantCulture, out float w6);

                                    // validate transforms
                                    if (w1 != 1.0 || w4 != 1.0)
                                    {
                                        // The remembered line's scales multiply the current line's
                                        // scales. Example: remembered 2 and 3, current 0.5 and 4
                                        // gives width 1 and height 12, placed at the current
                                        // line's fifth and sixth numbers.
                                        float convWidth = w1 * x1;
                                        float convHeight = w4 * x4;

                                        this.scaledBounds = new RectangleF(x5, x6, convWidth, convHeight);
                                    }
                                }
                            }
                        }

                        // The line is kept whether or not scaledBounds was computed.
                        this.transformLines.Add(line);
                    }
                }
                else
                    this.transformLines.Add(line);
            }

            lastTransform = false;

            // This second check runs for every candidate line, independent of the block above.
            if (line.Contains(StringResolver.Decode(-75571338)))
            {
                // get transform line
                string[] strValuesCropBox = line.Split(new string[] { StringResolver.Decode(-75665965), StringResolver.Decode(-75685716) }, StringSplitOptions.RemoveEmptyEntries);

                if (strValuesCropBox.Length == 7)
                {
                    // An unparsable first token yields 0, which is not 1, so it counts as a
                    // non-unit line.
                    _ = float.TryParse(strValuesCropBox[0], NumberStyles.Float, CultureInfo.InvariantCulture, out float z1);

                    if (z1 != 1.0)
                    {
                        // The !foundTransform test stops a line from being added twice when the
                        // block above already handled it.
                        if (!foundTransform)
                            this.transformLines.Add(line);
                    }
                    else
                    {
                        // get the last transform
                        if (this.transformLines.Count == 0)
                            textCropBox = line;
                    }
                }
            }

            // Stores the line that follows a marker line, as signalled by outTextBlock from the
            // previous pass.
            if (!outTextBlock)
                this.nativeLine = line;

            if (line.Contains(StringResolver.Decode(-75571444)))
                outTextBlock = false;
            else
                outTextBlock = true;

            line = this.reader.ReadLine();

            // Lines containing this token never end the scan. Otherwise one empty line is skipped
            // while nothing is collected, and a line holding startMarker, or a further empty line,
            // stops the loop without being processed.
            if (!line.Contains(StringResolver.Decode(-75685716)))
            {
                if (line == string.Empty && this.transformLines.Count == 0)
                    line = this.reader.ReadLine();

                if (line.Contains(this.startMarker) || line.Equals(string.Empty))
                    break;
            }
        }

        // If nothing was collected, the remembered unit-scale line becomes the only transform
        // line, which sends ParseTransforms into its one-line branch.
        if (this.transformLines.Count == 0 && textCropBox.Length > 0)
            this.transformLines.Add(textCropBox);

        return this.transformLines;
    }

    private void ApplyPageSize(SizeF pageSize)
    {
        // Needs transformMatrix to hold at least six numbers. Its first element serves both as the
        // vertical extent here and as the unrotated width below.
        float convFactorH = this.transformMatrix[0];

        this.left = this.transformMatrix[4];
        // On a landscape page the y translation is used as is. Otherwise it is wrapped when it
        // overflows. Example: page height 792, scale 20, y 780 gives 800 > 792, so top becomes 8.
        if (pageSize.Width > pageSize.Height)
            this.top = float.Parse(this.transformMatrix[5].ToString());
        else
            this.top = convFactorH + float.Parse(this.transformMatrix[5].ToString()) > pageSize.Height ? convFactorH + float.Parse(this.transformMatrix[5].ToString()) - pageSize.Height : float.Parse(this.transformMatrix[5].ToString());

        this.width = this.transformMatrix[0];

        // When element 1 or 3 is non-zero, width becomes the length of (element 0, element 1).
        // Example: 3 and 4 give 5.
        if (this.transformMatrix[1] != 0 || this.transformMatrix[3] != 0)
            this.width = (float)Math.Sqrt(Math.Pow(this.transformMatrix[0], 2) + Math.Pow(this.transformMatrix[1], 2));

        this.height = this.transformMatrix[3];

        // The same non-zero test switches height to the length of (element 2, element 3).
        if (this.transformMatrix[1] != 0 || this.transformMatrix[3] != 0)
            this.height = (float)Math.Sqrt(Math.Pow(this.transformMatrix[2], 2) + Math.Pow(this.transformMatrix[3], 2));

        // The offsets from nativeLine are added last, so they move the position but never change
        // the size.
        this.left = this.left + this.offsetX;
        this.top = this.top + this.offsetY;
    }

    private void ApplyTextMatrix()
    {
        // Elements 4 and 5 of the text matrix give the position. The size still comes from
        // transformMatrix, computed the same way as in ApplyPageSize.
        this.left = float.Parse(this.textMatrix[4].ToString());
        this.top = float.Parse(this.textMatrix[5].ToString());

        if (this.transformMatrix != null)
        {
            this.width = this.transformMatrix[0];

            if (this.transformMatrix[1] != 0 || this.transformMatrix[3] != 0)
                this.width = (float)Math.Sqrt(Math.Pow(float.Parse(this.transformMatrix[0].ToString()), 2) + Math.Pow(float.Parse(this.transformMatrix[1].ToString()), 2));

            this.height = this.transformMatrix[3];

            if (this.transformMatrix[1] != 0 || this.transformMatrix[3] != 0)
                this.height = (float)Math.Sqrt(Math.Pow(this.transformMatrix[2], 2) + Math.Pow(this.transformMatrix[3], 2));
        }
        else
        {
            // Without a transform matrix, width and height become -1, and callers see that through
            // Width() and Height().
            this.width = -1;
            this.height = -1;
        }

        this.left = this.left + this.offsetX;
        this.top = this.top + this.offsetY;

        // Top is pulled up by the height when it reaches it. Example: top 700 and height 12 give
        // 688. With height -1, any top of -1 or more grows by 1.
        if (this.top >= this.height)
            this.top = this.top - this.height;
    }

    /// <summary>
    /// inMarker is the same list as transformLines. Offsets are read first so that every later
    /// branch can add them, and the number of kept lines then selects matrix parsing (two) or
    /// direct box parsing (one).
    /// </summary>
    private void ParseTransforms(List<string> inMarker)
    {
        // Native?
        if (this.transformLines.Count > 0)
        {
            // Get the data
            string endGlyph = this.transformLines[0].ToString();

            if (this.nativeLine.Length > 0)
            {
                // get cropbox line, to correct the matrix
                string[] cropboxMatrixValues = this.nativeLine.Split(new string[] { StringResolver.Decode(-75668017) }, StringSplitOptions.None)[0].Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                this.offsetX = float.Parse(cropboxMatrixValues[4].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture);
                this.offsetY = float.Parse(cropboxMatrixValues[5].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture);
                // Only magnitudes are kept, so the offsets always push the position right and
                // down.
                this.offsetX = Math.Abs(this.offsetX);
                this.offsetY = Math.Abs(this.offsetY);
            }

            if (this.transformLines.Count == 2)
            {
                // loop and parse each transform
                foreach (string inLine in inMarker)
                {
                    // Text from the first separator onward is dropped, and the rest is split on
                    // spaces.
                    string[] currValues = inLine.Split(new string[] { StringResolver.Decode(-75668017) }, StringSplitOptions.None)[0].Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                    // remove initial q on convert transform
                    if (currValues[0] == StringResolver.Decode(-75685716))
                        for (int c = 0; c < currValues.Length - 1; c++)
                            currValues[c] = currValues[c + 1];

                    if (currValues[0] == StringResolver.Decode(-75571421))
                    {
                        // The whole token list is parsed into textMatrix. If both text-matrix
                        // lines appear, the later one wins.
                        this.textMatrix = new float[currValues.Length];
                        for (int c = 0; c < currValues.Length; c++)
                            this.textMatrix[c] = float.Parse(currValues[c], NumberStyles.Float, CultureInfo.InvariantCulture);
                    }
                    else if (currValues[0] == StringResolver.Decode(-75684756))
                    {
                        this.textMatrix = new float[currValues.Length];
                        for (int c = 0; c < currValues.Length; c++)
                            this.textMatrix[c] = float.Parse(currValues[c], NumberStyles.Float, CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        // Second
                        if (this.transformMatrix == null)
                        {
                            // The first line that is not a text matrix becomes transformMatrix as
                            // is.
                            this.transformMatrix = new float[currValues.Length];
                            for (int c = 0; c < currValues.Length; c++)
                                this.transformMatrix[c] = float.Parse(currValues[c], NumberStyles.Float, CultureInfo.InvariantCulture);
                        }

                        // 3 Transform [newheight] 0 0 1 0 newheight
                        else if (this.transformMatrix[0] != 1)
                        {
                            _ = float.TryParse(currValues[0], NumberStyles.Float, CultureInfo.InvariantCulture, out float transformConvX);
                            _ = float.TryParse(currValues[1], NumberStyles.Float, CultureInfo.InvariantCulture, out float transformConv11);
                            _ = float.TryParse(currValues[2], NumberStyles.Float, CultureInfo.InvariantCulture, out float transformConvX3);
                            _ = float.TryParse(currValues[3], NumberStyles.Float, CultureInfo.InvariantCulture, out float transformConv33);
                            _ = float.TryParse(currValues[4], NumberStyles.Float, CultureInfo.InvariantCulture, out float transformConvX5);
                            _ = float.TryParse(currValues[5], NumberStyles.Float, CultureInfo.InvariantCulture, out float transformConvX6);

                            if (transformConvX == 0 && transformConv33 == 0)
                            {
                                if (this.transformMatrix[0] > 0 && this.transformMatrix[3] > 0)
                                {
                                    this.left = (transformConvX3 + transformConvX5) * this.transformMatrix[0];
                                    this.top = (transformConvX6 + transformConv33) * this.transformMatrix[0];
                                    this.height = -transformConvX3 * this.transformMatrix[0];
                                    this.width = transformConv11 * this.transformMatrix[0];
                                }
                            }
                            else
                            {
                                // Otherwise the matrices combine element by element, not as a
                                // matrix product. Example: [2,0,0,2,10,20] times [3,0,0,3,1,1]
                                // gives [6,0,0,6,10,20].
                                for (int c = 0; c < Math.Min(currValues.Length, this.transformMatrix.Length); c++)
                                    this.transformMatrix[c] = this.transformMatrix[c] * float.Parse(currValues[c], NumberStyles.Float, CultureInfo.InvariantCulture);
                            }
                        }

                        // 2 Transform
                        else
                        {
                            // When the stored first element is exactly 1, the new line replaces
                            // the stored values outright.
                            for (int c = 0; c < Math.Min(currValues.Length, this.transformMatrix.Length); c++)
                                this.transformMatrix[c] = float.Parse(currValues[c], NumberStyles.Float, CultureInfo.InvariantCulture);
                        }
                    }
                }
            }

            if (this.transformLines.Count == 1)
            {
                string[] data = endGlyph.Split(new string[] { StringResolver.Decode(-75668017) }, StringSplitOptions.None)[0].Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                if (data.Length != 0)
                {
                    float x;
                    float y;
                    float width;
                    float height;

                    // cropbox remove q
                    if (data[0] == StringResolver.Decode(-75685716))
                    {
                        // After dropping the leading token, element 0 is the width, 3 the height,
                        // and 4 and 5 the position.
                        for (int c = 0; c < data.Length - 1; c++)
                            data[c] = data[c + 1];

                        _ = float.TryParse(data[4].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out x);
                        _ = float.TryParse(data[5].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out y);
                        _ = float.TryParse(data[0].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out width);
                        _ = float.TryParse(data[3].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out height);
                    }
                    else
                    {
                        // Numbers start just after the first later occurrence of the token. If it
                        // is absent they start at 0. Example: token at index 6 gives width from 7,
                        // height from 10, x from 11 and y from 12.
                        int cropPosition = 0;
                        for (int c = 1; c <= data.Length - 1; c++)
                        {
                            if (data[c] == StringResolver.Decode(-75685716))
                            {
                                cropPosition = c + 1;
                                break;
                            }
                        }

                        _ = float.TryParse(data[cropPosition + 4].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out x);
                        _ = float.TryParse(data[cropPosition + 5].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out y);
                        _ = float.TryParse(data[cropPosition].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out width);
                        _ = float.TryParse(data[cropPosition + 3].ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out height);
                    }

                    // flip y
                    if (y > 0)
                        y = this.pageSize.Height - y;

                    // Negative values from mirrored matrices are made positive before the box is
                    // used.
                    RectangleF bbox = new RectangleF(new PointF(Math.Abs(x), Math.Abs(y)), new SizeF(Math.Abs(width), Math.Abs(height)));

                    // Same pull-up as in ApplyTextMatrix. Example: Y 92 and height 12 give 80.
                    if (bbox.Y >= bbox.Height)
                        bbox.Y = bbox.Y - bbox.Height;

                    bbox.X += this.offsetX;
                    bbox.Y += this.offsetY;

                    this.left = bbox.X;
                    this.top = bbox.Y;
                    this.height = bbox.Height;
                    this.width = bbox.Width;
                }
            }
        }
    }

    // 1 the text
    private SeekableStreamReader reader;
    private string startMarker;
    /// <summary>
    /// The count of kept lines decides how ParseTransforms reads them: one means a box, two means
    /// matrices.
    /// </summary>
    internal List<string> transformLines = new List<string>();

    // 2 extract the transform matrix
    private float width;
    private float height;
    private float left;
    private float top;
    /// <summary>
    /// Set only in the two-line branch, and null otherwise, which sends the constructor to
    /// page-size placement.
    /// </summary>
    private float[] textMatrix;
    private float[] transformMatrix;
    private SizeF pageSize;

    /// <summary>
    /// Stays empty unless the marker line was followed by another line, and an empty value leaves
    /// both offsets at 0.
    /// </summary>
    private string nativeLine = string.Empty; // native
    private string currentLine = string.Empty; // current
    private string previousLine = string.Empty; // prev

    private float offsetX;
    private float offsetY;
    /// <summary>
    /// Filled only during collection, when a scaled candidate follows a remembered unit-scale line.
    /// </summary>
    internal RectangleF scaledBounds;
}
