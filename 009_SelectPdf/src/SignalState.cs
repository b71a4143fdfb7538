/// <summary>
/// True when CurrentValue, or any non-null RowValues entry scanned from the last row back, differs
/// from None.
/// </summary>
internal class SignalState : CellGrid
{
	public virtual bool HasAnyValue()
	{
		if (CurrentValue != SignalLevel.None)
		{
			return true;
		}
		if (RowValues != null)
		{
			for (int num = RowCount - 1; num >= 0; num--)
			{
				if (RowValues[num] != null && RowValues[num] != SignalLevel.None)
				{
					return true;
				}
			}
		}
		return false;
	}
}
