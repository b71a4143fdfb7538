/// <summary>
/// Creates a start cursor (true) and an end cursor (false) on first request and returns the same
/// cached one afterwards; AddFeatures and Draw only defer to the base class.
/// </summary>
internal sealed class CursorHost : BorderedShape
{
	public NodeCollection GetStartCursor()
	{
		if (this.handleA != null)
			return this.handleA;

		return this.handleA = new NodeCollection(this, true);
	}
	public NodeCollection GetEndCursor()
	{
		if (this.handleB != null)
			return this.handleB;

		return this.handleB = new NodeCollection(this, false);
	}
	protected override void AddFeatures()
	{
		base.AddFeatures();
	}
	protected override void Draw()
	{
		base.Draw();
	}
}
