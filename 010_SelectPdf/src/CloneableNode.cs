internal sealed partial class CloneableNode : NodeBase
{
	/// <summary>
	/// Returns a new CloneableNode built from ofn cast to qj.
	/// </summary>
	public override IIterator hry()
	{
		return new CloneableNode((qj)ofn);
	}
}
