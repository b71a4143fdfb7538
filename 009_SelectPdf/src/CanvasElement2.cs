/*
 * Base for page elements. Every public Draw overload narrows down to one that packs the page, a
 * bounds rectangle and a descriptor into an ElementLayout, then hands it to the abstract Render
 * that subclasses implement. Two internal Draw variants build a LayoutEntry2 or a BoundedItem2
 * instead, and they call virtual Render overloads that return null unless a subclass overrides
 * them. Changed and selected handlers are kept in delegate fields that are updated without locks
 * and fired by OnChanged and OnSelected. The bounds-fixed flag is shared state: only one internal
 * Draw overload sets it, and IsBoundsFixed reads it back.
 */
using System;
using System.Drawing;

/// <summary>
/// Base class for elements that can be drawn on a page.
/// </summary>
public abstract class CanvasElement2 : ShapePainter
{
    #region Fields

    /// <summary>
    /// Only the internal Draw overload with a boundsFixed argument sets this, and nothing resets
    /// it, so its value stays in force for later Draw calls made through other overloads.
    /// </summary>
    private bool _boundsFixed;
    private ValueHolder3 _style;
    private NodeHandler _changedHandler;
    private ContentChangedHandler _selectedHandler;

    #endregion Fields

    /// <summary>
    /// All public Draw overloads end here, and whatever the subclass returns goes straight back to
    /// the caller.
    /// </summary>
    protected abstract PlacedItem Render(ElementLayout layout);

    #region Methods

    public void AddChanged(NodeHandler value)
    {
        NodeHandler eventHandler;
        NodeHandler v = _changedHandler;
        // Lock-free subscribe: the combined delegate is built from a snapshot and published only
        // if the field still holds that snapshot. If another thread changed the field in the
        // meantime, CompareExchange returns the newer value and the loop retries with it. The
        // other three add and remove methods use the same pattern.
        do
        {
            eventHandler = v;
            var handler = (NodeHandler)System.Delegate.Combine(eventHandler, value);
            v = System.Threading.Interlocked.CompareExchange(ref _changedHandler, handler, eventHandler);
        } while ((object)v != (object)eventHandler);
    }

    public void RemoveChanged(NodeHandler value)
    {
        NodeHandler eventHandler;
        NodeHandler v = _changedHandler;
        do
        {
            eventHandler = v;
            // Delegate.Remove returns the list unchanged when the handler is not subscribed, and
            // returns null once the last handler is gone, which HasChangedHandlers then reports as
            // false.
            var handler = (NodeHandler)System.Delegate.Remove(eventHandler, value);
            v = System.Threading.Interlocked.CompareExchange(ref _changedHandler, handler, eventHandler);
        } while ((object)v != (object)eventHandler);
    }

    public void AddSelected(ContentChangedHandler value)
    {
        ContentChangedHandler eventHandler;
        ContentChangedHandler v = _selectedHandler;
        do
        {
            eventHandler = v;
            var handler = (ContentChangedHandler)System.Delegate.Combine(eventHandler, value);
            v = System.Threading.Interlocked.CompareExchange(ref _selectedHandler, handler, eventHandler);
        } while ((object)v != (object)eventHandler);
    }

    public void RemoveSelected(ContentChangedHandler value)
    {
        ContentChangedHandler eventHandler;
        ContentChangedHandler v = _selectedHandler;
        do
        {
            eventHandler = v;
            var handler = (ContentChangedHandler)System.Delegate.Remove(eventHandler, value);
            v = System.Threading.Interlocked.CompareExchange(ref _selectedHandler, handler, eventHandler);
        } while ((object)v != (object)eventHandler);
    }

    internal bool HasChangedHandlers()
    {
        return _changedHandler != null;
    }

    internal bool HasSelectedHandlers()
    {
        return _selectedHandler != null;
    }

    internal bool IsBoundsFixed()
    {
        return _boundsFixed;
    }

    public ValueHolder3 GetStyle()
    {
        return _style;
    }

    public void SetStyle(ValueHolder3 value)
    {
        _style = value;
    }

    #region Draw

    public PlacedItem Draw(PdfPage4 page, PointF location)
    {
        return Draw(page, location.X, location.Y);
    }

    public PlacedItem Draw(PdfPage4 page, float x, float y)
    {
        return Draw(page, x, y, (ImageDescriptor)null);
    }

    public PlacedItem Draw(PdfPage4 page, RectangleF bounds)
    {
        return Draw(page, bounds, (ImageDescriptor)null);
    }

    internal PlacedItem Draw(PdfPage4 page, RectangleF bounds, bool boundsFixed)
    {
        _boundsFixed = boundsFixed;
        return Draw(page, bounds, (ImageDescriptor)null);
    }

    public PlacedItem Draw(PdfPage4 page, PointF location, ImageDescriptor descriptor)
    {
        // The type test is exact, so subclasses of DocumentTable don't get this adjustment. A zero
        // coordinate is moved in by half the width of a brush from a new BrushSet (a width of 2
        // gives 1), and a non-zero coordinate is kept as is.
        if (GetType() == typeof(DocumentTable))
        {
            if (location.X == 0f)
            {
                location.X = BrushSet.Create().GetForeBrush().GetWidth() / 2f;
            }

            if (location.Y == 0f)
            {
                location.Y = BrushSet.Create().GetLineBrush().GetWidth() / 2f;
            }
        }

        return Draw(page, location.X, location.Y, descriptor);
    }

    public PlacedItem Draw(PdfPage4 page, float x, float y, ImageDescriptor descriptor)
    {
        // A point is drawn as a rectangle of zero width and height at that spot.
        var bounds = new RectangleF(x, y, 0f, 0f);
        return Draw(page, bounds, descriptor);
    }

    public PlacedItem Draw(PdfPage4 page, RectangleF bounds, ImageDescriptor descriptor)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624082));
        }

        var layout = new ElementLayout();
        layout.SetPaint(page);
        layout.SetBounds(bounds);
        // A null descriptor is replaced by a fresh ImageDescriptor, so Render always receives a
        // non-null one.
        layout.SetTransform(descriptor != null ? descriptor : new ImageDescriptor());
        return Render(layout);
    }

    /// <summary>
    /// Default for the LayoutEntry2 path; unless a subclass overrides it, the internal Draw that
    /// builds a LayoutEntry2 returns null.
    /// </summary>
    internal virtual PlacedItem Render(LayoutEntry2 entry)
    {
        return null;
    }

    internal PlacedItem Draw(PdfPage4 page, PageItem item, RectangleF bounds)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624091));
        }

        var entry = new LayoutEntry2();
        entry.SetOwner(page);
        entry.SetBounds(bounds);
        entry.SetStyle(item != null ? item : new PageItem());
        return Render(entry);
    }

    internal PlacedItem Draw(PdfPage4 page, RectangleF bounds, float[] coordinates, ImageDescriptor descriptor)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624189));
        }

        var item = new BoundedItem2();
        // The coordinates array is stored on the BoundedItem2 as given, with no check for null or
        // length.
        item.SetCoordinates(coordinates);
        item.SetTarget(page);
        item.SetBounds2(bounds);
        item.SetStyle(descriptor != null ? descriptor : new ImageDescriptor());
        return Render(item);
    }

    protected virtual PlacedItem Render(BoundedItem2 item)
    {
        return null;
    }

    #endregion Draw

    #region Notifications

    internal void OnChanged(ConnectionContext context)
    {
        // Nothing is raised when no handler is subscribed, and the sender passed on is this
        // element.
        NodeHandler changedHandler = _changedHandler;
        if (changedHandler != null)
        {
            changedHandler.Invoke(this, context);
        }
    }

    internal void OnSelected(BoundedElement2 element)
    {
        ContentChangedHandler selectedHandler = _selectedHandler;
        if (selectedHandler != null)
        {
            selectedHandler.Invoke(this, element);
        }
    }

    #endregion Notifications

    #endregion Methods
}
