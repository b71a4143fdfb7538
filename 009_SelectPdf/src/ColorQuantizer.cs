/*
 * Sets up a colour reducer whose state depends on the DecoderContext it receives. It always
 * allocates a histogram. It allocates a colour map only when the context asks for one. It
 * allocates an error buffer when Floyd-Steinberg dithering is selected. The pass enum names the
 * three stages the reducer can run in.
 */
using System.Diagnostics;

internal sealed partial class ColorQuantizer : ImageProcessorBase
{
	private enum QuantizerPass
	{
		prescan_quantizer,
		pass2_fs_dither_quantizer,
		pass2_no_dither_quantizer
	}

	private struct ScratchState
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int valueOne;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int valueTwo;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int valueThree;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int valueFour;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int valueFive;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int valueSix;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public int valueSeven;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public long valueEight;
	}

	private QuantizerPass pass;

	private bool needsReset;

	private DecoderContext context;

	private byte[][] colorMap;

	private int colorCount;

	private ushort[][] histogram;

	private bool needsZeroed;

	private short[] errorBuffer;

	private bool onOddRow;

	private int[] errorLimits;

	public ColorQuantizer(DecoderContext context)
	{
		this.context = context;
		// 32 rows of 2048 unsigned 16-bit counters give 65,536 cells, each capped at 65,535
		// counts.
		this.histogram = new ushort[32][];
		for (int i = 0; i < 32; i++)
		{
			this.histogram[i] = new ushort[2048];
		}
		this.needsZeroed = true;
		if (context.ajpg)
		{
			int colors = context.ajpd;
			// The colour map has ajpd rows of 3 bytes each, one byte per colour component.
			this.colorMap = ArrayUtils.xod<byte>(colors, 3);
			this.colorCount = colors;
		}
		// Any non-zero dither setting is forced to Floyd-Steinberg, so after this only that mode
		// or zero remains.
		if ((int)context.ajpb != 0)
		{
			context.ajpb = JpegConstants.JDITHER_FS;
		}
		if (context.ajpb == JpegConstants.JDITHER_FS)
		{
			// Three components per column plus two extra columns; for example, ajph = 100 gives 3
			// * 102 = 306 shorts.
			this.errorBuffer = new short[3 * ((int)context.ajph + 2)];
			this.InitErrorLimits();
		}
	}
}
