/// <summary>
/// Describes a failed resource load by its error text and loader identifier.
/// </summary>
internal sealed class LoadingFailure
{
    public string ErrorText { get; set; }

    public string LoaderId { get; set; }
}
