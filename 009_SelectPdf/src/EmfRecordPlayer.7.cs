/*
 * Plays back EMF text and bitmap records onto a layered graphics target. PlayEmfText reads an
 * ExtTextOut record from unmanaged memory and decodes its characters or glyph indices and its
 * advance array. It then builds a StringFormat through CreateStringFormat, works out
 * inter-character spacing and an optional clip rectangle, and hands everything to
 * DrawStringInternal. AddVectorImageInRectF turns a DIB into a bitmap and draws it. Both methods
 * skip output when the clip collection reports rectangular clipping for the area; otherwise they
 * bracket each draw between ReleaseSegments/ReleaseBlocks calls with the overlapping nodes and
 * cells, then call both again with null. Rotation works by saving the graphics state into the
 * device context, prepending a transform, drawing at the origin and restoring.
 */
using System;
using System.Text;
using System.Security;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed partial class EmfRecordPlayer : MetafileRenderer
{
    /// <summary>
    /// Draws one text run with the device context's brush colour, or only records it when the
    /// device context is collecting text. With charWidths it draws character by character,
    /// advancing by each width, so charWidths needs at least s.Length entries. On that path
    /// format.Alignment is overwritten, so the caller's StringFormat comes back changed.
    /// </summary>
    private void DrawStringRun(string s, System.Drawing.Font font, 
        StringFormat format, RectangleF layoutRectangleF, FontFamily2 metrics, float[] charWidths)
    {
        if (s == null)
            throw new Exception(StringResolver.Decode(-75906382));
        if (format == null)
            throw new Exception(StringResolver.Decode(-75906433));
        // A zero device-context angle falls back to defaultAngle; the run is rotated only if the
        // resulting angle is non-zero.
        float angle = this.GetDeviceContext().GetAngle();
        // In collecting mode the string is stored with its font and anchor instead of being drawn;
        // with a null font nothing is recorded or drawn.
        if (this.GetDeviceContext().IsCollectingText())
        {
            if (font != null)
            {
                this.GetDeviceContext().GetTextCollection().AddString(s, font.FontFamily, (int)font.Style, font.SizeInPoints, 
                    layoutRectangleF.Location, format);
                return;
            }
        }
        if (font != null)
        {
            if (angle == 0)
            {
                angle = this.defaultAngle;
            }
            if (angle != 0)
            {
                // The saved state is kept in the device context and restored after drawing, so the
                // rotation does not carry into later records.
                this.GetDeviceContext().SetGraphicsState(this.GetSource().SaveState());
                // Width and height trade places for the rotated box, so a 200 by 20 box becomes 20
                // by 200.
                float swap = layoutRectangleF.Height;
                layoutRectangleF.Height = layoutRectangleF.Width;
                layoutRectangleF.Width = swap;

                // Translating to (X,Y) and then rotating about (X,Y), all prepended to the current
                // transform, maps the local origin onto the run's anchor; this is why Location is
                // zeroed below.
                Matrix matrix = new Matrix();
                PointF point = new PointF(layoutRectangleF.X, layoutRectangleF.Y);
                matrix.Translate(layoutRectangleF.X, layoutRectangleF.Y);
                matrix.RotateAt(angle, point, MatrixOrder.Append);
                this.GetSource().MultiplyTransform(matrix, MatrixOrder.Prepend);

                layoutRectangleF.Location = PointF.Empty;
            }

            Brush brush = new SolidBrush(this.GetDeviceContext().GetBrushColor());
            try
            {
                if (charWidths == null)
                {
                    this.GetSource().DrawString(s, font, brush, layoutRectangleF, format);
                }
                else
                {
                    RectangleF charRect = layoutRectangleF;
                    bool rightToLeft = (format.FormatFlags & StringFormatFlags.DirectionRightToLeft) != 0;
                    // Near alignment in left-to-right text needs no offset, because the run
                    // already starts at charRect.X; every other case sums the advances to place
                    // the run inside the box.
                    if (format.Alignment != StringAlignment.Near || rightToLeft)
                    {
                        float totalWidth = 0;
                        foreach (float charWidth in charWidths)
                        {
                            totalWidth += charWidth;
                        }
                        if (format.Alignment == StringAlignment.Center)
                        {
                            // Centering example: a box 100 wide holding advances totalling 60
                            // moves X right by 20.
                            charRect.X += (charRect.Width - totalWidth) / 2;
                            format.Alignment = StringAlignment.Near;
                        }
                        else if (rightToLeft ? format.Alignment == StringAlignment.Near : format.Alignment == StringAlignment.Far)
                        {
                            // Right-aligned left-to-right text, or Near-aligned right-to-left
                            // text, starts at box width minus total advance, e.g. 100 - 60 = 40 to
                            // the right.
                            charRect.X += charRect.Width - totalWidth;
                        }
                        // X now carries the placement, so each character is drawn with Near, or
                        // Far for right-to-left. Both anchor at the left edge, so DrawString adds
                        // no second offset.
                        format.Alignment = rightToLeft ? StringAlignment.Far : StringAlignment.Near;
                    }
                    // Each character is drawn separately at its own X, so the record's
                    // per-character advances are used instead of the font's.
                    for (int i = 0, count = s.Length; i < count; i++)
                    {
                        string text = s[i].ToString();
                        this.GetSource().DrawString(text, font, brush, charRect, format);
                        charRect.X += charWidths[i];
                    }
                }
            }
            finally
            {
                brush.Dispose();
            }
            // The angle here is the effective one, including defaultAngle, so the restore matches
            // the earlier save.
            if (angle != 0)
            {
                this.GetSource().Restore(this.GetDeviceContext().GetGraphicsState());
            }
        }
    }

    /// <summary>
    /// Asks GDI for the mapping mode currently selected into the device context's HDC.
    /// </summary>
    [SecuritySafeCritical]
    private MapMode GetMapMode()
    {
        return (MapMode)GdiNative.GetMapMode(
            this.GetDeviceContext().GetHdc());
    }

    [SecuritySafeCritical]
    private byte[] ReadBytes(IntPtr src, int length)
    {
        byte[] Bytes = new byte[length];
        if (src != IntPtr.Zero)
            System.Runtime.InteropServices.Marshal.Copy(src, Bytes, 0, length);
        return Bytes;
    }

    /// <summary>
    /// Works like ReadBytes for 32-bit integers: a zero pointer yields a zero-filled array of the
    /// requested length.
    /// </summary>
    [SecuritySafeCritical]
    private int[] ReadInts(IntPtr src, int length)
    {
        int[] Ints = new int[length];
        if (src != IntPtr.Zero)
            System.Runtime.InteropServices.Marshal.Copy(src, Ints, 0, length);
        return Ints;
    }


    /// <summary>
    /// Foreground variant: isBackground is false, and no background bitmap or cropping is used.
    /// </summary>
    private void AddVectorImageInRectF(int cbPalette, uint cbBitsInfo, IntPtr bitsInfoOffset, 
        IntPtr bitsOffset, RectangleF rectL, RectangleF endContentRectLocation, RasterOperation2 rasterOperation, int iMode)
    {
        AddVectorImageInRectF(cbPalette, cbBitsInfo, bitsInfoOffset, bitsOffset, rectL, endContentRectLocation, rasterOperation, iMode, false, null, false);
    }

    private void AddVectorImageInRectF(int cbPalette, uint cbBitsInfo, IntPtr bitsInfoOffset, 
        IntPtr bitsOffset, RectangleF rectL, RectangleF endContentRectLocation, RasterOperation2 rasterOperation, 
        int iMode, bool isBackground, Bitmap backgroundBitmap, bool cropBackground)
    {
        // A bitmap is built only when both the palette and bits-info sizes are positive; otherwise
        // DrawImage receives a null image along with the rectangle and raster operation.
        Bitmap img = null;
        if (cbPalette > 0 && cbBitsInfo > 0)
        {
            img = CreateBitmapFromDib(cbPalette, cbBitsInfo, bitsInfoOffset, bitsOffset, iMode);
        }

        bool isRectangularClipping = false;
        if (this.renderContext.GetClipCollection().GetCount() > 0)
        {
            // Clip, node and cell lookups add the render context's Y offset to rectL.Y, so queries
            // are made in the same offset space as those collections.
            isRectangularClipping = this.renderContext.GetClipCollection().IsRectangularClipping(rectL.X, this.renderContext.GetYOffset() + rectL.Y, rectL.Width, rectL.Height);
        }

        // When the clip collection reports rectangular clipping for this area, the image is
        // skipped entirely.
        if (!isRectangularClipping)
        {
            if (this.clipEnabled)
            {
                // Overlapping layout nodes and viewport cells go to ReleaseSegments and
                // ReleaseBlocks before drawing, and both are called with null afterwards;
                // PlayEmfText repeats this pairing around each of its draws.
                LayoutNode[] nodes = this.renderContext.GetNodeCollection().GetNodes(this.renderContext.GetYOffset() + rectL.Y, this.renderContext.GetCropmarksInfo().PageInfo, rectL.Height);
                ReleaseSegments(nodes);
            }
            if (this.renderContext.GetCellCollection().GetCount() > 0)
            {
                ViewportCell[] cells = this.renderContext.GetCellCollection().GetCells(this.renderContext.GetCropmarksInfo().PageInfo, rectL.X, this.renderContext.GetYOffset() + rectL.Y, rectL.Width, rectL.Height);
                ReleaseBlocks(cells);
            }

            this.GetSource().DrawImage(img, this.GetDeviceContext().GetTransform(), rectL, endContentRectLocation, 
                (uint)rasterOperation, isBackground, backgroundBitmap, cropBackground);

            if (this.clipEnabled)
            {
                ReleaseSegments(null);
            }
            // ReleaseBlocks(null) runs even when no cells were passed, while ReleaseSegments(null)
            // runs only with clipping enabled.
            ReleaseBlocks(null);
        }
        // The bitmap is disposed after drawing, and also when drawing was skipped.
        if (img != null)
            img.Dispose();
    }

    /// <summary>
    /// Derives the rotation in degrees from the world transform's first row as atan2(M12, M11): M11
    /// = 0, M12 = 1 gives 90, and M11 = -1, M12 = 0 gives 180.
    /// </summary>
    private float GetRotation(WorldTransformRecord record)
    {
        double angle = 0;
        //only angles between -pi and +pi are relevant in our case
        float cosAngle = record.xform.M11;
        float sinAngle = record.xform.M12;
        angle = (Math.Atan2(sinAngle, cosAngle)) * 180 / Math.PI;
        return (float)angle;
    }

    /// <summary>
    /// Replays one text-out record read as an ExtTextOutRecord from lpStruct; extendedText selects
    /// two-byte UTF-16 text over one-byte text. The steps run in order: apply the world transform,
    /// read characters and advances, build the format, paint the background, adjust spacing and
    /// clip, draw, then replay through GDI when the alignment updates the current position. Early
    /// returns still pass through the finally block that restores any saved state.
    /// </summary>
    [SecuritySafeCritical]
    private void PlayEmfText(IntPtr lpStruct, bool extendedText)
    {
        int length;
        int further;
        string str;
        ushort[] glyphIndexes;
        ExtTextOutRecord emrSourceText;
        Matrix2 xform;
        int i;
        bool onlyDifferentWidths;
        StringFormat stringFormat;
        int iend;
        Font fontMetric;
        
        byte[] byteArray;
        System.Drawing.Drawing2D.GraphicsState gs = null;
        bool isRectangularClipping;

        Type recordType = typeof(ExtTextOutRecord);
        emrSourceText = (ExtTextOutRecord)ReadStructure(lpStruct, recordType);
        
        fontMetric = this.GetDeviceContext().GetCurrentFont();

        bool tfaRegionScaling = false;
        try
        {
            xform = new Matrix2();
            // A world transform whose linear part is not the identity is prepended to the target.
            // tfaRegionScaling then marks that record coordinates are used as given, without
            // ToDevicePoint or DeviceWidth. If applying the transform throws, the flag stays
            // false.
            if (GdiNative.GetWorldTransform(this.GetDeviceContext().GetHdc(), ref xform))
            {
                if (xform.M11 != 1 || xform.M12 != 0 || xform.M21 != 0 || xform.M22 != 1)
                {
                    try
                    {
                        gs = this.GetSource().SaveState();
                        Matrix matrix = new Matrix(xform.M11, xform.M12, xform.M21, xform.M22, xform.Dx, xform.Dy);
                        this.GetSource().MultiplyTransform(matrix, MatrixOrder.Prepend);
                        tfaRegionScaling = true;
                    }
                    catch
                    { }
                }
            }

            length = emrSourceText.emrtext.nChars;
            // offString counts from a point two ints before lpStruct, so 2 * IntSize is subtracted
            // before adding it to lpStruct; offDx is handled the same way below.
            further = emrSourceText.emrtext.offString - 2 * IntSize;
            IntPtr bytes = new IntPtr(lpStruct.ToInt64() + further);
            // Bytes read per character: two for extendedText, one otherwise, so nChars 5 reads 10
            // or 5 bytes.
            int countByte = extendedText ? length * 2 : length;
            byteArray = new byte[countByte];
            System.Runtime.InteropServices.Marshal.Copy(bytes, byteArray, 0, countByte);

            int[] DeltaXArray = null;
            float[] deltaX = null;
            float deltaXWidth = -1;
            onlyDifferentWidths = false;
            if (emrSourceText.emrtext.offDx > 0)
            {
                further = emrSourceText.emrtext.offDx - 2 * IntSize;
                IntPtr bytes2 = new IntPtr(lpStruct.ToInt64() + further);
                DeltaXArray = new int[length];
                // With PDY the advance array holds x,y pairs, so twice as many ints are read and
                // only even indices are kept: nChars 3 reads 6 ints and keeps entries 0, 2 and 4.
                if ((emrSourceText.emrtext.fOptions & (int)ExtTextOptions.PDY) != 0)
                {
                    int[] pairs = new int[length * 2];
                    System.Runtime.InteropServices.Marshal.Copy(bytes2, pairs, 0, length * 2);
                    for (i = 0; i < length; i++)
                        DeltaXArray[i] = pairs[i * 2];
                }
                else
                    System.Runtime.InteropServices.Marshal.Copy(bytes2, DeltaXArray, 0, length);

                iend = DeltaXArray.Length;
                deltaX = new float[iend];
                deltaXWidth = 0;
                // onlyDifferentWidths stays true only when no advance is positive, that is, when
                // every advance is zero or negative; deltaXWidth sums the advances after
                // conversion.
                onlyDifferentWidths = true;
                for (i = 0; i < iend; i++)
                {
                    deltaX[i] = tfaRegionScaling ? DeltaXArray[i] : DeviceWidth(DeltaXArray[i]);

                    deltaXWidth += deltaX[i];
                    if (deltaX[i] > 0)
                        onlyDifferentWidths = false;
                }
            }

            bool FoGlyphIndices = false;
            glyphIndexes = null;
            str = string.Empty;
            ExtTextOptions options = (ExtTextOptions)emrSourceText.emrtext.fOptions;
            // Glyph-index mode needs a current font; without one, the bytes are decoded as text
            // even when GLYPH_INDEX is set.
            if ((options & ExtTextOptions.GLYPH_INDEX) != 0 && fontMetric != null)
            {
                FoGlyphIndices = true;
                glyphIndexes = ConvertBytesToUshorts(byteArray);
                if (glyphIndexes == null || glyphIndexes.Length == 0)
                    return;
            }
            else
            {
                FoGlyphIndices = false;
                // extendedText decodes UTF-16LE; otherwise each byte is decoded as ASCII, where
                // bytes above 127 become '?'.
                if (extendedText)
                    str = System.Text.Encoding.Unicode.GetString(byteArray);
                else
                    str = System.Text.Encoding.ASCII.GetString(byteArray);

                if (str == null || str.Length == 0)
                    return;
            }
            // Nothing is drawn for zero-height bounds, or for bounds with negative width and
            // height that start at the origin.
            if ((emrSourceText.rclBounds.Width < 0 && emrSourceText.rclBounds.Height < 0 && (emrSourceText.rclBounds.TopLeft.X == 0 && emrSourceText.rclBounds.TopLeft.Y == 0)) ||
                emrSourceText.rclBounds.Height == 0)
                return;

            RectangleF mtext_rect = GlyphBounds.ConvertF(emrSourceText.rclBounds);
            // The draw rectangle starts at the bounds' top-left with a width and height of
            // 2.147484e+09f, so layout is not confined to the bounds.
            RectangleF endContentRectL = new RectangleF(emrSourceText.rclBounds.left, emrSourceText.rclBounds.top, 
                2.147484e+09f, 2.147484e+09f);

            
            PointF refPoint = PackedPoint2.ConvertF(emrSourceText.emrtext.ptlReference);
            // Under a prepended transform the reference point is used as is; otherwise it is
            // mapped to device coordinates.
            PointF correctPoint = tfaRegionScaling ? refPoint : ToDevicePoint(refPoint);
            FontFamily2 txm = GetOutlineMetrics(ref fontMetric);
            PointF location = correctPoint;
            bool isRTL = true;
            // CreateStringFormat may move location to the current position, or down by the ascent.
            // It returns isRTL true only for alignments other than right, center and bottom, and
            // that value is later passed as DrawStringInternal's defaultAlignment.
            stringFormat = CreateStringFormat(str, txm, ref location, FoGlyphIndices, ref isRTL);
            //if either horizontal or vertical alignment is changed -- calc new content point
            if (isRTL || tfaRegionScaling)
                endContentRectL.Location = location;

            int flags = emrSourceText.emrtext.fOptions;
            // Bits 2 and 4 of fOptions allow clipping to the layout box. Bit 2 also fills the
            // bounds with the background colour before the text, under the same rectangular-clip
            // check and release pairing as the text draw.
            if ((flags & 6) != 0)
            {
                stringFormat.FormatFlags &= (~StringFormatFlags.NoClip);
                if ((flags & 2) != 0)
                {
                    using (Brush brush = new SolidBrush(this.GetDeviceContext().GetBackgroundColor()))
                    {
                        isRectangularClipping = false;
                        if (this.renderContext.GetClipCollection().GetCount() > 0)
                        {
                            isRectangularClipping = this.renderContext.GetClipCollection().IsRectangularClipping(mtext_rect.X, this.renderContext.GetYOffset() + mtext_rect.Y, mtext_rect.Width, mtext_rect.Height);
                        }

                        if (!isRectangularClipping)
                        {
                            if (this.clipEnabled)
                            {
                                LayoutNode[] nodes = this.renderContext.GetNodeCollection().GetNodes(this.renderContext.GetYOffset() + mtext_rect.Y, this.renderContext.GetCropmarksInfo().PageInfo, mtext_rect.Height);
                                ReleaseSegments(nodes);
                            }
                            if (this.renderContext.GetCellCollection().GetCount() > 0)
                            {
                                ViewportCell[] cells = this.renderContext.GetCellCollection().GetCells(this.renderContext.GetCropmarksInfo().PageInfo, mtext_rect.X, this.renderContext.GetYOffset() + mtext_rect.Y, mtext_rect.Width, mtext_rect.Height);
                                ReleaseBlocks(cells);
                            }

                            RectangleF[] rect = { mtext_rect };
                            this.GetSource().FillRectangles(brush, rect);

                            if (this.clipEnabled)
                            {
                                ReleaseSegments(null);
                            }
                            ReleaseBlocks(null);
                        }
                    }
                }
            }
            else
            {
                // With neither bit set, the text may overflow its box and is kept on one line with
                // no trimming.
                stringFormat.FormatFlags |= StringFormatFlags.NoClip;
                stringFormat.FormatFlags |= StringFormatFlags.NoWrap;
                stringFormat.Trimming = StringTrimming.None;
            }
            if ((options & ExtTextOptions.RTLREADING) != 0)
            {
                stringFormat.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
            }

            // With clipping disabled, non-blank text is registered with the text marker in
            // Y-offset coordinates. A string holding the StringResolver marker also gets a break
            // before its area and has the marker removed before drawing; with clipping enabled the
            // marker is only removed.
            if (!this.clipEnabled)
            {
                if ((FoGlyphIndices || str.Trim() != string.Empty) && this.renderContext != null && this.renderContext.GetTextMarker() != null)
                {
                    RectangleF markerRect = mtext_rect;
                    markerRect.Y += this.renderContext.GetYOffset();
                    this.renderContext.GetTextMarker().AddTextArea(markerRect, null);
                    if (!FoGlyphIndices && str.Contains(StringResolver.Decode(-75905610)))
                    {
                        this.renderContext.GetTextMarker().AddBreak(markerRect.Y, Alignment4.Before, markerRect, false);
                        str = str.Replace(StringResolver.Decode(-75905610), string.Empty);
                    }
                }
            }
            else if (!FoGlyphIndices && str.Contains(StringResolver.Decode(-75905610)))
            {
                str = str.Replace(StringResolver.Decode(-75905610), string.Empty);
            }

            float width = 0;

            // width is the absolute sum of the record's advances and feeds both the spacing
            // calculation and the clip test.
            width = (float)Math.Abs(deltaXWidth);
            // Non-positive advances with more than one character move the anchor. Under a
            // transform it shifts left by the total minus the last advance, so advances -10, -10,
            // -10 give 30 - 10 = 20; otherwise X goes back to the bounds' left edge. Glyph indices
            // are then reversed, [a, b, c] becoming [c, b, a], while str keeps its order.
            if (onlyDifferentWidths)
            {
                if ((FoGlyphIndices && glyphIndexes.Length > 1) || (!FoGlyphIndices && str.Length > 1))
                {
                    RectangleF fmRect = RectangleF.Empty;
                    if (!tfaRegionScaling)
                        fmRect = new RectangleF(new PointF(mtext_rect.Location.X, endContentRectL.Location.Y), new SizeF(2.147484e+09f, 2.147484e+09f));
                    else
                    {
                        float diffTotalW = width - Math.Abs((deltaX[deltaX.Length - 1]));
                        fmRect = new RectangleF(new PointF(endContentRectL.Location.X - diffTotalW, endContentRectL.Location.Y), new SizeF(2.147484e+09f, 2.147484e+09f));
                    }
                    endContentRectL = fmRect;
                    if (FoGlyphIndices)
                    {
                        ushort[] glyphIndexesR = new ushort[glyphIndexes.Length];
                        for (int j = glyphIndexes.Length - 1; j >= 0; j--)
                            glyphIndexesR[glyphIndexes.Length - 1 - j] = glyphIndexes[j];
                        glyphIndexes = glyphIndexesR;
                    }
                }
            }

            float deltaWidthNew = 0;
            try
            {
                // The measured width is converted from points to pixels, and any gap to the
                // record's width is spread over the spaces between characters. Width 120, measured
                // 100 and 5 characters give 20 / 4 = 5 per gap; a single character gets 0, as does
                // any failure while laying out or measuring.
                int countChars = FoGlyphIndices ? glyphIndexes.Length : str.Length;
                Font2 font = FoGlyphIndices ? ((LayeredGraphics)this.GetSource()).CreateGlyphLayout(glyphIndexes, fontMetric) : 
                    ((LayeredGraphics)this.GetSource()).CreateTextLayout(str, fontMetric);
                SizeF sizeText = SizeF.Empty;
                // With clipping enabled the text is measured on the host of the first layout node,
                // otherwise on the primary target.
                if (this.clipEnabled)
                    sizeText = this.renderContext.GetNodeCollection().GetNodes()[0].GetHost().MeasureText(str, glyphIndexes, FoGlyphIndices, font, null);
                else
                    sizeText = ((LayeredGraphics)this.GetSource()).GetPrimary().MeasureText(str, glyphIndexes, FoGlyphIndices, font, null);
                float totalWidth = DrawingHelpers.ConvertUnits(sizeText.Width, MeasureUnit.Point, MeasureUnit.Pixel);
                float widthDifference = 0;
                if (width > 0)
                {
                    widthDifference = width - totalWidth;
                }
                if (widthDifference != 0)
                {
                    if (countChars > 1)
                    {
                        deltaWidthNew = widthDifference / (countChars - 1);
                    }
                    else if (countChars == 1)
                    {
                        deltaWidthNew = 0;
                    }
                }
            }
            catch
            {
                deltaWidthNew = 0;
            }

            RectangleF rectangularClippingClipBounds = RectangleF.Empty;
            bool isAllTextVisible = true;
            if (this.renderContext != null && this.renderContext.GetCropmarksInfo() != null)
            {
                isAllTextVisible = this.renderContext.GetCropmarksInfo().IsAllTextVisible;
            }
            // A clip rectangle is built only when all text should be visible and there is no DC
            // angle and no prepended transform. It is built only if the advance width differs from
            // the bounds width by more than 15, or the anchor lies below the bounds. It is the
            // bounds grown by 1 on each triggered axis and by 5 on the other, so width-only gives
            // +1 wide and +5 high; otherwise it stays RectangleF.Empty.
            if (isAllTextVisible && this.GetDeviceContext().GetAngle() == 0 && !tfaRegionScaling)
            {
                bool lessWidth = width > 0 && (Math.Abs((float)(width - mtext_rect.Width))) > 15;
                bool lessHeight = endContentRectL.Y > mtext_rect.Bottom;
                if (lessWidth || lessHeight)
                {
                    rectangularClippingClipBounds = mtext_rect;
                    rectangularClippingClipBounds.Width += (lessWidth ? 1 : 5);
                    rectangularClippingClipBounds.Height += (lessHeight ? 1 : 5);
                }
            }
            try
            {
                isRectangularClipping = false;
                if (this.renderContext.GetClipCollection().GetCount() > 0)
                {
                    isRectangularClipping = this.renderContext.GetClipCollection().IsRectangularClipping(mtext_rect.X, this.renderContext.GetYOffset() + mtext_rect.Y, mtext_rect.Width, mtext_rect.Height);
                }

                if (!isRectangularClipping)
                {
                    if (this.clipEnabled)
                    {
                        LayoutNode[] nodes = this.renderContext.GetNodeCollection().GetNodes(this.renderContext.GetYOffset() + mtext_rect.Y, this.renderContext.GetCropmarksInfo().PageInfo, mtext_rect.Height);
                        ReleaseSegments(nodes);
                    }
                    if (this.renderContext.GetCellCollection().GetCount() > 0)
                    {
                        ViewportCell[] cells = this.renderContext.GetCellCollection().GetCells(this.renderContext.GetCropmarksInfo().PageInfo, mtext_rect.X, this.renderContext.GetYOffset() + mtext_rect.Y, mtext_rect.Width, mtext_rect.Height);
                        ReleaseBlocks(cells);
                    }

                    // deltaWidthNew is passed as xShift and isRTL as defaultAlignment; the last
                    // two arguments are false.
                    DrawStringInternal(str, fontMetric, null, glyphIndexes, FoGlyphIndices, stringFormat,
                        endContentRectL, txm, deltaWidthNew, isRTL, rectangularClippingClipBounds,
                        false, false);

                    if (this.clipEnabled)
                    {
                        ReleaseSegments(null);
                    }
                    ReleaseBlocks(null);
                }
            }
            catch
            {
                // On any drawing failure the release pairing is still closed and the record is
                // dropped; the finally block disposes the cloned StringFormat in every case.
                if (this.clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
            finally
            {
                stringFormat.Dispose();
            }


            // When text-align bit 1 is set, the record is replayed through GDI ExtTextOut on the
            // device context's HDC. The call uses the record's reference point, options, rectangle
            // and advance array, so the DC's current position moves as GDI moves it; glyph indices
            // are passed as chars.
            if (((int)this.GetDeviceContext().GetTextAlign() & 1) > 0)//updateCPMode
            {
                further = emrSourceText.emrtext.offDx - 2 * IntSize;
                IntPtr bytesnew = new IntPtr(lpStruct.ToInt64() + further);

                PackedPoint2 reference = emrSourceText.emrtext.ptlReference;
                string cpText = FoGlyphIndices ? new string(Array.ConvertAll(glyphIndexes, g => (char)g)) : str;
                HandleLastError(GdiNative.ExtTextOut(this.GetDeviceContext().GetHdc(), reference.x, reference.y,
                    emrSourceText.emrtext.fOptions, ref emrSourceText.emrtext.rcl, cpText, cpText.Length, bytesnew));
            }
        }
        finally
        {
            // Undoes the world transform prepended at the start, including after early returns.
            if (tfaRegionScaling && gs != null)
            {
                this.GetSource().Restore(gs);
            }
        }
    }

    /// <summary>
    /// Clones GenericTypographic and adjusts the anchor for the DC text alignment. Bit 1 replaces
    /// the anchor with the current position in device coordinates. Right or center horizontal
    /// alignment and bottom vertical alignment clear isRTL. Top alignment moves the anchor down by
    /// otmMacAscent, so Y 100 with ascent 12 becomes 112. Bit 256 turns on right-to-left direction.
    /// The caller owns the returned format and must dispose it.
    /// </summary>
    [SecuritySafeCritical]
    private System.Drawing.StringFormat CreateStringFormat(string s, FontFamily2 txm, ref PointF corrPoint, 
        bool FoGlyphIndices, ref bool isRTL)
    {
        if (s == null)
            throw new Exception(StringResolver.Decode(-75906382));

        isRTL = true;
        DrawMode textAlign = this.GetDeviceContext().GetTextAlign();
        System.Drawing.StringFormat format = System.Drawing.StringFormat.GenericTypographic.Clone() as System.Drawing.StringFormat;
        if (((int)textAlign & 1) > 0)
        {
            corrPoint = ToDevicePoint(this.GetDeviceContext().GetCurrentPosition());
        }
        DrawMode alignment = textAlign & DrawMode.TA_CENTER;
        switch (alignment)
        {
            case DrawMode.TA_RIGHT:
                isRTL = false;
                break;
            case DrawMode.TA_CENTER:
                isRTL = false;
                break;
            default:
                break;
        }
        alignment = textAlign & DrawMode.TA_BASELINE;
        switch (alignment)
        {
            case 0:
                corrPoint.Y += txm.otmMacAscent;
                break;
            case DrawMode.TA_BOTTOM:
                isRTL = false;
                break;
            default:
                break;
        }
        if (((int)textAlign & 256) > 0)
        {
            format.FormatFlags |= System.Drawing.StringFormatFlags.DirectionRightToLeft;
        }
        return format;
    }

    /// <summary>
    /// Draws or records text given as a string or as glyph indices, with either a GDI+ Font or a
    /// FontSettings. Null text or format throws, and an empty glyph array draws nothing. In
    /// collecting mode only plain strings are recorded, FontSettings taking priority with a family
    /// name from StringResolver. A call with neither font draws nothing; a non-zero DC angle saves
    /// the state in the device context and restores it afterwards.
    /// </summary>
    private void DrawStringInternal(string s, System.Drawing.Font font, FontSettings doc_font, 
        ushort[] sa, bool glyphIndices, System.Drawing.StringFormat format, RectangleF endContentRectL,
        FontFamily2 metrics, float xShift, bool defaultAlignment, RectangleF rectangularClippingClipBounds, bool isAllTextVisible, bool isRTL)
    {
        
        if (!glyphIndices && s == null)
            throw new Exception(StringResolver.Decode(-75906382));
        if (glyphIndices && sa == null)
            throw new Exception(StringResolver.Decode(-75906491));
        if (format == null)
            throw new Exception(StringResolver.Decode(-75906433));

        if (glyphIndices && sa.Length == 0)
            return;

        if (!glyphIndices && this.GetDeviceContext().IsCollectingText())
        {
            if (font != null || doc_font != null)
            {
                if (doc_font != null)
                {
                    this.GetDeviceContext().GetTextCollection().AddString(s, new FontFamily(StringResolver.Decode(-75598577)), (int)doc_font.GetStyle(), doc_font.GetSize(), 
                        endContentRectL.Location, format);
                    return;
                }
                this.GetDeviceContext().GetTextCollection().AddString(s, font.FontFamily, (int)font.Style, font.SizeInPoints, 
                    endContentRectL.Location, format);
                return;
            }
        }
        
        if (font != null || doc_font != null)
        {
            Matrix matrix;
            if (this.GetDeviceContext().GetAngle() != 0)
            {
                this.GetDeviceContext().SetGraphicsState(this.GetSource().SaveState());
                matrix = new Matrix();

                // Non-default alignment rotates about the point one ascent below the anchor and
                // then moves up by the ascent, so the local point (0, ascent) lands on the anchor.
                // Default alignment rotates about the anchor itself. Both then draw at the origin.
                if (!defaultAlignment)
                {
                    PointF ltcorner = new PointF(endContentRectL.X, endContentRectL.Y + metrics.otmMacAscent);
                    matrix.Translate(endContentRectL.X, endContentRectL.Y);
                    matrix.RotateAt(this.GetDeviceContext().GetAngle(), ltcorner, MatrixOrder.Append);
                    matrix.Translate(0, -metrics.otmMacAscent, MatrixOrder.Append);

                    this.GetSource().MultiplyTransform(matrix, MatrixOrder.Prepend);

                    endContentRectL.Location = PointF.Empty;
                }
                else
                {
                    PointF lmpoint = new PointF(endContentRectL.X, endContentRectL.Y);
                    matrix.Translate(endContentRectL.X, endContentRectL.Y);
                    matrix.RotateAt(this.GetDeviceContext().GetAngle(), lmpoint, MatrixOrder.Append);
                    this.GetSource().MultiplyTransform(matrix, MatrixOrder.Prepend);

                    endContentRectL.Location = PointF.Empty;
                }
            }

            // The brush takes the DC's current brush colour and is disposed even if drawing
            // throws.
            Brush brush = new SolidBrush(this.GetDeviceContext().GetBrushColor());
            try
            {
                ((LayeredGraphics)this.GetSource()).DrawTextDescriptor(s, sa, glyphIndices, font, doc_font, brush, endContentRectL, format,
                    xShift, defaultAlignment, rectangularClippingClipBounds, isAllTextVisible, isRTL);
            }
            finally
            {
                brush.Dispose();
            }

            if (this.GetDeviceContext().GetAngle() != 0)
            {
                this.GetSource().Restore(this.GetDeviceContext().GetGraphicsState());
            }
        }
    }

    /// <summary>
    /// Unpacks a COLORREF-style int: the low byte becomes red, bits 8-15 green and bits 16-23 blue,
    /// with alpha 255 and the top byte ignored. For example, 0x00FF8000 gives R 0, G 128, B 255.
    /// </summary>
    public static Color ColorFromRgb(int colorRefRGB)
    {
        int b = colorRefRGB & 0xFF;
        int g = (colorRefRGB & 0xFF00) >> 8;
        int r = (colorRefRGB & 0xFF0000) >> 16;

        Color result = Color.FromArgb(b, g, r);
        return result;
    }
}
