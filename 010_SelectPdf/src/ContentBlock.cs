/// <summary>
/// Fluent block that adds shapes, markers and line breaks to the inherited item list, with each Add
/// method returning the same instance so calls chain; it also sets two boolean properties and makes
/// its clones through ContentClone.
/// </summary>
internal class ContentBlock : ShapeBase<ContentBlock> {
	protected internal ConfigurationBuilder Descriptor;
	public virtual ContentBlock AddRun(IShape shape) { items.Add((INode) shape); return this; }
	public virtual ContentBlock AddSpan(Marker2 marker) { items.Add((INode) marker); return this; }
	public virtual ContentBlock AddBreak(LineBreak lineBreak) { items.Add((INode) lineBreak); return this; }
	/// <summary>
	/// Creates the descriptor on the first call, keyed by a string from StringTable, and returns
	/// that same descriptor on later calls.
	/// </summary>
	public override FluentBuilderBase GetContext() { if (Descriptor == null) { Descriptor = new ConfigurationBuilder(StringTable.Get(-1702921776)); } return Descriptor; }
	public virtual ContentBlock SetEnabled(bool enabled) { SetProperty(86, enabled); return this; }
	public virtual ContentBlock SetHidden(bool hidden) { SetProperty(87, hidden); return this; }
	protected internal override IIterator CreateClone() { return new ContentClone(this); }
}
