/*
 * Per-axis integer ratios; an xNum of 3 over an xDenom of 2 scales x by 1.5.
 */
namespace Select.Pdf
{
    internal struct FractionalScale
    {
        public int xNum;
        public int xDenom;
        public int yNum;
        public int yDenom;
    }
}
