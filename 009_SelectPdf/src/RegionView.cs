/// <summary>
/// Ties a rectangular region on a page or document to a required container, checking for null in
/// either constructor, then wrapping and registering the container's content under a fixed name;
/// drawing runs only for widgets.
/// </summary>
internal sealed class RegionView : DrawableElement2 {
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private EncryptedContainer container;
	public RegionView(PdfPage2 page, System.Drawing.RectangleF bounds, EncryptedContainer source) : base(page, bounds) {
		if (source == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		// Must be set before Initialize, because RegisterSource builds the wrapped source from
		// this field.
		container = source;
		Initialize();
	}
	public RegionView(Document2 document, System.Drawing.RectangleF bounds, EncryptedContainer source) : base(document, bounds) {
		if (source == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		container = source;
		Initialize();
	}
	protected internal override string GetDescriptorKey() {
		return StringResolver.Decode(-75619178);
	}
	/// <summary>
	/// Intentionally empty, so nothing is drawn for a document target.
	/// </summary>
	protected override void __n90eb25eb67ae104cbba7be22(Document2 document) {
	}
	protected override void __n90eb25eb67ae104cbba7be22(FormWidget2 widget) {
		// Bounds with zero width or height count as empty and skip the base drawing entirely.
		if (!GetBounds().IsEmpty) {
			base.__n90eb25eb67ae104cbba7be22(widget);
		}
	}
	private void Initialize() {
		RegisterSource();
	}
	private void RegisterSource() {
		WrappedSource wrapped = new WrappedSource(container);
		SetNamed(StringResolver.Decode(-75685825), (PdfObject)wrapped);
	}
}
