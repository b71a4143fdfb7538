/*
 * Prepares block prediction state for image decoding in one of two setups. The component setup
 * builds one context slot per image component, sized from aligned per-component dimensions, and
 * uses Ordinary mode. The one-pass setup instead fills ten ShortTables with a fixed value and
 * leaves activeSlots null.
 */
using System;
using System.Resources;
using System.Security.Cryptography;
using Select.Pdf;

namespace Select.Pdf;

internal sealed class BlockPredictor
{
	private enum PredictorMode
	{
		Ordinary,
		Smooth,
		OnePass
	}

	private DecoderContext context;

	private bool singlePass;

	private PredictorMode mode;

	private int firstValue;

	private int secondValue;

	private int thirdValue;

	private ShortTable[] tables = new ShortTable[10];

	private ContextSlot<ShortTable>[] componentSlots = new ContextSlot<ShortTable>[10];

	private ContextSlot<ShortTable>[] activeSlots;

	private int[] indices;

	private int indexCount;

	public BlockPredictor(DecoderContext context, bool useComponents)
	{
		this.context = context;
		if (useComponents)
		{
			// The slot array holds ten entries, so context.ajoq must not exceed 10.
			for (int i = 0; i < context.ajoq; i++)
			{
				// Both dimensions are passed through BitMath.AlignUp before allocation, so slot
				// sizes are rounded up rather than taken exactly.
				componentSlots[i] = ArrayUtils.xoc(BitMath.AlignUp(context.ajth()[i].adez(), context.ajth()[i].adeu()), BitMath.AlignUp(context.ajth()[i].adeg, context.ajth()[i].adev()));
				componentSlots[i].adbn(context);
			}
			singlePass = false;
			mode = PredictorMode.Ordinary;
			activeSlots = componentSlots;
			return;
		}
		for (int j = 0; j < 10; j++)
		{
			tables[j] = new ShortTable();
			for (int k = 0; k < tables[j].Buffer.Length; k++)
			{
				tables[j].Buffer[k] = -12851;
			}
		}
		// In one-pass mode activeSlots is null, so later code must use tables rather than slots.
		singlePass = true;
		mode = PredictorMode.OnePass;
		activeSlots = null;
	}
}
