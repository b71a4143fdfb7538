/// <summary>
/// Holds its Owner and takes a size through Attach, applying height and then width; a null size is
/// ignored.
/// </summary>
internal abstract class Node2
{
	internal Dimension2 Owner;

	public abstract void SetWidth(float width);

	public abstract void SetHeight(float height);

	public Node2(Dimension2 owner)
	{
		Owner = owner;
	}

	public virtual void Attach(Dimension2 size)
	{
		if (size != null)
		{
			SetHeight(size.GetHeight());
			SetWidth(size.GetWidth());
		}
	}
}
