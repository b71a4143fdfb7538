/// <summary>
/// Base for settings whose values are public fields, with Kind and Value supplied by subclasses.
/// ToString maps Kind 1, 3 and 4 to "Bookmark", "ListItem" and "Link" and any other kind to an
/// empty string. It then prints the numeric fields under the format string's own labels, with
/// BottomMargin placed before RightMargin and the kind text in slot 11.
/// </summary>
internal abstract class DisplaySettings
{
	public int LeftMargin;

	public int TopMargin;

	public int RightMargin;

	public int BottomMargin;

	internal QuadNode2 Font;

	public int LineSpacing;

	public int Indent;

	public int SpaceBefore;

	public int SpaceAfter;

	public int Alignment;

	public float Scale = 1f;

	public double Zoom = 1.0;

	public double Angle = 1.0;

	public int PageNumber;

	public int Copies;

	public abstract int Kind();
	public abstract object Value();
	public abstract void Kind(object p0);

	protected DisplaySettings()
	{
	}

	public override string ToString()
	{
		string text = string.Empty;
		switch (this.Kind())
		{
		case 0:
			text = string.Empty;
			break;
		case 1:
			text = "Bookmark";
			break;
		case 3:
			text = "ListItem";
			break;
		case 4:
			text = "Link";
			break;
		case 2:
			break;
		}
		return string.Format("  ElementId: {0}  Counter: {1}  NumSlides: {2}   LayoutCounter: {3}    NumItemsInThisPage: {4}    NumTotalListItems: {5}    ListPictureHeight: {6}    {7}    ListTextScale: {8}  RasterOpHandle: {9}    PenColorDrawn: {10}  Symbol: {11}    GraphicsStateStackFull: {12}    PageNumber: {13}    Copies: {14}", LeftMargin, TopMargin, BottomMargin, RightMargin, LineSpacing, Indent, SpaceBefore, SpaceAfter, Scale, Zoom, Angle, text, Alignment, PageNumber, Copies);
	}
}
