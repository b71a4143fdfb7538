/// <summary>
/// Provides access to the signing target and its info
/// </summary>
internal sealed class TargetWrapper
{
    /// <summary>
    /// The wrapped target may be null; the TargetInfo getter then returns null unless info was
    /// assigned through the internal setter.
    /// </summary>
    internal TargetWrapper(Target target)
    {
        Target = target;
    }

    /// <summary>
    /// Gets the target of the signing procedure
    /// </summary>
    public Target Target { get; internal set; }

    /// <summary>
    /// Gets the <see cref="TargetInfo"/> related with <see cref="Target" /> if it is a <see cref="TargetCarrier"/>
    /// </summary>
    public TargetInfo TargetInfo
    {
        get
        {
            // A value assigned through the internal setter takes precedence over the info carried
            // by the target itself.
            if (_targetInfo != null)
                return _targetInfo;

            // Targets that are not a TargetCarrier carry no info of their own, so null is returned
            // for them.
            var signerTarget = Target as TargetCarrier;
            if (signerTarget == null)
                return null;

            return signerTarget.TargetInfo;
        }

        internal set { _targetInfo = value; }
    }

    TargetInfo _targetInfo;
}
