/// <summary>
/// Combines IOrdered and IBounds and adds a settable integer limit.
/// </summary>
internal interface NodeBase2 : IOrdered, IBounds
{
    void SetLimit(int limit);
}
