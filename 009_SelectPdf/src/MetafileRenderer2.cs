/// <summary>
/// Plays a GDI+ metafile back onto a GraphicsBase by enumerating its records into a record player
/// chosen from the metafile's header. Loading uses EMF and EMF+ files as given. Older WMF files are
/// converted through Win32 GDI into a new enhanced metafile. The target is kept in _target and is
/// also handed to each player, and Target reads it back from the player first. Dispose
/// releases the player and, when ConvertToEmf built the metafile, the metafile too.
/// </summary>
internal sealed class MetafileRenderer2 : System.IDisposable {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Imaging.Metafile _metafile;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private MetafileRenderer _renderer;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private GraphicsBase _target;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _disposed;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _ownsMetafile;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private RenderContext2 _context;
    public MetafileRenderer2(GraphicsBase target, System.Drawing.Imaging.Metafile metafile, RenderContext2 context) {
        if (metafile == null) {
            throw new System.Exception(StringResolver.Decode(-75891865));
        }
        _context = context;
        // The metafile is loaded first because CreateRenderer builds the player that
        // Target(target) then hands the target to.
        LoadMetafile(metafile);
        Target(target);
    }
    public GraphicsBase Target() {
        // Once a player exists its source wins, and the _target field serves only as the fallback.
        if (Renderer().GetSource() != null) {
            return Renderer().GetSource();
        }
        return _target;
    }
    public void Target(GraphicsBase target) {
        if (target == null) {
            throw new System.Exception(StringResolver.Decode(-75891963));
        }
        // The target goes to the field and to the current player, so replacing it after
        // loading takes effect on playback.
        _target = target;
        if (Renderer() != null) {
            Renderer().SetSource(target);
            return;
        }
        _target = target;
    }
    public System.Drawing.Imaging.Metafile Metafile() {
        return _metafile;
    }
    public void Metafile(System.Drawing.Imaging.Metafile metafile) {
        LoadMetafile(metafile);
    }
    public object GetResult() {
        return Renderer().GetTag();
    }
    private MetafileRenderer Renderer() {
        return _renderer;
    }
    public void Dispose() {
        if (!_disposed) {
            if (_renderer != null) {
                _renderer.Dispose();
                _renderer = null;
            }
            if (_ownsMetafile && _metafile != null) {
                _metafile.Dispose();
                _metafile = null;
            }
            _disposed = true;
        }
    }
    public bool TryRender() {
        bool result = true;
        // Only this rectangle's location, (0,0), reaches EnumerateMetafile.
        System.Drawing.RectangleF bounds = new System.Drawing.RectangleF(0f, 0f, (float)Metafile().Width, (float)Metafile().Height);
        try {
            // A 1x1 bitmap supplies a throwaway Graphics only to drive enumeration, and each
            // record is passed to the player's EnumProc callback.
            using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(1, 1)) {
                using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap)) {
                    graphics.EnumerateMetafile(Metafile(), bounds.Location, Renderer().EnumProc());
                }
            }
        } catch (System.Exception ex) {
            // Failures are reported to the current target and turned into a false result instead
            // of propagating.
            result = false;
            Target().ReportError(ex);
        }
        return result;
    }
    private void LoadMetafile(System.Drawing.Imaging.Metafile metafile) {
        if (metafile == null) {
            throw new System.Exception(StringResolver.Decode(-75891865));
        }
        // Loading the same instance again does nothing, so the existing player is kept.
        if (_metafile != metafile) {
            System.Drawing.Imaging.MetafileHeader header = metafile.GetMetafileHeader();
            if (_ownsMetafile && _metafile != null) {
                _metafile.Dispose();
            }
            _ownsMetafile = false;
            // A non-enhanced file is converted, and the player is then chosen from the converted
            // file's header, not the original's.
            if (!header.IsEmfOrEmfPlus()) {
                _metafile = ConvertToEmf(metafile);
                if (_metafile == null) {
                    throw new System.Exception(StringResolver.Decode(-75891923));
                }
                header = _metafile.GetMetafileHeader();
            } else {
                _metafile = metafile;
            }
            CreateRenderer(header);
        }
    }
    private void CreateRenderer(System.Drawing.Imaging.MetafileHeader header) {
        if (header == null) {
            throw new System.Exception(StringResolver.Decode(-75891915));
        }
        // EMF+ variants go to MetafilePlayer, and plain EMF and WMF go to EmfRecordPlayer with the
        // shared render context; WmfPlaceable creates no new player.
        MetafileRenderer previous = _renderer;
        switch (header.Type) {
            case System.Drawing.Imaging.MetafileType.EmfPlusOnly:
            case System.Drawing.Imaging.MetafileType.EmfPlusDual:
                _renderer = new MetafilePlayer();
                break;
            case System.Drawing.Imaging.MetafileType.Emf:
                _renderer = new EmfRecordPlayer(System.Drawing.Imaging.MetafileType.Emf, _context);
                break;
            case System.Drawing.Imaging.MetafileType.Wmf:
                _renderer = new EmfRecordPlayer(System.Drawing.Imaging.MetafileType.Wmf, _context);
                break;
            case System.Drawing.Imaging.MetafileType.WmfPlaceable:
                break;
        }
        if (previous != null && previous != _renderer) {
            previous.Dispose();
        }
        // Target() is read through the new player, falling back to _target, and the result is
        // handed to that player.
        if (Target() != null) {
            Renderer().SetSource(Target());
        }
    }
    [System.Security.SecuritySafeCritical]
    private System.Drawing.Imaging.Metafile ConvertToEmf(System.Drawing.Imaging.Metafile metafile) {
        System.Drawing.Imaging.Metafile result = null;
        if (metafile == null) {
            throw new System.Exception(StringResolver.Decode(-75892538));
        }
        System.Drawing.Imaging.MetafileHeader header = metafile.GetMetafileHeader();
        if (header.IsEmfOrEmfPlus()) {
            _metafile = metafile;
            return result;
        }
        // The clone supplies the handle, so the caller's metafile object is left untouched.
        System.Drawing.Imaging.Metafile copy = metafile.Clone() as System.Drawing.Imaging.Metafile;
        System.Drawing.SizeF size = copy.PhysicalDimension;
        System.IntPtr handle = copy.GetHenhmetafile();
        // The first call, with a null buffer, asks only for the byte count; the second fills a
        // buffer of exactly that size.
        int length = GdiNative.GetMetaFileBitsEx(handle, 0, null);
        if (length > 0) {
            byte[] bits = new byte[length];
            if (GdiNative.GetMetaFileBitsEx(handle, length, bits) > 0) {
                System.IntPtr emfHandle = System.IntPtr.Zero;
                using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(1, 1)) {
                    float dpiX = bitmap.HorizontalResolution;
                    float dpiY = bitmap.VerticalResolution;
                    using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap)) {
                        // The extents are the clone's physical dimensions truncated to whole
                        // units, with mapping mode 8.
                        WmfMapInfo mapInfo = default(WmfMapInfo);
                        mapInfo.xExt = (int)size.Width;
                        mapInfo.yExt = (int)size.Height;
                        mapInfo.mm = 8;
                        // The bitmap's device context is the reference device for both conversion
                        // attempts and is released after them.
                        System.IntPtr hdc = graphics.GetHdc();
                        emfHandle = GdiNative.SetWinMetaFileBits(length, bits, hdc, ref mapInfo);
                        if (emfHandle != System.IntPtr.Zero) {
                            // The new Metafile deletes the handle when disposed, and _ownsMetafile
                            // marks it for disposal by Dispose.
                            result = new System.Drawing.Imaging.Metafile(emfHandle, true);
                            _ownsMetafile = true;
                            // If the result's resolution differs from the bitmap's, the extents
                            // are scaled by the ratio and the conversion is redone; for example, a
                            // 96 dpi bitmap, a 120 dpi result and width 1000 give a scale of 0.8
                            // and an xExt of 800.
                            if (result.HorizontalResolution != dpiX || result.VerticalResolution != dpiY) {
                                float scaleX = dpiX / result.HorizontalResolution;
                                float scaleY = dpiY / result.VerticalResolution;
                                result.Dispose();
                                mapInfo.xExt = (int)(size.Width * scaleX);
                                mapInfo.yExt = (int)(size.Height * scaleY);
                                mapInfo.mm = 8;
                                emfHandle = GdiNative.SetWinMetaFileBits(length, bits, hdc, ref mapInfo);
                                result = new System.Drawing.Imaging.Metafile(emfHandle, true);
                            }
                        }
                        graphics.ReleaseHdc(hdc);
                    }
                }
            }
        }
        // The clone's handle is deleted and the clone disposed on every path past the header
        // check, whether or not conversion succeeded.
        GdiNative.DeleteEnhMetaFile(handle);
        copy.Dispose();
        return result;
    }
}
