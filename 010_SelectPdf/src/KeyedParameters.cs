/// <summary>
/// Key generation parameters with a key length taken from the given key parameters
/// </summary>
internal sealed class KeyedParameters : IPairSource
{
    private readonly KeyParameters parameters;

    /// <summary>
    /// The length is worked out by the static helper because the base constructor runs before this
    /// body sets the field.
    /// </summary>
    public KeyedParameters(RandomSource2 random, KeyParameters parameters)
        : base(random, GetKeyLength(parameters))
    {
        this.parameters = parameters;
    }

    public KeyParameters GetKey()
    {
        return parameters;
    }

    internal static int GetKeyLength(KeyParameters parameters)
    {
        // A nonzero aaug() is used directly; only a 0 falls back to aaue().jjl().
        if (parameters.aaug() != 0)
            return parameters.aaug();
        return parameters.aaue().jjl();
    }
}
