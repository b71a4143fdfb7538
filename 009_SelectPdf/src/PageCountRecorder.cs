/// <summary>
/// Pops an integer from the parser's result stack and pushes a CharBuffer built from it in its
/// place.
/// </summary>
internal sealed class PageCountRecorder : CommandHandler
{
        public override void Execute(ObjectStreamParser oVisual)
        {
                int arg = oVisual.GetResult().PopInteger();
                oVisual.GetResult().Push(new CharBuffer(arg));
        }
}
