/// <summary>
/// Keeps parallel per-entry arrays of values, weights, frequencies, child index arrays and last
/// indexes, plus four limits, a pending count and a running frequency total. The constructor sizes
/// every array to the entry count, and UpdateFrequency keeps the total in step with the
/// frequencies; ToString renders everything for inspection. All fields are public, so direct writes
/// to the arrays leave the total stale.
/// </summary>
internal sealed class SymbolTable
{
	public int primaryLimit;

	public int secondaryLimit;

	public int tertiaryLimit;

	public int quaternaryLimit;

	public int pendingCount;

	public int[] values;

	public int[] weights;

	public int[] frequencies;

	public int cumulativeTotal;

	public int[][] children;

	public int[] lastIndexes;

	/// <summary>
	/// Child arrays start null and last indexes start at -1. A negative entry count throws when the
	/// arrays are allocated.
	/// </summary>
	public SymbolTable(int tableNumber, int secondary, int locationOfStack, int quaternary, int nentries)
	{
		primaryLimit = tableNumber;
		secondaryLimit = secondary;
		tertiaryLimit = locationOfStack;
		quaternaryLimit = quaternary;
		weights = new int[nentries];
		values = new int[nentries];
		frequencies = new int[nentries];
		children = new int[nentries][];
		lastIndexes = new int[nentries];
		for (int num = nentries - 1; num >= 0; num--)
		{
			lastIndexes[num] = -1;
		}
	}

	/// <summary>
	/// Recomputes the total from scratch as the sum of every entry in frequencies. For example,
	/// with {3, 5, 2}, UpdateFrequency(1, 4) gives 3 + 4 + 2 = 9.
	/// </summary>
	public void UpdateFrequency(int index, int frequency)
	{
		frequencies[index] = frequency;
		cumulativeTotal = 0;
		int num = 0;
		while (num < frequencies.Length)
		{
			cumulativeTotal += frequencies[num];
			num++;
		}
	}

	public override string ToString()
	{
		string text = StringResolver.Decode(-75499143) + primaryLimit + StringResolver.Decode(-75670775) + secondaryLimit + StringResolver.Decode(-75670775) + tertiaryLimit + StringResolver.Decode(-75670775) + quaternaryLimit;
		text = text + StringResolver.Decode(-75499264) + pendingCount + StringResolver.Decode(-75499239);
		if (values != null)
		{
			for (int i = 0; i < values.Length; i++)
			{
				text = text + StringResolver.Decode(-75499228) + i + StringResolver.Decode(-75499214) + weights[i] + StringResolver.Decode(-75499827) + values[i] + StringResolver.Decode(-75499810) + frequencies[i] + StringResolver.Decode(-75499797) + lastIndexes[i];
				if (children != null)
				{
					if (children[i] != null)
					{
						text += StringResolver.Decode(-75670723);
						for (int j = 0; j < children[i].Length; j++)
						{
							text = text + children[i][j] + StringResolver.Decode(-75665965);
						}
						text += StringResolver.Decode(-75684635);
					}
				}
				text += StringResolver.Decode(-75673153);
			}
		}
		text = text + StringResolver.Decode(-75499781) + cumulativeTotal;
		return text;
	}
}
