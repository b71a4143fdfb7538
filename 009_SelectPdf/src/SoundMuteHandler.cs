/// <summary>
/// Marks the parser's current object by calling uob with true.
/// </summary>
internal sealed class SoundMuteHandler : PathBuilder3
{
    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 a)
    {
        ContentParser2 parser = a;
        parser.GetCurrentObject().uob(true);
    }
}
