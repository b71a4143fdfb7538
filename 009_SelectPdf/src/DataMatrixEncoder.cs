/*
 * Turns the element's text into a grid of dark and light modules and paints that grid. Every draw
 * call first runs EncodeAndPlace. DataEncoded turns the bytes into codewords, and EcDataInput
 * picks a size from the table, pads the data and computes Reed-Solomon check codewords over
 * GF(256). Builder then maps the codeword bits diagonally into the data regions, adds the region
 * border lines and hands the grid to PlaceAdapter, which surrounds it with the margin and stores
 * it in Modules. The drawing methods read Modules row by row, so selectedsize, the log tables and
 * Modules are shared state that must be filled in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

/// <summary>
/// Class that represents a 2D DATAMATRIX Barcode
/// </summary>
internal sealed class DataMatrixEncoder : DrawableElement3
{
    /// <summary>
    /// Requested encoding mode. DataEncoded detects a concrete mode for each encode and keeps this
    /// field as requested.
    /// </summary>
    private EncodingMode2 barcodeevaluationmode;

    /// <summary>
    /// Auto makes EcDataInput take the first table entry that fits. Any other value, minus one, is
    /// used as an index into datamatrixsizes.
    /// </summary>
    private SymbolSize barcodesizetype;

    /// <summary>
    /// Final module grid indexed [row, column], margins included. 1 is a dark module and 0 a light
    /// one. It is rebuilt on every encode.
    /// </summary>
    internal byte[,] Modules;

    /// <summary>
    /// Size table. Auto selection takes the first entry whose DataCodeWordsCount fits, so entry
    /// order decides which symbol is chosen.
    /// </summary>
    private IntOctet[] datamatrixsizes;

    /// <summary>
    /// Size chosen by the latest EcDataInput call. FindGenerator, Builder and the module counts all
    /// read it, so it must be set before they run.
    /// </summary>
    private IntOctet selectedsize;

    /// <summary>
    /// Discrete logarithm table: flog[alog[i]] gives i back for every nonzero field element.
    /// </summary>
    private int[] flog;

    /// <summary>
    /// Antilog table: alog[i] is 2 raised to the power i in GF(256).
    /// </summary>
    private int[] alog;

    /// <summary>
    /// Generator polynomial coefficients built by FindGenerator and read by the check-codeword
    /// division.
    /// </summary>
    private byte[] datamatrixcode;

    /// <summary>
    /// Length given to the generator and remainder arrays. Only the first num2 entries (check
    /// codewords per block) take part in the arithmetic.
    /// </summary>
    private int nroots;

    /// <summary>
    /// The DataMatrixEncoder class cannot be inherited.
    /// </summary>
    public DataMatrixEncoder()
    {
        // Sets margins, modes, aspect ratio, the size table and the log tables before any text is
        // assigned.
        this.SetBarcodeData();
    }

    /// <summary>
    /// The DataMatrixEncoder class cannot be inherited.
    /// </summary>
    /// <param name="indata">Input data in string format</param>
    public DataMatrixEncoder(String indata)
        : this()
    {
        // Draw calls re-encode through EncodeAndPlace, so the text given here is read at draw
        // time.
        SetText(indata);
    }

    /// <summary>
    /// Gets encoding mode.
    /// </summary>
    /// <returns>Returns encoding mode.</returns>
    public EncodingMode2 GetEncodingMode()
    {
        return barcodeevaluationmode;
    }

    /// <summary>
    /// Sets encoding mode.
    /// </summary>
    /// <param name="value">Input encoding mode.</param>
    public void SetEncodingMode(EncodingMode2 value)
    {
        barcodeevaluationmode = value;
    }

    /// <summary>
    /// Gets symbol size.
    /// </summary>
    /// <returns>Returns symbol size.</returns>
    public SymbolSize GetSymbolSize()
    {
        return barcodesizetype;
    }

    /// <summary>
    /// Sets symbol size.
    /// </summary>
    /// <param name="value">Input symbol size.</param>
    public void SetSymbolSize(SymbolSize value)
    {
        barcodesizetype = value;
    }

    /// <summary>
    /// Gets the number of module rows, margins included.
    /// </summary>
    /// <returns>Returns module rows.</returns>
    internal int GetModuleRows()
    {
        // Symbol rows plus the top and bottom margins. The value is only meaningful after an
        // encode has set selectedsize. Example: a 10-row symbol with margins of 1 gives 12.
        return selectedsize.Rows + (int)(Options().GetTop() + Options().GetBottom());
    }

    /// <summary>
    /// Gets the number of module columns, margins included.
    /// </summary>
    /// <returns>Returns module columns.</returns>
    internal int GetModuleColumns()
    {
        // Symbol columns plus the left and right margins, with the same dependence on selectedsize
        // as the row count.
        return selectedsize.Columns + (int)(Options().GetRight() + Options().GetLeft());
    }

    private void SetBarcodeData()
    {
        // A margin of one module on every side, which PlaceAdapter leaves light around the symbol.
        Options().All(1f);
        this.SetEncodingMode(EncodingMode2.Auto);
        this.SetSymbolSize(SymbolSize.Auto);
        AspectRatio(0.86f);
        // The first 24 entries are square sizes in growing order and the last six are rectangular.
        // Because Auto takes the first fit, a rectangle is reached only if no square fits.
        datamatrixsizes = new IntOctet[30]
        {
            new IntOctet(10, 10, 1, 1, 3, 5, 1, 3), new IntOctet(12, 12, 1, 1, 5, 7, 1, 5), new IntOctet(14, 14, 1, 1, 8, 10, 1, 8), new IntOctet(16, 16, 1, 1, 12, 12, 1, 12), new IntOctet(18, 18, 1, 1, 18, 14, 1, 18), new IntOctet(20, 20, 1, 1, 22, 18, 1, 22), new IntOctet(22, 22, 1, 1, 30, 20, 1, 30), new IntOctet(24, 24, 1, 1, 36, 24, 1, 36), new IntOctet(26, 26, 1, 1, 44, 28, 1, 44), new IntOctet(32, 32, 2, 2, 62, 36, 1, 62),
            new IntOctet(36, 36, 2, 2, 86, 42, 1, 86), new IntOctet(40, 40, 2, 2, 114, 48, 1, 114), new IntOctet(44, 44, 2, 2, 144, 56, 1, 144), new IntOctet(48, 48, 2, 2, 174, 68, 1, 174), new IntOctet(52, 52, 2, 2, 204, 84, 2, 102), new IntOctet(64, 64, 4, 4, 280, 112, 2, 140), new IntOctet(72, 72, 4, 4, 368, 144, 4, 92), new IntOctet(80, 80, 4, 4, 456, 192, 4, 114), new IntOctet(88, 88, 4, 4, 576, 224, 4, 144), new IntOctet(96, 96, 4, 4, 696, 272, 4, 174),
            new IntOctet(104, 104, 4, 4, 816, 336, 6, 136), new IntOctet(120, 120, 6, 6, 1050, 408, 6, 175), new IntOctet(132, 132, 6, 6, 1304, 496, 8, 163), new IntOctet(144, 144, 6, 6, 1558, 620, 10, 156), new IntOctet(8, 18, 1, 1, 5, 7, 1, 5), new IntOctet(8, 32, 2, 1, 10, 11, 1, 10), new IntOctet(12, 26, 1, 1, 16, 14, 1, 16), new IntOctet(12, 36, 2, 1, 22, 18, 1, 22), new IntOctet(16, 36, 2, 1, 32, 24, 1, 32), new IntOctet(16, 48, 2, 1, 49, 28, 1, 49)
        };
        // The log tables must exist before EcDataInput does any field multiplication.
        InitializeLogTables();
    }

    /// <summary>
    /// Logarithm (alog) tables are constructed.
    /// </summary>
    private void InitializeLogTables()
    {
        int[] array = new int[256];
        int[] array2 = new int[256];
        flog = array;
        alog = array2;
        // flog[0] has no true logarithm. The byte overloads of ReedByte and ReedGf return 0 for a
        // zero operand before looking it up.
        flog[0] = -255;
        alog[0] = 1;
        for (int i = 1; i <= 255; i++)
        {
            // Doubling in GF(256): once the value reaches bit 8, XOR with 301 reduces it modulo
            // x^8+x^5+x^3+x^2+1. Example: alog[7] is 128, doubling gives 256, and 256 ^ 301 = 45,
            // so alog[8] = 45 and flog[45] = 8.
            alog[i] = alog[i - 1] * 2;
            if (alog[i] >= 256)
            {
                alog[i] ^= 301;
            }
            // alog[255] comes back to 1, so flog[1] ends as 255 rather than 0. The % 255 in the
            // multiply helpers treats both exponents alike.
            flog[alog[i]] = i;
        }
    }

    /// <summary>
    /// Builds the monic generator with roots alpha^1 to alpha^num. Here num = TotalDataWordsCount /
    /// Target, the check codewords per block. The coefficients of x^0 to x^(num-1) end up in
    /// datamatrixcode[0..num-1].
    /// </summary>
    private void FindGenerator(int Target)
    {
        nroots = 69;
        datamatrixcode = new byte[nroots];
        int num = selectedsize.TotalDataWordsCount / Target;
        for (int i = 0; i < datamatrixcode.Length; i++)
        {
            // Starting every entry at 1 supplies the implicit leading coefficient each time the
            // degree grows by one.
            datamatrixcode[i] = 1;
        }
        // Example with num = 2. After j = 1 the coefficients are c0 = alpha. After j = 2 they are
        // c1 = alpha^2 XOR alpha and c0 = alpha^3, which is (x+alpha)(x+alpha^2).
        for (int j = 1; j <= num; j++)
        {
            // Walks downward so that entry num2-1 still holds the previous step's value when entry
            // num2 is updated. This multiplies the polynomial by (x + alpha^j), since addition is
            // XOR.
            for (int num2 = j - 1; num2 >= 0; num2--)
            {
                datamatrixcode[num2] = ReedByte(datamatrixcode[num2], j);
                if (num2 > 0)
                {
                    datamatrixcode[num2] = Xor(datamatrixcode[num2], datamatrixcode[num2 - 1]);
                }
            }
        }
    }

    private void Builder(int[] dataarray)
    {
        int symbolflength = selectedsize.Columns;
        int symbolslength = selectedsize.Rows;
        // num by num2 is one data region including its two border lines, and num3 by num4 is the
        // data area with all borders removed. Example: a 10×10 single-region symbol gives 10, 10
        // and an 8 by 8 area.
        int num = symbolflength / selectedsize.HorizontalDataRegions;
        int num2 = symbolslength / selectedsize.VerticalDataRegions;
        int num3 = symbolflength - 2 * (symbolflength / num);
        int num4 = symbolslength - 2 * (symbolslength / num2);
        // Allignment fills this map with one entry per data module. Each entry holds the codeword
        // number shifted left 3 plus the bit number, or 1 for a fixed dark module.
        int[] array = new int[num3 * num4];
        Allignment(array, num4, num3);
        byte[] array2 = new byte[symbolflength * symbolslength];
        // Region borders along rows: row num6 is solid and row num6+num2-1 alternates. After the
        // vertical flip at the end, the solid row is each region's bottom edge and the alternating
        // row its top.
        for (int num6 = 0; num6 < symbolslength; num6 += num2)
        {
            for (int num7 = 0; num7 < symbolflength; num7++)
            {
                array2[num6 * symbolflength + num7] = 1;
            }
            for (int num7 = 0; num7 < symbolflength; num7 += 2)
            {
                array2[(num6 + num2 - 1) * symbolflength + num7] = 1;
            }
        }
        // Region borders along columns: each region's first column is solid and its last column
        // alternates, dark on even rows.
        for (int num7 = 0; num7 < symbolflength; num7 += num)
        {
            for (int num6 = 0; num6 < symbolslength; num6++)
            {
                array2[num6 * symbolflength + num7] = 1;
            }
            for (int num6 = 0; num6 < symbolslength; num6 += 2)
            {
                array2[num6 * symbolflength + num7 + num - 1] = 1;
            }
        }
        // Map rows are read bottom-up here. With the later vertical flip, this puts map row 0 at
        // the top of the symbol.
        for (int num6 = 0; num6 < num4; num6++)
        {
            for (int num7 = 0; num7 < num3; num7++)
            {
                int num8 = array[(num4 - num6 - 1) * num3 + num7];
                // A module is dark when the map marks it fixed (1) or when bit num8 % 8 of
                // codeword (num8 >> 3) - 1 is set. Codeword numbers start at 1 and bit 7 is the
                // most significant. Example: 19 means codeword index 1, bit 3.
                if (num8 == 1 || (num8 > 7 && (dataarray[(num8 >> 3) - 1] & (1 << num8 % 8)) != 0))
                {
                    // Skips the border lines: 1 for the first border plus 2 for every earlier
                    // region. Example: with 16-module regions (14 data rows each), data row 14
                    // lands on grid row 1 + 14 + 2 = 17.
                    array2[(1 + num6 + 2 * (num6 / (num2 - 2))) * symbolflength + 1 + num7 + 2 * (num7 / (num - 2))] = 1;
                }
            }
        }
        // Transposes into [column, row], then writes rows in reverse order. Together these flip
        // the grid top to bottom, giving array4 as [row, column] with array2's first row last.
        int num9 = selectedsize.Columns;
        int num10 = selectedsize.Rows;
        byte[,] array3 = new byte[num9, num10];
        for (int num11 = 0; num11 < num9; num11++)
        {
            for (int num12 = 0; num12 < num10; num12++)
            {
                array3[num11, num12] = array2[num9 * num12 + num11];
            }
        }
        byte[,] array4 = new byte[num10, num9];
        for (int num13 = 0; num13 < num10; num13++)
        {
            for (int num14 = 0; num14 < num9; num14++)
            {
                array4[num10 - 1 - num13, num14] = array3[num14, num13];
            }
        }
        // PlaceAdapter copies this grid into Modules with the margin around it.
        PlaceAdapter(array4);
    }

    /// <summary>
    /// Assigns codeword bit positions in a diagonal zigzag. Starting at row 4, column 0, it walks
    /// up-right placing one eight-module shape per codeword, then walks down-left, and repeats
    /// until both row and column pass the area. Corner shapes are inserted when a sweep starts at
    /// row counts that depend on the area's size.
    /// </summary>
    private void Allignment(int[] alignarray, int symbolrows, int symbolcolumns)
    {
        // Zero marks a cell not yet assigned. The diagonal walks place a shape only when its
        // anchor cell is still zero.
        for (int i = 0; i < symbolrows; i++)
        {
            for (int j = 0; j < symbolcolumns; j++)
            {
                alignarray[i * symbolcolumns + j] = 0;
            }
        }
        // num is the next codeword number. It starts at 1 to match the (num8 >> 3) - 1 lookup in
        // Builder.
        int num = 1;
        int num2 = 4;
        int num3 = 0;
        do
        {
            // Corner shapes apply only at the start of a sweep (column 0 or 2) and only when the
            // area's size matches. For example, Pattern2 needs a column count not divisible by 4.
            if (num2 == symbolrows && num3 == 0)
            {
                Pattern1(alignarray, symbolrows, symbolcolumns, num++);
            }
            if (num2 == symbolrows - 2 && num3 == 0 && symbolcolumns % 4 != 0)
            {
                Pattern2(alignarray, symbolrows, symbolcolumns, num++);
            }
            if (num2 == symbolrows - 2 && num3 == 0 && symbolcolumns % 8 == 4)
            {
                Pattern3(alignarray, symbolrows, symbolcolumns, num++);
            }
            if (num2 == symbolrows + 4 && num3 == 2 && symbolcolumns % 8 == 0)
            {
                Pattern4(alignarray, symbolrows, symbolcolumns, num++);
            }
            do
            {
                if (num2 < symbolrows && num3 >= 0 && alignarray[num2 * symbolcolumns + num3] == 0)
                {
                    Pattern0(alignarray, symbolrows, symbolcolumns, num2, num3, num++);
                }
                num2 -= 2;
                num3 += 2;
            }
            while (num2 >= 0 && num3 < symbolcolumns);
            // From the end of an up-right walk to the start of the down-left walk: one row down,
            // three columns right.
            num2++;
            num3 += 3;
            do
            {
                if (num2 >= 0 && num3 < symbolcolumns && alignarray[num2 * symbolcolumns + num3] == 0)
                {
                    Pattern0(alignarray, symbolrows, symbolcolumns, num2, num3, num++);
                }
                num2 += 2;
                num3 -= 2;
            }
            while (num2 < symbolrows && num3 >= 0);
            // Sets up the next up-right sweep: three rows down, one column right.
            num2 += 3;
            num3++;
        }
        while (num2 < symbolrows || num3 < symbolcolumns);
        // If the walk leaves the bottom-right cell unassigned, that cell and the cell diagonally
        // above-left of it are fixed dark (value 1).
        if (alignarray[symbolrows * symbolcolumns - 1] == 0)
        {
            alignarray[symbolrows * symbolcolumns - 1] = (alignarray[symbolrows * symbolcolumns - symbolcolumns - 2] = 1);
        }
    }

    /// <summary>
    /// Corner shape: three bits along the last row from column 0, and five in the top rows of the
    /// last two columns.
    /// </summary>
    private void Pattern1(int[] placearray, int pprow, int ppcolumn, int pnr)
    {
        setalignpattern(placearray, pprow, ppcolumn, pprow - 1, 0, pnr, 7);
        setalignpattern(placearray, pprow, ppcolumn, pprow - 1, 1, pnr, 6);
        setalignpattern(placearray, pprow, ppcolumn, pprow - 1, 2, pnr, 5);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 2, pnr, 4);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 1, pnr, 3);
        setalignpattern(placearray, pprow, ppcolumn, 1, ppcolumn - 1, pnr, 2);
        setalignpattern(placearray, pprow, ppcolumn, 2, ppcolumn - 1, pnr, 1);
        setalignpattern(placearray, pprow, ppcolumn, 3, ppcolumn - 1, pnr, 0);
    }

    /// <summary>
    /// Corner shape: three bits at the bottom of column 0, four along row 0 at the right end, and
    /// one more below the last.
    /// </summary>
    private void Pattern2(int[] placearray, int pprow, int ppcolumn, int pnr)
    {
        setalignpattern(placearray, pprow, ppcolumn, pprow - 3, 0, pnr, 7);
        setalignpattern(placearray, pprow, ppcolumn, pprow - 2, 0, pnr, 6);
        setalignpattern(placearray, pprow, ppcolumn, pprow - 1, 0, pnr, 5);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 4, pnr, 4);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 3, pnr, 3);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 2, pnr, 2);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 1, pnr, 1);
        setalignpattern(placearray, pprow, ppcolumn, 1, ppcolumn - 1, pnr, 0);
    }

    /// <summary>
    /// Corner shape: the three bottom cells of column 0, followed by the same five top-right cells
    /// as Pattern1.
    /// </summary>
    private void Pattern3(int[] placearray, int pprow, int ppcolumn, int pnr)
    {
        setalignpattern(placearray, pprow, ppcolumn, pprow - 3, 0, pnr, 7);
        setalignpattern(placearray, pprow, ppcolumn, pprow - 2, 0, pnr, 6);
        setalignpattern(placearray, pprow, ppcolumn, pprow - 1, 0, pnr, 5);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 2, pnr, 4);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 1, pnr, 3);
        setalignpattern(placearray, pprow, ppcolumn, 1, ppcolumn - 1, pnr, 2);
        setalignpattern(placearray, pprow, ppcolumn, 2, ppcolumn - 1, pnr, 1);
        setalignpattern(placearray, pprow, ppcolumn, 3, ppcolumn - 1, pnr, 0);
    }

    /// <summary>
    /// Corner shape: the two bottom corners, then three cells each in rows 0 and 1 at the right
    /// edge.
    /// </summary>
    private void Pattern4(int[] placearray, int pprow, int ppcolumn, int pnr)
    {
        setalignpattern(placearray, pprow, ppcolumn, pprow - 1, 0, pnr, 7);
        setalignpattern(placearray, pprow, ppcolumn, pprow - 1, ppcolumn - 1, pnr, 6);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 3, pnr, 5);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 2, pnr, 4);
        setalignpattern(placearray, pprow, ppcolumn, 0, ppcolumn - 1, pnr, 3);
        setalignpattern(placearray, pprow, ppcolumn, 1, ppcolumn - 3, pnr, 2);
        setalignpattern(placearray, pprow, ppcolumn, 1, ppcolumn - 2, pnr, 1);
        setalignpattern(placearray, pprow, ppcolumn, 1, ppcolumn - 1, pnr, 0);
    }

    /// <summary>
    /// Standard shape with bit 0 at (prow, pcolumn). The other bits fill three cells each of rows
    /// prow-1 and prow and the two left cells of row prow-2. Cells falling outside the area are
    /// wrapped by setalignpattern.
    /// </summary>
    private void Pattern0(int[] placearray, int pprow, int ppcolumn, int prow, int pcolumn, int pnr)
    {
        setalignpattern(placearray, pprow, ppcolumn, prow - 2, pcolumn - 2, pnr, 7);
        setalignpattern(placearray, pprow, ppcolumn, prow - 2, pcolumn - 1, pnr, 6);
        setalignpattern(placearray, pprow, ppcolumn, prow - 1, pcolumn - 2, pnr, 5);
        setalignpattern(placearray, pprow, ppcolumn, prow - 1, pcolumn - 1, pnr, 4);
        setalignpattern(placearray, pprow, ppcolumn, prow - 1, pcolumn, pnr, 3);
        setalignpattern(placearray, pprow, ppcolumn, prow, pcolumn - 2, pnr, 2);
        setalignpattern(placearray, pprow, ppcolumn, prow, pcolumn - 1, pnr, 1);
        setalignpattern(placearray, pprow, ppcolumn, prow, pcolumn, pnr, 0);
    }

    /// <summary>
    /// Stores (codeword &lt;&lt; 3) + bit at the cell. A negative row wraps to the bottom with the
    /// column shifted, and a negative column wraps to the right with the row shifted.
    /// </summary>
    private void setalignpattern(int[] placearray, int pprow, int ppcolumn, int prow, int pcolumn, int pnr, int bitnr)
    {
        if (prow < 0)
        {
            prow += pprow;
            // Example: with 10 rows, row -1 becomes 9 and the column moves by 4 - 14 % 8 = -2.
            pcolumn += 4 - (pprow + 4) % 8;
        }
        if (pcolumn < 0)
        {
            pcolumn += ppcolumn;
            prow += 4 - (ppcolumn + 4) % 8;
        }
        placearray[prow * ppcolumn + pcolumn] = (pnr << 3) + bitnr;
    }

    /// <summary>
    /// Every call re-reads the text and rebuilds selectedsize and Modules, so the drawn grid always
    /// matches the current text.
    /// </summary>
    internal void EncodeAndPlace()
    {
        int[] aarrrayToPlace = EncodingMethod(GetTextBytes());
        Builder(aarrrayToPlace);
    }

    private int[] EncodingMethod(byte[] encodedInDatabytes)
    {
        // EcDataInput replaces source with its padded copy through ref. That is why the
        // concatenation below runs only after that call.
        byte[] source = DataEncoded(encodedInDatabytes);
        int[] array = EcDataInput(ref source);
        int[] array3 = new int[source.Length + array.Length];
        source.CopyTo(array3, 0);
        array.CopyTo(array3, source.Length);
        return array3;
    }

    private byte[] Base256Encoder(byte[] encodevalues)
    {
        int num = 1;
        // A second length byte is needed above 249 bytes. Example: 300 bytes gives 300 / 250 + 249
        // = 250 and 300 % 250 = 50.
        if (encodevalues.Length > 249)
        {
            num++;
        }
        byte[] array = new byte[1 + num + encodevalues.Length];
        // Latch codeword that opens the byte run.
        array[0] = 231;
        if (encodevalues.Length <= 249)
        {
            array[1] = (byte)encodevalues.Length;
        }
        else
        {
            array[1] = (byte)(encodevalues.Length / 250 + 249);
            array[2] = (byte)(encodevalues.Length % 250);
        }
        Array.Copy(encodevalues, 0, array, 1 + num, encodevalues.Length);
        // Every codeword after the latch, length included, is scrambled by RandPadding using its
        // index in this array.
        for (int i = 1; i < array.Length; i++)
        {
            array[i] = RandPadding(array[i], i);
        }
        return array;
    }

    /// <summary>
    /// Adds (149 × (pos + 1) mod 255) + 1 and wraps sums above 255. Example: pos 1 gives 298 mod
    /// 255 + 1 = 44, so codeword 230 becomes 274 - 256 = 18.
    /// </summary>
    private byte RandPadding(byte codeword, int pos)
    {
        int num = (149 * (pos + 1) % 255 + 1) % 256;
        int num2 = codeword + num;
        if (num2 <= 255)
        {
            return (byte)num2;
        }
        return (byte)(num2 - 256);
    }

    /// <summary>
    /// Packs digit pairs into one codeword each as 130 plus the pair's value. Example: '4','2' (52,
    /// 50) becomes 42 + 130 = 172. Input is expected to be ASCII digits only.
    /// </summary>
    private byte[] ValuesEncoder(byte[] encodevalues)
    {
        byte[] array = encodevalues;
        bool flag = true;
        // Odd length: the data is copied into an array one longer so the pair count is whole. The
        // extra zero byte is never read.
        if (array.Length % 2 == 1)
        {
            flag = false;
            array = new byte[encodevalues.Length + 1];
            Array.Copy(encodevalues, 0, array, 0, encodevalues.Length);
        }
        byte[] array2 = new byte[array.Length / 2];
        for (int i = 0; i < array2.Length; i++)
        {
            if (!flag && i == array2.Length - 1)
            {
                // A lone final digit becomes its ASCII code plus one, e.g. '7' (55) becomes 56.
                array2[i] = (byte)(array[2 * i] + 1);
            }
            else
            {
                array2[i] = (byte)((array[2 * i] - 48) * 10 + (array[2 * i + 1] - 48) + 130);
            }
        }
        return array2;
    }

    private byte[] MoreDataEncoder(byte[] encodedatabytes)
    {
        // Worst case is two codewords per byte (shift plus value), so the buffer is twice the
        // input and trimmed to num at the end.
        byte[] array = new byte[encodedatabytes.Length * 2];
        int num = 0;
        for (int i = 0; i < encodedatabytes.Length; i++)
        {
            if (encodedatabytes[i] >= 48 && encodedatabytes[i] <= 57)
            {
                int num2 = 0;
                // For the first byte, num2 is 0 and the zeroed buffer gives b = 255, so the first
                // digit is always appended on its own.
                if (i != 0)
                {
                    num2 = num - 1;
                }
                byte b = (byte)(array[num2] - 1);
                byte b2 = 0;
                // b2 stops a digit merging with the value byte that follows a 235 shift, whose
                // minus-one value could look like a digit.
                if (i != 0 && num != 1)
                {
                    b2 = array[num2 - 1];
                }
                // A digit joins the previous codeword when that codeword minus one is a single
                // digit. Example: '1','2' turns 50 into 10 × 1 + 2 + 130 = 142. A third digit
                // starts a new codeword because 142 - 1 is not a digit.
                if (b2 != 235 && b >= 48 && b <= 57)
                {
                    array[num2] = (byte)(10 * (b - 48) + (encodedatabytes[i] - 48) + 130);
                }
                else
                {
                    array[num++] = (byte)(encodedatabytes[i] + 1);
                }
            }
            else if (encodedatabytes[i] < 127)
            {
                // Bytes below 127 are written as value + 1.
                array[num++] = (byte)(encodedatabytes[i] + 1);
            }
            else
            {
                // Bytes from 127 upward become the 235 shift codeword followed by value - 127.
                array[num++] = 235;
                array[num++] = (byte)(encodedatabytes[i] - 127);
            }
        }
        byte[] array2 = new byte[num];
        Array.Copy(array, array2, num);
        return array2;
    }

    /// <summary>
    /// Picks the size, pads the data to its capacity, then computes check codewords block by block.
    /// It returns only the check codewords in symbol order, and hands the padded data back through
    /// encodedatainbytes.
    /// </summary>
    private int[] EcDataInput(ref byte[] encodedatainbytes)
    {
        int num = encodedatainbytes.Length;
        selectedsize = new IntOctet();
        if (GetSymbolSize() == SymbolSize.Auto)
        {
            IntOctet[] array = datamatrixsizes;
            foreach (IntOctet size in array)
            {
                if (size.DataCodeWordsCount >= num)
                {
                    selectedsize = size;
                    break;
                }
            }
        }
        else
        {
            // An explicit size is used as requested even when the data would fit a smaller one.
            selectedsize = datamatrixsizes[(int)GetSymbolSize() - 1];
        }
        // Shorter data is padded to exactly DataCodeWordsCount codewords.
        if (selectedsize.DataCodeWordsCount > num)
        {
            OptimalCodedData(selectedsize.DataCodeWordsCount, encodedatainbytes, out var padded);
            encodedatainbytes = new byte[padded.Length];
            padded.CopyTo(encodedatainbytes, 0);
            num = encodedatainbytes.Length;
        }
        else
        {
            // A selected size with zero capacity throws here. Otherwise, data longer than the
            // capacity throws with the symbol's rows and columns in the message.
            if (selectedsize.DataCodeWordsCount == 0)
            {
                throw new EncodingException(StringResolver.Decode(-75512616));
            }
            if (selectedsize.DataCodeWordsCount < num)
            {
                int rows = selectedsize.Rows;
                string text = rows.ToString();
                int columns = selectedsize.Columns;
                string text2 = columns.ToString();
                throw new EncodingException(string.Format(StringResolver.Decode(-75512592), text, text2));
            }
        }
        int totalDataWordsCount = selectedsize.TotalDataWordsCount;
        // Sized for data plus check codewords so check codewords land at their symbol positions.
        // The data part is dropped after the loop.
        var array2 = new int[totalDataWordsCount + selectedsize.DataCodeWordsCount];
        var blockCount = selectedsize.BlockCount;
        int dataCodeWordsCount = selectedsize.DataCodeWordsCount;
        // num2 is the number of check codewords per block, and so the generator degree.
        // codeWordsEnd is the index just past the last check codeword.
        int num2 = selectedsize.TotalDataWordsCount / blockCount;
        int codeWordsEnd = dataCodeWordsCount + num2 * blockCount;
        FindGenerator(blockCount);
        nroots = 68;
        byte[] array4 = new byte[nroots];
        for (int j = 0; j < blockCount; j++)
        {
            int num3 = 0;
            while (num3 < array4.Length)
            {
                array4[num3] = 0;
                num3++;
            }
            // Blocks are interleaved: block j owns codewords j, j + blockCount, j + 2·blockCount
            // and so on.
            int num4 = j;
            while (num4 < dataCodeWordsCount)
            {
                // Shift-register division by the generator. The feedback is the top register entry
                // XOR the next data codeword, and each entry takes the one below it plus
                // coefficient times feedback. After the last codeword the register holds the
                // remainder, which is the check codewords.
                int num5 = Xor(array4[num2 - 1], encodedatainbytes[num4]);
                int num6 = num2 - 1;
                while (num6 > 0)
                {
                    array4[num6] = Xor(array4[num6 - 1], ReedGf(datamatrixcode[num6], num5));
                    num6--;
                }
                array4[0] = ReedGf(datamatrixcode[0], num5);
                num4 += blockCount;
            }
            int num7 = 0;
            // Start offset for this block's check codewords is j + blockCount × num7. From block 8
            // onward, the 144×144 size, requested or chosen by Auto, uses DataCodeWordsCount /
            // blockCount; otherwise ErrorCodeWordsCount is used.
            if (j >= 8 && selectedsize.Rows == 144)
            {
                num7 = selectedsize.DataCodeWordsCount / blockCount;
            }
            else
            {
                num7 = selectedsize.ErrorCodeWordsCount;
            }
            // Check codewords are written highest register entry first, one every blockCount
            // positions. Example: one block, 3 data codewords, num7 = 3 and num2 = 5 give
            // codeWordsEnd 8, so positions 3 to 7 receive array4[4] down to array4[0].
            int num8 = num2;
            int num9 = j + blockCount * num7;
            while (num9 < codeWordsEnd)
            {
                array2[num9] = array4[--num8];
                num9 += blockCount;
            }
            // Each block must emit exactly num2 codewords; any other count throws.
            if (num8 != 0)
            {
                throw new Exception(StringResolver.Decode(-75512663));
            }
        }
        // Keeps only the check codewords by copying from the end down to DataCodeWordsCount. This
        // reverses them, and Array.Reverse restores symbol order.
        if (array2.Length > totalDataWordsCount)
        {
            int[] array5 = array2;
            array2 = new int[totalDataWordsCount];
            int num10 = 0;
            for (int num11 = array5.Length - 1; num11 >= selectedsize.DataCodeWordsCount; num11--)
            {
                array2[num10++] = array5[num11];
            }
        }
        Array.Reverse(array2);
        return array2;
    }

    /// <summary>
    /// Multiplies c1 by alpha^c2 using the log tables. Zero stays zero, and exponent 0 leaves c1
    /// unchanged. Example: c1 = 1, c2 = 8 gives alog[(255 + 8) % 255] = 45.
    /// </summary>
    private byte ReedByte(byte c1, int c2)
    {
        if (c1 == 0)
        {
            return 0;
        }
        if (c2 == 0)
        {
            return c1;
        }
        return (byte)alog[(flog[c1] + c2) % 255];
    }

    /// <summary>
    /// Field multiplication: adds logarithms mod 255 and takes the antilog, with either operand
    /// zero giving zero. Example: 2 × 128 = alog[1 + 7] = 45.
    /// </summary>
    private byte ReedGf(byte c1, int c2)
    {
        if (c1 == 0 || c2 == 0)
        {
            return 0;
        }
        return (byte)alog[(flog[c1] + flog[c2]) % 255];
    }

    /// <summary>
    /// Addition and subtraction in GF(256) are both XOR.
    /// </summary>
    private static byte Xor(byte x1, byte x2)
    {
        return (byte)(x1 ^ x2);
    }

    /// <summary>
    /// Pads to length. The first pad is 129, and each later pad is 129 + ((n + 1) × 149 mod 253) +
    /// 1, with 254 subtracted above 254, where n is the count already written. Example: 1 byte to
    /// length 3 gives 129, then 129 + 194 + 1 = 324 - 254 = 70.
    /// </summary>
    private void OptimalCodedData(int length, byte[] sourcedataarray, out byte[] newdataarray)
    {
        int num = sourcedataarray.Length;
        using (MemoryStream memoryStream = new MemoryStream())
        {
            for (int i = 0; i < num; i++)
            {
                memoryStream.WriteByte(sourcedataarray[i]);
            }
            if (num < length)
            {
                memoryStream.WriteByte(129);
            }
            num = (int)memoryStream.Length;
            while (num < length)
            {
                int num2 = 129 + (num + 1) * 149 % 253 + 1;
                if (num2 > 254)
                {
                    num2 -= 254;
                }
                memoryStream.WriteByte((byte)num2);
                num = (int)memoryStream.Length;
            }
            newdataarray = new byte[memoryStream.Length];
            Array.Copy(memoryStream.ToArray(), newdataarray, num);
        }
    }

    /// <summary>
    /// Integer overload with no zero check, so both operands must be nonzero for the flog lookup to
    /// be meaningful.
    /// </summary>
    private int ReedGf(int c1, int c2)
    {
        return alog[(flog[c1] + flog[c2]) % 255];
    }

    private byte[] DataEncoded(byte[] datatoencode)
    {
        // In Auto or ASCIINumeric mode the bytes are scanned first. All digits, which includes
        // empty input, selects ASCIINumeric; anything else selects ASCII. The choice is used for
        // this encode only.
        EncodingMode2 encodingMode = this.GetEncodingMode();
        if (this.GetEncodingMode() == EncodingMode2.Auto || this.GetEncodingMode() == EncodingMode2.ASCIINumeric)
        {
            var array = datatoencode;
            bool flag = true;
            bool flag2 = false;
            int num = 0;
            EncodingMode2 mode = EncodingMode2.ASCII;
            for (int i = 0; i < array.Length; i++)
            {
                if (array[i] < 48 || array[i] > 57)
                {
                    flag = false;
                }
                else if (array[i] > 127)
                {
                    num++;
                    if (num > 3)
                    {
                        flag2 = true;
                        break;
                    }
                }
            }
            if (flag)
            {
                mode = EncodingMode2.ASCIINumeric;
            }
            if (flag2)
            {
                mode = EncodingMode2.Base256;
            }
            // An explicit ASCIINumeric request with non-digit data throws rather than falling
            // back.
            if (this.GetEncodingMode() == EncodingMode2.ASCIINumeric && this.GetEncodingMode() != mode)
            {
                throw new EncodingException(StringResolver.Decode(-75512738));
            }
            encodingMode = mode;
        }
        byte[] result = null;
        switch (encodingMode)
        {
            case EncodingMode2.ASCII:
                // ASCII still pairs runs of digits itself, so mixed text keeps the compact
                // digit-pair codewords.
                result = this.MoreDataEncoder(datatoencode);
                break;
            case EncodingMode2.ASCIINumeric:
                result = this.ValuesEncoder(datatoencode);
                break;
            case EncodingMode2.Base256:
                result = this.Base256Encoder(datatoencode);
                break;
        }
        return result;
    }

    /// <summary>
    /// Copies the symbol into a grid enlarged by the margins, offset by the uniform margin from
    /// Options().All(). Modules starts zeroed, so every cell outside the copy is light. Example: a
    /// 10×10 symbol with margin 1 fills rows and columns 1 to 10 of a 12×12 grid.
    /// </summary>
    private void PlaceAdapter(byte[,] symbold)
    {
        int moduleRows = GetModuleRows();
        int moduleColumns = GetModuleColumns();
        int num = (int)Options().All();
        Modules = new byte[moduleRows, moduleColumns];
        for (int i = 0; i < moduleColumns; i++)
        {
            Modules[0, i] = 0;
        }
        for (int j = num; j < moduleRows - num; j++)
        {
            Modules[j, 0] = 0;
            for (int k = num; k < moduleColumns - num; k++)
            {
                Modules[j, k] = symbold[j - num, k - num];
            }
            Modules[j, moduleColumns - num] = 0;
        }
        for (int l = 0; l < moduleColumns; l++)
        {
            Modules[moduleRows - num, l] = 0;
        }
    }

    public override System.Drawing.Image CreateImage()
    {
        EncodeAndPlace();
        DpiConverter dpiConverter = new DpiConverter();
        // Module size in pixels is Scale() converted from points and truncated. Example: module
        // size 3 on a 12×12 grid gives a 36×36 bitmap.
        int num = (int)dpiConverter.ToBase(Scale(), MeasureUnit2.Point);
        int num2 = GetModuleColumns() * num;
        int num3 = GetModuleRows() * num;
        Bitmap bitmap = new Bitmap(num2, num3, PixelFormat.Format32bppRgb);
        Graphics graphics = Graphics.FromImage(bitmap);
        try
        {
            Brush brush = Brushes.White;
            Brush brush2 = Brushes.Black;
            int num4 = GetModuleRows();
            int num5 = GetModuleColumns();
            int num6 = 0;
            int num7 = 0;
            for (int i = 0; i < num4; i++)
            {
                num6 = 0;
                for (int j = 0; j < num5; j++)
                {
                    Brush brush3 = null;
                    // A non-transparent appearance colour other than white replaces the
                    // light-module brush. Dark modules always stay black.
                    if (Appearance().GetAlphaByte() != 0)
                    {
                        Color color = System.Drawing.Color.FromArgb(Appearance().ToArgb3());
                        if (color != System.Drawing.Color.White)
                        {
                            brush = new SolidBrush(color);
                        }
                    }
                    if (Modules[i, j] == 1)
                    {
                        brush3 = brush2;
                    }
                    else
                    {
                        brush3 = brush;
                    }
                    graphics.FillRectangle(brush3, new Rectangle(num6, num7, num, num));
                    num6 += num;
                }
                num7 += num;
            }
        }
        finally
        {
            // The Graphics is disposed even if drawing throws. The returned bitmap belongs to the
            // caller.
            if (graphics != null)
            {
                graphics.Dispose();
            }
        }
        return bitmap;
    }

    /// <summary>
    /// Fits the grid into barcodesize with square modules. The smaller of width/columns and
    /// height/rows is used for both sides and the grid is centred. Example: 120×60 with a 12×12
    /// grid gives 5-unit modules and a 60-wide grid offset 30 across.
    /// </summary>
    public System.Drawing.Image RenderScaled(SizeF barcodesize)
    {
        EncodeAndPlace();
        float num2 = 0f;
        float num3 = 0f;
        float num5 = 0f;
        Bitmap bitmap = new Bitmap((int)barcodesize.Width, (int)barcodesize.Height, PixelFormat.Format32bppRgb);
        using (Graphics graphics = Graphics.FromImage(bitmap))
        {
            Brush brush = Brushes.White;
            Brush brush2 = Brushes.Black;
            int num4 = GetModuleRows();
            int moduleColumns = GetModuleColumns();
            num2 = barcodesize.Width / GetModuleColumns();
            num3 = barcodesize.Height / GetModuleRows();
            // The white background covers the strips left on either side after centring.
            graphics.FillRectangle(Brushes.White, 0f, 0f, barcodesize.Width, barcodesize.Height);
            float num6 = 0f;
            float num7 = 0f;
            float num8 = 0f;
            if (num3 > num2)
            {
                num3 = num2;
                num6 = num2 * GetModuleColumns();
                num7 = num3 * GetModuleRows();
                num8 = barcodesize.Width / 2f - num6 / 2f;
                num5 = barcodesize.Height / 2f - num7 / 2f;
            }
            else if (num2 > num3)
            {
                num2 = num3;
                num6 = num2 * GetModuleColumns();
                num7 = num3 * GetModuleRows();
                num8 = barcodesize.Width / 2f - num6 / 2f;
                num5 = barcodesize.Height / 2f - num7 / 2f;
            }
            for (int i = 0; i < num4; i++)
            {
                num6 = num8;
                for (int j = 0; j < moduleColumns; j++)
                {
                    Brush brush3 = null;
                    if (Appearance().GetAlphaByte() != 0)
                    {
                        Color color = System.Drawing.Color.FromArgb(Appearance().ToArgb3());
                        if (color != System.Drawing.Color.White)
                        {
                            brush = new SolidBrush(color);
                        }
                    }
                    if (Modules[i, j] == 1)
                    {
                        brush3 = brush2;
                    }
                    else
                    {
                        brush3 = brush;
                    }
                    graphics.FillRectangle(brush3, num6, num5, num2, num3);
                    num6 += num2;
                }
                num5 += num3;
            }
        }
        return bitmap;
    }

    /// <summary>
    /// Draws each module as a Scale()-sized square on the canvas's current record, row by row from
    /// location. Light modules use the same colour rule as the bitmap methods.
    /// </summary>
    public override void Render(DocumentCanvas canvas, PointF location)
    {
        EncodeAndPlace();
        CloneableNode value = ColorBrushCache.GetBlack();
        CloneableNode value2 = ColorBrushCache.GetWhite();
        float num = location.X;
        float num2 = location.Y;
        int num3 = GetModuleRows();
        int num4 = GetModuleColumns();
        for (int i = 0; i < num3; i++)
        {
            num = location.X;
            for (int j = 0; j < num4; j++)
            {
                CloneableNode brush = null;
                if (Appearance().GetAlphaByte() != 0)
                {
                    Color color = System.Drawing.Color.FromArgb(Appearance().ToArgb3());
                    if (color != System.Drawing.Color.White)
                    {
                        value2 = new ColorStyle((DeviceColor)color);
                    }
                }
                if (Modules[i, j] == 1)
                {
                    brush = value;
                }
                else
                {
                    brush = value2;
                }
                canvas.GetCurrentRecord().FillRectangle(brush, num, num2, this.Scale(), this.Scale());
                num += this.Scale();
            }
            num2 += this.Scale();
        }
    }

    /// <summary>
    /// Cell width is size.Width / row count + Scale() and cell height is size.Height / column count
    /// + Scale(). Cells advance by those amounts from location, row by row.
    /// </summary>
    public void DrawInSize(DocumentCanvas canvas, PointF location, SizeF size)
    {
        EncodeAndPlace();
        float num = location.X;
        float num2 = location.Y;
        float num3 = 0f;
        float num4 = 0f;
        int num5 = GetModuleRows();
        int num6 = GetModuleColumns();
        num3 = size.Width / num5 + this.Scale();
        num4 = size.Height / num6 + this.Scale();
        CloneableNode value = ColorBrushCache.GetBlack();
        CloneableNode value2 = ColorBrushCache.GetWhite();
        for (int i = 0; i < num5; i++)
        {
            num = location.X;
            for (int j = 0; j < num6; j++)
            {
                CloneableNode brush = null;
                if (Appearance().GetAlphaByte() != 0)
                {
                    Color color = System.Drawing.Color.FromArgb(Appearance().ToArgb3());
                    if (color != System.Drawing.Color.White)
                    {
                        value2 = new ColorStyle((DeviceColor)color);
                    }
                }
                if (Modules[i, j] == 1)
                {
                    brush = value;
                }
                else
                {
                    brush = value2;
                }
                canvas.GetCurrentRecord().FillRectangle(brush, num, num2, num3, num4);
                num += num3;
            }
            num2 += num4;
        }
    }

    /// <summary>
    /// Same cell sizing and layout as DrawInSize, taking the corner and size from the rectangle.
    /// </summary>
    public void DrawInRectangle(DocumentCanvas canvas, RectangleF rectanglar)
    {
        EncodeAndPlace();
        float num = rectanglar.X;
        float num2 = rectanglar.Y;
        float num3 = 0f;
        float num4 = 0f;
        int num5 = GetModuleRows();
        int num6 = GetModuleColumns();
        num3 = rectanglar.Width / num5 + this.Scale();
        num4 = rectanglar.Height / num6 + this.Scale();
        CloneableNode value = ColorBrushCache.GetBlack();
        CloneableNode value2 = ColorBrushCache.GetWhite();
        for (int i = 0; i < num5; i++)
        {
            num = rectanglar.X;
            for (int j = 0; j < num6; j++)
            {
                CloneableNode brush = null;
                if (Appearance().GetAlphaByte() != 0)
                {
                    Color color = System.Drawing.Color.FromArgb(Appearance().ToArgb3());
                    if (color != System.Drawing.Color.White)
                    {
                        value2 = new ColorStyle((DeviceColor)color);
                    }
                }
                if (Modules[i, j] == 1)
                {
                    brush = value;
                }
                else
                {
                    brush = value2;
                }
                canvas.GetCurrentRecord().FillRectangle(brush, num, num2, num3, num4);
                num += num3;
            }
            num2 += num4;
        }
    }

    /// <summary>
    /// Same cell sizing and layout as DrawInSize, with position and size passed as separate floats.
    /// </summary>
    public void DrawInBounds(DocumentCanvas canvas, float locationX, float locationY, float sizeX, float sizeY)
    {
        EncodeAndPlace();
        float num = locationX;
        float num2 = locationY;
        float num3 = 0f;
        float num4 = 0f;
        int num5 = GetModuleRows();
        int num6 = GetModuleColumns();
        num3 = sizeX / num5 + this.Scale();
        num4 = sizeY / num6 + this.Scale();
        CloneableNode value = ColorBrushCache.GetBlack();
        CloneableNode value2 = ColorBrushCache.GetWhite();
        for (int i = 0; i < num5; i++)
        {
            num = locationX;
            for (int j = 0; j < num6; j++)
            {
                CloneableNode brush = null;
                if (Appearance().GetAlphaByte() != 0)
                {
                    Color color = System.Drawing.Color.FromArgb(Appearance().ToArgb3());
                    if (color != System.Drawing.Color.White)
                    {
                        value2 = new ColorStyle((DeviceColor)color);
                    }
                }
                if (Modules[i, j] == 1)
                {
                    brush = value;
                }
                else
                {
                    brush = value2;
                }
                canvas.GetCurrentRecord().FillRectangle(brush, num, num2, num3, num4);
                num += num3;
            }
            num2 += num4;
        }
    }

    public override void Render(DocumentCanvas canvas)
    {
        // Draws at the element's own location.
        this.Render(canvas, Location());
    }
}
