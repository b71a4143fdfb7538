/// <summary>
/// Stores three integer values.
/// </summary>
internal sealed class TripleValues
{
	/// <summary>
	/// The first value.
	/// </summary>
	private int eofShiftedBy;

	/// <summary>
	/// The second value.
	/// </summary>
	public int leftoverShiftedBy;

	/// <summary>
	/// The third value.
	/// </summary>
	private int leftoverShiftBeginningBy;

	/// <summary>
	/// Returns the first value.
	/// </summary>
	/// <returns>The value</returns>
	public int FirstValue()
	{
		return this.eofShiftedBy;
	}

	/// <summary>
	/// Changes the first value.
	/// </summary>
	/// <param name="value">The new value</param>
	public void FirstValue(int value)
	{
		// The comparison only skips writing a value that is already stored, so after the call the
		// field always holds value; the other two setters work the same way.
		if (this.eofShiftedBy != value)
		{
			this.eofShiftedBy = value;
		}
	}

	/// <summary>
	/// Returns the second value.
	/// </summary>
	/// <returns>The value</returns>
	public int SecondValue()
	{
		// leftoverShiftedBy is a public field, so callers can also change it directly without
		// going through this getter and setter pair.
		return this.leftoverShiftedBy;
	}

	/// <summary>
	/// Changes the second value.
	/// </summary>
	/// <param name="value">The new value</param>
	public void SecondValue(int value)
	{
		if (this.leftoverShiftedBy != value)
		{
			this.leftoverShiftedBy = value;
		}
	}

	/// <summary>
	/// Returns the third value.
	/// </summary>
	/// <returns>The value</returns>
	public int ThirdValue()
	{
		return this.leftoverShiftBeginningBy;
	}

	/// <summary>
	/// Changes the third value.
	/// </summary>
	/// <param name="value">The new value</param>
	public void ThirdValue(int value)
	{
		if (this.leftoverShiftBeginningBy != value)
		{
			this.leftoverShiftBeginningBy = value;
		}
	}
}

/// <summary>
/// Keeps a kind for each index together with custom or default low and high sizes.
/// </summary>
internal sealed class RangeMap
{
	/// <summary>
	/// The kind of each index.
	/// </summary>
	private byte[] buffer;

	/// <summary>
	/// Default low size, returned by GetLow for every index still of kind 0.
	/// </summary>
	private int stockOutputSize;
	/// <summary>
	/// Default high size, returned by GetHigh for every index still of kind 0.
	/// </summary>
	private int stockInputSize;
	/// <summary>
	/// Custom low sizes per index; this stays null until the first SetRange call, and is read only
	/// for indexes of kind 1.
	/// </summary>
	private int[] bufferUsed;
	/// <summary>
	/// Custom high sizes per index, allocated together with bufferUsed and read only for indexes of
	/// kind 1.
	/// </summary>
	private int[] bufferLength;

	/// <summary>
	/// Constructs a map with the given length and default sizes.
	/// </summary>
	/// <param name="bufferLength">The number of indexes</param>
	/// <param name="stockOutputSize">The default low size</param>
	/// <param name="stockInputSize">The default high size</param>
	public RangeMap(int bufferLength, int stockOutputSize, int stockInputSize)
	{
		this.stockOutputSize = stockOutputSize;
		this.stockInputSize = stockInputSize;

		// A new byte array is zero-filled, so every index starts as kind 0 and reports the default
		// sizes; a negative length throws here.
		this.buffer = new byte[bufferLength];
	}

	/// <summary>
	/// Returns the default low size.
	/// </summary>
	/// <returns>The default low size</returns>
	public int DefaultLow()
	{
		return this.stockOutputSize;
	}

	/// <summary>
	/// Returns the default high size.
	/// </summary>
	/// <returns>The default high size</returns>
	public int DefaultHigh()
	{
		return this.stockInputSize;
	}

	/// <summary>
	/// Sets custom sizes for the given index. This function throws an exception if
	/// both are set to values < 0. If a value is set to < 0, then the default size
	/// is used instead.
	/// </summary>
	/// <param name="token">The index</param>
	/// <param name="outputSize">The low size</param>
	/// <param name="inputSize">The high size</param>
	public void SetRange(int token, int outputSize, int inputSize)
	{
		// This check runs before any write, so a rejected call leaves kinds and sizes untouched.
		if (outputSize < 0 && inputSize < 0)
			throw new System.ArgumentException();

		// An index outside 0 to length minus 1 throws here, before the size arrays are allocated
		// or changed.
		this.buffer[token] = 1;

		// Both size arrays are created together on first use, with one slot for each index of
		// buffer.
		if (this.bufferUsed == null)
		{
			this.bufferUsed = new int[this.buffer.Length];
			this.bufferLength = new int[this.buffer.Length];
		}

		// With defaults 5 and 10, SetRange(3, -1, 20) stores 5 as the low size and 20 as the high
		// size for index 3.
		this.bufferUsed[token] = outputSize >= 0 ? outputSize : this.stockOutputSize;
		this.bufferLength[token] = inputSize >= 0 ? inputSize : this.stockInputSize;
	}

	/// <summary>
	/// Returns the kind of the given index.
	/// </summary>
	/// <param name="token">The index</param>
	/// <returns>The kind</returns>
	public byte GetKind(int token)
	{
		return this.buffer[token];
	}

	/// <summary>
	/// Returns the low size of the given index: the default size for kind 0, the custom
	/// size for kind 1; any other kind raises an exception.
	/// </summary>
	/// <param name="token">The index</param>
	/// <returns>The low size</returns>
	public int GetLow(int token)
	{
		// Kind 1 is written only by SetRange, which also fills bufferUsed for that index, so case
		// 1 reads an allocated slot.
		switch (this.buffer[token])
		{
			case 0:
				return this.stockOutputSize;
			case 1:
				return this.bufferUsed[token];
			case 2:
				// The messages for kinds 2 and 3 come from StringResolver.Decode; nothing in this
				// class sets either kind.
				throw new System.ArgumentException(StringResolver.Decode(-75950107));
			case 3:
				throw new System.ArgumentException(StringResolver.Decode(-75950185));
		}

		throw new System.ArgumentException();
	}

	/// <summary>
	/// Returns the high size of the given index.
	/// </summary>
	/// <param name="token">The index</param>
	/// <returns>The high size</returns>
	public int GetHigh(int token)
	{
		// Mirrors GetLow against the high sizes, but kinds 2, 3 and any unknown kind all throw
		// without a message.
		switch (this.buffer[token])
		{
			case 0:
				return this.stockInputSize;
			case 1:
				return this.bufferLength[token];
			case 2:
				throw new System.ArgumentException();
			case 3:
				throw new System.ArgumentException();
		}

		throw new System.ArgumentException();
	}
}
