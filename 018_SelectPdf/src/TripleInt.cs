/// <summary>
/// Three integer values in a struct, so assignment copies all three at once.
/// </summary>
internal struct TripleInt {
    public int FirstValue;
    public int SecondValue;
    public int ThirdValue;
}
