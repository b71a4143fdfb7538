/// <summary>
/// Holds one option flag, ReplaceLoneSurrogates, which is false until set.
/// </summary>
internal sealed class EncodingOptions
{
    public bool ReplaceLoneSurrogates { get; set; }
}
