/*
 * Reads eleven integer operands and draws them as two joined curves, each taking three x,y pairs.
 * The first ten operands form five pairs. The last operand becomes either the final x or the final
 * y, depending on which sum of the earlier values is larger in magnitude.
 */
using System;

internal sealed class BlockTransformDecoder : PathBuilder3
{
    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
    {
        int num = parser.GetOperandStack().arsc();
        int num2 = parser.GetOperandStack().arsc();
        int num3 = parser.GetOperandStack().arsc();
        int num4 = parser.GetOperandStack().arsc();
        int num5 = parser.GetOperandStack().arsc();
        int num6 = parser.GetOperandStack().arsc();
        int num7 = parser.GetOperandStack().arsc();
        int num8 = parser.GetOperandStack().arsc();
        int num9 = parser.GetOperandStack().arsc();
        int num10 = parser.GetOperandStack().arsc();
        int num14 = parser.GetOperandStack().arsc();
        int num11 = num + num3 + num5 + num7 + num9;
        int num12 = num2 + num4 + num6 + num8 + num10;
        int f;
        int num13 = f = 0;
        // Example: x values 10,20,30,20,10 sum to 90 and y values 5,0,-5,0,0 sum to 0, so the last
        // operand becomes the final x and the final y stays 0. On a tie, it goes to y.
        if (Math.Abs(num11) > Math.Abs(num12))
        {
            num13 = num14;
        }
        else
        {
            f = num14;
        }

        // Called once all eleven operands have been read, before either curve is added.
        parser.GetOperandStack().arrx();
        PathBuilder3.AddCurve(parser, num, num2, num3, num4, num5, num6);
        PathBuilder3.AddCurve(parser, num7, num8, num9, num10, num13, f);
    }
}
