/// <summary>
/// Carries eleven byte slots, eight signed byte deltas and two unsigned 32-bit totals, all hidden
/// from debugger variable views by DebuggerBrowsable(Never). Same-named overload pairs read and
/// write Slot10, Slot11, each delta and both totals, and the setters store values with no checks
/// beyond the field types. A default instance holds zero in every field. Because this is a struct,
/// a setter called on a copy, such as a value returned from a method or read from a readonly field,
/// changes only that copy and leaves the stored instance as it was.
/// </summary>
internal struct PackedValues
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot1;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot2;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot3;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot4;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot5;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot6;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot7;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot8;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot9;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot10;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte slot11;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta1;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta2;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta3;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta4;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta5;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta6;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta7;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private sbyte delta8;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private uint total1;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private uint total2;

	internal byte Slot10()
	{
		return this.slot10;
	}

	internal void Slot10(byte value)
	{
		this.slot10 = value;
	}

	internal byte Slot11()
	{
		return this.slot11;
	}

	internal void Slot11(byte value)
	{
		this.slot11 = value;
	}

	internal sbyte Delta1()
	{
		return this.delta1;
	}

	internal void Delta1(sbyte value)
	{
		this.delta1 = value;
	}

	internal sbyte Delta2()
	{
		return this.delta2;
	}

	internal void Delta2(sbyte value)
	{
		this.delta2 = value;
	}

	internal sbyte Delta3()
	{
		return this.delta3;
	}

	internal void Delta3(sbyte value)
	{
		this.delta3 = value;
	}

	internal sbyte Delta4()
	{
		return this.delta4;
	}

	internal void Delta4(sbyte value)
	{
		this.delta4 = value;
	}

	internal sbyte Delta5()
	{
		return this.delta5;
	}

	internal void Delta5(sbyte value)
	{
		this.delta5 = value;
	}

	internal sbyte Delta6()
	{
		return this.delta6;
	}

	internal void Delta6(sbyte value)
	{
		this.delta6 = value;
	}

	internal sbyte Delta7()
	{
		return this.delta7;
	}

	internal void Delta7(sbyte value)
	{
		this.delta7 = value;
	}

	internal sbyte Delta8()
	{
		return this.delta8;
	}

	internal void Delta8(sbyte value)
	{
		this.delta8 = value;
	}

	internal uint Total1()
	{
		return this.total1;
	}

	internal void Total1(uint value)
	{
		this.total1 = value;
	}

	internal uint Total2()
	{
		return this.total2;
	}

	internal void Total2(uint value)
	{
		this.total2 = value;
	}
}
