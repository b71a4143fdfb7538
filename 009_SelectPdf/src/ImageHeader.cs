/// <summary>
/// Holds one image header as a value type: four reserved bytes, a reserved word, four unsigned
/// 32-bit values and three single-byte values. Each non-reserved field has a get and a set method.
/// Because it is a struct, every assignment or by-value pass copies all fields, so a Set call on a
/// copy leaves the original unchanged.
/// </summary>
internal struct ImageHeader
{
	/// <summary>
	/// Nothing in this struct writes the reserved fields, so they keep the zero of default
	/// initialization. DebuggerBrowsable Never hides every field from debugger variable windows.
	/// </summary>
	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte _reserved0;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte _reserved1;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte _reserved2;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte _reserved3;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private ushort _reservedWord;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private uint _ticks;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private uint _span;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private uint _offset;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private uint _length;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte _kind;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte _mode;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte _level;

	/// <summary>
	/// Getters and setters pass values through unchanged with no range check, so any uint or byte
	/// value is accepted and read back as stored.
	/// </summary>
	internal uint GetTicks()
	{
		return this._ticks;
	}

	internal void SetTicks(uint value)
	{
		this._ticks = value;
	}

	internal uint GetSpan()
	{
		return this._span;
	}

	internal void SetSpan(uint value)
	{
		this._span = value;
	}

	internal uint GetOffset()
	{
		return this._offset;
	}

	internal void SetOffset(uint value)
	{
		this._offset = value;
	}

	internal uint GetLength()
	{
		return this._length;
	}

	internal void SetLength(uint value)
	{
		this._length = value;
	}

	internal byte GetKind()
	{
		return this._kind;
	}

	internal void SetKind(byte value)
	{
		this._kind = value;
	}

	internal byte GetMode()
	{
		return this._mode;
	}

	internal void SetMode(byte value)
	{
		this._mode = value;
	}

	internal byte GetLevel()
	{
		return this._level;
	}

	internal void SetLevel(byte value)
	{
		this._level = value;
	}
}
