/// <summary>
/// Base for records of a font's binary data. Each keeps its owning font, through which subclasses
/// reach the shared reader, and a stream offset. Writing and element reading do nothing unless
/// overridden.
/// </summary>
internal abstract class DocumentElement
{
	private readonly FontBase2 owner;
	private long offset;

	public DocumentElement(FontBase2 owner)
		: base()
	{
		this.owner = owner;
	}

	internal long Offset()
	{
		return offset;
	}
	
	internal void SetOffset(long value)
	{
		offset = value;
	}

	protected BinaryPacketReader GetSource()
	{
		return owner.GetSource();
	}
	
	protected FontBase2 GetOwner()
	{
		return owner;
	}
	
	internal virtual void WriteTo(BinarySerializer writer)
	{
	}

	public abstract void ReadFrom(BinaryPacketReader reader);

	internal virtual void ReadElements(BinaryPacketReader reader)
	{
	}
}
