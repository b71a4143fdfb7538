/*
 * Decodes a JPEG 2000 stream into a System.Drawing bitmap. RenderBitmap may first skip a chunk
 * wrapper, then parses the main header and chains the decoding stages (filters, context, writer,
 * node factory, inverse colour conversion) so that the last stage yields component samples per
 * tile. It walks each tile row by row, turns the samples into 8-bit values, packs them as
 * blue-green-red bytes (CMYK is converted to RGB first) and copies each row into the bitmap.
 * BuildTagMap builds the option table that every stage reads, with stage defaults first and the
 * caller's rows last.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

/// <summary>
/// Decodes JPEG 2000 streams into bitmaps.
/// </summary>
internal sealed class ImageDecoder2
{
    /// <summary>
    /// Four strings per row. BuildTagMap uses only column 0 as the name and column 3 as the value,
    /// so columns 1 and 2 are never read there, and rows with a null fourth entry pass a null
    /// value.
    /// </summary>
    private string[][] defaultParameters
        = new string[][]
      {
         new string[]{StringResolver.Decode(-75685864),StringResolver.Decode(-75527493),string.Empty,StringResolver.Decode(-75634077)},
         new string[]{StringResolver.Decode(-75685849),StringResolver.Decode(-75527493),string.Empty,StringResolver.Decode(-75634077)},
         new string[]{StringResolver.Decode(-75730535),StringResolver.Decode(-75527493),string.Empty,StringResolver.Decode(-75527226)},
         new string[]{StringResolver.Decode(-75565497),string.Empty,StringResolver.Decode(-75616502),null},
         new string[]{StringResolver.Decode(-75516926),string.Empty,StringResolver.Decode(-75665965),null},
         new string[]{StringResolver.Decode(-75685012),string.Empty,string.Empty,null},
         new string[]{StringResolver.Decode(-75685638),string.Empty,StringResolver.Decode(-75665965),null},
         new string[]{StringResolver.Decode(-75516800),string.Empty,StringResolver.Decode(-75665965),StringResolver.Decode(-75565485)},
         new string[]{StringResolver.Decode(-75516769),string.Empty,StringResolver.Decode(-75665965),StringResolver.Decode(-75565485)},
         new string[]{StringResolver.Decode(-75516682),null,StringResolver.Decode(-75565464),StringResolver.Decode(-75527226)},
         new string[]{StringResolver.Decode(-75516760),string.Empty,string.Empty,StringResolver.Decode(-75565485)},
         new string[]{StringResolver.Decode(-75516741),string.Empty,string.Empty,StringResolver.Decode(-75565485)},
         new string[]{StringResolver.Decode(-75615384),string.Empty,string.Empty,StringResolver.Decode(-75565485)},
         new string[]{StringResolver.Decode(-75516697),null,string.Empty,StringResolver.Decode(-75634077)},
         new string[]{StringResolver.Decode(-75565467),null,string.Empty,StringResolver.Decode(-75634077)},
         new string[]{StringResolver.Decode(-75565432),null,string.Empty,StringResolver.Decode(-75527226)},
         new string[]{StringResolver.Decode(-75565450),null,string.Empty,StringResolver.Decode(-75634077)},
         new string[]{StringResolver.Decode(-75565566),null,string.Empty,StringResolver.Decode(-75634077)},
         new string[]{StringResolver.Decode(-75565549),null,string.Empty,StringResolver.Decode(-75634077)},
         new string[]{string.Empty,null,string.Empty,StringResolver.Decode(-75634077)}
      };

    /// <summary>
    /// Decode jpeg2000 codec.
    /// </summary>
    /// <param name="stream">Stream with codec.</param>
    internal Image RenderBitmap(Stream stream)
    {
        // Both buffer sizes are 256 KiB (262144 bytes), and Int32.MaxValue is passed as the last
        // limit.
        BufferedStreamReader reader = new BufferedStreamReader(stream, 262144, 262144, Int32.MaxValue);
        ByteWriter options = new ByteWriter(BuildTagMap(defaultParameters));
        ChunkReader chunks = new ChunkReader(reader);
        chunks.Parse();
        // Only a valid wrapper moves the reading start to the first chunk offset; otherwise
        // decoding starts where the stream already is.
        if(chunks.isValid)
        {
            reader.SetStartOffset(chunks.GetFirstOffset());
        }
        ContextState state = new ContextState();
        // Header decoding
        SectionParser header = new SectionParser(reader, options, state);
        // Number of components
        int cc = header.GetSymbolCount();
        state.Statistics.Reset();
        ParameterSet2 tables = header.GetTables();
        // Blind components
        int[] blind = new int[cc];
        for(int c = 0;c < cc;c++)
        {
            // One offset per component, handed to the header reader below together with the
            // tables.
            blind[c] = header.GetOffset(c);
        }
        // The order matters: each stage is built from the one before it, ending with the colour
        // conversion stage that the loop reads from.
        FilterSet filters = FilterSet.Create(reader, header, options, tables, false, state);
        // Image and colorspace decoding
        ContextBase context = header.CreateEncoder(filters, options);
        NodeDecorator writer = header.CreateWriter(context, options, tables);
        NodeFactory factory = NodeFactory.Create(header.CreateReader(writer, blind, tables), tables);
        int level = filters.GetResolutionLevel();
        // The factory is limited to the resolution level taken from the filters.
        factory.SetLimit(level);
        ITransform decoder = new ColorConversionFilter(new ImageDecoder3(factory, 0), tables, blind, options);
        // Compute the result image
        int d = decoder.GetComponentCount();
        // Bytes per pixel in the row buffer: one-component images are widened to three equal
        // bytes, so only four components use four.
        int pf = (d == 4) ? 4 : 3;
        PixelFormat format;
        switch (d)
        {
            case 1:
                format = PixelFormat.Format24bppRgb;
                break;
            case 3:
                format = PixelFormat.Format24bppRgb;
                break;
            case 4:
                format = PixelFormat.Format32bppArgb;
                break;
            default:
                // Unknown img type!
                throw new ApplicationException(StringResolver.Decode(-75565530) + d + StringResolver.Decode(-75565113));
        }
        // Bitmap width and height come from the decoder's Right and Bottom.
        Bitmap bitmap = new Bitmap(decoder.Right(), decoder.Bottom(), format);
        try
        {
        decoder.Right();
        // Decoding of tiles
        IntPoint tiles = decoder.SetPoint(null);
        // Tiles are visited row-major, so tileIndex follows the same order as the nested loops.
        int tileIndex = 0;

        for (int ty = 0; ty < tiles.Y; ty++)
        {
            for (int tx = 0; tx < tiles.X; tx++)
            {
                // Set current tile
                decoder.SetPrimaryOffsetAt(tx, ty);
                int h = decoder.GetSecondValueAt(tileIndex, 0);
                int w = decoder.GetFirstValueAt(tileIndex, 0);
                // Upper left coordinates of the tile.
                int xul = decoder.GetSecondaryLimitFor(0) - (int)Math.Ceiling((double)decoder.Index() / decoder.GetFirstValueFor(0));
                int yul = decoder.GetOriginFor(0) - (int)Math.Ceiling((double)decoder.Position() / decoder.GetSecondValueFor(0));
                IntMatrix[] row = new IntMatrix[d];
                // Int data of the current row
                int[] coff = new int[d];
                int[] mask = new int[d];
                int[] shift = new int[d];
                for (int c = 0; c < d; c++)
                {
                    row[c] = new IntMatrix();
                    // Subtraction binds tighter than the shift, so this is 2^(b-1): for an 8-bit
                    // component, 1 << 7 = 128, added to recentre signed samples.
                    coff[c] = 1 << decoder.ComputeLimit(c) - 1;
                    // All-ones mask for b bits, e.g. 255 for 8 bits, used as the clamp ceiling.
                    mask[c] = (1 << decoder.ComputeLimit(c)) - 1;
                    shift[c] = decoder.Rotate(c);
                }
                for (int y = 0; y < h; y++)
                {
                    // Fill in a tile row
                    for (int s = d - 1; s >= 0; s--)
                    {
                        // Each component's matrix asks for one line (row y, width w, height 1),
                        // which CombineState then fills.
                        row[s].x = 0;
                        row[s].y = y;
                        row[s].stride = w;
                        row[s].height = 1;
                        decoder.CombineState(row[s], s);
                    }
                    int[] left = new int[d];
                    for (int l = d - 1; l >= 0; l--)
                    {
                        // Index of the last sample in the row; the pixel loop walks these indices
                        // backwards.
                        left[l] = row[l].offset + w - 1;
                    }
                    // Byte buffer to create the bitmap row
                    byte[] buffer = new byte[w * pf];
                    // Pixels are filled from right to left, matching the decrementing left
                    // indices.
                    for (int st = w - 1; st >= 0; st--)
                    {
                        int[] ltile = new int[d];
                        for (int k = d - 1; k >= 0; k--)
                        {
                            // Example with 8 bits: a sample of -128 becomes 0 and a sample of 127
                            // becomes 255 after adding 128.
                            ltile[k] = (row[k].Cells[left[k]--] >> shift[k]) + coff[k];
                            // Clamp value between 0 and 2^b
                            ltile[k] = (ltile[k] < 0) ? 0 : (ltile[k] > mask[k]) ? mask[k] : ltile[k];
                            // If bps < 8 then we need to normalize
                            // component so its between 0 and 255
                            if (decoder.ComputeLimit(k) != 8)
                                ltile[k] = (int)Math.Round(ltile[k] / Math.Pow(2, decoder.ComputeLimit(k)) * 255);
                        }
                        int bx = st * pf;
                        switch (d)
                        {
                            case 1:
                                // Gray is copied into all three bytes.
                                buffer[bx++] = (byte)ltile[0];
                                buffer[bx++] = (byte)ltile[0];
                                buffer[bx++] = (byte)ltile[0];
                                break;
                            case 3:
                                // Components 0, 1, 2 are written in reverse so the bytes come out
                                // blue, green, red.
                                buffer[bx++] = (byte)ltile[2];
                                buffer[bx++] = (byte)ltile[1];
                                buffer[bx++] = (byte)ltile[0];
                                break;
                            case 4:
                                // Convert CMYK to RGB for drawing in
                                // Bitmap/Graphics
                                // Conversion formula from PDF ref man 3rd
                                // ed. p147 formula 4.32 in 8 bits
                                double cyan;
                                double magenta;
                                double yellow;
                                double f = 255;
                                cyan = ltile[0] / f;
                                magenta = ltile[1] / f;
                                yellow = ltile[2] / f;
                                double black = ltile[3] / f;
                                double red = 0.0;
                                double green = 0.0;
                                double blue = 0.0;
                                double lastCyan = -1;
                                double lastMagenta = -1.12;
                                double lastYellow = -1.12;
                                double lastBlack = -1.21;
                                if (lastCyan != cyan || lastMagenta != magenta || lastYellow != yellow || lastBlack != black)
                                {
                                    double de = cyan;
                                    double df = magenta;
                                    double dg = yellow;
                                    double dh = black;
                                    // Example: cyan 128/255 and black 0 give red = 255 * (1 -
                                    // 0.502) = 127.
                                    red = f * (1 - de) * (1 - dh);
                                    green = f * (1 - df) * (1 - dh);
                                    blue = f * (1 - dg) * (1 - dh);
                                }
                                // Results are clamped to 0..255 before the byte cast.
                                red = (red > f) ? f : (red < 0) ? 0 : red;
                                green = (green > f) ? f : (green < 0) ? 0 : green;
                                blue = (blue > f) ? f : (blue < 0) ? 0 : blue;
                                // Color order is blue, green, red for
                                // Bitmaps
                                buffer[bx + 2] = (byte)red;
                                buffer[bx + 1] = (byte)green;
                                buffer[bx] = (byte)blue;
                                break;
                        }
                    }

                    // Locks only this one row of the tile at (xul, yul + y); buffer.Length (w *
                    // pf) matches the row bytes of the chosen format.
                    var data = bitmap.LockBits(new Rectangle(xul,yul + y,w,1), ImageLockMode.ReadWrite, format);
                    try
                    {
                        var scan0 = data.Scan0;
                        Marshal.Copy(buffer, 0, scan0, buffer.Length);
                    }
                    finally
                    {
                        // Unlocking in finally keeps the bitmap from staying locked if the copy
                        // throws.
                        bitmap.UnlockBits(data);
                    }
                }
                tileIndex++;
            }
        }
        }
        catch
        {
            // On any failure the bitmap is disposed before the exception goes on, so the caller
            // never gets a partly built image.
            bitmap.Dispose();
            throw;
        }
        return bitmap;
    }

    /// <summary>
    /// Collects the default options of each decoding stage, followed by
    /// the options received from the caller.
    /// </summary>
    /// <param name="parameters">List of parameters.</param>
    /// <returns>The collected options.</returns>
    internal ByteWriter BuildTagMap(string[][] parameters)
    {
        ByteWriter result = new ByteWriter();
        string[][] param = FilterSet.GetParameterInfo();
        if (param != null)
        {
            // Each table is read from its last row to its first, and a table that is null is
            // skipped.
            for (int c = param.Length - 1; c >= 0; c--)
            {
                // Column 0 is the option name and column 3 its default value.
                result.Add(param[c][0], param[c][3]);
            }
        }

        param = ContextBase.GetLookupTable();
        if (param != null)
        {
            for (int c = param.Length - 1; c >= 0; c--)
            {
                result.Add(param[c][0], param[c][3]);
            }
        }

        param = NodeDecorator.GetLookupTable();
        if (param != null)
        {
            for (int c = param.Length - 1; c >= 0; c--)
            {
                result.Add(param[c][0], param[c][3]);
            }
        }

        param = ReshapedLayer.GetNames();
        if (param != null)
        {
            for (int c = param.Length - 1; c >= 0; c--)
            {
                result.Add(param[c][0], param[c][3]);
            }
        }

        param = ColorConversionFilter.GetNameTable();
        if (param != null)
        {
            for (int c = param.Length - 1; c >= 0; c--)
            {
                result.Add(param[c][0], param[c][3]);
            }
        }

        param = SectionParser.GetLabels();
        if (param != null)
        {
            for (int c = param.Length - 1; c >= 0; c--)
            {
                result.Add(param[c][0], param[c][3]);
            }
        }

        // Options given by the caller
        param = parameters;
        if (param != null)
        {
            for (int c = param.Length - 1; c >= 0; c--)
            {
                result.Add(param[c][0], param[c][3]);
            }
        }

        return result;
    }
}
