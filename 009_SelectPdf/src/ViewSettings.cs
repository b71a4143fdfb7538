/*
 * Keeps the view and layout state of one displayed item as pairs of same-named methods, where the
 * call without an argument reads a field and the call with one writes it. Nothing is computed or
 * checked here. Zoom, opacity, sizes and indexes hold whatever callers pass, with no range
 * enforced. Most setters compare before assigning, and the end state is the same either way.
 */
using System;

internal sealed class ViewSettings
{
	private int index;

	private bool visible;

	private int[] selection;

	private int columns;

	private float zoom;

	private GlyphBounds bounds;

	private bool enabled;

	private float opacity;

	private string title;

	private string label;

	private float width;

	private float height;

	private float top;

	private float spacing;

	private bool selected;

	private float padding;

	private float offset;

	/// <summary>
	/// Starts at -1, unlike the other numeric fields, which start at zero, so Slot returns -1 until
	/// the setter is called.
	/// </summary>
	private int slot = -1;

	/// <summary>
	/// Sets fixed starting bounds and a zoom of 80. Every other field except slot keeps its type
	/// default (zero, false or null), so Title, Label and Selection return null on a new object.
	/// </summary>
	public ViewSettings()
	{
		bounds = new GlyphBounds(-50, -200, 1000, 900);
		Zoom(80f);
	}

	public int Index()
	{
		return index;
	}

	public void Index(int value)
	{
		if (index != value)
		{
			index = value;
		}
	}

	public int Slot()
	{
		return slot;
	}

	/// <summary>
	/// This setter assigns without comparing first.
	/// </summary>
	public void Slot(int value)
	{
		slot = value;
	}

	public bool Selected()
	{
		return selected;
	}

	public void Selected(bool value)
	{
		if (selected != value)
		{
			selected = value;
		}
	}

	public bool Visible()
	{
		return visible;
	}

	public void Visible(bool value)
	{
		if (visible != value)
		{
			visible = value;
		}
	}

	public GlyphBounds Bounds()
	{
		return bounds;
	}

	public void Bounds(GlyphBounds value)
	{
		bounds = value;
	}

	public bool Enabled()
	{
		return enabled;
	}

	public void Enabled(bool value)
	{
		if (enabled != value)
		{
			enabled = value;
		}
	}

	public float Opacity()
	{
		return opacity;
	}

	public void Opacity(float value)
	{
		if (opacity != value)
		{
			opacity = value;
		}
	}

	public string Title()
	{
		return title;
	}

	public void Title(string value)
	{
		if (title != value)
		{
			title = value;
		}
	}

	public string Label()
	{
		return label;
	}

	public void Label(string value)
	{
		if (label != value)
		{
			label = value;
		}
	}

	public float Width()
	{
		return width;
	}

	public void Width(float value)
	{
		if (width != value)
		{
			width = value;
		}
	}

	public float Height()
	{
		return height;
	}

	public void Height(float value)
	{
		if (height != value)
		{
			height = value;
		}
	}

	public float Padding()
	{
		return padding;
	}

	public void Padding(float value)
	{
		if (padding != value)
		{
			padding = value;
		}
	}

	public float Offset()
	{
		return offset;
	}

	public void Offset(float value)
	{
		if (offset != value)
		{
			offset = value;
		}
	}

	public float Top()
	{
		return top;
	}

	public void Top(float value)
	{
		if (top != value)
		{
			top = value;
		}
	}

	public float Spacing()
	{
		return spacing;
	}

	public void Spacing(float value)
	{
		if (spacing != value)
		{
			spacing = value;
		}
	}

	public float Zoom()
	{
		return zoom;
	}

	public void Zoom(float value)
	{
		if (zoom != value)
		{
			zoom = value;
		}
	}

	/// <summary>
	/// Returns the stored array itself, not a copy, so changing its elements changes this object's
	/// selection as well.
	/// </summary>
	public int[] Selection()
	{
		return selection;
	}

	/// <summary>
	/// The comparison is by reference, so a different array with the same elements still replaces
	/// the field, and null is accepted.
	/// </summary>
	public void Selection(int[] value)
	{
		if (selection != value)
		{
			selection = value;
		}
	}

	public int Columns()
	{
		return columns;
	}

	public void Columns(int value)
	{
		if (columns != value)
		{
			columns = value;
		}
	}
}
