/// <summary>
/// Candidate with a Dimension2 annotations value: both constructors hand their arguments to the
/// base and start with a new Dimension2, which SetAnnotations replaces, returning this for
/// chaining.
/// </summary>
internal class ContentNode2 : Candidate
{
    protected internal Dimension2 annotations;

    public ContentNode2(int width, CodedValue height, IIterator color, IIterator stroke)
        : base(width, height, color, stroke)
    {
        this.annotations = new Dimension2();
    }

    public ContentNode2(int width, CodedValue height, IIterator color, IIterator stroke, IIterator fillColor)
        : base(width, height, color, stroke, fillColor)
    {
        this.annotations = new Dimension2();
    }

	public virtual Dimension2 GetAnnotations()
	{
		return this.annotations;
	}
	public virtual ContentNode2 SetAnnotations(Dimension2 a)
	{
		this.annotations = a;
		return this;
	}
}
