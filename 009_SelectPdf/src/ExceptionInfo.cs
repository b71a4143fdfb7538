/// <summary>
/// Wraps one exception detail object, which stays null until assigned.
/// </summary>
internal sealed class ExceptionInfo
{
    private ExceptionDetail exceptionDetails;

    public ExceptionDetail ExceptionDetails
    {
        get => this.exceptionDetails;
        set => this.exceptionDetails = value;
    }
}
