/*
 * Holds one piece of text with its bounds, label, style, format, tooltip and alignment, plus two
 * lists.
 */
using System.Collections;
using System.Drawing;

internal sealed class TextItem {
	private RectangleF bounds;

	private string text;

	private string style;

	private string format;

	private string label;

	private string tooltip;

	private int alignment;

	/// <summary>
	/// Both lists start empty rather than null, so a caller can add to them without first checking
	/// for null.
	/// </summary>
	private ArrayList items = new ArrayList();

	private ArrayList markers = new ArrayList();

	public TextItem(string text, RectangleF bounds, string label, string style, string format, string tooltip, int alignment) {
		this.text = text;
		this.bounds = bounds;
		this.style = style;
		this.format = format;
		this.label = label;
		this.tooltip = tooltip;
		this.alignment = alignment;
	}

	public string GetText() {
		return text;
	}

	public void SetText(string value) {
		text = value;
	}

	public RectangleF GetBounds() {
		return bounds;
	}

	public void SetBounds(RectangleF value) {
		bounds = value;
	}

	public int GetAlignment() {
		return alignment;
	}

	public void SetAlignment(int value) {
		alignment = value;
	}

	/// <summary>
	/// Returns the live list, so callers who add to it change this item directly.
	/// </summary>
	public ArrayList GetItems() {
		return items;
	}

	public void SetItems(ArrayList value) {
		items = value;
	}

	public ArrayList GetMarkers() {
		return markers;
	}

	/// <summary>
	/// Replaces the list reference outright; null is accepted, after which GetMarkers returns null.
	/// </summary>
	public void SetMarkers(ArrayList value) {
		markers = value;
	}

	public string GetStyle() {
		return style;
	}

	public void SetStyle(string value) {
		style = value;
	}

	public string GetFormat() {
		return format;
	}

	public void SetFormat(string value) {
		format = value;
	}

	public string GetLabel() {
		return label;
	}

	public void SetLabel(string value) {
		label = value;
	}

	public string GetTooltip() {
		return tooltip;
	}

	public void SetTooltip(string value) {
		tooltip = value;
	}
}
