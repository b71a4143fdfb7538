/*
 * Holds six independent boolean flags. Each flag is read by a parameterless method and set by a
 * same-named overload taking a bool. All flags start false, and no method links one flag to
 * another.
 */
#nullable enable
internal sealed class FlagSet4
{
	private bool flagOne;
	private bool flagTwo;
	private bool flagThree;
	private bool flagFive;
	private bool flagFour;
	private bool flagSix;

	public bool FlagOne()
	{
		return flagOne;
	}

	public void FlagOne(bool value)
	{
		flagOne = value;
	}

	public bool FlagTwo()
	{
		return flagTwo;
	}

	public void FlagTwo(bool value)
	{
		flagTwo = value;
	}

	public bool FlagThree()
	{
		return flagThree;
	}

	public void FlagThree(bool value)
	{
		flagThree = value;
	}

	public bool FlagFour()
	{
		return flagFour;
	}

	public void FlagFour(bool value)
	{
		flagFour = value;
	}

	public bool FlagFive()
	{
		return flagFive;
	}

	public void FlagFive(bool value)
	{
		flagFive = value;
	}

	public bool FlagSix()
	{
		return flagSix;
	}

	public void FlagSix(bool value)
	{
		flagSix = value;
	}
}
