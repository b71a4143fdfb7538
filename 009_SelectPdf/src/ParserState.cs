/// <summary>
/// Holds a validity flag and a CertificateStatus that any caller can read but only code in the same
/// assembly can set.
/// </summary>
public sealed class ParserState
{
	private bool isValid;

	private CertificateStatus status;

	public bool IsValid()
	{
		return isValid;
	}

	internal void SetIsValid(bool to)
	{
		isValid = to;
	}

	public CertificateStatus GetStatus()
	{
		return status;
	}

	internal void SetStatus(CertificateStatus to)
	{
		status = to;
	}
}
