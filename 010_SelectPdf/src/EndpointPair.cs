/// <summary>
/// Immutable pair of BigNumber values, start and end, fixed at construction.
/// </summary>
internal sealed class EndpointPair
{
    public readonly BigNumber Start;
    public readonly BigNumber End;
    public EndpointPair(BigNumber start, BigNumber end)
    {
        Start = start;
        End = end;
    }
}
