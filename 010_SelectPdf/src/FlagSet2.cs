/// <summary>
/// Bit-flag set over an int value held by BitFlags: each FlagN pair tests or sets bit N, setters
/// return this for chaining, and FlagSignBit uses int.MinValue. OnValueSet throws RecordException
/// code 103 for a value holding both 256 and 512, or 2 with either of them. HasAnyLayoutFlag and
/// HasNoLayoutFlag test mask 768 (256 | 512), and OnlyLowFlags is true when none of 512, 1024, 2048
/// or 4096 is set, since -7681 is ~7680, their sum. SameFlagsAs compares only those four bits, and
/// MergeFlags ORs another set in and ignores null.
/// </summary>
public sealed class FlagSet2 : BitFlags
{
	public bool Flag2()
	{
		return TestFlag(2);
	}

	public FlagSet2 Flag2(bool value)
	{
		SetFlag(2, value);
        return this;
	}

	public bool Flag16()
	{
		return TestFlag(16);
	}

	public FlagSet2 Flag16(bool value)
	{
		SetFlag(16, value);
        return this;
	}

	public bool Flag32()
	{
		return TestFlag(32);
	}

	public FlagSet2 Flag32(bool value)
	{
		SetFlag(32, value);
        return this;
	}

	public bool Flag64()
	{
		return TestFlag(64);
	}

	public FlagSet2 Flag64(bool value)
	{
		SetFlag(64, value);
        return this;
	}

	public bool Flag128()
	{
		return TestFlag(128);
	}

	public FlagSet2 Flag128(bool value)
	{
		SetFlag(128, value);
        return this;
	}

	public bool Flag256()
	{
		return TestFlag(256);
	}

	public FlagSet2 Flag256(bool value)
	{
		SetFlag(256, value);
        return this;
	}

	public bool Flag512()
	{
		return TestFlag(512);
	}

	public FlagSet2 Flag512(bool value)
	{
		SetFlag(512, value);
        return this;
	}

	public bool Flag1024()
	{
		return TestFlag(1024);
	}

	public FlagSet2 Flag1024(bool value)
	{
		SetFlag(1024, value);
        return this;
	}

	public bool Flag2048()
	{
		return TestFlag(2048);
	}

	public FlagSet2 Flag2048(bool value)
	{
		SetFlag(2048, value);
        return this;
	}

	public bool Flag4096()
	{
		return TestFlag(4096);
	}

	public FlagSet2 Flag4096(bool value)
	{
		SetFlag(4096, value);
        return this;
	}

	public bool FlagSignBit()
	{
		return TestFlag(int.MinValue);
	}

	public FlagSet2 FlagSignBit(bool value)
	{
		SetFlag(int.MinValue, value);
        return this;
	}

	public bool HasAnyLayoutFlag()
	{
		return (GetValue() & 768) > 0;
	}

	public bool HasNoLayoutFlag()
	{
		return (GetValue() & 768) == 0;
	}

	public bool SameFlagsAs(FlagSet2 cop)
	{
		return Flag512() == cop.Flag512() && Flag1024() == cop.Flag1024() && Flag2048() == cop.Flag2048() && Flag4096() == cop.Flag4096();
	}

	public void MergeFlags(FlagSet2 value)
	{
		if (value != null)
		{
			SetValue(GetValue() | value.GetValue());
		}
	}

	public bool OnlyLowFlags()
	{
		return (GetValue() & -7681) == 0;
	}

	protected internal override int GetValidMask()
	{
		return -1073733646;
	}

	protected internal override string GetFlagLabel(int modifier)
	{
		switch (modifier)
		{
			case 16: return StringTable.qdu(-1702888433);
			case 32: return StringTable.qdu(-1702888429);
			case 64: return StringTable.qdu(-1702888413);
			case 128: return StringTable.qdu(-1702888400);
			case 256: return StringTable.qdu(-1702894655);
			case 512: return StringTable.qdu(-1702888049);
			case 1024: return StringTable.qdu(-1702888037);
			case 2048: return StringTable.qdu(-1702888017);
			case 4096: return StringTable.qdu(-1702888015);
			case 2: return StringTable.qdu(-1703347467);
			case int.MinValue: return StringTable.qdu(-1702894628);
			default: return null;
		}
	}

	protected internal override void OnValueSet(int modifier)
	{
		if ((modifier & 256) > 0 && (modifier & 512) > 0)
		{
			throw new RecordException(StringTable.qdu(-1702894622), 103);
		}

		if ((modifier & 2) > 0 && (modifier & 768) > 0)
		{
			throw new RecordException(StringTable.qdu(-1702894680), 103);
		}
	}
}
