/// <summary>
/// Holds five independent bool flags with plain getters and setters. The constructor sets all of
/// them to true, including hidden alongside visible, and dirty through SetDirty. No setter changes
/// any other flag, and none of them marks the object dirty.
/// </summary>
public sealed class RenderFlags : CellAnchors
{
	private bool visible;

	private bool locked;

	private bool selected;

	private bool hidden;

	private bool dirty;

	public RenderFlags()
	{
		hidden = (selected = (locked = (visible = true)));
		SetDirty(true);
	}

	public bool GetVisible()
	{
		return visible;
	}

	public void SetVisible(bool value)
	{
		visible = value;
	}

	public bool GetLocked()
	{
		return locked;
	}

	public void SetLocked(bool value)
	{
		locked = value;
	}

	public bool GetSelected()
	{
		return selected;
	}

	public void SetSelected(bool value)
	{
		selected = value;
	}

	public bool GetHidden()
	{
		return hidden;
	}

	public void SetHidden(bool value)
	{
		hidden = value;
	}

	public bool GetDirty()
	{
		return dirty;
	}

	public void SetDirty(bool value)
	{
		dirty = value;
	}
}
