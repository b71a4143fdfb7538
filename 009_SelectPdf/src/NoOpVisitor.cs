/// <summary>
/// PathBuilder3 whose override ignores the given parser and does nothing.
/// </summary>
internal sealed class NoOpVisitor : PathBuilder3
{
  public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
  {
  }
}
