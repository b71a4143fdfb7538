/*
 * Keeps the drawing state used while replaying a Windows metafile: selected font, pen, brush,
 * path, fill mode, text settings and a stack of saved states. A device context handle is taken
 * lazily from a Graphics created on a private 1 x 1 bitmap. Several properties read and write that
 * handle directly through Win32 GDI calls. Save pushes a copy of the managed state and Restore
 * copies one back. Dispose releases the handle and disposes every object that the cache does not
 * own.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class DeviceContext : IDisposable {
	#region Fields
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private ResourceCache2 _objectCache;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private IntPtr _hdc;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Font _font;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private LogFont2 _transform;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private FontSettings _format;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Brush _brush;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Pen _pen;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private GraphicsPath _graphicsPath;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Bitmap _bitmap;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private GraphicsState _graphicsState;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Graphics _graphics;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool _currentPathOpen;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private float _flatness;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Stack _graphicsStateStack;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Bitmap _parentBitmap;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private PointF _resolution;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool _isTransparent;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool _isOpaque;
	#endregion

	#region Constructors
	/// <summary>
	/// The 1 x 1 bitmap only provides a Graphics surface and the screen resolution. Its horizontal
	/// and vertical DPI are stored once and returned by Resolution.
	/// </summary>
	public DeviceContext() {
		_parentBitmap = new Bitmap(1, 1);
		_resolution = new PointF(_parentBitmap.HorizontalResolution, _parentBitmap.VerticalResolution);
	}
	#endregion

	#region Properties
	/// <summary>
	/// Gets the cache of stock and created GDI objects.
	/// </summary>
	public ResourceCache2 ObjectCache {
		get {
			if (_objectCache == null) {
				_objectCache = new ResourceCache2();
			}

			return _objectCache;
		}
	}

	/// <summary>
	/// Gets the device context handle of the drawing surface.
	/// </summary>
	public IntPtr Hdc {
		get {
			if (_hdc == IntPtr.Zero) {
				// The handle is taken once and kept until Dispose. While it is held, Surface
				// should not be used for GDI+ drawing.
				_hdc = Surface.GetHdc();
			}

			return _hdc;
		}
	}

	public GraphicsState SavedState {
		get {
			return _graphicsState;
		}
		set {
			_graphicsState = value;
		}
	}

	/// <summary>
	/// Gets or sets the selected font. Defaults to the GUI stock font.
	/// </summary>
	public Font Font {
		get {
			if (_font == null) {
				// With no font selected, the stock GUI font from the cache is returned. Setting
				// Format clears the field, so the stock font is used again until a Font is
				// selected.
				_font = ObjectCache.GetDefault(GuiFontNames.DEFAULT_GUI_FONT) as Font;
			}

			return _font;
		}
		set {
			if (_font != value) {
				_font = value;
			}
		}
	}

	/// <summary>
	/// Gets or sets the font settings. Setting them clears the selected font.
	/// </summary>
	public FontSettings Format {
		get {
			return _format;
		}
		set {
			_format = value;
			_font = null;
		}
	}

	public LogFont2 Transform {
		get {
			return _transform;
		}
		set {
			_transform = value;
		}
	}

	/// <summary>
	/// Gets or sets the selected brush. Defaults to the stock DC brush.
	/// </summary>
	public Brush Brush {
		get {
			if (_brush == null) {
				_brush = ObjectCache.GetDefault(GuiFontNames.DC_BRUSH) as Brush;
			}

			return _brush;
		}
		set {
			if (_brush != value) {
				_brush = value;
			}
		}
	}

	/// <summary>
	/// Gets or sets the selected pen. Defaults to the stock DC pen.
	/// </summary>
	public Pen Pen {
		get {
			if (_pen == null) {
				_pen = ObjectCache.GetDefault(GuiFontNames.DC_PEN) as Pen;
			}

			return _pen;
		}
		set {
			if (_pen != value) {
				_pen = value;
			}
		}
	}

	/// <summary>
	/// Gets or sets the current path. A replaced path that is not cached or saved is disposed.
	/// </summary>
	public GraphicsPath Path {
		get {
			return _graphicsPath;
		}
		set {
			if (_graphicsPath != value) {
				// The old path is disposed unless the cache or a saved state holds it, because cached
				// paths are deleted by Cleanup.
				if (_graphicsPath != null && !ObjectCache.Contains4(_graphicsPath) && !IsHeldBySavedState(_graphicsPath)) {
					_graphicsPath.Dispose();
				}
				_graphicsPath = value;
			}
		}
	}

	public Bitmap Bitmap {
		get {
			return _bitmap;
		}
		set {
			if (_bitmap != value) {
				_bitmap = value;
			}
		}
	}

	/// <summary>
	/// Gets the graphics surface the device context is taken from.
	/// </summary>
	public Graphics Surface {
		get {
			if (_graphics == null) {
				_graphics = Graphics.FromImage(_parentBitmap);
			}

			return _graphics;
		}
	}

	/// <summary>
	/// Gets or sets the current position of the device context.
	/// </summary>
	public PointF CurrentPosition {
		get {
			PackedPoint2 point = default(PackedPoint2);
			// Win32 has no direct query here, so MoveToEx to (0, 0) returns the previous position
			// in point. A second MoveToEx then moves back to that position, leaving the context
			// where it was.
			bool success = GdiNative.MoveToEx(Hdc, 0, 0, ref point);

			MetafileRenderer.HandleLastError(success);

			if (success) {
				PackedPoint2 previous = default(PackedPoint2);
				MetafileRenderer.HandleLastError(GdiNative.MoveToEx(Hdc, point.x, point.y, ref previous));
			}

			return (PointF)point;
		}
		set {
			PackedPoint2 temp = default(PackedPoint2);

			// The coordinates are cut down to whole numbers before the GDI call, so 3.7 becomes 3
			// and -3.7 becomes -3.
			int x = (int)value.X;
			int y = (int)value.Y;

			MetafileRenderer.HandleLastError(GdiNative.MoveToEx(Hdc, x, y, ref temp));
		}
	}

	public bool HasPath {
		get {
			// Both the open flag and an existing path are needed.
			return _currentPathOpen && Path != null;
		}
		set {
			if (_currentPathOpen != value) {
				_currentPathOpen = value;
			}
		}
	}

	public ArcDirection ArcDirection {
		get {
			int ret = GdiNative.GetArcDirection(Hdc);

			// A zero return from GetArcDirection or SetArcDirection signals a GDI failure, which
			// is passed to HandleLastError.
			if (ret == 0) {
				MetafileRenderer.HandleLastError(false);
			}

			return (ArcDirection)ret;
		}
		set {
			if (GdiNative.SetArcDirection(Hdc, (int)value) == 0) {
				MetafileRenderer.HandleLastError(false);
			}
		}
	}

	public DrawMode TextAlignment {
		get {
			return (DrawMode)GdiNative.GetTextAlign(Hdc);
		}
		set {
			GdiNative.SetTextAlign(Hdc, (int)value);
		}
	}

	public Color TextColor {
		get {
			return EmfRecordPlayer.ColorFromRgb(GdiNative.GetTextColor(Hdc));
		}
		set {
			// ColorTranslator.ToWin32 packs the color as a Win32 COLORREF. The alpha channel is
			// dropped.
			int win32 = ColorTranslator.ToWin32(value);

			GdiNative.SetTextColor(Hdc, win32);
		}
	}

	public Color BackColor {
		get {
			return EmfRecordPlayer.ColorFromRgb(GdiNative.GetBkColor(Hdc));
		}
		set {
			int win32 = ColorTranslator.ToWin32(value);

			GdiNative.SetBkColor(Hdc, win32);
		}
	}

	public FillMode FillMode {
		get {
			FillMode ret = FillMode.Winding;

			int gdiRet = GdiNative.GetPolyFillMode(Hdc);

			// Win32 fill modes start at 1 (ALTERNATE 1, WINDING 2), while System.Drawing.FillMode
			// starts at 0, so the value is shifted by one in each direction. On a failed read,
			// Winding is returned after the error is handled.
			if (gdiRet > 0) {
				ret = (FillMode)(gdiRet - 1);
			} else {
				MetafileRenderer.HandleLastError(false);
			}

			return ret;
		}
		set {
			int mode = (int)value + 1;

			if (GdiNative.SetPolyFillMode(Hdc, mode) == 0) {
				MetafileRenderer.HandleLastError(false);
			}
		}
	}

	/// <summary>
	/// Gets the resolution of the drawing surface.
	/// </summary>
	public PointF Resolution {
		get {
			return _resolution;
		}
	}

	public float Flatness {
		get {
			return _flatness;
		}
		set {
			if (_flatness != value) {
				_flatness = value;
			}
		}
	}

	public bool IsTransparent {
		get {
			return _isTransparent;
		}
		set {
			if (_isTransparent != value) {
				_isTransparent = value;
			}
		}
	}

	public bool IsOpaque {
		get {
			return _isOpaque;
		}
		set {
			if (_isOpaque != value) {
				_isOpaque = value;
			}
		}
	}

	private Stack GraphicsStack {
		get {
			if (_graphicsStateStack == null) {
				_graphicsStateStack = new Stack();
			}

			return _graphicsStateStack;
		}
	}
	#endregion

	#region Methods
	public void Dispose() {
		// The Font, Pen and Brush getters fall back to cached stock objects. Those objects are
		// skipped here and deleted later by Cleanup.
		if (Font != null && !ObjectCache.Contains4(Font)) {
			Font.Dispose();
		}

		if (Pen != null && !ObjectCache.Contains4(Pen)) {
			Pen.Dispose();
		}

		if (Brush != null && !ObjectCache.Contains4(Brush)) {
			Brush.Dispose();
		}

		if (Path != null && !ObjectCache.Contains4(Path)) {
			Path.Dispose();
		}

		// The handle must be released before its Graphics is disposed. This only applies when both
		// the handle and the Graphics exist.
		if (_hdc != IntPtr.Zero && _graphics != null) {
			_graphics.ReleaseHdc(_hdc);
		}

		if (_graphics != null) {
			_graphics.Dispose();
			_graphics = null;
		}

		if (_parentBitmap != null) {
			_parentBitmap.Dispose();
			_parentBitmap = null;
		}

		if (_graphicsStateStack != null) {
			_graphicsStateStack.Clear();
			_graphicsStateStack = null;
		}

		Cleanup();

		_font = null;
		_pen = null;
		_brush = null;
		_graphicsPath = null;
	}

	/// <summary>
	/// Selects an object into the specified device context. The new object replaces the previous object of the same type.
	/// </summary>
	/// <param name="gdiObject"></param>
	public void Select(object gdiObject) {
		// Objects are matched by type in a fixed order: pen, brush, font handle, then font.
		// Objects of any other type, and null, are ignored.
		if (gdiObject != null) {
			Pen pen = gdiObject as Pen;
			if (pen != null) {
				Pen = pen;
				return;
			}

			Brush brush = gdiObject as Brush;

			if (brush != null) {
				Brush = brush;
				return;
			}

			FontHandle fontHandle = gdiObject as FontHandle;
			if (fontHandle != null) {
				// A native font is used directly when it exists. Otherwise the font settings are
				// stored, which also clears the selected font. The handle's angle, log font, bold
				// and italic values are then copied into Flatness, Transform, IsTransparent and
				// IsOpaque.
				if (fontHandle.GetNativeFont() != null) {
					Font = fontHandle.GetNativeFont();
				} else {
					Format = fontHandle.GetFont();
				}

				Flatness = fontHandle.GetAngle();
				Transform = fontHandle.GetLogFont();
				IsTransparent = fontHandle.GetBold();
				IsOpaque = fontHandle.GetItalic();

				return;
			}

			Font font = gdiObject as Font;

			if (font != null) {
				// Format must be cleared before Font is set, because the Format setter sets the
				// font field to null.
				Format = null;
				Font = font;
				Flatness = 0f;
				return;
			}
		}
	}

	/// <summary>
	/// Disposes the given GDI object.
	/// </summary>
	/// <param name="gdiObject"></param>
	public void Delete(object gdiObject) {
		// Only pens, brushes, font handles and fonts are disposed. Any other object, and null, is
		// ignored.
		if (gdiObject != null) {
			Pen pen = gdiObject as Pen;
			if (pen != null) {
				pen.Dispose();
				return;
			}

			Brush brush = gdiObject as Brush;
			if (brush != null) {
				brush.Dispose();
				return;
			}

			FontHandle fontHandle = gdiObject as FontHandle;
			if (fontHandle != null) {
				fontHandle.Dispose();
				return;
			}

			Font font = gdiObject as Font;
			if (font != null) {
				font.Dispose();
				return;
			}
		}
	}

	/// <summary>
	/// Pushes a copy of the current state.
	/// </summary>
	public void Save() {
		// The copy's own 1 x 1 bitmap is released at once; the copy takes over this context's
		// references to the handle, Graphics, selected objects and state stack.
		DeviceContext deviceContext = new DeviceContext();
		deviceContext._parentBitmap.Dispose();
		deviceContext._parentBitmap = null;

		CopyTo(deviceContext);
		GraphicsStack.Push(deviceContext);
	}

	/// <summary>
	/// Restores a saved state. A negative id counts back from the top of the stack.
	/// </summary>
	/// <param name="savedStateId"></param>
	public void Restore(int savedStateId) {
		int num;
		// A negative id pops that many entries, capped at the stack size, so -1 restores the
		// latest Save. A non-negative id pops down until the count equals the id. With 5 entries
		// and id 2, three entries are popped and the third one popped is restored. When nothing
		// would be popped, the state stays as it is.
		if (savedStateId < 0) {
			num = Math.Min(-savedStateId, GraphicsStack.Count);
		} else {
			num = Math.Max(GraphicsStack.Count - savedStateId, 0);
		}

		if (num > 0) {
			DeviceContext n = null;
			while (num-- != 0) {
				n = (DeviceContext)GraphicsStack.Pop();
			}

			n.CopyTo(this);
		}
	}

	private void CopyTo(DeviceContext gm) {
		if (gm == null) {
			throw new Exception(StringResolver.Decode(-75906529));
		}

		// Only references are copied. Format, IsTransparent, IsOpaque, the private bitmap and the
		// resolution are not copied, so a Restore leaves them as they are.
		gm._objectCache = _objectCache;
		if (_hdc != IntPtr.Zero) {
			gm._hdc = _hdc;
		}
		gm._font = _font;
		gm._transform = _transform;
		gm._brush = _brush;
		gm._pen = _pen;
		gm._graphicsPath = _graphicsPath;
		gm._bitmap = _bitmap;
		gm._graphicsState = _graphicsState;
		if (_graphics != null) {
			gm._graphics = _graphics;
		}
		gm._currentPathOpen = _currentPathOpen;
		gm._flatness = _flatness;
		gm._graphicsStateStack = _graphicsStateStack;
	}

	private bool IsHeldBySavedState(GraphicsPath path) {
		if (_graphicsStateStack != null) {
			foreach (DeviceContext saved in _graphicsStateStack) {
				if (saved._graphicsPath == path) {
					return true;
				}
			}
		}

		return false;
	}

	/// <summary>
	/// Deletes all cached objects and clears the cache.
	/// </summary>
	private void Cleanup() {
		// Every non-null cached object is passed to Delete and then the cache is emptied. Anything
		// still selected that came from the cache must not be used afterwards.
		if (ObjectCache.GetResources().Count > 0) {
			foreach (object key in ObjectCache.GetResources().Keys) {
				object stockObject = ObjectCache.GetResources()[key];

				if (stockObject != null) {
					Delete(stockObject);
				}
			}
		}

		ObjectCache.Clear();
	}
	#endregion
}
