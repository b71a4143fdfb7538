/// <summary>
/// Carries one flag asking for progress to be reported.
/// </summary>
internal sealed class ProgressOptions
{
	private bool reportProgress;

	public bool ReportProgress
	{
		get
		{
			return reportProgress;
		}
		set
		{
			reportProgress = value;
		}
	}
}
