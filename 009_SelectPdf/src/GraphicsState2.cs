/*
 * Holds an opacity percentage and blend mode for a PDF graphics state object. When it is written,
 * it first fills in any missing dictionary entries derived from those two values, and then the
 * base table serializes itself. Opacity is always kept clamped to 0–100. SaveState and
 * RestoreState let a caller snapshot both values and roll them back.
 */
using System;

internal sealed class GraphicsState2 : NamedObjectTable, IBuffer {
	private int opacity;
	private BlendMode blendMode;
	private string exportName;
	/// <summary>
	/// Set once SaveState has run; until then HasStateChanged reports false and RestoreState does
	/// nothing.
	/// </summary>
	private bool stateSaved;
	private int savedOpacity;
	private BlendMode savedBlendMode;
	public GraphicsState2() {
		opacity = 100;
		blendMode = BlendMode.Normal;
	}
	public GraphicsState2(int value) : this() {
		// Clamped, so for example -5 is stored as 0 and 150 as 100.
		opacity = ClampOpacity(value);
		blendMode = BlendMode.Normal;
	}
	public GraphicsState2(int value, BlendMode mode) : this(value) {
		blendMode = mode;
	}
	public int GetOpacity() {
		return opacity;
	}
	public void SetOpacity(int value) {
		if (opacity != value) {
			// The equality test uses the raw value, but the stored value is always clamped.
			opacity = ClampOpacity(value);
		}
	}
	public BlendMode LayerMode() {
		return blendMode;
	}
	public void SetLayerMode(BlendMode mode) {
		if (blendMode != mode) {
			blendMode = mode;
		}
	}
	protected internal string GetExportName() {
		return exportName;
	}
	protected internal void SetExportName(string name) {
		if (name == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		if (name.Length == 0) {
			throw new System.Exception(StringResolver.Decode(-75891585));
		}
		if (exportName != name) {
			exportName = name;
		}
	}
	protected internal bool IsStateSaved() {
		return stateSaved;
	}
	protected internal bool HasStateChanged() {
		// True only when a snapshot exists and either value differs from it.
		if (opacity != savedOpacity || blendMode != savedBlendMode) {
			return IsStateSaved();
		}
		return false;
	}
	public override void WriteTo(CompressingWriter writer) {
		if (writer == null) {
			throw new System.Exception(StringResolver.Decode(-75901133));
		}
		// Entries are completed first so that the base write includes them.
		EnsureEntries();
		base.WriteTo(writer);
	}
	protected internal void SaveState() {
		stateSaved = true;
		savedOpacity = opacity;
		savedBlendMode = blendMode;
	}
	protected internal void RestoreState() {
		if (!HasStateChanged()) {
			return;
		}
		opacity = savedOpacity;
		blendMode = savedBlendMode;
	}
	protected internal void CopyTo(GraphicsState2 target) {
		if (target == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		// Going through the target's setters keeps its clamping rule.
		target.SetOpacity(GetOpacity());
		target.SetLayerMode(LayerMode());
	}
	private int ClampOpacity(int value) {
		if (value < 0) {
			return 0;
		}
		if (value > 100) {
			return 100;
		}
		return value;
	}
	/// <summary>
	/// Adds only entries that are not already present, so entries set elsewhere are kept. Opacity
	/// is scaled from percent to 0–1, so 50 becomes 0.5. Opacity is forced to 1 and the blend mode
	/// to Normal when IsEnabled is false or Owner is Pdf_A_1b or Pdf_X_1a.
	/// </summary>
	private void EnsureEntries() {
		float fillOpacity, strokeOpacity;
		string blendName;
		if (!ContainsName(StringResolver.Decode(-75527449))) {
			ObjectUri type = new ObjectUri(StringResolver.Decode(-75622588));
			AddNamedItem(StringResolver.Decode(-75527449), type);
		}
		if (!ContainsName(StringResolver.Decode(-75574262))) {
			ConfigEntry overprint = new ConfigEntry(false);
			AddNamedItem(StringResolver.Decode(-75574262), overprint);
		}
		if (!ContainsName(StringResolver.Decode(-75626377))) {
			fillOpacity = GetOpacity() / 100f;
			if (!IsEnabled() || Owner() == PdfConformance2.Pdf_A_1b || Owner() == PdfConformance2.Pdf_X_1a) {
				fillOpacity = 1f;
			}
			DoubleOperand fill = new DoubleOperand((double)fillOpacity);
			AddNamedItem(StringResolver.Decode(-75626377), fill);
		}
		if (!ContainsName(StringResolver.Decode(-75519493))) {
			strokeOpacity = GetOpacity() / 100f;
			if (!IsEnabled() || Owner() == PdfConformance2.Pdf_A_1b || Owner() == PdfConformance2.Pdf_X_1a) {
				strokeOpacity = 1f;
			}
			DoubleOperand stroke = new DoubleOperand((double)strokeOpacity);
			AddNamedItem(StringResolver.Decode(-75519493), stroke);
		}
		if (!ContainsName(StringResolver.Decode(-75626484))) {
			blendName = LayerMode().ToString();
			if (!IsEnabled() || Owner() == PdfConformance2.Pdf_A_1b || Owner() == PdfConformance2.Pdf_X_1a) {
				blendName = BlendMode.Normal.ToString();
			}
			ObjectUri blend = new ObjectUri(blendName);
			AddNamedItem(StringResolver.Decode(-75626484), blend);
		}
	}
}
