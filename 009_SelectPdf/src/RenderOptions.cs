/*
 * Carries rendering settings as plain public fields with no checks, filled and read by other code.
 * All fields start at their type defaults except the ones given initial values here.
 */
using System.Collections.Generic;
using Newtonsoft.Json.Linq;

/// <summary>
/// Settings used while rendering content.
/// </summary>
internal sealed class RenderOptions
{
	public int Padding;
	public int Spacing;
	public int Offset;
	public int Depth;
	public float Scale;
	public float Ratio;
	public float MinHeight;
	public float MaxHeight;
	public bool IsVisible;
	public bool ShowBorder = true;
	public bool ShowLabel = true;
	public int Order;
	public bool IsEnabled;
	/// <summary>
	/// Non-default starting values: Index is -1, ShowBorder and ShowLabel are true, Weight is 1,
	/// and Separator is a resolved string.
	/// </summary>
	public int Index = -1;
	public bool IsLocked;
	public string Title;
	public JArray Items;
	public bool IsReadOnly;
	public double Opacity;
	public double Threshold;
	public double Tolerance;
	public IList<int> Indices;
	public ColorSpace Mode;
	public bool IsHidden;
	public float Weight = 1f;
	public bool IsExpanded;
	public bool IsSelected;
	public string Description;
	public string Tag;
	public PdfPage2 Style;
	public int Level;
	public RenderKind Kind;
	public ContentSource Source;
	public string Separator = StringResolver.Decode(-75905321);

	public RenderOptions()
	{
	}
}
