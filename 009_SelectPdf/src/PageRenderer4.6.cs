/*
 * Renders content onto a GDI+ Graphics using state that the methods share: the top graphics layer
 * (font key, width, extent, transform), the stroke and fill brushes, the current point, and the
 * value in asrk that carries over between text calls. RenderPaths sets the graphics transform and
 * fills a set of integer polygons as one path. DecodeImage unpacks a bit mask into a tinted image,
 * and TintBlackPixels recolours opaque black pixels. The three text methods find the font in
 * resources, configure an ImageDrawer, draw, decode the result and append records to the static
 * Commands list and to TextRuns. Reset clears those records along with the other per-page
 * collections.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

internal sealed partial class PageRenderer4
{
    /// <summary>
    /// Fills polygons given as flat integer lists of x,y pairs, after choosing one of two
    /// transforms depending on whether asta equals 1. polygons must hold at least one list, because
    /// polygons[0] is read before the loop, and each list needs an even count of at least two. Only
    /// the pen's brush is used: the stroke brush when one is set, otherwise black.
    /// </summary>
    private void RenderPaths(Graphics graphics, List<List<int>> polygons, float scaleX, float scaleY)
    {
        Pen pen;
        if (this.GetStrokeBrush() != null)
        {
            pen = new Pen(this.GetStrokeBrush());
        }
        else
        {
            pen = new Pen(Color.Black);
        }
        // When asta differs from 1, the transform is rebuilt from scratch: pixel units and an
        // identity matrix, then a TextElement4 configured from the top layer supplies the scale
        // that is pushed onto a new TransformStack and multiplied into the graphics transform.
        bool flag = this.asta != 1f;
        if (flag)
        {
            graphics.PageUnit = GraphicsUnit.Pixel;
            // Resetting to identity here discards any transform already on the Graphics before the
            // stack's matrix is applied.
            graphics.Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
            TextElement4 element = new TextElement4();
            element.SetWidth((double)this.GetTopLayerWidth());
            bool flag2 = this.GetStrokeBrush() != null;
            if (flag2)
            {
                element.SetStrokeBrush(this.GetStrokeBrush());
            }
            else
            {
                element.SetStrokeBrush(new SolidBrush(Color.Black));
            }
            element.SetScale(this.BuildBaseTransform());
            element.SetSpacing((double)this.GetIndentWidth());
            element.SetX((double)this.GetTopLayer().OffsetX());
            AffineTransform identity = AffineTransform.Identity();
            // astd is replaced on every call, so the stack holds only the one matrix pushed below.
            this.astd = new TransformStack(this.GetTopOffset());
            this.astd.Push(identity * element.GetScale2());
            Matrix matrix = graphics.Transform.Clone();
            matrix.Multiply(this.ToSystemMatrix(this.astd.Current()));
            graphics.Transform = matrix;
            graphics.SmoothingMode = SmoothingMode.AntiAlias;
            // GDI+ prepends each transform call by default, so this scale acts on the polygon
            // coordinates first. For example, with scaleX 200, x 100 becomes 0.5 before the
            // stacked matrix applies.
            graphics.ScaleTransform(1f / scaleX, 1f / scaleY);
        }
        else
        {
            // Otherwise the translation uses the pivot's x (M31) plus astf * asss. A vertical
            // shift of assg.OffsetY times the layer width is added only when the top transform's
            // M32 differs from the pivot's M32.
            AffineTransform transform = this.GetTopTransform();
            double offsetY = transform.M32();
            AffineTransform pivot = this.GetTopPivot();
            bool sameOffset = offsetY == pivot.M32();
            if (sameOffset)
            {
                graphics.TranslateTransform((float)pivot.M31() + this.astf * this.asss, 0f);
            }
            else
            {
                graphics.TranslateTransform((float)pivot.M31() + this.astf * this.asss, this.assg.OffsetY * this.GetTopLayerWidth());
            }
            transform = this.GetTopTransform();
            // When both diagonal entries are zero the matrix only swaps axes, so the scale is
            // taken from the off-diagonal entries M12 and M21 instead. In both cases each factor
            // is multiplied by the top layer width.
            bool swapped = transform.M11() == 0.0 && transform.M22() == 0.0;
            if (swapped)
            {
                float sx = (float)(transform.M12() * (double)this.GetTopLayerWidth());
                graphics.ScaleTransform(sx, (float)(transform.M21() * (double)this.GetTopLayerWidth()));
            }
            else
            {
                float sx2 = (float)(transform.M11() * (double)this.GetTopLayerWidth());
                graphics.ScaleTransform(sx2, (float)(transform.M22() * (double)this.GetTopLayerWidth()));
            }
            // These two calls act on points in reverse order: y is first shifted by -scaleY and
            // then scaled by -1/scaleY, giving 1 - y/scaleY. With scaleY 100, y 0 maps to 1 and y
            // 100 maps to 0, so polygon space becomes a unit square with y flipped, and x becomes
            // x/scaleX.
            graphics.ScaleTransform(1f / scaleX, -1f / scaleY);
            graphics.TranslateTransform(0f, -scaleY);
        }
        List<int> list = polygons[0];
        List<GraphicsPath> list2 = new List<GraphicsPath>();
        // Each polygon is built as one closed subpath in astl and converted to a GraphicsPath with
        // an identity transform. astl is then replaced so the next polygon starts from an empty
        // collection.
        for (int j = 0; j < polygons.Count; j++)
        {
            List<int> list3 = polygons[j];
            this.MoveTo((float)list3[0], (float)list3[1]);
            this.AddLineTo((float)list3[0], (float)list3[1]);
            for (int k = 2; k < list3.Count; k += 2)
            {
                this.AddLineTo((float)list3[k], (float)list3[k + 1]);
            }
            this.CloseSubpath();
            list2.Add(this.BuildGraphicsPath(this.astl, new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0)));
            this.astl = new ShapeCollection3();
        }
        // All subpaths are combined without connecting them and filled in one call. A new
        // GraphicsPath fills with the alternate rule, so an area covered by two polygons is left
        // unfilled.
        GraphicsPath graphicsPath = new GraphicsPath();
        for (int l = 0; l < list2.Count; l++)
        {
            graphicsPath.AddPath(list2[l], false);
        }
        graphics.FillPath(pen.Brush, graphicsPath);
        graphicsPath.Dispose();
        for (int m = 0; m < list2.Count; m++)
        {
            list2[m].Dispose();
        }
        pen.Dispose();
    }

    /// <summary>
    /// Sets assk to true when the resource named by a[0], with one decoded substring removed, is an
    /// ObjectWrapper2 whose context array contains a PdfName equal to a second decoded value.
    /// Entries that are not names are skipped, and assk is never set back to false here.
    /// </summary>
    private void ApplyFlag(string[] a)
    {
        bool flag = this.resources.Contains(a[0].Replace(StringResolver.Decode(-75671065), string.Empty))
            && this.resources[a[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is ObjectWrapper2;
        if (flag)
        {
            foreach (PdfObject2 item in (this.resources[a[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as ObjectWrapper2).Context() as ObjectArray2)
            {
                if (!(item is PdfName))
                {
                    continue;
                }
                bool flag2 = (item as PdfName).GetName() == StringResolver.Decode(-75517950);
                if (flag2)
                {
                    this.assk = true;
                }
            }
        }
    }

    /// <summary>
    /// Unpacks a bit mask from the decoder's stream into a 32-bit ARGB bitmap, then returns it
    /// re-read as a PNG image. Rows are counted by GetXResolution and columns by GetYResolution, so
    /// the bitmap is GetYResolution wide and GetXResolution tall. Any exception during decoding
    /// returns null.
    /// </summary>
    private Image DecodeImage(FaxImageDecoder a)
    {
        Image result;
        try
        {
            byte[] array = a.currentStream.ToArray();
            byte[] array2 = array;
            Color color;
            bool flag2 = this.GetStrokeBrush() == null;
            if (flag2)
            {
                color = new Pen(Brushes.Black).Color;
            }
            else
            {
                color = new Pen(this.GetStrokeBrush()).Color;
            }
            // Packs the tint into one ARGB integer. Opaque black gives 0xFF000000, which is
            // negative as an int and is unpacked again by Color.FromArgb below.
            int num = color.A << 24 | color.R << 16 | color.G << 8 | color.B;
            // num2 is the number of bits per sample, num5 is the mask for one sample (1 for one
            // bit), num3 is the bit offset inside the current byte and num4 is the byte index.
            // num6 equals num2, so with one bit per sample only the bit-unpacking branch runs.
            int num2 = 1;
            int num3 = 0;
            int num4 = 0;
            int num5 = (1 << num2) - 1;
            int num6 = num2;
            int num7 = 0;
            int num8 = 0;
            ObjectArray2 values = a.GetValueArray();
            bool flag10 = values != null;
            if (flag10)
            {
                // The sample value that receives the tint comes from the first entry of the
                // decoder's value array, or is 0 when the array is null.
                num8 = (values[0] as NumericValue).IntValue();
            }
            List<int> list = new List<int>();
            for (int i = 0; i < (int)a.GetXResolution(); i++)
            {
                for (int j = 0; j < (int)a.GetYResolution(); j++)
                {
                    bool flag11 = num6 == 8;
                    if (flag11)
                    {
                        num7 = (int)array2[num4++];
                    }
                    bool flag12 = num6 == 16;
                    if (flag12)
                    {
                        num7 = (int)(array2[num4++] << 8 | array2[num4++]);
                    }
                    else
                    {
                        // Reads each sample most-significant bit first: at offset 0 the byte is
                        // shifted right by 7 and masked, at offset 7 by 0. After eight samples the
                        // offset wraps to 0 and the byte index advances.
                        int num9 = (int)(array2[num4] >> 8 - num3 - num2 & num5);
                        num3 += num2;
                        bool flag13 = num3 == 8;
                        if (flag13)
                        {
                            num4++;
                            num3 = 0;
                        }
                        num7 = num9;
                    }
                    // A matching sample becomes the tint colour. Any other sample is stored as its
                    // raw value, 0 or 1, which Color.FromArgb reads as a pixel with alpha 0.
                    bool flag15 = num8 == num7;
                    if (flag15)
                    {
                        list.Add(num);
                    }
                    else
                    {
                        list.Add(num7);
                    }
                }
                // Each row starts on a fresh byte, so the unread bits left in a partly used byte
                // are skipped. For example, a row of 10 samples uses 2 bytes, and the last 6 bits
                // of the second byte are ignored.
                bool flag16 = num3 != 0;
                if (flag16)
                {
                    num4++;
                    num3 = 0;
                }
            }
            int[] array3 = list.ToArray();
            Bitmap bitmap = new Bitmap((int)a.GetYResolution(), (int)a.GetXResolution(), System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            System.Drawing.Imaging.BitmapData bitmapdata = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            // The buffer follows the locked stride rather than width * 4, because GDI+ may pad
            // each row. Pixel k goes to row k / width and column k % width.
            byte[] array4 = new byte[bitmapdata.Stride * bitmap.Height];
            for (int k = 0; k < array3.Length; k++)
            {
                Color color2 = Color.FromArgb(array3[k]);
                int num10 = k % (int)a.GetYResolution();
                int num11 = k / (int)a.GetYResolution();
                // Format32bppArgb stores each pixel in memory as blue, green, red, alpha, so the
                // bytes are written in that order.
                array4[bitmapdata.Stride * num11 + 4 * num10] = color2.B;
                array4[bitmapdata.Stride * num11 + 4 * num10 + 1] = color2.G;
                array4[bitmapdata.Stride * num11 + 4 * num10 + 2] = color2.R;
                array4[bitmapdata.Stride * num11 + 4 * num10 + 3] = color2.A;
            }
            Marshal.Copy(array4, 0, bitmapdata.Scan0, array4.Length);
            bitmap.UnlockBits(bitmapdata);
            // The PNG stream is kept in astk rather than disposed, because an Image created by
            // Image.FromStream needs its stream to stay open for the image's lifetime.
            this.astk = new MemoryStream();
            bitmap.Save(this.astk, System.Drawing.Imaging.ImageFormat.Png);
            bitmap.Dispose();
            result = Image.FromStream(this.astk);
        }
        catch
        {
            result = null as Image;
        }
        return result;
    }

    /// <summary>
    /// Replaces every pixel that is exactly opaque black with the stroke colour, or with the fill
    /// colour when there is no stroke brush. The bitmap is edited in place and the same instance is
    /// returned; with neither brush set it is returned untouched. The test compares the full ARGB
    /// value, so black pixels that are not fully opaque are left as they are.
    /// </summary>
    private Image TintBlackPixels(Image a)
    {
        Bitmap bitmap = a as Bitmap;
        bool flag7 = this.GetStrokeBrush() != null || this.GetFillBrush() != null;
        if (flag7)
        {
            int height = bitmap.Height;
            int width = bitmap.Width;
            Color color = default(Color);
            bool flag10 = this.GetStrokeBrush() != null;
            if (flag10)
            {
                color = new Pen(this.GetStrokeBrush()).Color;
            }
            else
            {
                bool flag12 = this.GetFillBrush() != null;
                if (flag12)
                {
                    color = new Pen(this.GetFillBrush()).Color;
                }
            }
            for (int i = 0; i < height; i++)
            {
                for (int j = 0; j < width; j++)
                {
                    Color pixel = bitmap.GetPixel(j, i);
                    bool flag15 = pixel.ToArgb() == Color.Black.ToArgb();
                    if (flag15)
                    {
                        bool flag17 = this.GetStrokeBrush() != null;
                        if (flag17)
                        {
                            bitmap.SetPixel(j, i, color);
                        }
                        else
                        {
                            bool flag20 = this.GetFillBrush() != null;
                            if (flag20)
                            {
                                bitmap.SetPixel(j, i, color);
                            }
                        }
                    }
                }
            }
        }
        return bitmap;
    }

    /// <summary>
    /// Returns the size of a Font built from the top layer's embedded font. It uses the absolute
    /// value of the top layer width, because the Font constructor rejects sizes of zero or less: a
    /// width of -12 gives 12, while a width of 0 makes the constructor throw. The font is disposed
    /// before returning.
    /// </summary>
    private float MeasureFontSize()
    {
        EmbeddedFont2 embeddedFont = this.resources[this.GetTopLayerText()] as EmbeddedFont2;
        float result = 0f;
        bool flag = this.GetTopLayerWidth() < 0f;
        Font font;
        if (flag)
        {
            font = new Font(ImageDrawer.agum(embeddedFont.GetFontName()), -this.GetTopLayerWidth(), embeddedFont.GetFontStyle());
        }
        else
        {
            font = new Font(ImageDrawer.agum(embeddedFont.GetFontName()), this.GetTopLayerWidth(), embeddedFont.GetFontStyle());
        }
        result = font.Size;
        font.Dispose();
        return result;
    }

    /// <summary>
    /// Clears the per-page state so the instance can render again. Resources, assp and the cache's
    /// children are released or cleared only when this renderer is not nested, and assp is kept
    /// when keepElements is true. EmbeddedFont2.arid is static, so clearing it affects every
    /// renderer. asra is disposed, but the field keeps its reference.
    /// </summary>
    internal void Reset(bool keepElements)
    {
        bool flag = this.TextRuns.Count > 0;
        if (flag)
        {
            this.TextRuns.Clear();
        }
        bool flag2 = this.assl.Count > 0;
        if (flag2)
        {
            this.assl.Clear();
        }
        bool flag3 = !this.IsNested;
        if (flag3)
        {
            bool flag4 = this.resources != null;
            if (flag4)
            {
                this.resources.Release();
            }
            bool flag5 = this.assp.Count > 0 && !keepElements;
            if (flag5)
            {
                this.assp.Clear();
            }
            bool flag6 = this.cache != null && this.cache.GetChildren().Count > 0;
            if (flag6)
            {
                this.cache.GetChildren().Clear();
            }
        }
        bool flag7 = this.pendingPaths.Count > 0;
        if (flag7)
        {
            this.pendingPaths.Clear();
        }
        bool flag8 = this.asrd.Count > 0;
        if (flag8)
        {
            this.asrd.Clear();
        }
        bool flag9 = EmbeddedFont2.arid != null;
        if (flag9)
        {
            EmbeddedFont2.arid.Clear();
        }
        bool flag10 = this.assd.Count > 0;
        if (flag10)
        {
            this.assd.Clear();
        }
        bool flag11 = this.assf.Count > 0;
        if (flag11)
        {
            this.assf.Clear();
        }
        bool flag12 = this.assm != null;
        if (flag12)
        {
            this.assm.Clear5();
        }
        bool flag13 = this.GraphicsStack.Count > 0;
        if (flag13)
        {
            this.GraphicsStack.Clear();
        }
        bool flag14 = this.asrg.Count > 0;
        if (flag14)
        {
            this.asrg.Clear();
        }
        bool flag15 = this.asra != null;
        if (flag15)
        {
            this.asra.Dispose();
        }
    }

    /// <summary>
    /// Returns astt, which the text methods pass to the drawer through agug after the font size.
    /// </summary>
    private float GetLineWidth()
    {
        return this.astt;
    }

    private void SetLineWidth(float a)
    {
        this.astt = a;
    }

    /// <summary>
    /// Returns astu, which is kept separate from the top layer width and which the text methods
    /// pass to the drawer through aguf.
    /// </summary>
    private float GetFontSize()
    {
        return this.astu;
    }

    private void SetFontSize(float a)
    {
        this.astu = a;
    }

    /// <summary>
    /// Draws one text run at the current point using the top layer's embedded font and records it.
    /// Nothing happens when resources has no entry under the top layer's font key. The run is drawn
    /// a quarter of the layer extent above the current y, and the call ends with AdvanceLine.
    /// </summary>
    private void AddTextLine(string[] a, string c)
    {
        string text = string.Join(string.Empty, a);
        bool flag = this.resources.Contains(this.GetTopLayerText());
        if (flag)
        {
            EmbeddedFont2 font = this.resources[this.GetTopLayerText()] as EmbeddedFont2;
            font.SetCidMode(this.resources.AllSameKind());
            // The font's size is written only when it differs from the top layer width. Both the
            // size and the CID mode are set before the operand is parsed.
            bool flag2 = font.GetFontSize() != this.GetTopLayerWidth();
            if (flag2)
            {
                font.SetFontSize(this.GetTopLayerWidth());
            }
            text = font.ParseTextOperand(text, this.resources.AllSameKind());
            ImageDrawer drawer = new ImageDrawer(text);
            drawer.agua(font.GetFontName());
            drawer.agua(font.GetFontStyle());
            drawer.agua(this.GetTopLayerWidth());
            drawer.aguh(this.asri);
            drawer.agua(font.GetFont());
            drawer.agug(font.GetBaseFontName());
            drawer.agsq = font.GetGlyphIndexMap();
            drawer.agsw = font.GetCodeToNameMap();
            drawer.agrq = font.GetNameToCodeMap();
            drawer.aguh(text);
            // When a stroke brush is set it is read as a SolidBrush and its colour is used. An
            // empty colour falls back to black.
            bool flag4 = this.GetStrokeBrush() != null;
            Color color;
            if (flag4)
            {
                color = (this.GetStrokeBrush() as SolidBrush).Color;
            }
            else
            {
                color = Color.Empty;
            }
            bool flag8 = color != Color.Empty;
            if (flag8)
            {
                drawer.agua(color);
            }
            else
            {
                drawer.agua(Color.Black);
            }
            drawer.aguf(this.GetFontSize());
            drawer.agug(this.GetLineWidth());
            // A pending new line is consumed here by setting PendingNewLine to false.
            bool flag12 = this.PendingNewLine;
            if (flag12)
            {
                this.PendingNewLine = !this.PendingNewLine;
            }
            // When asro is set, this run starts a new line: the flag is cleared and the current
            // point jumps to the cursor position. Otherwise the point moves right by asrk, the
            // value the previous draw returned, so consecutive runs sit end to end. For example, a
            // previous asrk of 30 at x 100 places this run at x 130.
            bool flag13 = this.asro;
            if (flag13)
            {
                this.asro = !this.asro;
                this.CurrentPoint = this.GetCursorPosition();
                this.asrk = drawer.agua(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y + -this.GetTopLayerExtent() / 4f));
            }
            else
            {
                this.CurrentPoint = new PointF(this.CurrentPoint.X + this.asrk, this.CurrentPoint.Y);
                this.asrk = drawer.agua(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y + -this.GetTopLayerExtent() / 4f));
            }
            string decoded = drawer.agrw;
            // Unless font.arhs is set, the drawn text is decoded before it is recorded: through
            // the code-to-name map when that map has entries, otherwise through ResolveEscapes
            // when the string map has entries. With neither, the drawer's text is recorded
            // unchanged.
            bool flag16 = !font.arhs;
            if (flag16)
            {
                bool flag18 = font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0;
                if (flag18)
                {
                    decoded = font.DecodeWithMap(decoded);
                }
                else
                {
                    bool flag20 = font.GetStringMap() != null && font.GetStringMap().Count > 0;
                    if (flag20)
                    {
                        decoded = font.ResolveEscapes(decoded);
                    }
                }
            }
            this.asqr = this.GetGraphics().Transform;
            this.TextOrigin = new PointF(this.GetCursorPosition().X, this.CurrentPoint.Y);
            this.MeasureFontSize();
            // The recorded run sits at y plus extent minus width; with extent 12 and width 10 it
            // is 2 below the current y. Commands is static, so runs from every renderer instance
            // collect in the same list.
            TextRun item = new TextRun(this.asqr, decoded, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y + (this.GetTopLayerExtent() - this.GetTopLayerWidth())), this.asrk, this.GetTopLayerWidth(), drawer.agrv);
            PageRenderer4.Commands.Add(item);
            // Text that contains either marker string, or that is an adjustment token, is also
            // recorded as a TextPlacement in TextRuns.
            bool flag22 = decoded.Contains(StringResolver.Decode(-75586000)) || decoded.Contains(StringResolver.Decode(-75666535)) || this.IsAdjustmentToken(decoded);
            if (flag22)
            {
                this.asqr = this.GetGraphics().Transform;
                this.TextOrigin = new PointF(this.GetCursorPosition().X, this.CurrentPoint.Y);
                this.MeasureFontSize();
                RegexOptions options = RegexOptions.IgnoreCase | RegexOptions.Compiled;
                Regex regex = new Regex(StringResolver.Decode(-75585595), options);
                string text2 = string.Empty;
                // Only the last regex match is kept, because each iteration overwrites text2. With
                // no match, text2 stays empty.
                foreach (object obj in regex.Matches(decoded))
                {
                    Match match = (Match)obj;
                    text2 = match.Value;
                }
                // When the drawer's undecoded output is an adjustment token, the placement text
                // becomes a fixed prefix followed by the decoded text, replacing any regex match.
                bool flag27 = this.IsAdjustmentToken(drawer.agrw);
                if (flag27)
                {
                    text2 = StringResolver.Decode(-75585539) + decoded;
                }
                TextPlacement item2 = new TextPlacement(this.asqr, text2, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y + (this.GetTopLayerExtent() - this.GetTopLayerWidth())), this.asrk, this.GetTopLayerWidth());
                this.TextRuns.Add(item2);
            }
            this.AdvanceLine();
        }
    }

    /// <summary>
    /// Works like AddTextLine, except that a negative top layer width is first made positive
    /// through SetTopLayerOffset and asry is set, which reaches the drawer as agsn. asry stays true
    /// after this call. The drawer receives no code maps, runs are drawn and recorded at the
    /// current y minus the layer width, and the line is not advanced afterwards.
    /// </summary>
    private void AddReversedTextLine(string[] a, string c)
    {
        string text = string.Join(string.Empty, a);
        bool flag = this.GetTopLayerWidth() < 0f;
        if (flag)
        {
            this.SetTopLayerOffset(-this.GetTopLayerWidth());
            this.asry = true;
        }
        bool flag3 = this.resources.Contains(this.GetTopLayerText());
        if (flag3)
        {
            EmbeddedFont2 font = this.resources[this.GetTopLayerText()] as EmbeddedFont2;
            font.SetCidMode(this.resources.AllSameKind());
            bool flag4 = font.GetFontSize() != this.GetTopLayerWidth();
            if (flag4)
            {
                font.SetFontSize(this.GetTopLayerWidth());
            }
            text = font.ParseTextOperand(text, this.resources.AllSameKind());
            ImageDrawer drawer = new ImageDrawer(text);
            drawer.agua(font.GetFontName());
            drawer.agua(font.GetFontStyle());
            drawer.agua(this.GetTopLayerWidth());
            drawer.aguh(this.asri);
            drawer.agua(font.GetFont());
            drawer.agug(font.GetBaseFontName());
            drawer.agsq = font.GetGlyphIndexMap();
            drawer.agsn = this.asry;
            bool flag6 = this.GetStrokeBrush() != null;
            Color color;
            if (flag6)
            {
                color = (this.GetStrokeBrush() as SolidBrush).Color;
            }
            else
            {
                color = Color.Empty;
            }
            bool flag10 = color != Color.Empty;
            if (flag10)
            {
                drawer.agua(color);
            }
            else
            {
                drawer.agua(Color.Black);
            }
            drawer.aguf(this.GetFontSize());
            drawer.agug(this.GetLineWidth());
            bool flag14 = this.PendingNewLine;
            if (flag14)
            {
                this.PendingNewLine = !this.PendingNewLine;
            }
            bool flag15 = this.asro;
            // Positions the run the same way as AddTextLine: asro starts a fresh line at the
            // cursor, otherwise x advances by the previous asrk.
            if (flag15)
            {
                this.asro = !this.asro;
                this.CurrentPoint = this.GetCursorPosition();
                this.asrk = drawer.agua(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()));
            }
            else
            {
                this.CurrentPoint = new PointF(this.CurrentPoint.X + this.asrk, this.CurrentPoint.Y);
                this.asrk = drawer.agua(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()));
            }
            string decoded = drawer.agrw;
            bool flag18 = !font.arhs;
            if (flag18)
            {
                bool flag20 = font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0;
                if (flag20)
                {
                    decoded = font.DecodeWithMap(decoded);
                }
                else
                {
                    bool flag22 = font.GetStringMap() != null && font.GetStringMap().Count > 0;
                    if (flag22)
                    {
                        decoded = font.ResolveEscapes(decoded);
                    }
                }
            }
            this.asqr = this.GetGraphics().Transform;
            this.TextOrigin = new PointF(this.GetCursorPosition().X, this.CurrentPoint.Y);
            this.MeasureFontSize();
            TextRun item = new TextRun(this.asqr, decoded, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), this.asrk, this.GetTopLayerWidth(), drawer.agrv);
            PageRenderer4.Commands.Add(item);
            bool flag24 = decoded.Contains(StringResolver.Decode(-75586000)) || decoded.Contains(StringResolver.Decode(-75666535)) || this.IsAdjustmentToken(decoded);
            if (flag24)
            {
                this.asqr = this.GetGraphics().Transform;
                this.TextOrigin = new PointF(this.GetCursorPosition().X, this.CurrentPoint.Y);
                this.MeasureFontSize();
                RegexOptions options = RegexOptions.IgnoreCase | RegexOptions.Compiled;
                Regex regex = new Regex(StringResolver.Decode(-75585595), options);
                string text2 = string.Empty;
                foreach (object obj in regex.Matches(decoded))
                {
                    Match match = (Match)obj;
                    text2 = match.Value;
                }
                bool flag27 = this.IsAdjustmentToken(drawer.agrw);
                if (flag27)
                {
                    text2 = StringResolver.Decode(-75585539) + decoded;
                }
                TextPlacement item2 = new TextPlacement(this.asqr, text2, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), this.asrk, this.GetTopLayerWidth());
                this.TextRuns.Add(item2);
            }
        }
    }

    /// <summary>
    /// Works like AddTextLine, except that the operand is split into parts by font.arkk and drawn
    /// through the drawer overload that takes those parts and a null list, and no AdvanceLine
    /// follows. The y used depends on whether the current y plus extent minus width is zero.
    /// </summary>
    private void AddWrappedTextLine(string[] a, string c)
    {
        string text = string.Join(string.Empty, a);
        bool flag = this.resources.Contains(this.GetTopLayerText());
        if (flag)
        {
            EmbeddedFont2 font = this.resources[this.GetTopLayerText()] as EmbeddedFont2;
            font.SetCidMode(this.resources.AllSameKind());
            bool flag2 = font.GetFontSize() != this.GetTopLayerWidth();
            if (flag2)
            {
                font.SetFontSize(this.GetTopLayerWidth());
            }
            List<float> list = null;
            List<string> parts = font.arkk(text, this.resources.AllSameKind());
            ImageDrawer drawer = new ImageDrawer(text);
            drawer.agua(font.GetFontName());
            drawer.agua(font.GetFontStyle());
            drawer.agua(this.GetTopLayerWidth());
            drawer.aguh(this.asri);
            drawer.agua(font.GetFont());
            drawer.agug(font.GetBaseFontName());
            drawer.agsq = font.GetGlyphIndexMap();
            drawer.agsw = font.GetCodeToNameMap();
            drawer.agrq = font.GetNameToCodeMap();
            bool flag4 = this.GetStrokeBrush() != null;
            Color color;
            if (flag4)
            {
                color = (this.GetStrokeBrush() as SolidBrush).Color;
            }
            else
            {
                color = Color.Empty;
            }
            bool flag8 = color != Color.Empty;
            if (flag8)
            {
                drawer.agua(color);
            }
            else
            {
                drawer.agua(Color.Black);
            }
            drawer.aguf(this.GetFontSize());
            drawer.agug(this.GetLineWidth());
            bool flag12 = this.PendingNewLine;
            if (flag12)
            {
                this.PendingNewLine = !this.PendingNewLine;
            }
            bool flag13 = this.asro;
            if (flag13)
            {
                this.asro = !this.asro;
                this.CurrentPoint = this.GetCursorPosition();
                this.asrk = drawer.agua(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), parts, list);
            }
            else
            {
                this.CurrentPoint = new PointF(this.CurrentPoint.X + this.asrk, this.CurrentPoint.Y);
                this.asrk = drawer.agua(this.GetGraphics(), new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), parts, list);
            }
            string decoded = drawer.agrw;
            bool flag16 = !font.arhs;
            if (flag16)
            {
                bool flag18 = font.GetCodeToNameMap() != null && font.GetCodeToNameMap().Count > 0;
                if (flag18)
                {
                    decoded = font.DecodeWithMap(decoded);
                }
                else
                {
                    bool flag20 = font.GetStringMap() != null && font.GetStringMap().Count > 0;
                    if (flag20)
                    {
                        decoded = font.ResolveEscapes(decoded);
                    }
                }
            }
            this.asqr = this.GetGraphics().Transform;
            this.TextOrigin = new PointF(this.GetCursorPosition().X, this.CurrentPoint.Y);
            this.MeasureFontSize();
            bool flag23 = drawer.agrv == null;
            if (flag23)
            {
                drawer.agub(drawer.agua());
                new Font(EmbeddedFont2.StripStyleWords(drawer.agua()), drawer.ague(), drawer.agud()).Dispose();
            }
            TextRun item;
            // When y + extent - width is not zero, the run is placed at y - width; when it is
            // zero, the current y is used as is. For example, y -2, extent 12 and width 10 sum to
            // 0, so the run stays at y -2.
            if (this.CurrentPoint.Y + (this.GetTopLayerExtent() - this.GetTopLayerWidth()) != 0f)
            {
                // When the drawer has no font, one is built from the drawer's name with style
                // words stripped, using ague as its size and agud as its style, and is attached to
                // the run.
                bool flag25 = drawer.agrv == null;
                if (flag25)
                {
                    drawer.agub(drawer.agua());
                    Font agrv = new Font(EmbeddedFont2.StripStyleWords(drawer.agua()), drawer.ague(), drawer.agud());
                    item = new TextRun(this.asqr, decoded, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), this.asrk, this.GetTopLayerWidth(), agrv);
                }
                else
                {
                    item = new TextRun(this.asqr, decoded, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), this.asrk, this.GetTopLayerWidth(), drawer.agrv);
                }
            }
            else
            {
                item = new TextRun(this.asqr, decoded, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y), this.asrk, this.GetTopLayerWidth(), drawer.agrv);
            }
            PageRenderer4.Commands.Add(item);
            bool flag32 = decoded.Contains(StringResolver.Decode(-75586000)) || decoded.Contains(StringResolver.Decode(-75666535)) || this.IsAdjustmentToken(decoded);
            if (flag32)
            {
                this.GetTopLayerExtent();
                this.asqr = this.GetGraphics().Transform;
                this.TextOrigin = new PointF(this.GetCursorPosition().X, this.CurrentPoint.Y);
                this.MeasureFontSize();
                RegexOptions options = RegexOptions.IgnoreCase | RegexOptions.Compiled;
                Regex regex = new Regex(StringResolver.Decode(-75585595), options);
                string text2 = string.Empty;
                foreach (object obj in regex.Matches(decoded))
                {
                    Match match = (Match)obj;
                    text2 = match.Value;
                }
                bool flag37 = this.IsAdjustmentToken(drawer.agrw);
                if (flag37)
                {
                    text2 = StringResolver.Decode(-75585539) + decoded;
                }
                TextPlacement item2;
                // The placement uses the same zero test as the run above, so both records share
                // one y.
                if (this.CurrentPoint.Y + (this.GetTopLayerExtent() - this.GetTopLayerWidth()) != 0f)
                {
                    item2 = new TextPlacement(this.asqr, text2, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y - this.GetTopLayerWidth()), this.asrk, this.GetTopLayerWidth());
                }
                else
                {
                    item2 = new TextPlacement(this.asqr, text2, new PointF(this.CurrentPoint.X, this.CurrentPoint.Y), this.asrk, this.GetTopLayerWidth());
                }
                this.TextRuns.Add(item2);
            }
        }
    }
}
