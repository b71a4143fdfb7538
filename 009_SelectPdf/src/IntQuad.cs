/// <summary>
/// Holds four mutable integers behind paired get and set methods that store and return values
/// unchanged, with no validation.
/// </summary>
internal sealed class IntQuad
{
	/// <summary>
	/// A new instance starts with all four values at zero.
	/// </summary>
	private int _firstValue;

	private int _secondValue;

	private int _thirdValue;

	private int _fourthValue;

	internal int GetFirstValue()
	{
		return this._firstValue;
	}

	internal void SetFirstValue(int value)
	{
		this._firstValue = value;
	}

	internal int GetSecondValue()
	{
		return this._secondValue;
	}

	internal void SetSecondValue(int value)
	{
		this._secondValue = value;
	}

	internal int GetThirdValue()
	{
		return this._thirdValue;
	}

	internal void SetThirdValue(int value)
	{
		this._thirdValue = value;
	}

	internal int GetFourthValue()
	{
		return this._fourthValue;
	}

	internal void SetFourthValue(int value)
	{
		this._fourthValue = value;
	}
}
