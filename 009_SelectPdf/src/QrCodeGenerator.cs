/*
 * Turns Text() into a QR symbol and paints it either into a GDI+ bitmap or as filled rectangles on
 * a document canvas. Every drawing entry point first calls BuildMatrix. BuildMatrix asks
 * DetectMode for the mode, version and error-correction level; in mixed mode it also cuts the text
 * into segments and sums their bit costs. It then lays the fixed patterns and reserved areas into
 * modules, has EncodeData produce the interleaved data and error-correction bits, and lets
 * PlaceData write them with the mask into maskedModules. Format bits are written after the data,
 * and AddQuietZone then pads both grids, so every drawing loop walks 2 * quietZone +
 * sideModuleCount cells per side. A cell is dark when the pattern grid marks it dark or the data
 * grid marks it as a dark data cell; all others take the light brush, which is white unless
 * Appearance supplies a non-transparent, non-white color.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed partial class QrCodeGenerator : DrawableElement3
{
    /// <summary>
    /// The enum's integer value is the version number: the setter turns it into a side length, and
    /// DetectMode builds it as (QrVersion)(i + 1) from a zero-based table index.
    /// </summary>
    private QrVersion version = QrVersion.Version01;
    /// <summary>
    /// Modules per side without the quiet zone, 4 * (version - 1) + 21: 21 for Version01, 25 for
    /// Version02, 177 for Version40. Only the Version setter changes it, so assign the version
    /// through that method to keep the two in step.
    /// </summary>
    internal int sideModuleCount = 21;
    /// <summary>
    /// Function-pattern grid: finders, separators, timing and alignment patterns, the dark module,
    /// and the format and version bits. Its IsReserved flags tell PlaceData which cells to skip.
    /// After AddQuietZone it is larger by 2 * quietZone per side and every cell is shifted by
    /// quietZone.
    /// </summary>
    internal QrModule[,] modules;
    /// <summary>
    /// Data grid built by PlaceData: only data cells get IsReserved, and their IsDark already holds
    /// the masked bit. Renderers paint a cell dark from this grid only when both flags are set, and
    /// they index it [column, row] while reading modules as [row, column].
    /// </summary>
    internal QrModule[,] maskedModules;
    /// <summary>
    /// True while BuildMatrix is collecting and encoding several segments; DetectMode then cuts off
    /// the next segment instead of classifying the whole text.
    /// </summary>
    private bool isMixed;
    /// <summary>
    /// When false, DetectMode skips choosing the version and error-correction level. It is off
    /// while segments are cut and switched back on for the final empty-text call, so capacity is
    /// judged once, on the total mixedBitCount.
    /// </summary>
    private bool resolveSettings = true;
    /// <summary>
    /// Leading part of Text() that DetectMode found encodable in one mode; a null value ends
    /// BuildMatrix's segment loop.
    /// </summary>
    private string currentSegment;
    /// <summary>
    /// Text after currentSegment, or null when the segment reaches the end; BuildMatrix feeds it
    /// back through Text() for the next DetectMode call.
    /// </summary>
    private string remainingText;
    /// <summary>
    /// Running bit total of all segments (mode indicator, count field and data), summed in
    /// BuildMatrix and compared with the mixed-mode capacity tables.
    /// </summary>
    private int mixedBitCount;
    /// <summary>
    /// Segments still to encode after the current one; EncodeData pads and adds error correction
    /// only when this reaches 0.
    /// </summary>
    private int remainingSegments;
    /// <summary>
    /// Segment texts and their modes, added in matching order, so index k of one list belongs to
    /// index k of the other.
    /// </summary>
    private List<string> segments = new List<string>();
    private List<EncodingMode> segmentModes = new List<EncodingMode>();
    /// <summary>
    /// Set by CreateImage when no Size is given; the bitmap loops then step by Scale() per cell
    /// instead of by the computed module size.
    /// </summary>
    internal bool usePixelScale;
    private EncodingMode mode;
    /// <summary>
    /// Low until DetectMode picks a level; when the caller never set one and the version is chosen
    /// automatically, DetectMode replaces it with Medium.
    /// </summary>
    private ErrorCorrectionLevel errorCorrection = ErrorCorrectionLevel.Low;
    /// <summary>
    /// Data codeword count as returned by tables.ModeIndicator(); the padding loops stop when the
    /// bit stream reaches this many bytes.
    /// </summary>
    private int dataCodewordCount;
    /// <summary>
    /// Block layout from tables.BlockSizes(): index 0 is the number of blocks in the first group
    /// and index 2 their data codewords. A six-entry array adds a second group, with its block
    /// count at index 3 and its codewords at index 5.
    /// </summary>
    private int[] blockSizes;
    /// <summary>
    /// These flags record explicit choices. Only the setters raise them and nothing here clears
    /// them; DetectMode's own calls to Mode and Version raise modeSet and versionSet as well.
    /// </summary>
    private bool modeSet;
    private bool versionSet;
    private bool errorCorrectionSet;
    /// <summary>
    /// Set by DetectMode when the text holds a character outside the digit, alphanumeric,
    /// lower-case and half-width katakana sets; it makes EncodeData emit an ECI header before
    /// byte-mode data.
    /// </summary>
    private bool useEci;
    /// <summary>
    /// ECI assignment written in the header. It is 3 unless DetectMode finds a character outside
    /// 0x20–0xFF that one of the Is...Char tests accepts.
    /// </summary>
    private int eciAssignment = 3;
    /// <summary>
    /// Built from version and errorCorrection at the start of each matrix build, after DetectMode
    /// has settled both. EncodeData, PlaceFormatInfo and ReserveFormatAreas read counts and bit
    /// rows from it.
    /// </summary>
    private QrCodeTables tables;
    /// <summary>
    /// Raised when DetectMode starts before any mode was set. It lets a fixed version with too long
    /// a text fall back to mixed segments instead of throwing.
    /// </summary>
    private bool canSwitchToMixed;
    /// <summary>
    /// Defaults: one unit per module and a two-module quiet zone on every side.
    /// </summary>
    public QrCodeGenerator()
    {
        Scale(1.0F);
        Options().QuietZone(2);
    }
    public QrVersion Version()
    {
        return version;
    }
    /// <summary>
    /// Updates the side length together with the version. Assigning default(QrVersion) leaves
    /// versionSet unchanged, and DetectMode treats that value as no version chosen either way.
    /// </summary>
    public void Version(QrVersion value)
    {
        this.version = value;
        this.sideModuleCount = (((int)this.version - 1) * 4) + 21;
        if (value != default(QrVersion))
        {
            this.versionSet = true;
        }
    }
    public ErrorCorrectionLevel ErrorCorrection()
    {
        return this.errorCorrection;
    }
    /// <summary>
    /// Marks the level as chosen, which makes DetectMode check capacity at this level rather than
    /// pick one.
    /// </summary>
    public void ErrorCorrection(ErrorCorrectionLevel value)
    {
        this.errorCorrection = value;
        this.errorCorrectionSet = true;
    }
    public EncodingMode Mode()
    {
        return this.mode;
    }
    /// <summary>
    /// DetectMode also calls this with the detected mode, so modeSet is true after any build.
    /// </summary>
    public void Mode(EncodingMode value)
    {
        this.mode = value;
        this.modeSet = true;
    }
    /// <summary>
    /// Builds the matrix and draws it into a new 32-bit bitmap. With no Size set, the bitmap is (2
    /// * quietZone + sideModuleCount) * Scale() pixels square. With a Size, the bitmap takes that
    /// size, and the square symbol fills its shorter side and is centred along the longer one. The
    /// caller owns the returned bitmap.
    /// </summary>
    public override System.Drawing.Image CreateImage()
    {
        BuildMatrix();
        DpiConverter converter = new DpiConverter();
        float x = 0f;
        float width = 0f;
        float height = 0f;
        float y = 0f;
        // Rectangle size when no Size is set: Scale() passed through DpiConverter.ToBase with the
        // point unit, while positions then advance by raw Scale().
        float moduleSize = converter.ToBase(Scale(), MeasureUnit2.Point);
        int quietZone;
        quietZone = (int)Options().QuietZone();
        width = 0;
        height = 0;
        x = 0;
        y = 0;
        Bitmap bitmap;
        Graphics graphics;
        Brush lightBrush = null;
        Brush darkBrush;
        Color backColor;
        SizeF codeSize = SizeF.Empty;
        // Fit to the shorter side. Example: Size 200 x 100, quiet zone 2, version 1 gives 25 cells
        // and a module size of 100 / 25 = 4. MeasureSize then returns 100 x 100, so x starts at
        // (200 - 100) / 2 = 50 and y at 0.
        if (Size() != SizeF.Empty)
        {
            this.usePixelScale = false;
            codeSize = MeasureSize(Size());
            width = Size().Width;
            height = Size().Height;
            if (width <= height)
            {
                moduleSize = width / (2 * quietZone + this.sideModuleCount);
                x = 0;
                y = (height - codeSize.Height) / 2;
            }
            else
            {
                moduleSize = height / (2 * quietZone + this.sideModuleCount);
                x = (width - codeSize.Width) / 2;
                y = 0;
            }
        }
        else
        {
            this.usePixelScale = true;
            // Example: Scale 3 with quiet zone 2 and version 1 gives a 75 x 75 bitmap.
            width = (2 * quietZone + this.sideModuleCount) * Scale();
            height = (2 * quietZone + this.sideModuleCount) * Scale();
        }
        // Float sizes are truncated to whole pixels here.
        bitmap = new Bitmap((int)width, (int)height, System.Drawing.Imaging.PixelFormat.Format32bppRgb);
        graphics = Graphics.FromImage(bitmap);
        try
        {
            // The light brush starts white; a non-white, non-transparent Appearance color replaces
            // it below, checked again for every cell.
            graphics.Clear(Color.White);
            lightBrush = Brushes.White;
            darkBrush = Brushes.Black;
            int rows = 2 * quietZone + this.sideModuleCount;
            int columns = 2 * quietZone + this.sideModuleCount;
            for (int i = 0; i < rows; ++i)
            {
                for (int j = 0; j < columns; ++j)
                {
                    Brush brush = null;
                    // Alpha 0 keeps white, so a fully transparent Appearance never tints light
                    // cells.
                    if (Appearance().GetAlphaByte() != 0)
                    {
                        backColor = Color.FromArgb(Appearance().ToArgb3());
                        if (backColor != Color.White && lightBrush == Brushes.White)
                        {
                            lightBrush = new SolidBrush(backColor);
                        }
                    }
                    // The pattern grid decides first, and a dark data cell from maskedModules then
                    // overrides it. Data cells are never dark in modules, so light data cells fall
                    // back to the light brush.
                    if (modules[i, j].IsDark)
                    {
                        brush = darkBrush;
                    }
                    else
                    {
                        brush = lightBrush;
                    }
                    if (maskedModules[j, i].IsReserved && maskedModules[j, i].IsDark)
                    {
                        brush = darkBrush;
                    }
                    graphics.FillRectangle(brush, x, y, moduleSize, moduleSize);
                    // In pixel-scale mode x moves by Scale(), matching the bitmap width computed
                    // from Scale() above.
                    if (usePixelScale)
                    {
                        x += Scale();
                    }
                    else
                    {
                        x += moduleSize;
                    }
                }
                if (usePixelScale)
                {
                    y += Scale();
                }
                else
                {
                    y += moduleSize;
                }
                // Each row starts back at the left edge: 0, or the centring offset when the Size
                // is wider than it is tall.
                if (Size() != SizeF.Empty)
                {
                    if (width <= height)
                    {
                        x = 0;
                    }
                    else
                    {
                        x = (width - codeSize.Width) / 2;
                    }
                }
                else
                {
                    x = 0;
                }
            }
        }
        finally
        {
            // The Graphics and any light brush made here are disposed; the bitmap is returned to
            // the caller.
            if (graphics != null) ((IDisposable)graphics).Dispose();
            if (lightBrush != null && lightBrush != Brushes.White) lightBrush.Dispose();
            this.usePixelScale = false;
        }
        return bitmap;
    }
    /// <summary>
    /// Builds the matrix and stretches it over a bitmap of exactly the given size. Modules are
    /// size.Width / cells wide and size.Height / cells tall, so they need not be square. Appearance
    /// is consulted as in CreateImage.
    /// </summary>
    public Image CreateSizedImage(SizeF size)
    {
        BuildMatrix();
        float width = 0f;
        float height = 0f;
        float x = 0f;
        float y = 0f;
        int quietZone;
        quietZone = (int)Options().QuietZone();
        width = size.Width;
        height = size.Height;
        Bitmap bitmap;
        int i, j;
        float moduleWidth, moduleHeight;
        bitmap = new Bitmap((int)width, (int)height, System.Drawing.Imaging.PixelFormat.Format32bppRgb);
        moduleWidth = 0; moduleHeight = 0;
        Graphics graphics;
        Brush brush;
        Brush lightBrush = Brushes.White;
        graphics = Graphics.FromImage(bitmap);
        try
        {
            graphics.Clear(Color.White);
            Brush darkBrush = Brushes.Black;
            int rows = 2 * quietZone + this.sideModuleCount;
            int columns = 2 * quietZone + this.sideModuleCount;
            // Example: 300 x 150 pixels with 25 cells per side gives modules 12 wide and 6 tall.
            // rows and columns are equal, so which one divides which side does not change the
            // result.
            moduleWidth = width / rows;
            moduleHeight = height / columns;
            for (i = 0; i < rows; ++i)
            {
                for (j = 0; j < columns; ++j)
                {
                    brush = null;
                    Color backColor;
                    if (Appearance().GetAlphaByte() != 0)
                    {
                        backColor = Color.FromArgb(Appearance().ToArgb3());
                        if (backColor != Color.White && lightBrush == Brushes.White)
                        {
                            lightBrush = new SolidBrush(backColor);
                        }
                    }
                    if (modules[i, j].IsDark)
                    {
                        brush = darkBrush;
                    }
                    else
                    {
                        brush = lightBrush;
                    }
                    if (maskedModules[j, i].IsReserved && maskedModules[j, i].IsDark)
                    {
                        brush = darkBrush;
                    }
                    graphics.FillRectangle(brush, x, y, moduleWidth, moduleHeight);
                    if (this.usePixelScale)
                    {
                        x += Scale();
                    }
                    else
                    {
                        x += moduleWidth;
                    }
                }
                if (this.usePixelScale)
                {
                    y += Scale();
                }
                else
                {
                    y += moduleHeight;
                }
                // Every branch resets x to 0, so the stretched symbol always starts at the left
                // edge.
                if (Size() != SizeF.Empty)
                {
                    if (width <= height)
                    {
                        x = 0;
                    }
                    else
                    {
                        x = 0;
                    }
                }
                else
                {
                    x = 0;
                }
            }
        }
        finally
        {
            if (graphics != null) ((IDisposable)graphics).Dispose();
            if (lightBrush != Brushes.White) lightBrush.Dispose();
        }
        return bitmap;
    }
    /// <summary>
    /// Returns the extent the symbol covers when square modules fit the shorter side of the given
    /// size: the cell count times the module size in each direction. Only the final x and y decide
    /// the result; the painting onto the scratch bitmap does not.
    /// </summary>
    private SizeF MeasureSize(SizeF size)
    {
        Graphics graphics;
        Brush brush;
        // Scratch bitmap of the requested size, used only as a surface to paint on here.
        Bitmap scratch = new Bitmap((int)size.Width, (int)size.Height);
        graphics = Graphics.FromImage(scratch);
        // Runs a full build again, so CreateImage with a Size builds the matrix twice.
        BuildMatrix();
        float width, height, moduleSize;
        int i, j;
        float x, y;
        int quietZone = (int)Options().QuietZone();
        Brush darkBrush = Brushes.Black;
        Brush lightBrush = Brushes.White;
        Color backColor;
        backColor = Color.FromArgb(Appearance().ToArgb3());
        if (backColor != Color.White)
        {
            lightBrush = new SolidBrush(backColor);
        }
        width = 0; height = 0; x = 0; y = 0; moduleSize = 0;
        width = size.Width;
        height = size.Height;
        // Same fit rule as CreateImage, so the two agree on the module size.
        if (width <= height)
        {
            moduleSize = width / (2 * quietZone + this.sideModuleCount);
        }
        else
        {
            moduleSize = height / (2 * quietZone + this.sideModuleCount);
        }
        int rows = 2 * quietZone + this.sideModuleCount;
        int columns = 2 * quietZone + this.sideModuleCount;
        for (i = 0; i < rows; i++)
        {
            x = 0;
            for (j = 0; j < columns; j++)
            {
                brush = null;
                if (modules[i, j].IsDark)
                {
                    brush = darkBrush;
                }
                else
                {
                    brush = lightBrush;
                }
                if (maskedModules[j, i].IsReserved && maskedModules[j, i].IsDark)
                {
                    brush = darkBrush;
                }
                graphics.FillRectangle(brush, x, y, moduleSize, moduleSize);
                x += moduleSize;
            }
            y += moduleSize;
        }
        // x is reset only at the start of each row, so it ends at columns * moduleSize, and y at
        // rows * moduleSize. Example: size 200 x 100 with 25 cells gives 4-unit modules and
        // returns 100 x 100.
        graphics.Dispose();
        scratch.Dispose();
        if (lightBrush != Brushes.White)
        {
            lightBrush.Dispose();
        }
        return new SizeF(x, y);
    }
    /// <summary>
    /// Draws the symbol on the canvas's current record with its top-left corner at location.
    /// Without a Size, each module is Scale() units. With a Size, modules fit the shorter side and,
    /// unlike CreateImage, the symbol is not centred.
    /// </summary>
    public override void Render(DocumentCanvas canvas, System.Drawing.PointF location)
    {
        BuildMatrix();
        float moduleSize;
        int quietZone = (int)Options().QuietZone();
        int row, column;
        float x, width, height;
        CloneableNode brush, lightBrush;
        float y;
        DeviceColor backColor;
        // Black and white brushes come from ColorBrushCache; a ColorStyle is made only for a
        // non-white, non-transparent Appearance.
        CloneableNode darkBrush = ColorBrushCache.GetBlack();
        lightBrush = ColorBrushCache.GetWhite();
        backColor = Appearance();
        Color color;
        if (backColor.GetAlphaByte() != 0)
        {
            backColor = Appearance();
            color = Color.FromArgb(backColor.ToArgb3());
            if (color != Color.White)
            {
                lightBrush = new ColorStyle((DeviceColor)color);
            }
        }
        x = location.X;
        y = location.Y;
        moduleSize = Scale();
        width = 0;
        height = 0;
        if (Size() != SizeF.Empty)
        {
            width = Size().Width;
            height = Size().Height;
            if (width <= height)
            {
                moduleSize = width / (2 * quietZone + this.sideModuleCount);
            }
            else
            {
                moduleSize = height / (2 * quietZone + this.sideModuleCount);
            }
        }
        else
        {
            width = (2 * quietZone + this.sideModuleCount) * moduleSize;
            height = (2 * quietZone + this.sideModuleCount) * moduleSize;
        }
        Color cellColor;
        int rows = (2 * quietZone + this.sideModuleCount);
        int columns = (2 * quietZone + this.sideModuleCount);
        for (row = 0; row < rows; ++row)
        {
            // Each row restarts at location.X, while y keeps accumulating.
            x = location.X;
            for (column = 0; column < columns; ++column)
            {

                brush = null;
                backColor = Appearance();
                if (backColor.GetAlphaByte() != 0)
                {
                    backColor = Appearance();
                    cellColor = Color.FromArgb(backColor.ToArgb3());
                    if (cellColor != Color.White)
                    {
                        lightBrush = new ColorStyle((DeviceColor)cellColor);
                    }
                }
                if (modules[row, column].IsDark)
                {
                    brush = darkBrush;
                }
                else
                {
                    brush = lightBrush;
                }
                if (maskedModules[column, row].IsReserved && maskedModules[column, row].IsDark)
                {
                    brush = darkBrush;
                }
                // Every cell is filled, quiet zone included, so the light color also paints the
                // border.
                canvas.GetCurrentRecord().FillRectangle(brush, x, y, moduleSize, moduleSize);
                x += moduleSize;
            }
            y += moduleSize;
        }
    }
    /// <summary>
    /// Point-and-size form of DrawInBounds.
    /// </summary>
    public void DrawInSize(DocumentCanvas canvas, PointF location, SizeF size)
    {
        DrawInBounds(canvas, location.X, location.Y, size.Width, size.Height);
    }
    /// <summary>
    /// Rectangle form of DrawInBounds.
    /// </summary>
    public void DrawInRect(DocumentCanvas canvas, RectangleF bounds)
    {
        DrawInBounds(canvas, bounds.X, bounds.Y, bounds.Width, bounds.Height);
    }
    /// <summary>
    /// Draws the symbol stretched to fill the box exactly, with module width width / cells and
    /// height height / cells, so a non-square box gives non-square modules.
    /// </summary>
    public void DrawInBounds(DocumentCanvas canvas, float x, float y, float width, float height)
    {
        BuildMatrix();
        int row, column;
        float left;
        CloneableNode brush, lightBrush;
        float top, moduleWidth, moduleHeight;
        DeviceColor backColor;
        int quietZone = (int)Options().QuietZone();
        CloneableNode darkBrush = ColorBrushCache.GetBlack();
        lightBrush = ColorBrushCache.GetWhite();
        backColor = Appearance();
        if (backColor.GetAlphaByte() != 0)
        {
            backColor = Appearance();
            Color color = Color.FromArgb(backColor.ToArgb3());
            if (color != Color.White)
            {
                lightBrush = new ColorStyle((DeviceColor)color);
            }
        }
        left = x;
        top = y;
        moduleWidth = 0;
        moduleHeight = 0;
        int rows = (2 * quietZone + this.sideModuleCount);
        int columns = (2 * quietZone + this.sideModuleCount);
        // Example: a 100 x 50 box with quiet zone 2 and version 1 (25 cells) gives modules 4 wide
        // and 2 tall.
        moduleWidth = width / rows;
        moduleHeight = height / columns;
        for (row = 0; row < rows; ++row)
        {
            left = x;
            for (column = 0; column < columns; ++column)
            {
                brush = null;
                backColor = Appearance();
                if (backColor.GetAlphaByte() != 0)
                {
                    backColor = Appearance();
                    Color color = Color.FromArgb(backColor.ToArgb3());
                    if (color != Color.White)
                    {
                        lightBrush = new ColorStyle((DeviceColor)color);
                    }
                }
                if (modules[row, column].IsDark)
                {
                    brush = darkBrush;
                }
                else
                {
                    brush = lightBrush;
                }
                if (maskedModules[column, row].IsReserved && maskedModules[column, row].IsDark)
                {
                    brush = darkBrush;
                }
                canvas.GetCurrentRecord().FillRectangle(brush, left, top, moduleWidth, moduleHeight);
                left += moduleWidth;
            }
            top += moduleHeight;
        }
    }
    /// <summary>
    /// Draws at the element's own Location(), with Scale()-sized or Size-fitted modules.
    /// </summary>
    public override void Render(DocumentCanvas canvas)
    {
        Render(canvas, this.Location());
    }
    /// <summary>
    /// Runs the whole pipeline on the current settings and Text(): DetectMode, the segment loop in
    /// mixed mode, then patterns, reserved areas, data, format bits and quiet zone, in that order.
    /// Every drawing method calls it first, so the matrix is rebuilt on each draw.
    /// </summary>
    internal void BuildMatrix()
    {
        string originalText = Text();
        bool searchVersion = !this.versionSet || this.version == default(QrVersion);
        this.segments.Clear();
        this.segmentModes.Clear();
        this.mixedBitCount = 0;
        this.useEci = false;
        this.eciAssignment = 3;
        // An explicit MixingMode, or a build that already went mixed, starts segmenting right
        // away and holds off version selection until every segment's bit cost is known.
        if (mode == EncodingMode.MixingMode || this.isMixed)
        {
            this.isMixed = true;
            resolveSettings = false;
        }
        // Besides mode, version and level, in mixed mode this call fills currentSegment and
        // remainingText for the first segment.
        this.DetectMode();
        bool[] dataBits;
        int segmentIndex;
        if (isMixed)
        {
            // Per-segment costs use the 4-bit mode indicator and the count-field widths that
            // EncodeData uses below Version10 (10, 9 and 8 bits); the total is recomputed for the
            // chosen version after the loop.
            int modeBits = 4;
            int numericCountBits = 10;
            int alphaCountBits = 9;
            int binaryCountBits = 8;
            int numericGroupBits = 10;
            int alphaPairBits = 11;
            int byteBits = 8;
            while (currentSegment != null)
            {
                // Numeric cost: 10 bits per full group of three digits, plus 4 bits for one
                // leftover digit or 7 bits for two. Example: "12345" costs 4 + 10 + 10 + 7 = 31
                // bits.
                if (mode == EncodingMode.NumericMode)
                {
                    if (currentSegment.Length % 3 == 0)
                    {
                        mixedBitCount = mixedBitCount + modeBits + numericCountBits + numericGroupBits * (currentSegment.Length / 3);
                    }
                    else if (currentSegment.Length % 3 == 1)
                    {
                        mixedBitCount = mixedBitCount + modeBits + numericCountBits + numericGroupBits * (currentSegment.Length / 3) + 4;
                    }
                    else if (currentSegment.Length % 3 == 2)
                    {
                        mixedBitCount = mixedBitCount + modeBits + numericCountBits + numericGroupBits * (currentSegment.Length / 3) + 7;
                    }
                }
                // Alphanumeric cost: 11 bits per pair, plus 6 bits for an odd last character.
                // Example: "ABC" costs 4 + 9 + 11 + 6 = 30 bits.
                if (mode == EncodingMode.AlphaNumericMode)
                {
                    if (currentSegment.Length % 2 == 0)
                    {
                        mixedBitCount = mixedBitCount + modeBits + alphaCountBits + alphaPairBits * (currentSegment.Length / 2);
                    }
                    else if (currentSegment.Length % 2 == 1)
                    {
                        mixedBitCount = mixedBitCount + modeBits + alphaCountBits + alphaPairBits * (currentSegment.Length / 2) + 6;
                    }
                }
                // Byte cost: 8 bits per character, so "ab" costs 4 + 8 + 16 = 28 bits; an ECI
                // header is not counted here.
                if (mode == EncodingMode.BinaryMode)
                {
                    mixedBitCount = mixedBitCount + modeBits + binaryCountBits + byteBits * currentSegment.Length;
                }
                // The mode stored is the one DetectMode set through Mode() for this segment.
                segments.Add(currentSegment);
                segmentModes.Add(mode);
                // Last segment: clearing the text and currentSegment ends the loop after one more
                // DetectMode call. With resolveSettings back on, that call picks or checks the
                // version against mixedBitCount using the mixed-mode tables.
                if (remainingText == null)
                {
                    Text(string.Empty);
                    currentSegment = null;
                    mode = EncodingMode.MixingMode;
                    this.resolveSettings = true;
                }
                else
                {
                    // Otherwise the rest becomes the text, and DetectMode cuts the next segment
                    // from it.
                    Text(remainingText);
                }
                this.DetectMode();
            }
            // The total is recomputed with the count widths of the chosen version and the ECI
            // headers, and the settings are resolved again until both agree.
            while (this.MixedBits() != this.mixedBitCount)
            {
                this.mixedBitCount = this.MixedBits();
                if (searchVersion)
                {
                    Version(default(QrVersion));
                }
                mode = EncodingMode.MixingMode;
                this.DetectMode();
            }
        }
        // Tables are built only now, after DetectMode has fixed the version and level; everything
        // below reads them.
        tables = new QrCodeTables(this.version, this.errorCorrection);
        // A fresh grid in which every cell starts with all flags false: light, unreserved and
        // outside any pattern.
        this.modules = new QrModule[sideModuleCount, sideModuleCount];
        // Finders go at the three corners (0, 0), (side - 7, 0) and (0, side - 7); each call also
        // lays the light separator on the sides that face the rest of the symbol.
        DrawFinderPattern(0, 0);
        DrawFinderPattern(sideModuleCount - 7, 0);
        DrawFinderPattern(0, sideModuleCount - 7);
        // Timing goes in after the finders; its loop starts at index 8 to stay clear of the finder
        // areas.
        DrawTimingPatterns();
        // Version 1 has no alignment patterns. For larger versions every pair of positions from
        // GetAlignmentPositions is tried, and a centre already inside a finder (IsPattern) is
        // skipped. Timing cells do not carry IsPattern, so alignment patterns may overwrite them.
        if (version != QrVersion.Version01)
        {
            int[] positions = GetAlignmentPositions();
            foreach (int row in positions)
            {
                foreach (int column in positions)
                {
                    if (!modules[row, column].IsPattern)
                    {
                        this.DrawAlignmentPattern(row, column);
                    }
                }
            }
        }
        // Must run before PlaceData so that the format and version-information cells are reserved
        // and skipped; for version 7 and up it also writes the version bits now.
        this.ReserveFormatAreas();
        dataBits = null;
        // Each segment is encoded again from its own text and mode, and the bit arrays are joined
        // in order. remainingSegments drops before each EncodeData call, so only the last
        // segment's call adds padding and error-correction codewords.
        if (this.isMixed)
        {
            List<bool> allBits = new List<bool>();
            this.remainingSegments = this.segments.Count;
            segmentIndex = 0;
            foreach (string segment in this.segments)
            {
                this.remainingSegments--;
                Text(segment);
                this.mode = this.segmentModes[segmentIndex];
                dataBits = EncodeData();
                foreach (bool bit in dataBits)
                {
                    allBits.Add(bit);
                }
                segmentIndex++;
            }
            dataBits = allBits.ToArray();
            Text(originalText);
        }
        else
        {
            // Single-mode text: EncodeData returns the whole final stream, with data and error
            // correction interleaved.
            dataBits = EncodeData();
        }
        // Data is placed before the format bits and the quiet zone: PlaceData reads the unpadded
        // modules to find free cells, and the quiet zone shifts every coordinate.
        PlaceData(dataBits);
        PlaceFormatInfo();
        AddQuietZone();
    }
    /// <summary>
    /// Replaces both grids with copies that have quietZone default cells added on every side; the
    /// old cell at (r, c) lands at (r + quietZone, c + quietZone). Example: version 1 with quiet
    /// zone 2 becomes 25 x 25, with the symbol at indices 2 to 22.
    /// </summary>
    private void AddQuietZone()
    {
        int quietZone = (int)Options().QuietZone();
        int rows = sideModuleCount + 2 * quietZone;
        int columns = sideModuleCount + 2 * quietZone;
        QrModule[,] paddedModules = new QrModule[rows, columns];
        QrModule[,] paddedMaskedModules = new QrModule[rows, columns];
        for (int row = quietZone; row < rows - quietZone; row++)
        {
            for (int column = quietZone; column < columns - quietZone; column++)
            {
                paddedModules[row, column] = modules[row - quietZone, column - quietZone];
                paddedMaskedModules[row, column] = maskedModules[row - quietZone, column - quietZone];
            }
        }
        modules = paddedModules;
        maskedModules = paddedMaskedModules;
    }
    /// <summary>
    /// Lays a finder pattern with its top-left corner at (x, y): a dark 7 x 7 ring, a light 5 x 5
    /// ring and a solid dark 3 x 3 core. It also lays the light separator strip one module outside
    /// the finder on each side that lies inside the grid. Every touched cell is reserved and marked
    /// IsPattern, so alignment placement can avoid it.
    /// </summary>
    private void DrawFinderPattern(int x, int y)
    {
        int xPos = x;
        int yPos = y;
        // Each pass paints one cell of each of the four ring edges: the edges at second index y
        // and y + 6, walked by xPos, and the edges at first index x and x + 6, walked by yPos.
        while (xPos < x + 7)
        {
            modules[xPos, y].IsDark = true;
            modules[xPos, y].IsReserved = true;
            modules[xPos, y].IsPattern = true;
            modules[xPos, y + 6].IsDark = true;
            modules[xPos, y + 6].IsReserved = true;
            modules[xPos, y + 6].IsPattern = true;
            // The separator goes on whichever side stays inside the grid: after the finder when
            // there is room (index y + 7), otherwise just before it (y - 1). Example: for the
            // finder at (0, side - 7), y + 7 equals side, so the strip is written at side - 8.
            if (y + 7 < sideModuleCount)
            {
                modules[xPos, y + 7].IsDark = false;
                modules[xPos, y + 7].IsReserved = true;
                modules[xPos, y + 7].IsPattern = true;
            }
            else if (y - 1 >= 0)
            {
                modules[xPos, y - 1].IsDark = false;
                modules[xPos, y - 1].IsReserved = true;
                modules[xPos, y - 1].IsPattern = true;
            }
            modules[x, yPos].IsDark = true;
            modules[x, yPos].IsReserved = true;
            modules[x, yPos].IsPattern = true;
            modules[x + 6, yPos].IsDark = true;
            modules[x + 6, yPos].IsReserved = true;
            modules[x + 6, yPos].IsPattern = true;
            if (x + 7 < sideModuleCount)
            {
                modules[x + 7, yPos].IsDark = false;
                modules[x + 7, yPos].IsReserved = true;
                modules[x + 7, yPos].IsPattern = true;
            }
            else if (x - 1 >= 0)
            {
                modules[x - 1, yPos].IsDark = false;
                modules[x - 1, yPos].IsReserved = true;
                modules[x - 1, yPos].IsPattern = true;
            }
            xPos++;
            yPos++;
        }
        // The separator's corner cell is set on its own. The case where both x + 7 and y + 7 fall
        // outside never arises, because BuildMatrix places no finder at (side - 7, side - 7).
        if (x + 7 < sideModuleCount && y + 7 < sideModuleCount)
        {
            modules[x + 7, y + 7].IsDark = false;
            modules[x + 7, y + 7].IsReserved = true;
            modules[x + 7, y + 7].IsPattern = true;
        }
        else if (x + 7 < sideModuleCount && y + 7 >= sideModuleCount)
        {
            modules[x + 7, y - 1].IsDark = false;
            modules[x + 7, y - 1].IsReserved = true;
            modules[x + 7, y - 1].IsPattern = true;
        }
        else if (x + 7 >= sideModuleCount && y + 7 < sideModuleCount)
        {
            modules[x - 1, y + 7].IsDark = false;
            modules[x - 1, y + 7].IsReserved = true;
            modules[x - 1, y + 7].IsPattern = true;
        }
        // Move one step inward and clear a 5 x 5 ring to light.
        x++;
        y++;
        xPos = x;
        yPos = y;
        while (xPos < x + 5)
        {
            modules[xPos, y].IsDark = false;
            modules[xPos, y].IsReserved = true;
            modules[xPos, y].IsPattern = true;
            modules[xPos, y + 4].IsDark = false;
            modules[xPos, y + 4].IsReserved = true;
            modules[xPos, y + 4].IsPattern = true;
            modules[x, yPos].IsDark = false;
            modules[x, yPos].IsReserved = true;
            modules[x, yPos].IsPattern = true;
            modules[x + 4, yPos].IsDark = false;
            modules[x + 4, yPos].IsReserved = true;
            modules[x + 4, yPos].IsPattern = true;
            xPos++;
            yPos++;
        }
        // One more step inward: a dark 3 x 3 ring, which together with the centre cell below makes
        // a solid dark 3 x 3 block.
        x++;
        y++;
        xPos = x;
        yPos = y;
        while (xPos < x + 3)
        {
            modules[xPos, y].IsDark = true;
            modules[xPos, y].IsReserved = true;
            modules[xPos, y].IsPattern = true;
            modules[xPos, y + 2].IsDark = true;
            modules[xPos, y + 2].IsReserved = true;
            modules[xPos, y + 2].IsPattern = true;
            modules[x, yPos].IsDark = true;
            modules[x, yPos].IsReserved = true;
            modules[x, yPos].IsPattern = true;
            modules[x + 2, yPos].IsDark = true;
            modules[x + 2, yPos].IsReserved = true;
            modules[x + 2, yPos].IsPattern = true;
            xPos++;
            yPos++;
        }
        modules[x + 1, y + 1].IsDark = true;
        modules[x + 1, y + 1].IsReserved = true;
        modules[x + 1, y + 1].IsPattern = true;
    }
    /// <summary>
    /// Lays the alternating timing lines along index 6 in both directions, starting at index 8 with
    /// dark on even indices. It also sets the fixed dark module at (side - 8, 8).
    /// </summary>
    private void DrawTimingPatterns()
    {
        int i = 8;
        // Example: side 21 runs i = 8, 10, 12, setting indices 8, 10 and 12 dark and 9, 11 and 13
        // light; index 13 is the separator cell, which is light anyway.
        while (i < sideModuleCount - 8)
        {
            modules[i, 6].IsDark = true;
            modules[i, 6].IsReserved = true;
            modules[i + 1, 6].IsDark = false;
            modules[i + 1, 6].IsReserved = true;
            modules[6, i].IsDark = true;
            modules[6, i].IsReserved = true;
            modules[6, i + 1].IsDark = false;
            modules[6, i + 1].IsReserved = true;
            i = i + 2;
        }
        // Example: side 21 puts it at (13, 8). ReserveFormatAreas reserves this cell again and
        // PlaceFormatInfo writes no bit there, so it stays dark.
        modules[sideModuleCount - 8, 8].IsDark = true;
        modules[sideModuleCount - 8, 8].IsReserved = true;
    }
    /// <summary>
    /// Lays a 5 x 5 alignment pattern centred on (x, y): a dark outer ring, a light inner ring and
    /// a dark centre. Cells are reserved but not marked IsPattern.
    /// </summary>
    private void DrawAlignmentPattern(int x, int y)
    {
        int xPos = x - 2;
        int yPos = y - 2;
        while (xPos < x + 3)
        {
            modules[xPos, y - 2].IsDark = true;
            modules[xPos, y - 2].IsReserved = true;
            modules[xPos, y + 2].IsDark = true;
            modules[xPos, y + 2].IsReserved = true;
            modules[x - 2, yPos].IsDark = true;
            modules[x - 2, yPos].IsReserved = true;
            modules[x + 2, yPos].IsDark = true;
            modules[x + 2, yPos].IsReserved = true;
            xPos++;
            yPos++;
        }
        xPos = x - 1;
        yPos = y - 1;
        while (xPos < x + 2)
        {
            modules[xPos, y - 1].IsDark = false;
            modules[xPos, y - 1].IsReserved = true;
            modules[xPos, y + 1].IsDark = false;
            modules[xPos, y + 1].IsReserved = true;
            modules[x - 1, yPos].IsDark = false;
            modules[x - 1, yPos].IsReserved = true;
            modules[x + 1, yPos].IsDark = false;
            modules[x + 1, yPos].IsReserved = true;
            xPos++;
            yPos++;
        }
        modules[x, y].IsDark = true;
        modules[x, y].IsReserved = true;
    }
    /// <summary>
    /// Builds the bit stream for Text() in the current mode: mode indicator (with an ECI header for
    /// byte mode when needed), character count, then data. For a single-mode text or the last
    /// segment, it then terminates and pads to the data codeword count and splits the bytes into
    /// blocks. It adds each block's error-correction codewords and returns the data codewords
    /// interleaved across blocks, followed by the error-correction codewords interleaved the same
    /// way. For earlier segments it returns only their unpadded bits.
    /// </summary>
    private bool[] EncodeData()
    {
        List<bool> bits = new List<bool>();
        int i;
        int j;
        List<bool> blockBits;
        int padIndex;
        HuffmanDecoder2 encoder = null;
        string[][] errorBlocks = null;
        EncodingMode currentMode = mode;
        int k;
        // Four-bit mode indicators: 0001 numeric, 0010 alphanumeric, 0100 byte. MixingMode adds
        // nothing, since BuildMatrix gives each segment its own mode before calling here.
        switch (currentMode)
        {
            case EncodingMode.NumericMode:
                bits.Add(false);
                bits.Add(false);
                bits.Add(false);
                bits.Add(true);
                break;
            case EncodingMode.AlphaNumericMode:
                bits.Add(false);
                bits.Add(false);
                bits.Add(true);
                bits.Add(false);
                break;
            case EncodingMode.BinaryMode:
                // The ECI header is 0111 followed by the assignment number as 8 bits, placed
                // before the byte-mode indicator. Example: assignment 3 becomes 00000011.
                if (useEci)
                {
                    bits.Add(false);
                    bits.Add(true);
                    bits.Add(true);
                    bits.Add(true);
                    bool[] eciBits = NumberToBits(eciAssignment.ToString(), 8);
                    foreach (bool bit in eciBits)
                    {
                        bits.Add(bit);
                    }
                }
                bits.Add(false);
                bits.Add(true);
                bits.Add(false);
                bits.Add(false);
                break;
            default:
                break;
        }
        // The count field width depends on the version band. Below Version10 it is 10, 9 or 8 bits
        // for numeric, alphanumeric or byte; below Version27 it is 12, 11 or 16; from Version27 on
        // it is 14, 13 or 16.
        int countBits = 0;
        if (version < QrVersion.Version10)
        {
            currentMode = mode;
            switch (currentMode)
            {
                case EncodingMode.NumericMode:
                    countBits = 10;
                    break;
                case EncodingMode.AlphaNumericMode:
                    countBits = 9;
                    break;
                case EncodingMode.BinaryMode:
                    countBits = 8;
                    break;
            }
        }
        else if (version < QrVersion.Version27)
        {
            currentMode = mode;
            switch (currentMode)
            {
                case EncodingMode.NumericMode:
                    countBits = 12;
                    break;
                case EncodingMode.AlphaNumericMode:
                    countBits = 11;
                    break;
                case EncodingMode.BinaryMode:
                    countBits = 16;
                    break;
            }
        }
        else
        {
            currentMode = mode;
            switch (currentMode)
            {
                case EncodingMode.NumericMode:
                    countBits = 14;
                    break;
                case EncodingMode.AlphaNumericMode:
                    countBits = 13;
                    break;
                case EncodingMode.BinaryMode:
                    countBits = 16;
                    break;
            }
        }
        // Character count, most significant bit first. Example: 5 characters in alphanumeric mode
        // below Version10 give 000000101. A count too large for the width loses its high bits.
        bool[] lengthBits = this.ToBits(Text().Length, countBits);
        for (int n = 0; n < countBits; n++)
        {
            bits.Add(lengthBits[n]);
        }
        // Digits are taken in groups of three, and each group is written as its decimal value: 10
        // bits for three digits, 7 for a final two, 4 for a final one. Example: "12345" gives 123
        // in 10 bits (0001111011) and 45 in 7 bits (0101101).
        if (mode == EncodingMode.NumericMode)
        {
            char[] digits = Text().ToCharArray();
            string group = "";
            for (int n = 0; n < digits.Length; n++)
            {
                group += digits[n];
                // A group closes at every third digit (n % 3 == 2) or at the last digit, whichever
                // comes first.
                if (((n % 3 == 2) && (n != 0)) || n == digits.Length - 1)
                {
                    bool[] groupBits;
                    if (group.ToString().Length == 3)
                    {
                        groupBits = NumberToBits(group, 10);
                    }
                    else if (group.ToString().Length == 2)
                    {
                        groupBits = NumberToBits(group, 7);
                    }
                    else
                    {
                        groupBits = NumberToBits(group, 4);
                    }
                    group = "";
                    foreach (bool bit in groupBits)
                    {
                        bits.Add(bit);
                    }
                }
            }
        }
        else if (mode == EncodingMode.AlphaNumericMode)
        {
            // Characters are paired. The first of a pair contributes 45 times its
            // AlphanumericIndex and the second adds its own index, written in 11 bits; an unpaired
            // last character is written alone in 6 bits.
            char[] chars = Text().ToCharArray();
            string pending = "";
            int value = 0;
            for (int n = 0; n < chars.Length; n++)
            {
                // pending tracks whether the current pair is still open. It is set to null after a
                // pair is written, and appending a character to null yields a one-character
                // string, so at the last index a length of 1 marks an unpaired character.
                pending += chars[n];
                if (n % 2 == 0)
                {
                    if (n + 1 != chars.Length)
                    {
                        value = 45 * tables.AlphanumericIndex(chars[n]);
                    }
                }
                if (n % 2 == 1)
                {
                    if (n != 0)
                    {
                        value = value + tables.AlphanumericIndex(chars[n]);
                        bool[] pairBits = ToBits(value, 11);
                        value = 0;
                        foreach (bool bit in pairBits)
                        {
                            bits.Add(bit);
                        }
                        pending = null;
                    }
                }
                // Example: "ABC" writes A and B as one 11-bit value, then C alone in 6 bits at
                // index 2; a one-character text reaches this test at index 0.
                if (n != 1)
                {
                    if (pending != null)
                    {
                        if (n + 1 == chars.Length)
                        {
                            if (pending.Length == 1)
                            {
                                value = tables.AlphanumericIndex(chars[n]);
                                bool[] charBits = ToBits(value, 6);
                                value = 0;
                                foreach (bool bit in charBits)
                                {
                                    bits.Add(bit);
                                }
                            }
                        }
                    }
                }
            }
        }
        else if (mode == EncodingMode.BinaryMode)
        {
            // Each character becomes one byte. Printable ASCII, 0xA1–0xFF, line feed and carriage
            // return keep their own code. Half-width katakana and Cyrillic are shifted into
            // 0xA1–0xFF, and 0x0104–0x017E goes through a named System.Text encoding. Anything
            // else, including tab and 0x7F–0xA0, throws EncodingException.
            char[] chars = Text().ToCharArray();
            for (int n = 0; n < chars.Length; n++)
            {
                int code = 0;
                if ((Text()[n] >= '\x20') && (Text()[n] <= '\x7E'))
                {
                    code = (int)chars[n];
                }
                else if (((Text()[n] >= '\xA1') && (Text()[n] <= '\xFF')) || Text()[n] == '\n' || Text()[n] == '\r')
                {
                    code = (int)chars[n];
                }
                else if ((Text()[n] >= '\xFF61') && (Text()[n] <= '\xFF9F'))
                {
                    // 65152 + 64 is 0xFEC0, so 0xFF61 maps to 0xA1 and 0xFF9F to 0xDF.
                    code = (int)chars[n] - 65152 - 64;
                }
                else if ((Text()[n] >= '\x0401') && (Text()[n] <= '\x045F'))
                {
                    // 864 is 0x360, so 0x0401 maps to 0xA1 and 0x045F to 0xFF.
                    code = (int)chars[n] - 864;
                }
                else if ((Text()[n] >= '\x0104') && (Text()[n] <= '\x017E'))
                {
                    // Only the first byte the encoding returns is kept.
                    code = System.Text.Encoding.GetEncoding(StringResolver.Decode(-75512325)).GetBytes(Text()[n].ToString())[0];
                }
                else
                {
                    throw new EncodingException(StringResolver.Decode(-75512440));
                }
                bool[] byteBits = ToBits(code, 8);
                foreach (bool bit in byteBits)
                {
                    bits.Add(bit);
                }
            }
        }
        // The finishing steps run for a single-mode text, or when the last segment is being
        // encoded.
        if (!isMixed || remainingSegments == 0)
        {
            // Terminator: up to four 0 bits, stopped early once the byte count (bits / 8, rounded
            // down) reaches the data codeword count.
            for (padIndex = 0; padIndex < 4; padIndex++)
            {
                if (bits.Count / 8 == tables.ModeIndicator())
                {
                    break;
                }
                bits.Add(false);
            }
            // Zero bits up to the next byte boundary.
            while (true)
            {
                if (bits.Count % 8 == 0)
                {
                    break;
                }
                bits.Add(false);
            }
            // Pad codewords 11101100 and 00010001 alternate, with a check after each, until the
            // stream holds the data codeword count in bytes. The loop ends only when the two are
            // exactly equal.
            while (true)
            {
                if (bits.Count / 8 == tables.ModeIndicator())
                {
                    break;
                }
                bits.Add(true);
                bits.Add(true);
                bits.Add(true);
                bits.Add(false);
                bits.Add(true);
                bits.Add(true);
                bits.Add(false);
                bits.Add(false);
                if (bits.Count / 8 == tables.ModeIndicator())
                {
                    break;
                }
                bits.Add(false);
                bits.Add(false);
                bits.Add(false);
                bits.Add(true);
                bits.Add(false);
                bits.Add(false);
                bits.Add(false);
                bits.Add(true);
                continue;
            }
            dataCodewordCount = tables.ModeIndicator();
            blockSizes = tables.BlockSizes();
            // Total block count: group one alone, or both groups for a six-entry layout.
            int blockCount = blockSizes[0];
            if (blockSizes.Length == 6)
            {
                blockCount = blockSizes[0] + blockSizes[3];
            }
            string[][] dataBlocks = new string[blockCount][];
            blockBits = bits;
            // Two-group layout: the first blockSizes[0] * blockSizes[2] codewords go to group one
            // and the rest to group two. Example: with blockSizes[0] = 2, [2] = 15, [3] = 2 and
            // [5] = 16, the first 240 bits fill two 15-codeword blocks and the next 256 bits fill
            // two 16-codeword blocks.
            if (blockSizes.Length == 6)
            {
                int firstGroupBitCount = (blockSizes[0] * blockSizes[2]) * 8;
                blockBits = new List<bool>();
                for (padIndex = 0; padIndex < firstGroupBitCount; padIndex++)
                {
                    blockBits.Add(bits[padIndex]);
                }
            }
            // Each block is a row of codeword strings of eight '0'/'1' characters, first bit
            // first; block length is the group's bit count / 8 / its block count.
            string[,] firstGroup = new string[blockSizes[0], blockBits.Count / 8 / blockSizes[0]];
            firstGroup = SplitIntoBlocks(blockBits, blockSizes[0]);
            for (i = 0; i < blockSizes[0]; i++)
            {
                dataBlocks[i] = GetRow(firstGroup, i, blockBits.Count / 8 / blockSizes[0]);
            }
            if (blockSizes.Length == 6)
            {
                blockBits = new List<bool>();
                for (padIndex = (blockSizes[0] * blockSizes[2]) * 8; padIndex < bits.Count; padIndex++)
                {
                    blockBits.Add(bits[padIndex]);
                }
                string[,] secondGroup = new string[blockSizes[0], blockBits.Count / 8 / blockSizes[3]];
                secondGroup = SplitIntoBlocks(blockBits, blockSizes[3]);
                int blockIndex = blockSizes[0];
                int groupRow = 0;
                for (; blockIndex < blockCount; blockIndex++)
                {
                    dataBlocks[blockIndex] = GetRow(secondGroup, groupRow++, blockBits.Count / 8 / blockSizes[3]);
                }
            }
            bits = null;
            bits = new List<bool>();
            // Data interleaving: codeword i of block 0, then of block 1, and so on, for i up to
            // 124; shorter blocks drop out once their codewords run out. Example: with blocks of
            // 15 and 16 codewords, all blocks alternate for 15 rounds, then the 16th codewords of
            // the longer blocks follow.
            for (i = 0; i < 125; i++)
            {
                for (j = 0; j < blockCount; j++)
                {
                    for (k = 0; k < 8; k++)
                    {
                        if (i < dataBlocks[j].Length)
                        {
                            bits.Add(dataBlocks[j][i][k] == '1');
                        }
                    }
                }
            }
            // HuffmanDecoder2 is set up once per block: SetBitCount takes the block's data
            // codeword count, SetSymbolCount takes ecCodewordCount (tables.CharacterCount())
            // divided evenly over all blocks, and SetSymbols takes the block's codewords. The
            // strings ComputeCodewords returns are kept per block and appended after the data.
            encoder = new HuffmanDecoder2(version, errorCorrection);
            dataCodewordCount = tables.ModeIndicator();
            int ecCodewordCount = tables.CharacterCount();
            blockSizes = tables.BlockSizes();
            if (blockSizes.Length == 6)
            {
                // Per-block data codewords for group one: the total minus group two's share,
                // divided by group one's block count. Example: 62 in total with two 16-codeword
                // blocks in group two gives (62 - 32) / 2 = 15.
                encoder.SetBitCount((dataCodewordCount - (blockSizes[3] * blockSizes[5])) / blockSizes[0]);
            }
            else
            {
                encoder.SetBitCount(dataCodewordCount / blockSizes[0]);
            }
            encoder.SetSymbolCount(ecCodewordCount / blockCount);
            errorBlocks = new string[blockCount][];
            int errorIndex = 0;
            for (int n = 0; n < blockSizes[0]; n++)
            {
                encoder.SetSymbols(dataBlocks[errorIndex]);
                errorBlocks[errorIndex++] = encoder.ComputeCodewords();
            }
            // Group two's blocks get their own data length: the total minus group one's share,
            // divided by group two's block count. The per-block count passed to SetSymbolCount
            // stays the same.
            if (blockSizes.Length == 6)
            {
                encoder.SetBitCount((dataCodewordCount - (blockSizes[0] * blockSizes[2])) / blockSizes[3]);
                for (int n = 0; n < blockSizes[3]; n++)
                {
                    encoder.SetSymbols(dataBlocks[errorIndex]);
                    errorBlocks[errorIndex++] = encoder.ComputeCodewords();
                }
            }
            // The generated codewords are interleaved like the data, position by position across
            // blocks, and appended after all data bits. Both branches make the same walk, since
            // without a second group blockCount equals blockSizes[0].
            if (blockSizes.Length != 6)
            {
                for (int position = 0; position < errorBlocks[0].Length; position++)
                {
                    for (int block = 0; block < blockSizes[0]; block++)
                    {
                        for (int bitIndex = 0; bitIndex < 8; bitIndex++)
                        {
                            if (position < errorBlocks[block].Length)
                            {
                                bits.Add(errorBlocks[block][position][bitIndex] == '1');
                            }
                        }
                    }
                }
            }
            else
            {
                for (int position = 0; position < errorBlocks[0].Length; position++)
                {
                    for (int block = 0; block < blockCount; block++)
                    {
                        for (int bitIndex = 0; bitIndex < 8; bitIndex++)
                        {
                            if (position < errorBlocks[block].Length)
                            {
                                bits.Add(errorBlocks[block][position][bitIndex] == '1');
                            }
                        }
                    }
                }
            }
        }
        return bits.ToArray();
    }
    /// <summary>
    /// Writes the bit stream into maskedModules in the two-column zig-zag, skipping every cell
    /// reserved in modules, and applies the mask. Each outer pass handles two column pairs: one
    /// walked from the last row to row 0, then the next walked from row 0 back down. The net mask
    /// flips a bit exactly where (column + row) % 3 == 0: the per-cell step inverts the other
    /// cells, and the final loop inverts every data cell again.
    /// </summary>
    private void PlaceData(bool[] bits)
    {
        // A fresh grid, so cells that receive no bit start light before masking.
        this.maskedModules = new QrModule[sideModuleCount, sideModuleCount];
        int bitIndex = 0;
        int row;
        // Column pairs are (column, column - 1), the right one first in each row.
        for (int column = sideModuleCount - 1; column >= 0; column -= 2)
        {
            for (row = sideModuleCount - 1; row >= 0; row--)
            {
                if (!modules[column, row].IsReserved || !modules[column - 1, row].IsReserved)
                {
                    if (!modules[column, row].IsReserved)
                    {
                        // A bit is taken only while bitIndex < bits.Length; once that fails,
                        // the remaining data cells keep their light start value and are still
                        // masked.
                        if (bitIndex < bits.Length)
                        {
                            maskedModules[column, row].IsDark = bits[bitIndex++];
                        }
                        // Mask step: cells with (column + row) % 3 == 0 keep their bit here and
                        // all others are inverted; the final loop gives the net effect.
                        if ((column + row) % 3 == 0)
                        {
                            if (maskedModules[column, row].IsDark)
                            {
                                maskedModules[column, row].IsDark = true;
                            }
                            else
                            {
                                maskedModules[column, row].IsDark = false;
                            }
                        }
                        else
                        {
                            if (maskedModules[column, row].IsDark)
                            {
                                maskedModules[column, row].IsDark = false;
                            }
                            else
                            {
                                maskedModules[column, row].IsDark = true;
                            }
                        }
                        // On this grid IsReserved marks a data cell, for the renderers and nothing
                        // else.
                        maskedModules[column, row].IsReserved = true;
                    }
                    if (!modules[column - 1, row].IsReserved)
                    {
                        if (bitIndex < bits.Length)
                        {
                            maskedModules[column - 1, row].IsDark = bits[bitIndex++];
                        }
                        if ((column - 1 + row) % 3 == 0)
                        {
                            if (maskedModules[column - 1, row].IsDark)
                            {
                                maskedModules[column - 1, row].IsDark = true;
                            }
                            else
                            {
                                maskedModules[column - 1, row].IsDark = false;
                            }
                        }
                        else
                        {
                            if (maskedModules[column - 1, row].IsDark)
                            {
                                maskedModules[column - 1, row].IsDark = false;
                            }
                            else
                            {
                                maskedModules[column - 1, row].IsDark = true;
                            }
                        }
                        maskedModules[column - 1, row].IsReserved = true;
                    }
                }
            }
            // Move to the pair two columns left for the return trip.
            column -= (2);
            // Column 6 holds a timing line, so the pair shifts one left to (5, 4). Since
            // sideModuleCount - 9 is always a multiple of 4, column 6 is always reached here and
            // never at the top of the outer loop, and the walk ends with the pair (1, 0).
            if (column == 6)
            {
                column--;
            }
            // Upward trip over the second pair, with the same cell handling as above.
            for (int upwardRow = 0; upwardRow < sideModuleCount; upwardRow++)
            {
                if (!modules[column, upwardRow].IsReserved || !modules[column - 1, upwardRow].IsReserved)
                {
                    if (!modules[column, upwardRow].IsReserved)
                    {
                        if (bitIndex < bits.Length)
                        {
                            maskedModules[column, upwardRow].IsDark = bits[bitIndex++];
                        }
                        if ((column + upwardRow) % 3 == 0)
                        {
                            if (maskedModules[column, upwardRow].IsDark)
                            {
                                maskedModules[column, upwardRow].IsDark = true;
                            }
                            else
                            {
                                maskedModules[column, upwardRow].IsDark = false;
                            }
                        }
                        else
                        {
                            if (maskedModules[column, upwardRow].IsDark)
                            {
                                maskedModules[column, upwardRow].IsDark = false;
                            }
                            else
                            {
                                maskedModules[column, upwardRow].IsDark = true;
                            }
                        }
                        maskedModules[column, upwardRow].IsReserved = true;
                    }
                    if (!modules[column - 1, upwardRow].IsReserved)
                    {
                        if (bitIndex < bits.Length)
                        {
                            maskedModules[column - 1, upwardRow].IsDark = bits[bitIndex++];
                        }
                        if ((column - 1 + upwardRow) % 3 == 0)
                        {
                            if (maskedModules[column - 1, upwardRow].IsDark)
                            {
                                maskedModules[column - 1, upwardRow].IsDark = true;
                            }
                            else
                            {
                                maskedModules[column - 1, upwardRow].IsDark = false;
                            }
                        }
                        else
                        {
                            if (maskedModules[column - 1, upwardRow].IsDark)
                            {
                                maskedModules[column - 1, upwardRow].IsDark = false;
                            }
                            else
                            {
                                maskedModules[column - 1, upwardRow].IsDark = true;
                            }
                        }
                        maskedModules[column - 1, upwardRow].IsReserved = true;
                    }
                }
            }
        }
        // The final pass inverts every unreserved cell. Example: a bit at (20, 19) has sum 39, so
        // it is kept above and inverted here, ending up flipped. At (20, 18) the sum is 38, so it
        // is inverted above and back here, ending up as is.
        for (int column = 0; column < sideModuleCount; column++)
        {
            for (row = 0; row < sideModuleCount; row++)
            {
                if (!modules[column, row].IsReserved)
                {
                    if (maskedModules[column, row].IsDark)
                    {
                        maskedModules[column, row].IsDark = false;
                    }
                    else
                    {
                        maskedModules[column, row].IsDark = true;
                    }
                }
            }
        }
    }
    /// <summary>
    /// Writes the 15 format bits from tables.DataBits() into modules twice: once around the finder
    /// at (0, 0), and once split between the other two finders. The cells were reserved earlier and
    /// only IsDark is set here, after data placement, so PlaceData never sees these values.
    /// </summary>
    private void PlaceFormatInfo()
    {
        byte[] format = tables.DataBits();
        int currPos = 0;
        // Bits 0 to 6 go to (0..5, 8) and then (7, 8), skipping index 6 for the timing line, and
        // also to (8, side - 1) down to (8, side - 7).
        for (int i = 0; i < 7; i++)
        {
            if (i == 6)
            {
                modules[i + 1, 8].IsDark = format[currPos] == 1;
            }
            else
            {
                modules[i, 8].IsDark = format[currPos] == 1;
            }
            modules[8, sideModuleCount - i - 1].IsDark = format[currPos++] == 1;
        }
        // Bits 14 down to 8 go to (8, 0..5) and then (8, 7), and also to (side - 1, 8) down to
        // (side - 7, 8), leaving (side - 8, 8) to the dark module.
        currPos = 14;
        for (int i = 0; i < 7; i++)
        {
            if (i == 6)
            {
                modules[8, i + 1].IsDark = format[currPos] == 1;
            }
            else
            {
                modules[8, i].IsDark = format[currPos] == 1;
            }
            modules[sideModuleCount - i - 1, 8].IsDark = format[currPos--] == 1;
        }
        // Bit 7 completes both copies: the corner cell (8, 8) and the cell (8, side - 8).
        modules[8, 8].IsDark = format[7] == 1;
        modules[8, sideModuleCount - 8].IsDark = format[7] == 1;
    }
    /// <summary>
    /// Scans Text() to pick the narrowest mode that covers it and, while resolveSettings is on,
    /// picks the version and error-correction level from the capacity tables. With isMixed set, it
    /// instead cuts off the first segment: currentSegment gets the leading run to encode in one
    /// mode, remainingText gets the rest (null when nothing is left), and the mode found is stored
    /// through Mode(). In that scan, checkNumeric counts characters since the last byte-mode
    /// character and checkAlphaNumeric counts consecutive digits. Runs of 7, and of 10 digits (or 5
    /// before a byte-mode character), decide where a segment ends.
    /// </summary>
    private void DetectMode()
    {
        // Only a caller who has never set a mode gets the fallback to mixed segments; the flag
        // stays raised once set.
        if (!this.modeSet)
            this.canSwitchToMixed = true;
        int i;
        EncodingMode detectedMode = EncodingMode.NumericMode;
        int checkNumeric = 0;
        int checkAlphaNumeric = 0;
        for (i = 0; i < Text().Length; i++)
        {
            // Digit. Outside mixed mode, digits leave the detected mode unchanged, so an all-digit
            // text stays numeric.
            if ((Text()[i] < ':') && (Text()[i] > '/'))
            {
                if (isMixed)
                {
                    checkAlphaNumeric++;
                    checkNumeric++;
                    // Seven or more characters with no byte-mode character among them, after
                    // byte-mode text, close the byte segment before them. Example: "ab1234567"
                    // yields segment "ab" and remaining text "1234567".
                    if (checkNumeric >= 7)
                    {
                        if (detectedMode == EncodingMode.BinaryMode)
                        {
                            checkNumeric = 0;
                            checkAlphaNumeric = 0;
                            break;
                        }
                    }
                    // A digit extends the segment while the segment is numeric. It also does so
                    // when it is the last character of an alphanumeric segment whose trailing
                    // digit run is shorter than 10, which keeps that run in the alphanumeric
                    // segment.
                    if ((detectedMode == EncodingMode.NumericMode) || (i == Text().Length - 1 && checkAlphaNumeric < 10 && detectedMode != EncodingMode.BinaryMode))
                    {
                        currentSegment = Text().Substring(0, i + 1);
                        if ((Text().Length != 1) && (i != Text().Length - 1))
                        {
                            remainingText = Text().Substring(i + 1, Text().Length - (i + 1));
                        }
                        else
                        {
                            remainingText = null;
                        }
                    }
                }
            }
            else if ((Text()[i] < '[' && Text()[i] > '@') || Text()[i] == '$' || Text()[i] == '%' || Text()[i] == '*' ||
                    Text()[i] == '+' || Text()[i] == '-' || Text()[i] == '.' || Text()[i] == '/' || Text()[i] == ':' || Text()[i] == ' ')
            {
                // Alphanumeric-set character. In mixed mode, ten or more digits right before it
                // end a numeric segment there: "0123456789AB" gives "0123456789" and "AB". A
                // shorter digit run is absorbed, so "123AB" becomes one alphanumeric segment.
                // After byte-mode text these characters do not extend the segment but still count
                // toward the seven-character split.
                if (isMixed)
                {
                    if (checkAlphaNumeric >= 10)
                    {
                        checkAlphaNumeric = 0;
                        checkNumeric = 0;
                        break;
                    }
                    checkAlphaNumeric = 0;
                    checkNumeric++;
                    if (detectedMode != EncodingMode.BinaryMode)
                    {
                        currentSegment = Text().Substring(0, i + 1);
                        if ((Text().Length != 1) && (i != Text().Length - 1))
                        {
                            remainingText = Text().Substring(i + 1, Text().Length - (i + 1));
                        }
                        else
                        {
                            remainingText = null;
                        }
                        detectedMode = EncodingMode.AlphaNumericMode;
                    }
                }
                else
                {
                    detectedMode = EncodingMode.AlphaNumericMode;
                }
            }
            else
            {
                // Lower-case ASCII and half-width katakana force byte mode without ECI; every
                // other character in the branch below forces byte mode with ECI. Outside mixed
                // mode the scan stops at the first such character.
                if ((Text()[i] >= '\xFF61' && Text()[i] <= '\xFF9F') || (Text()[i] >= 'a' && Text()[i] <= 'z'))
                {
                    if (isMixed)
                    {
                        // Five or more digits right before a byte-mode character end the current
                        // segment before them. Example: "12345a" gives "12345" and "a".
                        if (checkAlphaNumeric >= 5)
                        {
                            checkAlphaNumeric = 0;
                            break;
                        }
                        // Seven or more alphanumeric or digit characters since the last byte-mode
                        // character split the text right before this one, keeping the earlier
                        // mode. Example: "ABCDEFGabc" gives an alphanumeric "ABCDEFG" and
                        // remaining text "abc".
                        if (checkNumeric >= 7)
                        {
                            checkNumeric = 0;
                            currentSegment = Text().Substring(0, i);
                            if ((Text().Length != 0) && (i != Text().Length))
                            {
                                remainingText = Text().Substring(i, Text().Length - i);
                                break;
                            }
                            else
                            {
                                remainingText = null;
                                break;
                            }
                        }

                        // Otherwise the byte-mode character joins the segment and both counters
                        // restart, so short runs between byte-mode characters stay in byte mode.
                        checkAlphaNumeric = 0;
                        checkNumeric = 0;
                        currentSegment = Text().Substring(0, i + 1);
                        if ((Text().Length != 1) && (i != Text().Length - 1))
                        {
                            remainingText = Text().Substring(i + 1, Text().Length - (i + 1));
                        }
                        else
                        {
                            remainingText = null;
                        }

                    }
                    // In mixed mode the scan goes on, so the byte segment can keep growing.
                    detectedMode = EncodingMode.BinaryMode;
                    if (isMixed)
                        continue;
                    else
                        break;
                }
                else
                {
                    if (isMixed)
                    {
                        if (checkAlphaNumeric >= 5)
                        {
                            checkAlphaNumeric = 0;
                            break;
                        }
                        if (checkNumeric >= 7)
                        {
                            checkNumeric = 0;
                            currentSegment = Text().Substring(0, i);
                            if ((Text().Length != 0) && (i != Text().Length))
                            {
                                remainingText = Text().Substring(i, Text().Length - i);
                                break;
                            }
                            else
                            {
                                remainingText = null;
                                break;
                            }
                        }
                        checkAlphaNumeric = 0;
                        checkNumeric = 0;
                        currentSegment = Text().Substring(0, i + 1);
                        if ((Text().Length != 1) && (i != Text().Length - 1))
                        {
                            remainingText = Text().Substring(i + 1, Text().Length - (i + 1));
                        }
                        else
                        {
                            remainingText = null;
                        }
                    }
                    // Characters outside the lower-case, katakana, digit and alphanumeric sets
                    // also ask for an ECI header.
                    detectedMode = EncodingMode.BinaryMode;
                    useEci = true;
                    if (isMixed)
                        continue;
                    else
                        break;
                }
            }
        }
        // A caller-set mode wider than needed is replaced by the detected one; for example,
        // Mode(BinaryMode) with "123" builds a numeric symbol. A set mode too narrow for the text
        // throws: alphanumeric or byte text under numeric, or byte text under alphanumeric.
        if (this.modeSet && !this.isMixed && detectedMode != this.mode)
        {
            if (((detectedMode == EncodingMode.AlphaNumericMode || detectedMode == EncodingMode.BinaryMode) && this.mode == EncodingMode.NumericMode) ||
                (detectedMode == EncodingMode.BinaryMode && this.mode == EncodingMode.AlphaNumericMode))
            {
                throw new EncodingException(StringResolver.Decode(-75512387) + detectedMode.ToString());
            }
        }
        Mode(detectedMode);
        // Picks the ECI assignment from the first character outside 0x20–0xFF that one of the
        // tests accepts. Tests run in a fixed order and the first match wins, so a character
        // accepted by several tests gets the earlier assignment. Characters inside 0x20–0xFF never
        // change it.
        if (useEci)
        {
            for (i = 0; i < Text().Length; i++)
            {
                if (Text()[i] < '\x20' || Text()[i] > '\xFF')
                {
                    if (IsCp437Char(Text()[i]))
                    {
                        eciAssignment = 2;
                        break;
                    }
                    else if (IsLatin2Char(Text()[i]))
                    {
                        eciAssignment = 4;
                        break;
                    }
                    else if (IsLatin3Char(Text()[i]))
                    {
                        eciAssignment = 5;
                        break;
                    }
                    else if (IsLatin4Char(Text()[i]))
                    {
                        eciAssignment = 6;
                        break;
                    }
                    else if (IsCyrillicChar(Text()[i]))
                    {
                        eciAssignment = 7;
                        break;
                    }
                    else if (IsArabicChar(Text()[i]))
                    {
                        eciAssignment = 8;
                        break;
                    }
                    else if (IsGreekChar(Text()[i]))
                    {
                        eciAssignment = 9;
                        break;
                    }
                    else if (IsHebrewChar(Text()[i]))
                    {
                        eciAssignment = 10;
                        break;
                    }
                    else if (IsThaiChar(Text()[i]))
                    {
                        eciAssignment = 13;
                        break;
                    }
                    else if (IsCp1250Char(Text()[i]))
                    {
                        eciAssignment = 21;
                        break;
                    }
                    else if (IsCp1251Char(Text()[i]))
                    {
                        eciAssignment = 22;
                        break;
                    }
                    else if (IsCp1252Char(Text()[i]))
                    {
                        eciAssignment = 23;
                        break;
                    }
                    else if (IsCp1256Char(Text()[i]))
                    {
                        eciAssignment = 24;
                        break;
                    }
                }
            }
        }
        // Capacity resolution. With the version unset, a capacity table for the mode and level is
        // searched for the smallest version. With a version set, its capacity is checked, or, if
        // no level was set, the strongest level that fits is chosen.
        if (this.resolveSettings)
        {
            int[] capacity;

            // Mixed builds are sized as MixingMode, against mixedBitCount rather than the text
            // length.
            if (isMixed)
            {
                mode = EncodingMode.MixingMode;
            }
            if (!this.versionSet || version == default(QrVersion))
            {
                capacity = null;
                // Table families follow the mode: EcTable* for numeric, DataTable* for
                // alphanumeric, CapacityTable* for byte and TotalTable* for mixing, one per level.
                if (this.errorCorrectionSet)
                {
                    switch (this.mode)
                    {
                        case EncodingMode.NumericMode:
                            switch (this.errorCorrection)
                            {
                                case ErrorCorrectionLevel.Low:
                                    capacity = QrCodeTables.EcTableL1; break;
                                case ErrorCorrectionLevel.Medium:
                                    capacity = QrCodeTables.EcTableM1; break;
                                case ErrorCorrectionLevel.Quartile:
                                    capacity = QrCodeTables.EcTableQ1; break;
                                case ErrorCorrectionLevel.High:
                                    capacity = QrCodeTables.EcTableH1; break;
                            }
                            break;
                        case EncodingMode.AlphaNumericMode:
                            switch (this.errorCorrection)
                            {
                                case ErrorCorrectionLevel.Low:
                                    capacity = QrCodeTables.DataTableL1; break;
                                case ErrorCorrectionLevel.Medium:
                                    capacity = QrCodeTables.DataTableM1; break;
                                case ErrorCorrectionLevel.Quartile:
                                    capacity = QrCodeTables.DataTableQ1; break;
                                case ErrorCorrectionLevel.High:
                                    capacity = QrCodeTables.DataTableH1; break;
                            }
                            break;
                        case EncodingMode.BinaryMode:
                            switch (this.errorCorrection)
                            {
                                case ErrorCorrectionLevel.Low:
                                    capacity = QrCodeTables.CapacityTableL; break;
                                case ErrorCorrectionLevel.Medium:
                                    capacity = QrCodeTables.CapacityTableM; break;
                                case ErrorCorrectionLevel.Quartile:
                                    capacity = QrCodeTables.CapacityTableQ; break;
                                case ErrorCorrectionLevel.High:
                                    capacity = QrCodeTables.CapacityTableH; break;
                            }
                            break;
                        case EncodingMode.MixingMode:
                            switch (this.errorCorrection)
                            {
                                case ErrorCorrectionLevel.Low:
                                    capacity = QrCodeTables.TotalTableL; break;
                                case ErrorCorrectionLevel.Medium:
                                    capacity = QrCodeTables.TotalTableM; break;
                                case ErrorCorrectionLevel.Quartile:
                                    capacity = QrCodeTables.TotalTableQ; break;
                                case ErrorCorrectionLevel.High:
                                    capacity = QrCodeTables.TotalTableH; break;
                            }
                            break;
                    }
                }
                else
                {
                    // No level set: Medium is used, and errorCorrectionSet stays false.
                    errorCorrection = ErrorCorrectionLevel.Medium;
                    switch (this.mode)
                    {
                        case EncodingMode.NumericMode:
                            capacity = QrCodeTables.EcTableM1; break;
                        case EncodingMode.AlphaNumericMode:
                            capacity = QrCodeTables.DataTableM1; break;
                        case EncodingMode.BinaryMode:
                            capacity = QrCodeTables.CapacityTableM; break;
                        case EncodingMode.MixingMode:
                            capacity = QrCodeTables.TotalTableM; break;
                    }
                }

                // Linear search for the first entry strictly greater than the length (or bit
                // count), so a length equal to an entry does not fit that entry. If no entry is
                // greater, i ends at capacity.Length.
                if (!isMixed)
                {
                    for (i = 0; i < capacity.Length; i++)
                        if (capacity[i] > Text().Length)
                            break;
                }
                else
                {
                    for (i = 0; i < capacity.Length; i++)
                        if (capacity[i] > this.mixedBitCount)
                            break;
                }
                // Zero-based index to version: index 0 becomes Version01. This goes through the
                // setter, so sideModuleCount is updated and versionSet is raised, which makes
                // later builds on this object check against this version instead of searching
                // again.
                Version((QrVersion)(i + 1));
                // A search that ends past the last supported version throws.
                if (Version() > QrVersion.Version40)
                {
                    throw new EncodingException(StringResolver.Decode(-75512452));
                }
            }
            else if (this.versionSet)
            {
                // Fixed version and fixed level: the text must fit the capacity for its mode.
                if (this.errorCorrectionSet)
                {
                    int maxCapacity = 0;
                    if (mode == EncodingMode.AlphaNumericMode)
                    {
                        maxCapacity = QrCodeTables.DataCodewordsPerBlock(version, errorCorrection);
                    }
                    else if (this.mode == EncodingMode.NumericMode)
                    {
                        maxCapacity = QrCodeTables.EcCodewordsPerBlock(version, errorCorrection);
                    }
                    if (mode == EncodingMode.BinaryMode)
                    {
                        maxCapacity = QrCodeTables.CapacityPerBlock(version, errorCorrection);
                    }
                    if (mode == EncodingMode.MixingMode)
                    {
                        maxCapacity = QrCodeTables.TotalCodewordsPerBlock(version, errorCorrection);
                    }
                    // Too long for a single mode. Without canSwitchToMixed this throws. Otherwise
                    // DetectMode restarts in mixed mode with resolution off and returns with the
                    // first segment cut. BuildMatrix then goes on into its segment loop, leaving
                    // the capacity check to the final empty-text call.
                    if (maxCapacity < Text().Length && mode != EncodingMode.MixingMode)
                    {
                        if (!this.canSwitchToMixed)
                        {
                            throw new EncodingException(StringResolver.Decode(-75513138));
                        }
                        else
                        {
                            mode = EncodingMode.MixingMode;
                            this.isMixed = true;
                            this.resolveSettings = false;
                            this.DetectMode();
                            return;
                        }
                    }
                    // Final mixed check: the summed segment bits must not exceed the value
                    // TotalCodewordsPerBlock gives.
                    if (maxCapacity < this.mixedBitCount && mode == EncodingMode.MixingMode)
                    {
                        throw new EncodingException(StringResolver.Decode(-75513138));
                    }
                }
                else
                {
                    // Fixed version, level unset: the mode's four capacities are compared with the
                    // text length (mixedBitCount in mixed mode) from High down to Low, and the
                    // first one strictly greater picks the level. A short text therefore gets the
                    // strongest correction that fits; if none is greater, this throws.
                    int lowCapacity = 0;
                    int mediumCapacity = 0;
                    int quartileCapacity = 0;
                    int highCapacity = 0;
                    if (this.mode == EncodingMode.AlphaNumericMode)
                    {
                        lowCapacity = QrCodeTables.DataCodewordsPerBlock(this.version, ErrorCorrectionLevel.Low);
                        mediumCapacity = QrCodeTables.DataCodewordsPerBlock(this.version, ErrorCorrectionLevel.Medium);
                        quartileCapacity = QrCodeTables.DataCodewordsPerBlock(this.version, ErrorCorrectionLevel.Quartile);
                        highCapacity = QrCodeTables.DataCodewordsPerBlock(this.version, ErrorCorrectionLevel.High);
                    }
                    else if (this.mode == EncodingMode.NumericMode)
                    {
                        lowCapacity = QrCodeTables.EcCodewordsPerBlock(this.version, ErrorCorrectionLevel.Low);
                        mediumCapacity = QrCodeTables.EcCodewordsPerBlock(this.version, ErrorCorrectionLevel.Medium);
                        quartileCapacity = QrCodeTables.EcCodewordsPerBlock(this.version, ErrorCorrectionLevel.Quartile);
                        highCapacity = QrCodeTables.EcCodewordsPerBlock(this.version, ErrorCorrectionLevel.High);
                    }
                    else if (mode == EncodingMode.BinaryMode)
                    {
                        lowCapacity = QrCodeTables.CapacityPerBlock(this.version, ErrorCorrectionLevel.Low);
                        mediumCapacity = QrCodeTables.CapacityPerBlock(this.version, ErrorCorrectionLevel.Medium);
                        quartileCapacity = QrCodeTables.CapacityPerBlock(this.version, ErrorCorrectionLevel.Quartile);
                        highCapacity = QrCodeTables.CapacityPerBlock(this.version, ErrorCorrectionLevel.High);
                    }
                    else if (mode == EncodingMode.MixingMode)
                    {
                        lowCapacity = QrCodeTables.TotalCodewordsPerBlock(this.version, ErrorCorrectionLevel.Low);
                        mediumCapacity = QrCodeTables.TotalCodewordsPerBlock(this.version, ErrorCorrectionLevel.Medium);
                        quartileCapacity = QrCodeTables.TotalCodewordsPerBlock(this.version, ErrorCorrectionLevel.Quartile);
                        highCapacity = QrCodeTables.TotalCodewordsPerBlock(this.version, ErrorCorrectionLevel.High);
                    }
                    int required = mode == EncodingMode.MixingMode ? this.mixedBitCount : Text().Length;
                    if (highCapacity > required)
                    {
                        this.errorCorrection = ErrorCorrectionLevel.High;
                        return;
                    }
                    if (quartileCapacity > required)
                    {
                        this.errorCorrection = ErrorCorrectionLevel.Quartile;
                        return;
                    }
                    if (mediumCapacity > required)
                    {
                        this.errorCorrection = ErrorCorrectionLevel.Medium;
                        return;
                    }
                    if (lowCapacity > required)
                    {
                        this.errorCorrection = ErrorCorrectionLevel.Low;
                        return;
                    }
                    throw new EncodingException(StringResolver.Decode(-75513138));
                }
            }
        }
    }
    /// <summary>
    /// Sums the bits of all stored segments with the count-field widths of the current version,
    /// including the ECI header EncodeData writes before each byte segment when useEci is set.
    /// </summary>
    private int MixedBits()
    {
        int[] countBits = version < QrVersion.Version10 ? new int[] { 10, 9, 8 } : (version < QrVersion.Version27 ? new int[] { 12, 11, 16 } : new int[] { 14, 13, 16 });
        int total = 0;
        for (int n = 0; n < segments.Count; n++)
        {
            int length = segments[n].Length;
            if (segmentModes[n] == EncodingMode.NumericMode)
            {
                total += 4 + countBits[0] + 10 * (length / 3) + (length % 3 == 1 ? 4 : (length % 3 == 2 ? 7 : 0));
            }
            else if (segmentModes[n] == EncodingMode.AlphaNumericMode)
            {
                total += 4 + countBits[1] + 11 * (length / 2) + 6 * (length % 2);
            }
            else if (segmentModes[n] == EncodingMode.BinaryMode)
            {
                total += 4 + countBits[2] + 8 * length + (useEci ? 12 : 0);
            }
        }
        return total;
    }
    /// <summary>
    /// Copies the first count entries of one row of a 2-D codeword array into a new array.
    /// </summary>
    private string[] GetRow(string[,] blocks, int row, int count)
    {
        string[] result = new string[count];
        for (int j = 0; j < count; j++)
        {
            result[j] = blocks[row, j];
        }
        return result;
    }
    /// <summary>
    /// Cuts a bit list into blockCount blocks with an equal number of codewords, each codeword an
    /// eight-character string of '0' and '1', first bit first. Example: 32 bits into 2 blocks gives
    /// 2 codewords per block: bits 0–7 and 8–15 in block 0, bits 16–23 and 24–31 in block 1.
    /// </summary>
    private string[,] SplitIntoBlocks(List<bool> bits, int blockCount)
    {
        int i, j;
        string codeword;
        int block;
        string[,] result = new string[blockCount, bits.Count / 8 / blockCount];
        codeword = null;
        i = 0;
        j = 0;
        block = 0;
        for (; i < bits.Count; i++)
        {
            // A codeword is stored when the next one begins, and the final one after the loop;
            // appending to a null string starts a new codeword.
            if (i % 8 == 0 && i != 0)
            {
                result[block, j] = codeword;
                codeword = null;
                j++;
                if (j == bits.Count / blockCount / 8)
                {
                    block++;
                    j = 0;
                }
            }
            codeword += ((bits[i] != false ? 1 : 0)).ToString();
        }
        result[block, j] = codeword;
        return result;
    }
    /// <summary>
    /// Writes the low length bits of value, most significant first. Example: ToBits(5, 4) gives
    /// 0101; any higher bits of value are dropped.
    /// </summary>
    private bool[] ToBits(int value, int length)
    {
        bool[] result = new bool[length];
        for (int i = 0; i < length; i++)
        {
            result[length - i - 1] = ((value >> i) & 1) == 1;
        }
        return result;
    }
    /// <summary>
    /// Reads a string of decimal digits as a number and writes its low length bits, most
    /// significant first. Example: ("123", 10) gives 0001111011. EncodeData uses it for digit
    /// groups and for the ECI assignment formatted as decimal.
    /// </summary>
    private bool[] NumberToBits(string digits, int length)
    {
        int i, j, number;
        bool[] result = new bool[length];
        char[] cArray = digits.ToCharArray();
        number = 0;
        for (j = 0; j < cArray.Length; j++)
        {
            // Horner step: each character's code minus 48 ('0') is taken as the digit value.
            number = ((number * 10) + cArray[j]) - 48;
        }
        for (i = 0; i < length; i++)
        {
            result[length - i - 1] = ((number >> i) & 1) == 1;
        }
        return result;
    }
    /// <summary>
    /// Reserves the two format-information strips: 9 cells on each arm around (8, 8), and 8 cells
    /// on each arm next to the other two finders. For version 7 and up it also writes the 18
    /// version bits from tables.PaddingBits() into two 6 x 3 blocks.
    /// </summary>
    private void ReserveFormatAreas()
    {
        // Indices 0 to 8 on both arms; the cells at index 6 are timing cells that are already
        // reserved.
        for (int i = 0; i < 9; i++)
        {
            modules[8, i].IsReserved = true;
            modules[i, 8].IsReserved = true;
            continue;
        }
        // The last eight indices on both arms. This includes (side - 8, 8), the dark module, which
        // keeps its value.
        for (int i = sideModuleCount - 8; i < sideModuleCount; i++)
        {
            modules[8, i].IsReserved = true;
            modules[i, 8].IsReserved = true;
        }
        // Example: version 7 has side 45, so bits go to (0..5, 34..36) and, mirrored, to (34..36,
        // 0..5). Each k takes three bits as j walks 2, 1, 0, so bit 0 lands at (0, 34) and (34,
        // 0).
        if (this.version > QrVersion.Version06)
        {
            int bitIndex, j;
            byte[] versionBits = tables.PaddingBits();
            bitIndex = 0;
            for (int k = 0; k < 6; k++)
            {
                for (j = 2; j >= 0; j--)
                {
                    modules[k, sideModuleCount - 9 - j].IsDark = versionBits[bitIndex] == 1;
                    modules[k, sideModuleCount - 9 - j].IsReserved = true;
                    modules[sideModuleCount - 9 - j, k].IsDark = versionBits[bitIndex++] == 1;
                    modules[sideModuleCount - 9 - j, k].IsReserved = true;
                }
            }
        }
    }
    /// <summary>
    /// Formats the character's code with a format string from StringResolver and reports whether
    /// the result is one of the listed strings. DetectMode tries this test first and maps a match
    /// to ECI assignment 2.
    /// </summary>
    private bool IsCp437Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode( -75513103)
                                ,StringResolver.Decode( -75513204)
                                , StringResolver.Decode(-75513189)
                                , StringResolver.Decode(-75513194)
                                , StringResolver.Decode(-75513171)
                                , StringResolver.Decode(-75513160)
                                , StringResolver.Decode(-75513161)
                                , StringResolver.Decode(-75513278)
                                , StringResolver.Decode(-75513255)
                                , StringResolver.Decode(-75513260)
                                , StringResolver.Decode(-75513245)
                                , StringResolver.Decode(-75513218)
                                , StringResolver.Decode(-75513227)
                                , StringResolver.Decode(-75513344)
                                , StringResolver.Decode(-75513313)
                                , StringResolver.Decode(-75513302)
                                , StringResolver.Decode(-75513311)
                                , StringResolver.Decode(-75513284)
                                , StringResolver.Decode(-75512885)
                                , StringResolver.Decode(-75512890)
                                , StringResolver.Decode(-75512867)
                                , StringResolver.Decode(-75512856)
                                , StringResolver.Decode(-75512857)
                                , StringResolver.Decode(-75512846)
                                , StringResolver.Decode(-75512951)
                                , StringResolver.Decode(-75512956)
                                , StringResolver.Decode(-75512941)
                                , StringResolver.Decode(-75512914)
                                , StringResolver.Decode(-75512923)
                                , StringResolver.Decode(-75512912)
                                , StringResolver.Decode(-75513009)
                                , StringResolver.Decode(-75512998)
                                , StringResolver.Decode(-75513007)
                                , StringResolver.Decode(-75512980)
                                , StringResolver.Decode(-75512965)
                                , StringResolver.Decode(-75512970)
                                , StringResolver.Decode(-75513075)
                                , StringResolver.Decode(-75513064)
                                , StringResolver.Decode(-75513065)
                                , StringResolver.Decode(-75513054)
                                , StringResolver.Decode(-75513031)
                                , StringResolver.Decode(-75513036)
                                , StringResolver.Decode(-75513661)
                                , StringResolver.Decode(-75513634)
                                , StringResolver.Decode(-75513643)
                                , StringResolver.Decode(-75513632)
                                , StringResolver.Decode(-75513601)
                                , StringResolver.Decode(-75513718)
                                , StringResolver.Decode(-75513727)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Same lookup as IsCp437Char against its own list; a match gives assignment 4. Some entries
    /// here come from the same StringResolver keys as entries in other lists, so the test order in
    /// DetectMode settles which assignment those characters get.
    /// </summary>
    private bool IsLatin2Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode(-75513700)
                                ,StringResolver.Decode(-75513686)
                                , StringResolver.Decode(-75513696)
                                , StringResolver.Decode(-75513666)
                                , StringResolver.Decode(-75513676)
                                , StringResolver.Decode(-75513790)
                                , StringResolver.Decode(-75513768)
                                , StringResolver.Decode(-75513770)
                                , StringResolver.Decode(-75513748)
                                , StringResolver.Decode(-75513734)
                                , StringResolver.Decode(-75513744)
                                , StringResolver.Decode(-75513842)
                                , StringResolver.Decode(-75513852)
                                , StringResolver.Decode(-75513838)
                                , StringResolver.Decode(-75513816)
                                , StringResolver.Decode(-75513818)
                                , StringResolver.Decode(-75513796)
                                , StringResolver.Decode(-75513398)
                                , StringResolver.Decode(-75513408)
                                , StringResolver.Decode(-75513378)
                                , StringResolver.Decode(-75513388)
                                , StringResolver.Decode(-75513374)
                                , StringResolver.Decode(-75513352)
                                , StringResolver.Decode(-75513354)
                                , StringResolver.Decode(-75513460)
                                , StringResolver.Decode(-75512199)
                                , StringResolver.Decode(-75513446)
                                , StringResolver.Decode(-75513456)
                                , StringResolver.Decode(-75513426)
                                , StringResolver.Decode(-75513436)
                                , StringResolver.Decode(-75513422)
                                , StringResolver.Decode(-75513528)
                                , StringResolver.Decode(-75513530)
                                , StringResolver.Decode(-75513508)
                                , StringResolver.Decode(-75513494)
                                , StringResolver.Decode(-75513504)
                                , StringResolver.Decode(-75513474)
                                , StringResolver.Decode(-75513484)
                                , StringResolver.Decode(-75513598)
                                , StringResolver.Decode(-75513576)
                                , StringResolver.Decode(-75513578)
                                , StringResolver.Decode(-75513556)
                                , StringResolver.Decode(-75513542)
                                , StringResolver.Decode(-75513552)
                                , StringResolver.Decode(-75497778)
                                , StringResolver.Decode(-75497788)
                                , StringResolver.Decode(-75497774)
                                , StringResolver.Decode(-75497752)
                                , StringResolver.Decode(-75497754)
                                , StringResolver.Decode(-75497732)
                                , StringResolver.Decode(-75497846)
                                , StringResolver.Decode(-75497856)
                                , StringResolver.Decode(-75497826)
                                , StringResolver.Decode(-75497836)
                                , StringResolver.Decode(-75497822)
                                , StringResolver.Decode(-75497800)
                                , StringResolver.Decode(-75497802)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Same lookup; a match gives assignment 5, and the test is reached only for characters that
    /// the two earlier tests rejected.
    /// </summary>
    private bool IsLatin3Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode(-75497908)
                                ,StringResolver.Decode(-75497894)
                                , StringResolver.Decode(-75497904)
                                , StringResolver.Decode(-75513768)
                                , StringResolver.Decode(-75497874)
                                , StringResolver.Decode(-75497884)
                                , StringResolver.Decode(-75513744)
                                , StringResolver.Decode(-75497870)
                                , StringResolver.Decode(-75497976)
                                , StringResolver.Decode(-75497978)
                                , StringResolver.Decode(-75513408)
                                , StringResolver.Decode(-75497956)
                                , StringResolver.Decode(-75497942)
                                , StringResolver.Decode(-75513354)
                                , StringResolver.Decode(-75497952)
                                , StringResolver.Decode(-75497922)
                                , StringResolver.Decode(-75497932)
                                , StringResolver.Decode(-75497534)
                                , StringResolver.Decode(-75497512)
                                , StringResolver.Decode(-75497514)
                                , StringResolver.Decode(-75497492)
                                , StringResolver.Decode(-75497478)
                                , StringResolver.Decode(-75497488)
                                , StringResolver.Decode(-75497586)
                                , StringResolver.Decode(-75497596)
                                , StringResolver.Decode(-75497582)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Same lookup; a match gives assignment 6.
    /// </summary>
    private bool IsLatin4Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode(-75513700)
                                ,StringResolver.Decode(-75497560)
                                , StringResolver.Decode(-75497562)
                                , StringResolver.Decode(-75497540)
                                , StringResolver.Decode(-75497654)
                                , StringResolver.Decode(-75513790)
                                , StringResolver.Decode(-75497664)
                                , StringResolver.Decode(-75497634)
                                , StringResolver.Decode(-75497644)
                                , StringResolver.Decode(-75513734)
                                , StringResolver.Decode(-75513842)
                                , StringResolver.Decode(-75513852)
                                , StringResolver.Decode(-75497630)
                                , StringResolver.Decode(-75497608)
                                , StringResolver.Decode(-75497610)
                                , StringResolver.Decode(-75513796)
                                , StringResolver.Decode(-75513398)
                                , StringResolver.Decode(-75497716)
                                , StringResolver.Decode(-75497702)
                                , StringResolver.Decode(-75497712)
                                , StringResolver.Decode(-75497682)
                                , StringResolver.Decode(-75513352)
                                , StringResolver.Decode(-75497692)
                                , StringResolver.Decode(-75512235)
                                , StringResolver.Decode(-75497678)
                                , StringResolver.Decode(-75513426)
                                , StringResolver.Decode(-75513436)
                                , StringResolver.Decode(-75498296)
                                , StringResolver.Decode(-75498298)
                                , StringResolver.Decode(-75513530)
                                , StringResolver.Decode(-75498276)
                                , StringResolver.Decode(-75498262)
                                , StringResolver.Decode(-75498272)
                                , StringResolver.Decode(-75498242)
                                , StringResolver.Decode(-75498252)
                                , StringResolver.Decode(-75498366)
                                , StringResolver.Decode(-75512221)
                                , StringResolver.Decode(-75498344)
                                , StringResolver.Decode(-75497778)
                                , StringResolver.Decode(-75497788)
                                , StringResolver.Decode(-75498346)
                                , StringResolver.Decode(-75498324)
                                , StringResolver.Decode(-75497754)
                                , StringResolver.Decode(-75498310)
                                , StringResolver.Decode(-75498320)
                                , StringResolver.Decode(-75498418)
                                , StringResolver.Decode(-75498428)
                                , StringResolver.Decode(-75498414)
                                , StringResolver.Decode(-75498392)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Accepts 0x0401–0x045F except 0x040D, 0x0450 and 0x045D, which gives assignment 7. EncodeData
    /// shifts this whole range into single bytes by subtracting 0x360.
    /// </summary>
    private bool IsCyrillicChar(char a)
    {
        if (a >= '\x0401' && a <= '\x045F' && a != '\x040D' &&
            a != '\x0450' && a != '\x045D')
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Accepts 0x0621–0x063A, 0x0640–0x0652 and the single codes 0x060C, 0x061B and 0x061F, which
    /// gives assignment 8.
    /// </summary>
    private bool IsArabicChar(char a)
    {
        if (a >= '\x0621' && a <= '\x063A' || a >= '\x0640' &&
            a <= '\x0652' || a == '\x061F' || a == '\x061B' ||
            a == '\x060C')
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Accepts 0x0384–0x03CE and 0x037A, which gives assignment 9.
    /// </summary>
    private bool IsGreekChar(char a)
    {
        if (a >= '\x0384' && a <= '\x03CE' || a == '\x037A')
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Accepts 0x05D0–0x05EA, which gives assignment 10.
    /// </summary>
    private bool IsHebrewChar(char a)
    {
        if (a >= '\x05d0' && a <= '\x05EA')
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Accepts 0x0E01–0x0E5B, which gives assignment 13.
    /// </summary>
    private bool IsThaiChar(char a)
    {
        if (a >= '\x0E01' && a <= '\x0E5B')
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// List lookup as in IsCp437Char, plus the whole range 0x0621–0x064A; a match gives assignment
    /// 21.
    /// </summary>
    private bool IsCp1250Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode(-75513696)
                                ,StringResolver.Decode(-75513700)
                                , StringResolver.Decode(-75513768)
                                , StringResolver.Decode(-75513744)
                                , StringResolver.Decode(-75513838)
                                , StringResolver.Decode(-75513842)
                                , StringResolver.Decode(-75513408)
                                , StringResolver.Decode(-75513666)
                                , StringResolver.Decode(-75513816)
                                , StringResolver.Decode(-75513354)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        if (a >= '\x0621' && a <= '\x064A')
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// List lookup plus the range 0x0410–0x044F; a match gives assignment 22.
    /// </summary>
    private bool IsCp1251Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode(-75498394)
                                ,StringResolver.Decode(-75498372)
                                , StringResolver.Decode(-75498486)
                                , StringResolver.Decode(-75498496)
                                , StringResolver.Decode(-75498466)
                                , StringResolver.Decode(-75498476)
                                , StringResolver.Decode(-75498462)
                                , StringResolver.Decode(-75498440)
                                , StringResolver.Decode(-75498442)
                                , StringResolver.Decode(-75498036)
                                , StringResolver.Decode(-75498022)
                                , StringResolver.Decode(-75498032)
                                , StringResolver.Decode(-75498002)
                                , StringResolver.Decode(-75498012)
                                , StringResolver.Decode(-75497998)
                                , StringResolver.Decode(-75498104)
                                , StringResolver.Decode(-75498106)
                                , StringResolver.Decode(-75498084)
                                , StringResolver.Decode(-75498070)
                                , StringResolver.Decode(-75498080)
                                , StringResolver.Decode(-75498050)
                                , StringResolver.Decode(-75498060)
                                , StringResolver.Decode(-75498174)
                                , StringResolver.Decode(-75498152)
                                , StringResolver.Decode(-75498154)
                                , StringResolver.Decode(-75498132)
                                , StringResolver.Decode(-75498118)
                                , StringResolver.Decode(-75498128)
                                , StringResolver.Decode(-75498226)
                                , StringResolver.Decode(-75498236)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        if (a >= '\x0410' && a <= '\x044F')
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// List lookup only; a match gives assignment 23.
    /// </summary>
    private bool IsCp1252Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode(-75498222)
                                ,StringResolver.Decode(-75498199)
                                , StringResolver.Decode(-75498204)
                                , StringResolver.Decode(-75498190)
                                , StringResolver.Decode(-75498807)
                                , StringResolver.Decode(-75498812)
                                , StringResolver.Decode(-75498797)
                                , StringResolver.Decode(-75498770)
                                , StringResolver.Decode(-75498780)
                                , StringResolver.Decode(-75513790)
                                , StringResolver.Decode(-75498765)
                                , StringResolver.Decode(-75498866)
                                , StringResolver.Decode(-75513734)
                                , StringResolver.Decode(-75498876)
                                , StringResolver.Decode(-75498861)
                                , StringResolver.Decode(-75498834)
                                , StringResolver.Decode(-75498843)
                                , StringResolver.Decode(-75498832)
                                , StringResolver.Decode(-75498929)
                                , StringResolver.Decode(-75498918)
                                , StringResolver.Decode(-75498927)
                                , StringResolver.Decode(-75498897)
                                , StringResolver.Decode(-75513398)
                                , StringResolver.Decode(-75498886)
                                , StringResolver.Decode(-75498895)
                                , StringResolver.Decode(-75513352)
                                , StringResolver.Decode(-75498993)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// List lookup plus the range 0x0621–0x064A; a match gives assignment 24, and this is the last
    /// test DetectMode tries.
    /// </summary>
    private bool IsCp1256Char(char a)
    {
        string hex;
        int code = a;
        hex = code.ToString(StringResolver.Decode(-75685407));
        string[] codes = {
                                StringResolver.Decode(-75499003)
                                ,StringResolver.Decode(-75498989)
                                , StringResolver.Decode(-75498866)
                                , StringResolver.Decode(-75498967)
                                , StringResolver.Decode(-75498969)
                                , StringResolver.Decode(-75498947)
                                , StringResolver.Decode(-75498549)
                                , StringResolver.Decode(-75498559)
                                , StringResolver.Decode(-75498529)
                                , StringResolver.Decode(-75498895)
                                , StringResolver.Decode(-75498539)
                                , StringResolver.Decode(-75498525)
                                , StringResolver.Decode(-75498503)
                                 };
        if (Array.IndexOf(codes, hex) > -1)
        {
            return true;
        }
        if (a >= '\x0621' && a <= '\x064A')
        {
            return true;
        }
        return false;
    }
}
