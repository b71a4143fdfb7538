/*
 * Reads eleven integers from the interpreter's pending values and turns them into two connected
 * curve segments, where the last value sets only one coordinate of the final point. It calls rjk
 * on the pending values after reading them and before adding both curves in order.
 */
using System;

internal sealed class QuadPointsReader : PathBuilder2
{
    public override void Draw(ContentInterpreter interpreter)
    {
        int num = interpreter.Pending().rjp();
        int num2 = interpreter.Pending().rjp();
        int num3 = interpreter.Pending().rjp();
        int num4 = interpreter.Pending().rjp();
        int num5 = interpreter.Pending().rjp();
        int num6 = interpreter.Pending().rjp();
        int num7 = interpreter.Pending().rjp();
        int num8 = interpreter.Pending().rjp();
        int num9 = interpreter.Pending().rjp();
        int num10 = interpreter.Pending().rjp();
        int num11 = interpreter.Pending().rjp();
        // Sums of the alternating values give the total offset in each coordinate.
        int num12 = num + num3 + num5 + num7 + num9;
        int num13 = num2 + num4 + num6 + num8 + num10;
        int value = -num12;
        int value2 = -num13;
        // The coordinate with the larger total takes the eleventh value and the other returns to
        // the starting point; ties go to the second. Sums of 30 and -10 put it in the first.
        if (Math.Abs(num12) > Math.Abs(num13))
        {
            value = num11;
        }
        else
        {
            value2 = num11;
        }

        interpreter.Pending().rjk();
        PathBuilder2.AddCurve(interpreter, num, num2, num3, num4, num5, num6);
        PathBuilder2.AddCurve(interpreter, num7, num8, num9, num10, value, value2);
    }
}
