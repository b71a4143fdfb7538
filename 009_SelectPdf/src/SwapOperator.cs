/// <summary>
/// Takes two values from the result with arry and hands them back to arrx in the order taken.
/// </summary>
internal sealed class SwapOperator : CommandHandler
{
    public override void Execute(ObjectStreamParser parser)
    {
        object oldCode = parser.GetResult().arry();
        object oldText = parser.GetResult().arry();

        parser.GetResult().arrx(oldCode);
        parser.GetResult().arrx(oldText);
    }
}
