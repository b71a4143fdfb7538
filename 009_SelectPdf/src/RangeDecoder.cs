/*
 * Decodes arithmetic-coded bits, each under a context that has its own probability state and
 * more-probable bit. Each decode subtracts the state's probability from Range and compares the
 * result with the top 16 bits of CodeHigh to pick a bit. It then moves the state through the
 * transition tables and shifts both registers left until Range is at least 32768, fetching a byte
 * whenever BitsRemaining reaches zero. InitializeDecoder primes the registers on construction and
 * after SetInput.
 */
using System;

internal sealed class RangeDecoder
{
	/// <summary>
	/// These tables are indexed by state: this one holds the probability taken from Range.
	/// StateAfterZero and StateAfterOne give the next state after the more-probable bit or the
	/// other bit. MpsFlipTable marks states where the other bit also swaps the context's
	/// more-probable bit.
	/// </summary>
	internal static readonly uint[] BitProbabilities;
	internal static readonly int[] StateAfterZero;
	internal static readonly int[] StateAfterOne;
	internal static readonly int[] MpsFlipTable;
	internal ByteSource ByteSource;
	internal int[] MostProbableBits;
	internal int[] States;
	internal uint CodeHigh;
	internal uint BitsRemaining;
	internal uint Range;
	internal uint LastByte;
	/// <summary>
	/// Set when a 255 byte is followed by a byte above 143; from then on, reads only refill
	/// BitsRemaining.
	/// </summary>
	internal bool EndReached;
	internal int[] InitialStates;
	public RangeDecoder(ByteSource source, int contextCount, int[] initialStates)
	{
		ByteSource = source;
		States = new int[contextCount];
		MostProbableBits = new int[contextCount];
		InitialStates = initialStates;
		InitializeDecoder();
		ResetStates();
	}
	public int StateCount()
	{
		return States.Length;
	}
	public ByteSource InputSource()
	{
		return ByteSource;
	}
	/// <summary>
	/// Decodes count bits of one context. The fast path needs a probability below 16384 and a count
	/// small enough that the code stays under Range and the new Range stays at least 32768 minus
	/// one probability, so one shift renormalizes. That path writes only output[0] and returns
	/// true; for example, Range 40000 with probability 1000 and count 3 leaves Range at 37000 with
	/// no shift. Otherwise bits are decoded one by one, and false is returned.
	/// </summary>
	internal bool DecodeSymbols(int[] output, int context, uint count)
	{
		uint probability;
		int state = States[context];
		probability = BitProbabilities[state];
		if (probability < 16384u)
		{
			if (count <= (Range - (CodeHigh >> 16) - 1u) / probability && count <= (Range - 32768u) / probability + 1u)
			{
				Range -= count * probability;
				if (Range >= 32768u)
				{
					output[0] = MostProbableBits[context];
					return true;
				}
				States[context] = StateAfterZero[state];
				if (BitsRemaining == 0u)
				{
					ReadNextByte();
				}
				Range <<= 1;
				CodeHigh <<= 1;
				BitsRemaining--;
				output[0] = MostProbableBits[context];
				return true;
			}
		}
		uint range = Range;
		for (int index = 0; index < count; index++)
		{
			range -= probability;
			if (CodeHigh >> 16 < range)
			{
				// No shift is needed while range is at least 32768. Below that, the more-probable
				// bit is kept only if its sub-interval is at least probability; otherwise the two
				// bits swap roles.
				if (range >= 32768u)
				{
					output[index] = MostProbableBits[context];
				}
				else if (range >= probability)
				{
					output[index] = MostProbableBits[context];
					state = StateAfterZero[state];
					probability = BitProbabilities[state];
					if (BitsRemaining == 0u)
					{
						ReadNextByte();
					}
					range <<= 1;
					CodeHigh <<= 1;
					BitsRemaining--;
				}
				else
				{
					output[index] = 1 - MostProbableBits[context];
					if (MpsFlipTable[state] == 1)
					{
						MostProbableBits[context] = 1 - MostProbableBits[context];
					}
					state = StateAfterOne[state];
					probability = BitProbabilities[state];
					do
					{
						if (BitsRemaining == 0u)
						{
							ReadNextByte();
						}
						range <<= 1;
						CodeHigh <<= 1;
						BitsRemaining--;
					}
					while (range < 32768u);
				}
			}
			else
			{
				// The code falls in the upper sub-interval, of size probability, so its base is
				// removed from CodeHigh; again the smaller sub-interval decides the bit.
				CodeHigh -= range << 16;
				if (range < probability)
				{
					range = probability;
					output[index] = MostProbableBits[context];
					state = StateAfterZero[state];
					probability = BitProbabilities[state];
					if (BitsRemaining == 0u)
					{
						ReadNextByte();
					}
					range <<= 1;
					CodeHigh <<= 1;
					BitsRemaining--;
				}
				else
				{
					range = probability;
					output[index] = 1 - MostProbableBits[context];
					if (MpsFlipTable[state] == 1)
					{
						MostProbableBits[context] = 1 - MostProbableBits[context];
					}
					state = StateAfterOne[state];
					probability = BitProbabilities[state];
					do
					{
						if (BitsRemaining == 0u)
						{
							ReadNextByte();
						}
						range <<= 1;
						CodeHigh <<= 1;
						BitsRemaining--;
					}
					while (range < 32768u);
				}
			}
		}
		Range = range;
		States[context] = state;
		return false;
	}
	/// <summary>
	/// Decodes length bits, taking each bit's context from contexts and storing Range and the state
	/// after every bit, so a repeated context sees its update.
	/// </summary>
	public void DecodeBitVector(int[] output, int[] contexts, int length)
	{
		{
			uint range;
			int context;
			int index = 0;
			for (; index < length; index++)
			{
				context = contexts[index];
				int state = States[context];
				uint probability = BitProbabilities[state];
				Range -= probability;
				if (CodeHigh >> 16 < Range)
				{
					if (Range >= 32768u)
					{
						output[index] = MostProbableBits[context];
					}
					else
					{
						range = Range;
						if (range >= probability)
						{
							output[index] = MostProbableBits[context];
							States[context] = StateAfterZero[state];
							if (BitsRemaining == 0u)
							{
								ReadNextByte();
							}
							range <<= 1;
							CodeHigh <<= 1;
							BitsRemaining--;
						}
						else
						{
							output[index] = 1 - MostProbableBits[context];
							if (MpsFlipTable[state] == 1)
							{
								MostProbableBits[context] = 1 - MostProbableBits[context];
							}
							States[context] = StateAfterOne[state];
							do
							{
								if (BitsRemaining == 0u)
								{
									ReadNextByte();
								}
								range <<= 1;
								CodeHigh <<= 1;
								BitsRemaining--;
							}
							while (range < 32768u);
						}
						Range = range;
					}
				}
				else
				{
					range = Range;
					CodeHigh -= range << 16;
					if (range < probability)
					{
						range = probability;
						output[index] = MostProbableBits[context];
						States[context] = StateAfterZero[state];
						if (BitsRemaining == 0u)
						{
							ReadNextByte();
						}
						range <<= 1;
						CodeHigh <<= 1;
						BitsRemaining--;
					}
					else
					{
						range = probability;
						output[index] = 1 - MostProbableBits[context];
						if (MpsFlipTable[state] == 1)
						{
							MostProbableBits[context] = 1 - MostProbableBits[context];
						}
						States[context] = StateAfterOne[state];
						do
						{
							if (BitsRemaining == 0u)
							{
								ReadNextByte();
							}
							range <<= 1;
							CodeHigh <<= 1;
							BitsRemaining--;
						}
						while (range < 32768u);
					}
					Range = range;
				}
			}
		}
	}
	/// <summary>
	/// Decodes one bit of context with the same steps, updating the shared registers in place.
	/// </summary>
	public int DecodeBit(int context)
	{
		uint probability, range;
		int state = States[context];
		probability = BitProbabilities[state];
		Range -= probability;
		int bit;
		if (CodeHigh >> 16 < Range)
		{
			if (Range >= 32768u)
			{
				bit = MostProbableBits[context];
			}
			else
			{
				range = Range;
				if (range >= probability)
				{
					bit = MostProbableBits[context];
					States[context] = StateAfterZero[state];
					if (BitsRemaining == 0u)
					{
						ReadNextByte();
					}
					range <<= 1;
					CodeHigh <<= 1;
					BitsRemaining--;
				}
				else
				{
					bit = 1 - MostProbableBits[context];
					if (MpsFlipTable[state] == 1)
					{
						MostProbableBits[context] = 1 - MostProbableBits[context];
					}
					States[context] = StateAfterOne[state];
					do
					{
						if (BitsRemaining == 0u)
						{
							ReadNextByte();
						}
						range <<= 1;
						CodeHigh <<= 1;
						BitsRemaining--;
					}
					while (range < 32768u);
				}
				Range = range;
			}
		}
		else
		{
			range = Range;
			CodeHigh -= range << 16;
			if (range < probability)
			{
				range = probability;
				bit = MostProbableBits[context];
				States[context] = StateAfterZero[state];
				if (BitsRemaining == 0u)
				{
					ReadNextByte();
				}
				range <<= 1;
				CodeHigh <<= 1;
				BitsRemaining--;
			}
			else
			{
				range = probability;
				bit = 1 - MostProbableBits[context];
				if (MpsFlipTable[state] == 1)
				{
					MostProbableBits[context] = 1 - MostProbableBits[context];
				}
				States[context] = StateAfterOne[state];
				do
				{
					if (BitsRemaining == 0u)
					{
						ReadNextByte();
					}
					range <<= 1;
					CodeHigh <<= 1;
					BitsRemaining--;
				}
				while (range < 32768u);
			}
			Range = range;
		}
		return bit;
	}
	/// <summary>
	/// Returns true at once unless the data has ended or the last byte was 255 with no bits left.
	/// With 1 bit left it returns false. With none left, it reads a byte and returns true if that
	/// byte is at most 143; otherwise it grants 8 bits. It then takes 32768 &gt;&gt; (BitsRemaining
	/// - 1) from Range (128 for 8 bits) and returns true if the code is below that, else
	/// renormalizes and returns false.
	/// </summary>
	public bool TryDecodeDirect()
	{
		if (LastByte != 255u && !EndReached)
		{
			return true;
		}
		if (BitsRemaining != 0u && !EndReached)
		{
			return true;
		}
		if (BitsRemaining == 1u)
		{
			return false;
		}
		if (BitsRemaining == 0u)
		{
			if (!EndReached)
			{
				LastByte = (uint)(ByteSource.__n0ea0936cf171085e5e19dafb() & 255);
				if (LastByte <= 143u)
				{
					return true;
				}
			}
			BitsRemaining = 8u;
		}
		int shift = (int)BitsRemaining - 1;
		uint threshold = 32768u >> shift;
		Range -= threshold;
		if (CodeHigh >> 16 < Range)
		{
			return true;
		}
		CodeHigh -= Range << 16;
		Range = threshold;
		do
		{
			if (BitsRemaining == 0u)
			{
				ReadNextByte();
			}
			Range <<= 1;
			CodeHigh <<= 1;
			BitsRemaining--;
		}
		while (Range < 32768u);
		return false;
	}
	/// <summary>
	/// After a 255, a byte above 143 ends the data and adds nothing. Any other byte after a 255
	/// gives only 7 bits, adding (127 - b) &lt;&lt; 9, as 65024 is 127 &lt;&lt; 9. An ordinary byte
	/// adds (255 - b) &lt;&lt; 8 and gives 8 bits.
	/// </summary>
	private void ReadNextByte()
	{
		if (!EndReached)
		{
			if (LastByte == 255u)
			{
				LastByte = (uint)(ByteSource.__n0ea0936cf171085e5e19dafb() & 255);
				if (LastByte > 143u)
				{
					EndReached = true;
					BitsRemaining = 8u;
					return;
				}
				CodeHigh += 65024u - (LastByte << 9);
				BitsRemaining = 7u;
			}
			else
			{
				LastByte = (uint)(ByteSource.__n0ea0936cf171085e5e19dafb() & 255);
				CodeHigh += 65280u - (LastByte << 8);
				BitsRemaining = 8u;
			}
		}
		else
		{
			BitsRemaining = 8u;
		}
	}
	/// <summary>
	/// InitialStates needs an entry for every context, because ResetStates copies States.Length of
	/// them.
	/// </summary>
	public void ResetState(int context)
	{
		States[context] = InitialStates[context];
		MostProbableBits[context] = 0;
	}
	public void ResetStates()
	{
		Array.Copy(InitialStates, 0, States, 0, States.Length);
		ArrayFiller.FillInts(MostProbableBits, 0);
	}
	public void SetInput(byte[] data, int offset, int length)
	{
		ByteSource.__nf721cf0b9947c66539ccb1f0(data, offset, length);
		InitializeDecoder();
	}
	/// <summary>
	/// Puts the complemented first byte in bits 16 to 23 of CodeHigh and adds the next byte. It
	/// then shifts CodeHigh by 7 and deducts those bits from BitsRemaining, starting Range at
	/// 32768.
	/// </summary>
	private void InitializeDecoder()
	{
		EndReached = false;
		LastByte = (uint)(ByteSource.__n0ea0936cf171085e5e19dafb() & 255);
		CodeHigh = (LastByte ^ 255u) << 16;
		ReadNextByte();
		CodeHigh <<= 7;
		BitsRemaining -= 7u;
		Range = 32768u;
	}
}
