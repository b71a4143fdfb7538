/*
 * Serves map export data from context values and a cache of named slots. GetLayer loads a
 * ContentSlot through LoadSlot the first time a name is asked for and reuses it after that.
 * ReadPixel and ApplyScale both find their slot by the settings' label. ApplyScale applies the
 * current tile's matrix, with scale and -scale appended, to a clone of the slot's style and stores
 * that on the settings, so the cached slot stays unchanged.
 */
using System.Collections.Generic;

internal sealed partial class MapDataProvider : PropertyBinder, IDataSource {
	private readonly ContentInterpreter interpreter;
	private readonly Dictionary<string, ContentSlot> slots;
	private readonly ContextValue<ObjectList2> currentTile;
	private readonly ContextValue<ProfileValues> features;
	private readonly ContextValue<ObjectList2> legendTile;
	private readonly ContextValue<PropertyBag2> activeStyle;
	private readonly ContextValue<DualLazyHolder> blobs;
	public ObjectList2 CurrentTile() {
		return currentTile.GetValue();
	}
	public ProfileValues Features() {
		return features.GetValue();
	}
	public ObjectList2 LegendTile() {
		return legendTile.GetValue();
	}
	public PropertyBag2 ActiveStyle() {
		return activeStyle.GetValue();
	}
	public DualLazyHolder Blobs() {
		return blobs.GetValue();
	}
	public ushort ReadPixel(RenderSettings2 settings) {
		return GetLayer(settings.GetLabel()).GetIndex();
	}
	public void ApplyScale(RenderSettings2 settings, double scale) {
		ItemList3 style = GetLayer(settings.GetLabel()).GetValue().CloneAll();
		AffineMatrix2 matrix = CurrentTile().ToMatrix();
		matrix.AppendMatrix(scale, -scale, 0d, 0d);
		style.ApplyAll(matrix);
		settings.SetStyle(style);
	}
	public ContentSlot GetLayer(string name) {
		ContentSlot slot;
		if (!slots.TryGetValue(name, out slot)) {
			slot = LoadSlot(name);
			slots[name] = slot;
		}
		return slot;
	}
	public byte[] ReadBytes(int index) {
		return Blobs().GetResource(index);
	}
}
