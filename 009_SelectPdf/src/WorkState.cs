/*
 * Holds a mutable set of working state for other code to read and write: seven integers, a marker
 * character, a FrameState2 and a word array. Every field has a plain getter and setter with no
 * checks, so a new instance starts at zero, '\0' and null.
 */
#pragma warning disable 1591

internal sealed class WorkState
{
	private int alpha;
	private int beta;
	private int gamma;
	private int delta;
	private int epsilon;
	private int zeta;
	private int eta;
	private char marker;
	private FrameState2 context;
	/// <summary>
	/// The setter stores the caller's array reference, not a copy, so later writes to that array
	/// show up here.
	/// </summary>
	private uint[] words;

	internal int GetAlpha()
	{
		return alpha;
	}

	internal void SetAlpha(int value)
	{
		alpha = value;
	}

	internal int GetBeta()
	{
		return beta;
	}

	internal void SetBeta(int value)
	{
		beta = value;
	}

	internal int GetGamma()
	{
		return gamma;
	}

	internal void SetGamma(int value)
	{
		gamma = value;
	}

	internal int GetDelta()
	{
		return delta;
	}

	internal void SetDelta(int value)
	{
		delta = value;
	}

	internal int GetEpsilon()
	{
		return epsilon;
	}

	internal void SetEpsilon(int value)
	{
		epsilon = value;
	}

	internal int GetZeta()
	{
		return zeta;
	}

	internal void SetZeta(int value)
	{
		zeta = value;
	}

	internal int GetEta()
	{
		return eta;
	}

	internal void SetEta(int value)
	{
		eta = value;
	}

	internal char GetMarker()
	{
		return marker;
	}

	internal void SetMarker(char value)
	{
		marker = value;
	}

	internal FrameState2 GetContext()
	{
		return context;
	}

	internal void SetContext(FrameState2 value)
	{
		context = value;
	}

	internal uint[] GetWords()
	{
		return words;
	}

	internal void SetWords(uint[] value)
	{
		words = value;
	}

}
