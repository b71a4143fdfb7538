/*
 * Handles a stack command that takes a count from the parser's result stack and pushes that many
 * values a second time, keeping their order.
 */
using System;

internal sealed class ValueStackWriter : CommandHandler
{
    /// <summary>
    /// A count that is not an int throws NotSupportedException, and no further values are taken.
    /// </summary>
    public override void Execute(ObjectStreamParser parser)
    {
        object value = parser.GetResult().arry();
        bool flag = value is int;
        if (flag)
        {
            ValueStackWriter.CopyValues(parser, (int)value);
        }
        else
        {
            throw new NotSupportedException(StringResolver.Decode(-75588220));
        }
    }

    private static void CopyValues(ObjectStreamParser parser, int count)
    {
        // Values are taken top first and fill the array from its end, so array[0] holds the
        // deepest one. Example: with a b c 2 on the stack, b and c are taken and b c b c is pushed
        // back, leaving a b c b c. A count of 0 pushes nothing; a negative count throws when the
        // array is created.
        object[] array = new object[count];
        for (int i = count - 1; i >= 0; i--)
        {
            array[i] = parser.GetResult().arry();
        }
        for (int j = 0; j < 2; j++)
        {
            for (int k = 0; k < array.Length; k++)
            {
                parser.GetResult().arrx(array[k]);
            }
        }
    }
}
