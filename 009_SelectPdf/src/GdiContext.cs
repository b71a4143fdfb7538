/*
 * Holds the drawing state while a replay runs. It creates, only when first needed, a 1x1 scratch
 * bitmap, its Graphics and that Graphics' device context handle. It also keeps the selected font,
 * brush, pen and path, a stroke width and a stack of saved states. An unset font, brush or pen is
 * filled from shared entries in a ResourceCache. Text colour, background colour, text alignment,
 * fill mode and current position live in the native device context and go through
 * GdiNativeMethods. PushState snapshots the fields into a new instance and PopState copies one
 * back, while Dispose releases owned objects and skips any that the cache holds.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

sealed class GdiContext : IDisposable
{
    public GdiContext(SizeF size)
    {
        // The 1x1 bitmap only backs the Graphics and device context; the drawing extent is kept
        // separately in canvasSize.
        canvas = new Bitmap(1, 1);
        canvasSize = size.ToPointF();
    }

    /// <summary>
    /// Gets this container's resource cache.
    /// </summary>
    public ResourceCache GetNativeApi()
    {
        // The cache is created on first use and then reused, so the getters, the resource checks
        // and Dispose all work against the same cache.
        if (resourceCache == null)
        {
            resourceCache = new ResourceCache();
        }
        return resourceCache;
    }


    /// <summary>
    /// Gets this Graphics container Windows handle to a device context.
    /// </summary>
    /// <returns>This Graphics container Windows handle to a device context.</returns>
    public System.IntPtr GetDeviceHandle()
    {
        // GetHdc is called once and the handle is cached. While the handle is held, GDI+ drawing
        // through that Graphics is unavailable until Dispose calls ReleaseHdc.
        if (deviceHandle == System.IntPtr.Zero)
        {
            deviceHandle = this.GetGraphics().GetHdc();
        }
        return deviceHandle;
    }

    /// <summary>
    /// Gets the saved graphics state of this container.
    /// </summary>
    public System.Drawing.Drawing2D.GraphicsState GetGraphicsState()
    {
        return this.graphicsState;
    }

    public void SetGraphicsState(System.Drawing.Drawing2D.GraphicsState value)
    {
        this.graphicsState = value;
    }

    public System.Drawing.Font GetFont()
    {
        // With no font selected, the cache's default GUI font entry is stored and returned. If
        // that entry is not a Font, the as cast gives null and the next call looks it up again.
        if (font == null)
        {
            System.Drawing.Font font1 = GetNativeApi().GetSharedResource(BrushKey.DEFAULT_GUI_FONT) as System.Drawing.Font;
            this.font = font1;
        }
        return font;
    }

    public void SetFont(System.Drawing.Font value)
    {
        if (font != value)
        {
            this.font = value;
        }
    }

    public System.Drawing.Brush GetBrush()
    {
        if (brush == null)
        {
            System.Drawing.Brush brush1 = GetNativeApi().GetSharedResource(BrushKey.DC_BRUSH) as System.Drawing.Brush;
            this.brush = brush1;
        }
        return brush;
    }

    public void SetBrush(System.Drawing.Brush value)
    {
        if (this.brush != value)
        {
            this.brush = value;
        }
    }

    public System.Drawing.Pen GetPen()
    {
        if (pen == null)
        {
            // isPenPending marks a pen that came from the cache's DC pen entry rather than from
            // SetPen. SetPen clears it even when the same pen is passed again.
            isPenPending = true;
            System.Drawing.Pen pen1 = GetNativeApi().GetSharedResource(BrushKey.DC_PEN) as System.Drawing.Pen;
            this.pen = pen1;
        }
        return pen;
    }

    public void SetPen(System.Drawing.Pen value)
    {
        isPenPending = false;
        if (pen != value)
        {
            this.pen = value;
        }
    }

    public System.Drawing.Drawing2D.GraphicsPath GetPath()
    {
        return this.path;
    }

    public void SetPath(System.Drawing.Drawing2D.GraphicsPath value)
    {
        if (path != value)
        {
            // The old path is disposed only when neither the cache nor a saved state holds it, so
            // a shared path survives being replaced. Passing the current path again does nothing.
            if ((path != null) && (! GetNativeApi().ContainsResource(path)) && (! IsPathSaved(path)))
            {
                path.Dispose();
            }
            this.path = value;
        }
    }

    private bool IsPathSaved(System.Drawing.Drawing2D.GraphicsPath value)
    {
        if (stateStack != null)
        {
            foreach (GdiContext state in stateStack)
            {
                if (state.path == value)
                {
                    return true;
                }
            }
        }
        return false;
    }

    /// <summary>
    /// Gets the buffer of this Graphics container.
    /// </summary>
    public System.Drawing.Bitmap GetBitmap()
    {
        return this.bitmap;
    }

    public void SetBitmap(System.Drawing.Bitmap value)
    {
        if (this.bitmap != value)
        {
            this.bitmap = value;
        }
    }

    public System.Drawing.Graphics GetGraphics()
    {
        if (graphics == null)
        {
            graphics = System.Drawing.Graphics.FromImage(canvas);
        }
        return graphics;
    }

    public System.Drawing.PointF GetPosition()
    {
        PackedPoint position = default;
        // MoveToEx both moves and reports the previous point. Moving to (0,0) reads the current
        // point into position, and the second call moves back to position.Low and position.High,
        // so the device context ends where it started.
        bool moved = GdiNativeMethods.MoveToEx(this.GetDeviceHandle(), 0, 0, ref position);
        MetafileRenderer3.Require(moved);

        // If the first call fails, the move back is skipped and position keeps its default value.
        if (moved)
        {
            PackedPoint previous = default;
            MetafileRenderer3.Require(GdiNativeMethods.MoveToEx(this.GetDeviceHandle(), position.Low, position.High, ref previous));
        }
        return (System.Drawing.PointF)position;
    }

    public void MoveTo(System.Drawing.PointF value)
    {
        PackedPoint previous = default;

        // The casts truncate toward zero, so (3.7, -1.5) moves to (3, -1).
        int x = (int)value.X;
        int y = (int)value.Y;
        MetafileRenderer3.Require(GdiNativeMethods.MoveToEx(GetDeviceHandle(), x, y, ref previous));
    }

    public bool HasActivePath()
    {
        // A path counts as active only while it is both enabled and set. Disabling keeps the path
        // object but makes this return false.
        if (this.pathEnabled)
        {
            return (this.GetPath() != null);
        }
        return false;
    }

    public void SetPathEnabled(bool value)
    {
        if (pathEnabled != value)
        {
            this.pathEnabled = value;
        }
    }

    public BackgroundMode GetBackgroundMode()
    {
        int mode = GetBkMode(GetDeviceHandle());
        if (mode == 0)
        {
            MetafileRenderer3.Require(false);
        }
        return (BackgroundMode)mode;
    }

    public void SetBackgroundMode(BackgroundMode value)
    {
        int result = SetBkMode(GetDeviceHandle(), (int)value);
        if (result == 0)
        {
            MetafileRenderer3.Require(false);
        }
    }

    [System.Runtime.InteropServices.DllImport("gdi32.dll")]
    private static extern int GetBkMode(System.IntPtr hdc);

    [System.Runtime.InteropServices.DllImport("gdi32.dll")]
    private static extern int SetBkMode(System.IntPtr hdc, int mode);

    public TextAlignment3 GetTextAlignment()
    {
        return (TextAlignment3)GdiNativeMethods.GetTextAlign(GetDeviceHandle());
    }

    public void SetTextAlignment(TextAlignment3 value)
    {
        GdiNativeMethods.SetTextAlign(GetDeviceHandle(), (int)value);
    }

    public System.Drawing.Color GetTextColor()
    {
        // FromWin32 reads a COLORREF, which has no alpha, so the Color returned is always opaque.
        return System.Drawing.ColorTranslator.FromWin32(GdiNativeMethods.GetTextColor(GetDeviceHandle()));
    }

    public void SetTextColor(System.Drawing.Color value)
    {
        // ToWin32 drops alpha, so a semi-transparent colour set here reads back opaque.
        int color = System.Drawing.ColorTranslator.ToWin32(value);
        GdiNativeMethods.SetTextColor(GetDeviceHandle(), color);
    }
    public System.Drawing.Color GetBackgroundColor()
    {
        return System.Drawing.ColorTranslator.FromWin32(GdiNativeMethods.GetBkColor(GetDeviceHandle()));
    }

    public void SetBackgroundColor(System.Drawing.Color value)
    {
        int color = System.Drawing.ColorTranslator.ToWin32(value);
        GdiNativeMethods.SetBkColor(GetDeviceHandle(), color);
    }

    public System.Drawing.Drawing2D.FillMode GetPolyFillMode()
    {
        System.Drawing.Drawing2D.FillMode fillMode = System.Drawing.Drawing2D.FillMode.Winding;
        int mode = GdiNativeMethods.GetPolyFillMode(GetDeviceHandle());
        // GDI numbers fill modes from 1 (alternate 1, winding 2) while FillMode starts at 0, hence
        // the minus one. A zero result means the call failed, and Winding is returned.
        if (mode > 0)
        {
            fillMode = (System.Drawing.Drawing2D.FillMode)(mode - 1);
        }
        else
        {
            MetafileRenderer3.Require(false);
        }
        return fillMode;
    }

    public void SetPolyFillMode(System.Drawing.Drawing2D.FillMode value)
    {
        int mode = (int)value;
        // Adds one to map back to the GDI value, so FillMode.Winding (1) becomes 2.
        mode++;

        int result = GdiNativeMethods.SetPolyFillMode(GetDeviceHandle(), mode);
        if (result == 0)
        {
            MetafileRenderer3.Require(false);
        }
    }

    public System.Drawing.PointF GetCanvasSize()
    {
        return this.canvasSize;
    }

    public float GetStrokeWidth()
    {
        return strokeWidth;
    }

    public void SetStrokeWidth(float value)
    {
        if (strokeWidth != value)
        {
            strokeWidth = value;
        }
    }

    System.Collections.Stack GetStateStack()
    {
        if (stateStack == null)
        {
            // The stack is created on first use. CopyTo hands this same stack object to every
            // snapshot, so all of them share one stack.
            stateStack = new System.Collections.Stack();
        }
        return stateStack;
    }

    /// <summary>
    /// Releases the fonts, pens, brushes, paths, the device context and the cached resources held by this container.
    /// </summary>
    public void Dispose()
    {
        /// Release the resources about fonts, pens, and brushs.
        if ((GetFont() != null) && ! GetNativeApi().ContainsResource(GetFont()))
        {
            // The getters refill unset slots from the cache before these checks. Cached objects
            // are skipped here because ReleaseResources disposes them at the end.
            GetFont().Dispose();
        }
        if ((GetPen() != null) && ! GetNativeApi().ContainsResource(GetPen()))
        {
            GetPen().Dispose();
        }
        if ((GetBrush() != null) && ! GetNativeApi().ContainsResource(GetBrush()))
        {
            GetBrush().Dispose();
        }

        if ((GetPath() != null) && ! GetNativeApi().ContainsResource(GetPath()))
        {
            GetPath().Dispose();
        }

        // Release the device context obtained through GetHdc before the graphics is disposed.
        if ((deviceHandle != System.IntPtr.Zero) && (graphics != null))
        {
            graphics.ReleaseHdc(this.deviceHandle);
        }

        if (graphics != null)
        {
            graphics.Dispose();
            graphics = null;
        }

        // The canvas the Graphics depended on goes after it. Setting it to null makes a second
        // Dispose skip this step.
        if (canvas != null)
        {
            canvas.Dispose();
            canvas = null;
        }

        if (stateStack != null)
        {
            // Snapshots share this stack object through CopyTo, so clearing it also empties it for
            // them.
            stateStack.Clear();
            stateStack = null;
        }

        // Cached objects are disposed last, after the checks above have used the cache to tell
        // shared objects from owned ones.
        ReleaseResources();
        this.font = null;
        this.pen = null;
        this.brush = null;
        this.path = null;
    }

    /// <summary>
    /// Apply parameters of Font, Pen, Brush, and GraphicsPath to scene.
    /// </summary>
    public void SetResource(object value)
    {
        if (value != null)
        {
            // Types are tried in the order Pen, Brush, FontHolder, Font, and only the first match
            // is applied. Null and any other type are ignored.
            System.Drawing.Pen pen = value as System.Drawing.Pen;
            if (pen != null)
            {
                this.SetPen(pen);
            }
            else
            {
                System.Drawing.Brush brush = value as System.Drawing.Brush;
                if (brush != null)
                {
                    this.SetBrush(brush);
                }
                else
                {
                    FontHolder fontHolder = value as FontHolder;
                    if (fontHolder != null)
                    {
                        // A FontHolder also sets the stroke width to its baseline offset, while a
                        // plain Font resets the stroke width to 0.
                        this.SetFont(fontHolder.GetFont());
                        this.SetStrokeWidth(fontHolder.GetBaselineOffset());
                        return;
                    }
                    System.Drawing.Font font = value as System.Drawing.Font;
                    if (font != null)
                    {
                        this.SetFont(font);
                        this.SetStrokeWidth(0f);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Release parameters of Font, Pen, Brush to scene.
    /// </summary>
    public void DisposeResource(object value)
    {
        if (value != null)
        {
            // Uses the same type order as SetResource and disposes only the first type that
            // matches.
            System.Drawing.Pen pen = value as System.Drawing.Pen;
            if (pen != null)
            {
                pen.Dispose();
            }
            else
            {
                System.Drawing.Brush brush = value as System.Drawing.Brush;
                if (brush != null)
                {
                    brush.Dispose();
                }
                else
                {
                    FontHolder fontHolder = value as FontHolder;
                    if (fontHolder != null)
                    {
                        fontHolder.Dispose();
                    }
                    else
                    {
                        System.Drawing.Font font = value as System.Drawing.Font;
                        if (font != null)
                        {
                            font.Dispose();
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Saves the current state of this container on top of the state stack.
    /// </summary>
    public void PushState()
    {
        /// Backup the current state.
        GdiContext state = new GdiContext(new SizeF(canvasSize.X, canvasSize.Y));
        // The snapshot copies references, not objects. It shares the font, pen, brush, path,
        // Graphics, handle, cache and the stack itself with this instance.
        this.CopyTo(state);
        state.canvas.Dispose();
        state.canvas = null;
        /// Backup this graphics.
        GetStateStack().Push(state);
    }

    /// <summary>
    /// Restores a particular state of this container from the state stack.
    /// </summary>
    public void PopState(int count)
    {
        int num;
        // A negative count pops that many states, capped at the stack size. A count of zero or
        // more pops until only count states remain. With 5 saved states, count 2 pops 3, count -1
        // pops 1 and count 7 pops none.
        if (count < 0)
        {
            num = System.Math.Min(-count, GetStateStack().Count);
        }
        else
        {
            num = System.Math.Max(GetStateStack().Count - count, 0);
        }
        if (num > 0)
        {
            GdiContext state = null;
            while (num-- != 0)
            {
                // The states in between are discarded, and only the last one popped is copied
                // back.
                state = (GdiContext)GetStateStack().Pop();
            }
            /// Restore the previous state.
            state.CopyTo(this);
        }
    }

    private void CopyTo(GdiContext target)
    {
        if (target == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75601779));
        }
        // Every field except canvas, canvasSize and isPenPending is copied by reference, so the
        // target keeps its own scratch bitmap.
        target.resourceCache = resourceCache;
        target.deviceHandle = deviceHandle;
        target.font = font;
        target.brush = brush;
        target.pen = pen;
        target.path = path;
        target.bitmap = bitmap;
        target.graphicsState = graphicsState;
        target.graphics = graphics;
        target.pathEnabled = pathEnabled;
        target.strokeWidth = strokeWidth;
        target.stateStack = stateStack;
    }

    /// <summary>
    /// Releases the cached resources such as fonts, pens and brushes.
    /// </summary>
    void ReleaseResources()
    {
        if (GetNativeApi().GetKeyedItems().Count > 0)
        {
            // Each non-null cached value is disposed by type through DisposeResource, and then the
            // cache is emptied. After this, any reference to a cached font, pen or brush points to
            // a disposed object.
            foreach (object key in GetNativeApi().GetKeyedItems().Keys)
            {
                object value = GetNativeApi().GetKeyedItems()[key];
                if (value != null)
                {
                    this.DisposeResource(value);
                }
            }
        }
        GetNativeApi().Clear();
    }

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ResourceCache resourceCache;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.IntPtr deviceHandle = System.IntPtr.Zero;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Font font;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Brush brush;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Pen pen;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Drawing2D.GraphicsPath path;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Bitmap bitmap;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Drawing2D.GraphicsState graphicsState;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.Graphics graphics;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool pathEnabled;

    /// <summary>
    /// Set to a FontHolder's baseline offset or to 0 for a plain Font; otherwise only
    /// SetStrokeWidth changes it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float strokeWidth;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Stack stateStack;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Bitmap canvas;

    /// <summary>
    /// The drawing extent passed to the constructor, stored as a PointF and independent of the 1x1
    /// canvas.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.PointF canvasSize;
    /// <summary>
    /// True after GetPen has filled the pen from the cache and false after any SetPen. CopyTo does
    /// not copy it.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal bool isPenPending;
}
