/// <summary>
/// Exposes one call, GetState, that returns an IStateHolder.
/// </summary>
internal interface IProbeSource {
    IStateHolder GetState();
}
