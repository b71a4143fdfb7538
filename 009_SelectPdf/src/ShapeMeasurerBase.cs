/*
 * Base for measuring a canvas element. The public Measure and Find methods reject null and pass
 * the call on to overridable core methods, and only the layout version of MeasureCore must be
 * implemented. NextSibling steps to the following page, adding one when the current page is the
 * last. GetBounds gives subclasses a rectangle for a layout.
 */
using System;
using System.Drawing;

/// <summary>
/// Base for measuring the elements of a canvas.
/// </summary>
internal abstract class ShapeMeasurerBase
{
	/// <summary>
	/// The source element.
	/// </summary>
	private CanvasElement2 element;

	/// <summary>
	/// Flag, indicating that the data is dirty.
	/// </summary>
	protected bool dirty = false;

	protected abstract PlacedItem MeasureCore(ElementLayout layout);

	/// <summary>
	/// Initializes a new instance of the ShapeMeasurerBase class.
	/// </summary>
	/// <param name="page">The source element</param>
	public ShapeMeasurerBase(CanvasElement2 page)
	{
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75608801));
		}
		element = page;
	}

	/// <summary>
	/// Gets the source element.
	/// </summary>
	public CanvasElement2 Source()
	{
		return this.element;
	}

	internal bool IsDirty()
	{
		return this.dirty;
	}
	internal void SetDirty(bool value)
	{
		dirty = value;
	}

	public PlacedItem Measure(ElementLayout layout)
	{
		if (layout == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75608790));
		}
		return MeasureCore(layout);
	}


	protected virtual PlacedItem FindCore(LayoutEntry2 entry)
	{
		return null;
	}

	internal PlacedItem Find(LayoutEntry2 entry)
	{
		if (entry == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75608799));
		}
		return FindCore(entry);
	}

	public PlacedItem Measure(BoundedItem2 item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75608772));
		}
		// Subclasses that do not override the BoundedItem2 core method get null from here.
		return MeasureCore(item);
	}

	/// <summary>
	/// Gets the next sibling of the page in its container; creates one after the last page.
	/// </summary>
	/// <param name="current">The current page</param>
	/// <returns>The next sibling of the page.</returns>
	public PdfPage4 NextSibling(PdfPage4 current)
	{
		if (current == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75609397));
		}
		ShapeContainer container = current.GetDocument();
		PdfPage4 next = null;
		int index = container.IndexOfChild(current);
		// When current is the last page, a new page is created, so the result is never past the
		// end. In a three-page container, index 2 gets a fresh page and index 0 gets the page at
		// index 1.
		if (index == container.CountItems() - 1)
		{
			next = container.CreateChild();
		}
		else
		{
			next = container[index + 1];
		}
		return next;
	}

	protected virtual PlacedItem MeasureCore(BoundedItem2 item)
	{
		return null;
	}

	protected System.Drawing.RectangleF GetBounds(ElementLayout layout)
	{
		if (layout == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75609402));
		}
		// When the transform check fails, the layout's bounds are returned with Y forced to 0 and
		// X, width and height kept. Otherwise the transform supplies the rectangle.
		if (!layout.GetTransform().aiwb())
		{
			System.Drawing.RectangleF mpw = layout.GetBounds();
			float x = mpw.X;
			float y = 0;
			float width = layout.GetBounds().Width;
			System.Drawing.RectangleF rect = layout.GetBounds();
			RectangleF result = new System.Drawing.RectangleF(x, y, width, rect.Height);
			return result;
		}
		return layout.GetTransform().aiwa();
	}
}
