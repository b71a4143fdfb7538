/*
 * Provides a reusable drawing page that keeps its drawing bytes and its dictionary entries
 * together in one PdfStream2, with the size field kept in step with a box array written into that
 * stream. Pages built from a width and height start empty and hand out a PageCanvas through
 * GetOrCreateWriter, whose resource requests go through GetOrCreateResources. Pages built from
 * existing bytes or an existing stream are marked loaded and get no canvas. Resizing rewrites the
 * box array, drops the resource cache along with its key, and passes the new size to any live
 * canvas. ReplaceContent copies the resources into a DocumentWriter2 without reordering that
 * writer's pending references.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

public sealed class PdfPage3 : BoundedElement3, ISource
{
    /// <summary>
    /// Created lazily by GetOrCreateWriter, and only for pages that are not loaded; Refresh resizes
    /// it when it exists.
    /// </summary>
    private PageCanvas canvas;
    internal PdfStream2 content;
    /// <summary>
    /// Resource cache that mirrors the resource key of content; it stays null until a canvas asks
    /// for it or a constructor supplies resources, and Refresh sets it back to null.
    /// </summary>
    internal ImageResourceCache filter;
    private SizeF size;
    /// <summary>
    /// True for pages built from existing bytes or an existing stream, which makes
    /// GetOrCreateWriter return null.
    /// </summary>
    private bool isLoaded;
    /// <summary>
    /// When true, a newly created canvas gets ApplyPageRotation before any drawing.
    /// </summary>
    internal bool autoStart = true;
    internal bool importFlag;
    private string title;
    private bool flagged;
    private bool locked;
    private bool hidden;

    /// <summary>
    /// Chains to the width and height constructor, then overrides autoStart, so the rotation choice
    /// takes effect when the canvas is first created.
    /// </summary>
    internal PdfPage3(
        SizeF pageSize,
        bool start) : this(pageSize.Width, pageSize.Height)
    {
        autoStart = start;
    }

    public PdfPage3(float width, float height)
    {
        content = new PdfStream2();
        SetSize(new SizeF(width, height));
        AddNameEntries();
    }

    /// <summary>
    /// The box keeps the given origin, while size takes only the width and height; for example (10,
    /// 20, 100, 50) gives a size of 100 by 50.
    /// </summary>
    public PdfPage3(float x, float y, float width, float height)
    {
        content = new PdfStream2();
        var box = new RectangleF(x, y, width, height);
        SetBox(box);
        AddNameEntries();
    }

    internal PdfPage3(PointF location, SizeF pageSize, MemoryStream data, PropertyBag3 resources, bool flag)
    {
        if (pageSize == SizeF.Empty)
        {
            throw new ArgumentException(StringResolver.Decode(-75625563));
        }

        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625617));
        }

        content = new PdfStream2();
        // A negative X or Y writes the four numbers straight into the box array, so (-5, 0) gives
        // [-5, 0, w, h]; otherwise the location is ignored and the box starts at the origin.
        if (location.X < 0F || location.Y < 0F)
        {
            SetBox(location, pageSize);
        }
        else
        {
            SetSize(pageSize);
        }

        AddNameEntries();
        // MemoryStream.WriteTo copies the whole buffer whatever its Position is, so all of data
        // becomes the drawing content.
        data.WriteTo(content.GetStream());
        if (resources != null)
        {
            // The dictionary entry and filter are two separate objects, both built from the same
            // resources.
            content[StringResolver.Decode(-75517609)] = new PropertyBag3(resources);
            filter = new ImageResourceCache(resources);
        }

        importFlag = flag;
        isLoaded = true;
    }

    internal PdfPage3(SizeF pageSize, MemoryStream data, PropertyBag3 resources)
    {
        if (pageSize == SizeF.Empty)
        {
            throw new ArgumentException(StringResolver.Decode(-75625563));
        }

        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625606));
        }

        content = new PdfStream2();
        SetSize(pageSize);
        AddNameEntries();
        data.WriteTo(content.GetStream());
        if (resources != null)
        {
            content[StringResolver.Decode(-75517609)] = new PropertyBag3(resources);
            filter = new ImageResourceCache(resources);
        }

        isLoaded = true;
    }

    internal PdfPage3(PdfStream2 stream)
    {
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625615));
        }

        content = stream;
        // The stream must already carry the box array, because its bounds are the only source of
        // size here.
        var box = DocumentWriter2.UnwrapIndirect(content.GetValue(StringResolver.Decode(-75622485))) as ObjectArray2;
        size = box.GetBounds().Size;
        isLoaded = true;
    }

    internal PdfPage3(PdfStream2 stream, bool applyMatrix)
    {
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625716));
        }

        content = stream;
        // If the box entry is missing or is not an array, bounds stays empty and the size becomes
        // zero.
        RectangleF bounds = RectangleF.Empty;
        ObjectArray2 box = DocumentWriter2.UnwrapIndirect(stream.GetValue(StringResolver.Decode(-75622485))) as ObjectArray2;
        if (box != null)
        {
            bounds = box.GetBounds();
        }

        if (applyMatrix)
        {
            ObjectArray2 matrix = DocumentWriter2.UnwrapIndirect(stream.GetValue(StringResolver.Decode(-75501347))) as ObjectArray2;
            if (matrix != null)
            {
                // Entries that are not NumericValue stay 0; TransformPoint reads indices 0 to 5,
                // so the array needs at least six entries.
                var values = new float[matrix.GetCount()];
                for (int index = 0; index < matrix.GetCount(); index++)
                {
                    if (matrix.GetChildren()[index] is NumericValue number)
                    {
                        values[index] = number.FloatValue();
                    }
                }

                RectangleF tabloidFrame = TransformBounds(bounds, values);
                size = tabloidFrame.Size;
            }
            else
            {
                size = bounds.Size;
            }
        }
        else
        {
            size = bounds.Size;
        }

        isLoaded = true;
    }


    /// <summary>
    /// Returns null for loaded pages; otherwise the first call builds the canvas and later calls
    /// reuse it, and its factory calls GetOrCreateResources only when the canvas needs resources.
    /// </summary>
    public PageCanvas GetOrCreateWriter()
    {
        if (isLoaded)
        {
            canvas = null;
        }
        else if (canvas == null)
        {
            var factory = new PageCanvas.ContextFactory(GetOrCreateResources);
            canvas = new PageCanvas(GetSize(), factory, content);
            if (autoStart)
            {
                canvas.ApplyPageRotation();
            }

            if (GetStyle() != null)
            {
                canvas.SetCurrentElement(GetStyle());
            }

            canvas.SetTaggingSuppressed(true);
        }

        return canvas;
    }

    public SizeF GetSize()
    {
        return size;
    }

    public float GetWidth()
    {
        return GetSize().Width;
    }

    public float GetHeight()
    {
        return GetSize().Height;
    }

    /// <summary>
    /// Reports only the isLoaded flag; the size itself is not inspected.
    /// </summary>
    public bool HasValidSize()
    {
        return isLoaded;
    }

    internal void SetTitle(string value)
    {
        // A null value leaves the existing title in place.
        if (value != null)
        {
            title = value;
        }
    }

    internal string GetTitle()
    {
        return title;
    }

    internal bool IsFlagged()
    {
        return flagged;
    }

    internal void SetFlagged(bool value)
    {
        flagged = value;
    }

    public void ResizeTo(SizeF newSize)
    {
        SetSize(newSize);
        Refresh();
    }

    /// <summary>
    /// Removing the resource key also discards resources supplied at construction; the next
    /// resource request then starts a new empty cache.
    /// </summary>
    public void Refresh()
    {
        if (filter != null)
        {
            filter = null;
            content.Remove(StringResolver.Decode(-75517609));
        }

        canvas?.SetPageSize(GetSize());
    }

    PdfObject2 ISource.Provide()
    {
        return content;
    }

    /// <summary>
    /// The origin is always zero, even when SetBox stored a different origin in the box array.
    /// </summary>
    protected override RectangleF GetBounds()
    {
        var origin = PointF.Empty;
        return new RectangleF(origin, GetSize());
    }

    protected override void Paint(PageCanvas target)
    {
        if (target == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625696));
        }

        // The page is drawn on the target as a form placed at the origin.
        target.DrawForm(this, PointF.Empty);
    }

    /// <summary>
    /// Every constructor that builds a fresh stream calls this after the box is set, so each such
    /// page carries both name entries.
    /// </summary>
    private void AddNameEntries()
    {
        SetFirstNameEntry();
        SetSecondNameEntry();
    }

    /// <summary>
    /// The new cache is placed in content at once, so the stream dictionary refers to the same
    /// object the canvas fills.
    /// </summary>
    private ImageResourceCache GetOrCreateResources()
    {
        if (filter == null)
        {
            filter = new ImageResourceCache();
            content[StringResolver.Decode(-75517609)] = filter;
        }

        return filter;
    }

    private void SetFirstNameEntry()
    {
        PdfName name = content.ToKey(StringResolver.Decode(-75517593));
        content[StringResolver.Decode(-75527449)] = name;
    }

    private void SetSecondNameEntry()
    {
        PdfName name = content.ToKey(StringResolver.Decode(-75759573));
        content[StringResolver.Decode(-75527467)] = name;
    }

    private void SetSize(SizeF newSize)
    {
        // A size of 612 by 792 becomes a box from (0, 0) with width 612 and height 792.
        ObjectArray2 box = ObjectArray2.FromRectangle(new RectangleF(PointF.Empty, newSize));
        content[StringResolver.Decode(-75622485)] = box;
        size = newSize;
    }

    private void SetBox(RectangleF rect)
    {
        ObjectArray2 box = ObjectArray2.FromRectangle(new RectangleF(rect.X, rect.Y, rect.Width, rect.Height));
        content[StringResolver.Decode(-75622485)] = box;
        size = rect.Size;
    }

    private void SetBox(PointF location, SizeF newSize)
    {
        // Builds the array directly from the four numbers instead of going through FromRectangle.
        var box = new ObjectArray2(new float[4] { location.X, location.Y, newSize.Width, newSize.Height });
        content[StringResolver.Decode(-75622485)] = box;
        size = newSize;
    }

    internal void ReplaceContent(DocumentWriter2 writer)
    {
        // Saves the writer's pending list, gives the writer an empty list during CreateCopy, then
        // appends the saved entries back, so references queued by the copy come before the earlier
        // ones.
        if (filter != null && writer != null)
        {
            List<IKey> pending = writer.GetPendingRefs();
            writer.SetPendingRefs(new List<IKey>());
            var copy = filter.CreateCopy(writer) as PropertyBag3;
            writer.GetPendingRefs().AddRange(pending);
            // Both filter and the dictionary entry then point at the copied bag.
            filter = new ImageResourceCache(copy);
            content[StringResolver.Decode(-75517609)] = copy;
        }
    }

    internal void WriteText(string text)
    {
        // Replaces the existing drawing content instead of adding to it.
        content.ClearContent();
        content.AppendString(text);
    }

    private RectangleF TransformBounds(RectangleF rect, float[] matrix)
    {
        // Maps all four corners and keeps their extremes; with matrix [2, 0, 0, 2, 0, 0] and rect
        // (0, 0, 10, 20), the corners map to x values 0 to 20 and y values 0 to 40, giving a size
        // of 20 by 40.
        var xs = new float[4];
        var ys = new float[4];
        PointF bottomLeft = TransformPoint(rect.Left, rect.Bottom, matrix);
        xs[0] = bottomLeft.X;
        ys[0] = bottomLeft.Y;
        PointF topRight = TransformPoint(rect.Right, rect.Top, matrix);
        xs[1] = topRight.X;
        ys[1] = topRight.Y;
        PointF topLeft = TransformPoint(rect.Left, rect.Top, matrix);
        xs[2] = topLeft.X;
        ys[2] = topLeft.Y;
        PointF bottomRight = TransformPoint(rect.Right, rect.Bottom, matrix);
        xs[3] = bottomRight.X;
        ys[3] = bottomRight.Y;
        return new RectangleF(Min(xs), Min(ys), Max(xs) - Min(xs), Max(ys) - Min(ys));
    }

    /// <summary>
    /// Expects a non-empty array; TransformBounds always passes four values.
    /// </summary>
    private float Max(float[] values)
    {
        float result = values[0];
        for (int i = 1; i < values.Length; i++)
        {
            if (values[i] > result)
            {
                result = values[i];
            }
        }

        return result;
    }

    private float Min(float[] values)
    {
        float result = values[0];
        for (int i = 1; i < values.Length; i++)
        {
            if (values[i] < result)
            {
                result = values[i];
            }
        }

        return result;
    }

    /// <summary>
    /// Applies the six-number affine matrix [a b c d e f] as x' = a·x + c·y + e and y' = b·x + d·y
    /// + f.
    /// </summary>
    private PointF TransformPoint(float x, float y, float[] matrix)
    {
        var point = new PointF
        {
            X = matrix[0] * x + matrix[2] * y + matrix[4],
            Y = matrix[1] * x + matrix[3] * y + matrix[5]
        };
        return point;
    }

    internal bool IsLocked()
    {
        return locked;
    }

    internal void SetLocked(bool value)
    {
        locked = value;
    }

    internal bool IsHidden()
    {
        return hidden;
    }

    internal void SetHidden(bool value)
    {
        hidden = value;
    }
}
