/// <summary>
/// Holds two Dimension handles and records whether the state ended through Abort or Finish. Every
/// setter first clears everything, so setting handles removes any termination, and Abort and Finish
/// drop the handles. At most one end flag is ever set, and IsTerminated reports either one.
/// </summary>
sealed class DeferredState
{
	private Dimension origPoint;
	private Dimension point;
	private bool isCurveEnd = false;
	private bool empty = false;
	public DeferredState()
	{
	}
	public void SetHandles(Dimension primary, Dimension secondary)
	{
		Reset();
		this.origPoint = primary;
		this.point = secondary;
	}
	public void Abort()
	{
		Reset();
		this.isCurveEnd = true;
	}
	public void Finish()
	{
		Reset();
		this.empty = true;
	}

	public Dimension GetPrimary()
	{
		return origPoint;
	}
	public Dimension GetSecondary()
	{
		return point;
	}
	public bool IsTerminated()
	{
		if(this.isCurveEnd){
			return true;
		} else {
			return this.empty;
		}
	}
	public bool WasAborted()
	{
		return this.isCurveEnd;
	}
	public bool WasFinalized()
	{
		return this.empty;
	}
	private void Reset()
	{
		this.isCurveEnd = false;
		this.empty = false;
		this.origPoint = null;
		this.point = null;
	}
}
