/*
 * Holds a target page, a coordinate array, a bounds rectangle and an image descriptor for one
 * layout element, each stored and returned by a plain getter and setter pair with no checks or
 * copying.
 */
using System.Drawing;

public sealed class BoundedItem2 : ElementLayout
{
	private PdfPage4 _target;

	private float[] _coordinates;

	private RectangleF _bounds;

	private ImageDescriptor _style;

	public PdfPage4 Target() => _target;

	public void SetTarget(PdfPage4 value)
	{
		_target = value;
	}

	public RectangleF Bounds() => _bounds;

	public void SetBounds2(RectangleF value)
	{
		_bounds = value;
	}

	public float[] Coordinates() => _coordinates;

	public void SetCoordinates(float[] value)
	{
		_coordinates = value;
	}

	public ImageDescriptor Style() => _style;

	public void SetStyle(ImageDescriptor value)
	{
		_style = value;
	}
}
