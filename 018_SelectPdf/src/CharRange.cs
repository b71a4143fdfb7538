/// <summary>
/// A character range bounded by a minimum and a maximum position.
/// </summary>
internal struct CharRange {
    public int cpMin;
    public int cpMax;
}
