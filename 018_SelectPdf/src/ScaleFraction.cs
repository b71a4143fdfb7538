/// <summary>
/// X and Y scale ratios, each stored as a numerator and denominator; for example, xNum 3 over
/// xDenom 2 gives 1.5.
/// </summary>
internal struct ScaleFraction {
    public int xNum;
    public int xDenom;
    public int yNum;
    public int yDenom;
}
