/// <summary>
/// Option flags over a bit field with fluent setters that return the same instance. The Has methods
/// test the single bits 512, 1024, 2048 and 4096. Each setter writes a mask that covers its own bit
/// and every lower option bit; for example, 3584 is 512 + 1024 + 2048. The valid mask 7680 covers
/// all four bits. Labels exist for zero and for each single bit, and any other value gets null.
/// </summary>
internal sealed class FlagSet : BitFlags
{
	public bool IsEmpty()
	{
		return GetValue() == 0;
	}

	public bool HasOption512()
	{
		return TestFlag(512);
	}

	public FlagSet SetBaseOption(bool value)
	{
		SetFlag(512, value);
		return this;
	}

	public bool HasOption1024()
	{
		return TestFlag(1024);
	}

	public FlagSet SetOption1536(bool value)
	{
		SetFlag(1536, value);
		return this;
	}

	public bool HasOption2048()
	{
		return TestFlag(2048);
	}

	public FlagSet SetOption3584(bool value)
	{
		SetFlag(3584, value);
		return this;
	}

	public bool HasOption4096()
	{
		return TestFlag(4096);
	}

	public FlagSet SetOption7680(bool value)
	{
		SetFlag(7680, value);
		return this;
	}

	public FlagSet2 ToValue()
	{
		return new FlagSet2(GetValue());
	}

	protected internal override string GetFlagLabel(int bit)
	{
		switch (bit)
		{
		case 0:
			return StringTable.qdu(-1702887943);
		case 512:
			return StringTable.qdu(-1702888049);
		case 1024:
			return StringTable.qdu(-1702888037);
		case 2048:
			return StringTable.qdu(-1702888017);
		case 4096:
			return StringTable.qdu(-1702888015);
		default:
			return null;
		}
	}

	protected internal override int GetValidMask()
	{
		return 7680;
	}
}
