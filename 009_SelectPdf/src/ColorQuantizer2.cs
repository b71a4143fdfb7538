internal sealed partial class ColorQuantizer2 : ImageProcessorBase
{
    /// <summary>
    /// Clears the first slot of the error and dither tables, then runs the setup steps in a fixed
    /// order. The third step runs only when the context asks for Floyd–Steinberg dithering.
    /// </summary>
    public ColorQuantizer2(DecoderContext context)
    {
        this.context = context;
        this.fsErrors[0] = null;
        this.orderedDither[0] = null;
        this.aouf();
        this.aoug();
        if (context.ajpb == JpegConstants.JDITHER_FS)
        {
            this.aoui();
        }
    }

    /// <summary>
    /// Names the quantizing routines that the kind field can select.
    /// </summary>
    private enum QuantizerKind
    {
        color_quantizer3,
        color_quantizer,
        quantize3_ord_dither_quantizer,
        quantize_ord_dither_quantizer,
        quantize_fs_dither_quantizer
    }

    private static readonly int[] componentOrder;

    private static readonly byte[][] baseDitherMatrix;

    private ColorQuantizer2.QuantizerKind kind;

    private DecoderContext context;

    private byte[][] colorMap;

    private int actualColorCount;

    private byte[][] colorIndex;

    private int[] indexOffsets;

    private bool isPadded;

    private int rowIndex;

    private bool onOddRow;

    /// <summary>
    /// Four entries, the same count as the dither and error tables below.
    /// </summary>
    private int[] colorCounts = new int[4];

    private int[][][] orderedDither = new int[4][][];

    /// <summary>
    /// Error rows for Floyd–Steinberg dithering, filled only when that dither mode is set up.
    /// </summary>
    private short[][] fsErrors = new short[4][];
}
