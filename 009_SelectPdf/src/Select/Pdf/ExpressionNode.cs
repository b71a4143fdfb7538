/*
 * Abstract node that requires a Clone and an Accept taking an AffineTransform.
 */
namespace Select.Pdf
{
    internal abstract class ExpressionNode
    {
        public abstract ExpressionNode Clone();
        public abstract void Accept(AffineTransform value);
    }
}
