internal partial class ContentClone : NodeBase2 {
	/// <summary>
	/// Returns a new clone over the same owner, cast back to ContentBlock.
	/// </summary>
	public override IIterator CloneNode() { return new ContentClone((ContentBlock) Owner); }
}
