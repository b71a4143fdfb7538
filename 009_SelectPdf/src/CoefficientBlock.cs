/// <summary>
/// Pairs a fixed array of 64 short coefficients, allocated once per instance, with a ready flag
/// that callers set and read.
/// </summary>
internal sealed class CoefficientBlock
{
	private bool _isReady;

	internal readonly short[] Coefficients = new short[64];

	internal CoefficientBlock()
	{
	}

	public bool GetIsReady()
	{
		return this._isReady;
	}

	public void SetIsReady(bool value)
	{
		this._isReady = value;
	}
}
