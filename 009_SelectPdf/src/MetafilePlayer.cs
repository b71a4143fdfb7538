/*
 * Replays EMF+ records, delivered one at a time by Graphics.EnumerateMetafile, onto the drawing
 * surface returned by GetSource. RecordEnum copies each record's bytes into a managed array and
 * dispatches on the record type to a _Write handler. Each handler decodes its fields in sequence
 * with a moving index and calls the matching surface method. Object records build pens, brushes,
 * paths, images, regions, fonts and string formats through the _Read helpers and store them in the
 * cache under an id, and later drawing, filling and clipping records fetch them back by the id in
 * their flags. Save and container records keep their handles in the cache's secondary slots for
 * Restore and EndContainer, so a record defining an id has to play before any record that uses it.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using Drawing2D = System.Drawing.Drawing2D;

//  Summary:
//      Enumerates the metafile records using the enhanced metafile format.
internal sealed class MetafilePlayer : MetafileRenderer
{
    /// <summary>
    /// Holds every object built from Object records in slots keyed by id, plus saved states and
    /// containers in separate secondary slots keyed by their own ids; within this class only
    /// Dispose empties it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private GraphicsCache _cache = new GraphicsCache();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private SolidBrush _solidBrush;

    public MetafilePlayer() : base() { }
    /// <summary>
    /// Hands the surface to the base renderer; every handler below draws through GetSource.
    /// </summary>
    public MetafilePlayer(GraphicsBase source) : base(source) { }


    /// <summary>
    /// Declares that this player handles EMF+ records only, matching the record types RecordEnum
    /// dispatches on.
    /// </summary>
    public override MetafileType GetMetafileType()
    {
        return MetafileType.EmfPlusOnly;
    }


    private GraphicsCache _GetCache()
    {
        return this._cache;
    }


    /// <summary>
    /// Clears the cached pens, brushes, images and other objects along with any stored states and
    /// containers; the surface from GetSource is not touched here.
    /// </summary>
    public override void Dispose()
    {
        this._GetCache().Reset();

        if (this._solidBrush != null)
        {
            this._solidBrush.Dispose();
            this._solidBrush = null;
        }
    }


    /// <summary>
    /// Wraps RecordEnum in the delegate that Graphics.EnumerateMetafile calls back once per record.
    /// </summary>
    protected override Graphics.EnumerateMetafileProc CreateEnumProc()
    {
        return new Graphics.EnumerateMetafileProc(RecordEnum);
    }

    /// <summary>
    /// Per-record callback: copies the record's unmanaged bytes into a managed array, routes it by
    /// type to one handler, and returns true so enumeration carries on. Any exception from a
    /// handler, such as a bounds check failing on short data or a GDI+ error, is swallowed, so that
    /// record is dropped and later records still play. flags carries per-record bits (object id,
    /// coordinate width, combine mode and so on) that the handlers decode.
    /// </summary>
    [SecuritySafeCritical]
    private bool RecordEnum(EmfPlusRecordType recordType, int flags, int dataSize, IntPtr pbData, PlayRecordCallback callbackData)
    {
        // The array is allocated even when pbData is zero, so handlers always receive a non-null
        // array of dataSize bytes, left all zeros when there is no pointer. A dataSize of 0 gives
        // an empty array, and any handler that reads from it throws into the catch below.
        byte[] pData = new byte[dataSize];
        if (pbData != IntPtr.Zero)
        {
            Marshal.Copy(pbData, pData, 0, dataSize);
        }


        try
        {
            // Each case passes the payload and, where the handler needs them, the record flags;
            // record types not listed fall through the switch with no effect.
            switch (recordType)
            {
                case EmfPlusRecordType.Header:
                    this._WriteHeader(pData, flags);
                    break;
                case EmfPlusRecordType.EmfHeader:
                    this._WriteHeader(pData);
                    break;
                case EmfPlusRecordType.EndOfFile:
                    this._WriteEndOfFile();
                    break;
                case EmfPlusRecordType.BeginContainer:
                    this._WriteBeginContainer(pData, flags);
                    break;
                case EmfPlusRecordType.BeginContainerNoParams:
                    this._WriteBeginContainer(pData);
                    break;

                case EmfPlusRecordType.Clear:
                    this._WriteClear(pData);
                    break;

                case EmfPlusRecordType.DrawArc:
                    this._WriteDrawArc(pData, flags);
                    break;

                case EmfPlusRecordType.DrawBeziers:
                    this._WriteDrawBeziers(pData, flags);
                    break;

                case EmfPlusRecordType.DrawClosedCurve:
                    this._WriteDrawClosedCurve(pData, flags);
                    break;

                case EmfPlusRecordType.DrawCurve:
                    this._WriteDrawCurve(pData);
                    break;

                case EmfPlusRecordType.DrawEllipse:
                    this._WriteDrawEllipse(pData, flags);
                    break;

                case EmfPlusRecordType.DrawImage:
                    this._WriteDrawImage(pData, flags);
                    break;

                case EmfPlusRecordType.DrawImagePoints:
                    this._WriteDrawImagePoints(pData, flags);
                    break;

                case EmfPlusRecordType.DrawLines:
                    this._WriteDrawLines(pData, flags);
                    break;

                case EmfPlusRecordType.DrawPath:
                    this._WriteDrawPath(pData, flags);
                    break;

                case EmfPlusRecordType.DrawPie:
                    this._WriteDrawPie(pData, flags);
                    break;

                case EmfPlusRecordType.DrawRects:
                    this._WriteDrawRects(pData, flags);
                    break;

                case EmfPlusRecordType.DrawString:
                    this._WriteDrawString(pData, flags);
                    break;

                case EmfPlusRecordType.FillClosedCurve:
                    this._WriteFillClosedCurve(pData, flags);
                    break;

                case EmfPlusRecordType.FillEllipse:
                    this._WriteFillEllipse(pData, flags);
                    break;

                case EmfPlusRecordType.FillPath:
                    this._WriteFillPath(pData, flags);
                    break;

                case EmfPlusRecordType.FillPie:
                    this._WriteFillPie(pData, flags);
                    break;

                case EmfPlusRecordType.FillPolygon:
                    this._WriteFillPolygon(pData, flags);
                    break;

                case EmfPlusRecordType.FillRects:
                    this._WriteFillRects(pData, flags);
                    break;

                case EmfPlusRecordType.FillRegion:
                    this._WriteFillRegion(pData, flags);
                    break;

                case EmfPlusRecordType.Object:
                    this._WriteObject(pData, flags);
                    break;

                case EmfPlusRecordType.MultiplyWorldTransform:
                    this._WriteMultiplyWorldTransform(pData, flags);
                    break;

                case EmfPlusRecordType.OffsetClip:
                    this._WriteOffsetClip(pData);
                    break;

                case EmfPlusRecordType.ResetClip:
                    this._WriteResetClip(pData);
                    break;

                case EmfPlusRecordType.ResetWorldTransform:
                    this._WriteResetWorldTransform(pData);
                    break;

                case EmfPlusRecordType.Restore:
                    this._WriteRestore(pData);
                    break;

                case EmfPlusRecordType.RotateWorldTransform:
                    this._WriteRotateWorldTransform(pData, flags);
                    break;

                case EmfPlusRecordType.Save:
                    this._WriteSave(pData);
                    break;

                case EmfPlusRecordType.ScaleWorldTransform:
                    this._WriteScaleWorldTransform(pData, flags);
                    break;

                case EmfPlusRecordType.SetAntiAliasMode:
                    this._WriteSetAntiAliasMode(pData, flags);
                    break;

                case EmfPlusRecordType.SetClipPath:
                    this._WriteSetClipPath(pData, flags);
                    break;

                case EmfPlusRecordType.SetClipRect:
                    this._WriteSetClipRect(pData, flags);
                    break;

                case EmfPlusRecordType.SetClipRegion:
                    this._WriteSetClipRegion(pData, flags);
                    break;

                case EmfPlusRecordType.SetCompositingMode:
                    this._WriteSetCompositingMode(pData, flags);
                    break;

                case EmfPlusRecordType.SetCompositingQuality:
                    this._WriteSetCompositingQuality(pData, flags);
                    break;

                case EmfPlusRecordType.SetInterpolationMode:
                    this._WriteSetInterpolationMode(pData, flags);
                    break;

                case EmfPlusRecordType.SetPageTransform:
                    this._WriteSetPageTransform(pData, flags);
                    break;

                case EmfPlusRecordType.SetPixelOffsetMode:
                    this._WriteSetPixelOffsetMode(pData, flags);
                    break;

                case EmfPlusRecordType.SetRenderingOrigin:
                    this._WriteSetRenderingOrigin(pData);
                    break;

                case EmfPlusRecordType.SetTextContrast:
                    this._WriteSetTextContrast(flags);
                    break;

                case EmfPlusRecordType.SetTextRenderingHint:
                    this._WriteSetTextRenderingHint(flags);
                    break;

                case EmfPlusRecordType.EndContainer:
                    this._WriteEndContainer(pData);
                    break;

                case EmfPlusRecordType.SetWorldTransform:
                    this._WriteSetWorldTransform(pData);
                    break;

                case EmfPlusRecordType.TranslateWorldTransform:
                    this._WriteTranslateWorldTransform(pData, flags);
                    break;

                // These record types carry nothing this player draws and are accepted without
                // action.
                case EmfPlusRecordType.Comment:
                case EmfPlusRecordType.GetDC:
                case EmfPlusRecordType.MultiFormatStart:
                case EmfPlusRecordType.MultiFormatSection:
                case EmfPlusRecordType.MultiFormatEnd:
                    break;
            }
        }
        catch
        {
        }

        // Returning false would stop GDI+ from delivering further records, so true is returned
        // even after a failed handler.
        return true;
    }


    /// <summary>
    /// The EMF+ header record is accepted without changing the surface; the setup work happens in
    /// the EmfHeader overload below.
    /// </summary>
    private void _WriteHeader(byte[] data, int flags)
    {
    }

    /// <summary>
    /// Handles the EmfHeader record: resets the surface, reads the first rectangle as the picture
    /// bounds, and steps over a second rectangle and ten further Int32 fields. It then shifts the
    /// world transform so the bounds' top-left lands at the origin and clips to the bounds.
    /// </summary>
    private void _WriteHeader(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Reset runs first so that the translation and clip set at the end of this method are
        // applied after it and not undone by it.
        this._WriteReset();

        int size = IntSize;
        int valueIndex = 0;
        // Only this first rectangle is kept; its integer X, Y, Width and Height drive the
        // translation and clip below.
        Rectangle bounds = this._ReadRectangle(data, ref valueIndex);
        this._ReadRectangle(data, ref valueIndex);
        // Each of the following ten Int32 fields is read and discarded, with valueIndex moved by
        // IntSize per field to step past them.
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;

        // Apply clip to guard against drawing outside the viewport.
        this.GetSource().TranslateTransform(-bounds.X, -bounds.Y, Drawing2D.MatrixOrder.Append);
        // Width and Height are widened by -X + 1 and -Y + 1. Example: bounds (-2, -3, 10, 8)
        // translate the world by (2, 3) and give a clip of (-2, -3, 13, 12).
        bounds.Width += (-bounds.X) + 1;
        bounds.Height += (-bounds.Y) + 1;
        // Replace discards any earlier clip, so content drawn later is cut to this rectangle until
        // a clip record changes it.
        this.GetSource().SetClip((RectangleF)bounds, Drawing2D.CombineMode.Replace);
    }


    private void _WriteReset()
    {
        this.GetSource().Reset();
    }

    /// <summary>
    /// At the end of the record stream, closes a container on the surface through its parameterless
    /// EndContainer.
    /// </summary>
    private void _WriteEndOfFile()
    {
        this.GetSource().EndContainer();
    }

    /// <summary>
    /// Begins a container that maps the source rectangle onto the destination rectangle in the unit
    /// given by the flags. It keeps the returned handle under the id that follows the two
    /// rectangles, so a later EndContainer record with that id can close it. Both rectangles are
    /// always read at FloatSize width.
    /// </summary>
    private void _WriteBeginContainer(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int valueIndex = 0;
        int size = FloatSize;
        RectangleF destination = this._ReadRectangleF(data, ref valueIndex, size);
        RectangleF source = this._ReadRectangleF(data, ref valueIndex, size);
        // The whole flags value is cast to GraphicsUnit, so the unit is expected in the low bits
        // with every other bit clear; flags 2, for example, gives GraphicsUnit.Pixel.
        GraphicsUnit unit = (GraphicsUnit)flags;

        Drawing2D.GraphicsContainer container = this.GetSource().BeginContainer(destination, source, unit);

        int index = this._ReadInt32(data, ref valueIndex);

        // Save stores its states through the same SetSecondarySlot call, so container ids and
        // state ids are looked up in one space.
        this._GetCache().SetSecondarySlot(index, container);
    }

    /// <summary>
    /// Parameterless variant: opens a container with no mapping and stores it under the id held in
    /// the first Int32 of the payload.
    /// </summary>
    private void _WriteBeginContainer(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Drawing2D.GraphicsContainer container = this.GetSource().BeginContainer();
        int valueIndex = 0;

        int index = this._ReadInt32(data, ref valueIndex);

        this._GetCache().SetSecondarySlot(index, container);
    }

    /// <summary>
    /// The payload is a single colour in blue, green, red, alpha byte order, and the whole surface
    /// is filled with it.
    /// </summary>
    private void _WriteClear(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int valueIndex = 0;
        Color color = this._ReadColor(data, ref valueIndex);
        this.GetSource().Clear(color);
    }


    /// <summary>
    /// Draws an arc with the pen whose id is in the low byte of flags; if that slot holds no Pen,
    /// the record is skipped. The start and sweep angles are always float-width, while the width of
    /// each bounding-rectangle coordinate depends on the flags bit read by _GetSize.
    /// </summary>
    private void _WriteDrawArc(byte[] data, int flags)
    {
        Pen pen = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        pen = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Pen;

        if (pen != null)
        {
            int size = FloatSize;
            int valueIndex = 0;
            float start = this.ReadValue(data, valueIndex, size);
            valueIndex += size;
            float sweep = this.ReadValue(data, valueIndex, size);
            valueIndex += size;
            // From here on the coordinate width can switch to ShortSize, so the two angles above
            // have to be read first at FloatSize.
            size = this._GetSize(flags);


            RectangleF bounds = this._ReadRectangleF(data, ref valueIndex, size);
            this.GetSource().DrawArc(pen, bounds, start, sweep);
        }
    }


    /// <summary>
    /// The payload is a point count followed by that many points at the width chosen by the flags.
    /// The pen comes from the slot named by the low flag byte, and a missing pen skips the record.
    /// </summary>
    private void _WriteDrawBeziers(byte[] data, int flags)
    {
        Pen pen = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        pen = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Pen;

        if (pen != null)
        {
            int index = 0;
            int size = IntSize;
            int count = BitConverter.ToInt32(data, index);
            index += size;
            size = this._GetSize(flags);
            PointF[] points = this._ReadPointFs( data, ref index, count, size);
            this.GetSource().DrawBeziers(pen, points);
        }
    }

    /// <summary>
    /// Reads the tension, point count and points, then draws a closed cardinal curve with the pen
    /// from the flags' slot, always using Winding fill mode.
    /// </summary>
    private void _WriteDrawClosedCurve(byte[] data, int flags)
    {
        Pen pen = null;

        pen = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Pen;

        int valueIndex = 0;
        int size = IntSize;
        float value = this.ReadValue(data, valueIndex, size);
        valueIndex += size;
        int pointCount = BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;

        PointF[] points = this._ReadPointFs(data, ref valueIndex, pointCount, this._GetSize(flags));
        Drawing2D.FillMode fillMode = Drawing2D.FillMode.Winding;

        this.GetSource().DrawClosedCurve(pen, points, value, fillMode);
    }

    private void _WriteDrawCurve(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
    }


    /// <summary>
    /// The payload is only the bounding rectangle, at the width chosen by the flags.
    /// </summary>
    private void _WriteDrawEllipse(byte[] data, int flags)
    {
        Pen pen = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        pen = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Pen;

        if (pen != null)
        {
            int valueIndex = 0;
            int size = this._GetSize(flags);
            RectangleF destination = this._ReadRectangleF(data, ref valueIndex, size);
            this.GetSource().DrawEllipse(pen, destination);
        }
    }

    /// <summary>
    /// Draws a cached image: the low flag byte names the image slot, and the payload starts with an
    /// image-attributes id and a GraphicsUnit, followed by two rectangles. The first rectangle is
    /// always float-width; the second uses the width chosen by the flags. A missing image ends the
    /// record without drawing.
    /// </summary>
    private void _WriteDrawImage(byte[] data, int flags)
    {
        Image image = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        image = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Image;
        if (image == null)
        {
            return;
        }

        int valueIndex = 0;
        int size = IntSize;
        // A negative id skips the cache lookup; a non-negative one is looked up by slot.
        int attributesId = BitConverter.ToInt32(data, valueIndex);

        if (attributesId >= 0)
        {
            this._GetCache().GetSlot(attributesId);
        }

        valueIndex += size;

        GraphicsUnit unit = (GraphicsUnit)BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        size = FloatSize;


        RectangleF destination = this._ReadRectangleF(data, ref valueIndex, size);
        size = this._GetSize(flags);
        RectangleF source = this._ReadRectangleF(data, ref valueIndex, size);

        this.GetSource().DrawImage(image, source, destination, unit);
    }

    /// <summary>
    /// Like DrawImage, except that after the unit come one float-width rectangle and then a count
    /// of destination points, which GDI+ uses as corners of the parallelogram the image is mapped
    /// onto.
    /// </summary>
    private void _WriteDrawImagePoints(byte[] data, int flags)
    {
        Image image = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        image = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Image;
        if (image == null)
        {
            return;
        }

        int size = IntSize;
        int valueIndex = 0;
        int attributesId = BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        if (attributesId >= 0)
        {
            this._GetCache().GetSlot(attributesId);
        }

        GraphicsUnit unit = (GraphicsUnit)BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        size = FloatSize;

        RectangleF source = this._ReadRectangleF(data, ref valueIndex, size);

        int pointCount = BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        // Only the destination points switch to the width chosen by the flags.
        size = this._GetSize(flags);
        PointF[] destinationPoints = this._ReadPointFs(data, ref valueIndex, pointCount, size);

        this.GetSource().DrawImage(image, destinationPoints, source, unit);
    }

    /// <summary>
    /// Same layout as DrawBeziers (a count, then the points); connected lines are drawn through the
    /// points in order.
    /// </summary>
    private void _WriteDrawLines(byte[] data, int flags)
    {
        Pen pen = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        pen = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Pen;

        if (pen != null)
        {
            int valueIndex = 0;
            int size = IntSize;
            int pointCount = BitConverter.ToInt32(data, valueIndex);
            valueIndex += size;
            size = this._GetSize(flags);
            PointF[] points = this._ReadPointFs(data, ref valueIndex, pointCount, size);
            this.GetSource().DrawLines(pen, points);
        }
    }

    /// <summary>
    /// Here the pen id is the first Int32 of the payload, and the low flag byte names the path
    /// slot; both have to resolve to the right kinds or nothing is drawn.
    /// </summary>
    private void _WriteDrawPath(byte[] data, int flags)
    {
        Pen pen = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int penId = BitConverter.ToInt32(data, 0);
        pen = this._GetCache().GetSlot(penId) as Pen;

        Drawing2D.GraphicsPath path = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Drawing2D.GraphicsPath;

        if (pen != null && path != null)
        {
            this.GetSource().DrawPath(pen, path);
        }
    }

    /// <summary>
    /// Same field layout as DrawArc: float angles first, then the bounding rectangle at the width
    /// chosen by the flags.
    /// </summary>
    private void _WriteDrawPie(byte[] data, int flags)
    {
        Pen pen = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        pen = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Pen;

        if (pen != null)
        {
            int valueIndex = 0;
            int size = FloatSize;
            float start = this.ReadValue(data, valueIndex, size);
            valueIndex += size;
            float sweep = this.ReadValue(data, valueIndex, size);
            valueIndex += size;
            size = this._GetSize(flags);
            RectangleF bounds = this._ReadRectangleF(data, ref valueIndex, size);

            this.GetSource().DrawPie(pen, bounds, start, sweep);
        }
    }

    /// <summary>
    /// Reads a count of rectangles and checks that the payload holds count × 4 coordinates of the
    /// flags-chosen width before allocating. It then draws all the rectangles with one call.
    /// </summary>
    private void _WriteDrawRects(byte[] data, int flags)
    {
        Pen pen = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        pen = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Pen;

        if (pen != null)
        {
            int index = 0;
            int size = IntSize;
            int count = BitConverter.ToInt32(data, index);
            index += size;
            size = this._GetSize(flags);
            // Example: 3 rectangles at a four-byte width need 3 × 16 = 48 bytes after the count,
            // and a shorter payload throws before any array is made.
            this._EnsureAvailable(data, index, count, size * 4);
            RectangleF[] rects = new RectangleF[count];

            for(int i = 0; i < count; i++)
            {
                RectangleF rect = this._ReadRectangleF(data, ref index, size);
                rects[i] = rect;
            }

            this.GetSource().DrawRectangles(pen, rects);
        }
    }

    /// <summary>
    /// Draws text: the low flag byte names the font slot, and the payload holds the brush (a colour
    /// or a brush id), a string format id, the character count, a float-width layout rectangle and
    /// the UTF-16 text. Without a font the record draws nothing; without a format the plain
    /// DrawString overload is used.
    /// </summary>
    private void _WriteDrawString(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int valueIndex = 0;
        int size = IntSize;

        Font font;
        Brush brush;
        int formatId;
        StringFormat format;
        RectangleF bounds;
        string content;

        font = this._GetCache().GetFont(this._ReadObjectId(flags));
        // _ReadBrush moves valueIndex past either the inline colour or the brush id, depending on
        // the solid-colour flag bit, so the format id is read from the right place.
        brush = this._ReadBrush(data, ref valueIndex, flags);
        formatId = BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;
        // A negative format id means no string format, and a slot holding something else also
        // yields null through the as cast.
        format = formatId >= 0 ? this._GetCache().GetSlot(formatId) as StringFormat : null;
        int length = BitConverter.ToInt32(data, valueIndex);
        valueIndex += size;

        bounds = this._ReadRectangleF(data, ref valueIndex, FloatSize);

        // length counts UTF-16 characters of two bytes each, so a length of 5 reads 10 bytes.
        content = new string(Encoding.Unicode.GetChars(data, valueIndex, length * 2));

        if (format != null && font != null)
        {
            this.GetSource().DrawString(content, font, brush, bounds, format);
        }
        else if(font != null)
        {
            this.GetSource().DrawString(content, font, brush, bounds);
        }
    }

    /// <summary>
    /// Closes the container that BeginContainer stored under the id held in the first Int32 of the
    /// payload.
    /// </summary>
    private void _WriteEndContainer(byte[] data)
    {
        Drawing2D.GraphicsContainer container = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = BitConverter.ToInt32(data, 0);
        container = this._GetCache().GetSecondarySlot(index) as Drawing2D.GraphicsContainer;

        this.GetSource().EndContainer(container);
    }

    /// <summary>
    /// The fill mode comes from the flags; the payload holds the brush, then the tension, then the
    /// point count and the points at the width chosen by the flags.
    /// </summary>
    private void _WriteFillClosedCurve(byte[] data, int flags)
    {
        Drawing2D.FillMode fillMode = this._GetFillMode(flags);
        int valueIndex = 0;

        Brush brush = this._ReadBrush(data, ref valueIndex, flags);
        Single tension = this.ReadValue(data, valueIndex, FloatSize);
        valueIndex += FloatSize;
        int pointCount = BitConverter.ToInt32(data, valueIndex);
        valueIndex += IntSize;
        int size = this._GetSize(flags);
        PointF[] points = this._ReadPointFs(data, ref valueIndex, pointCount, size);
        this.GetSource().FillClosedCurve(brush, points, fillMode, tension);
    }

    /// <summary>
    /// The brush comes first, then the ellipse bounds at the width chosen by the flags.
    /// </summary>
    private void _WriteFillEllipse(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int valueIndex = 0;
        Brush brush = this._ReadBrush(data, ref valueIndex, flags);
        int size = this._GetSize(flags);
        RectangleF destination = this._ReadRectangleF(data, ref valueIndex, size);
        this.GetSource().FillEllipse(brush, destination);
    }

    /// <summary>
    /// The brush is decoded from the payload even when the path slot is empty; only the fill itself
    /// is skipped.
    /// </summary>
    private void _WriteFillPath(byte[] data, int flags)
    {
        Drawing2D.GraphicsPath path = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        path = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Drawing2D.GraphicsPath;

        int index = 0;
        Brush brush = this._ReadBrush(data, ref index, flags);

        if (path != null)
        {
            this.GetSource().FillPath(brush, path);
        }
    }

    /// <summary>
    /// The brush, two float angles and then the bounds: the same ordering as DrawPie, with the
    /// brush in front.
    /// </summary>
    private void _WriteFillPie(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        Brush brush = this._ReadBrush(data, ref index, flags);
        int size = FloatSize;
        float start = this.ReadValue(data, index, size);
        index += size;
        float sweep = this.ReadValue(data, index, size);
        index += size;

        size = this._GetSize(flags);
        RectangleF bounds = this._ReadRectangleF(data, ref index, size);

        this.GetSource().FillPie(brush, bounds.X, bounds.Y, bounds.Width, bounds.Height, start, sweep);
    }

    /// <summary>
    /// The brush, the point count and then the points at the flags-chosen width, filled through the
    /// FillPolygon overload that takes no fill mode.
    /// </summary>
    private void _WriteFillPolygon(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        Brush brush = this._ReadBrush(data, ref index, flags);
        int size = IntSize;
        int count = BitConverter.ToInt32(data, index);
        index += size;
        size = this._GetSize(flags);
        this._GetFillMode(flags);
        PointF[] points = this._ReadPointFs(data, ref index, count, size);

        this.GetSource().FillPolygon(brush, points);
    }

    /// <summary>
    /// The brush, then a count and that many rectangles, with the same size check before allocation
    /// as DrawRects.
    /// </summary>
    private void _WriteFillRects(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        Brush brush = this._ReadBrush(data, ref index, flags);

        int size = IntSize;
        int count = BitConverter.ToInt32(data, index);
        index += size;
        size = this._GetSize(flags);
        this._EnsureAvailable(data, index, count, size * 4);
        RectangleF[] rects = new RectangleF[count];

        for (int i = 0; i < count; i++)
        {
            RectangleF rect = this._ReadRectangleF(data, ref index, size);
            rects[i] = rect;
        }

        this.GetSource().FillRectangles(brush, rects);
    }

    /// <summary>
    /// The brush comes from the payload and the region from the low flag byte; an empty or
    /// non-Region slot skips the fill.
    /// </summary>
    private void _WriteFillRegion(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        Brush brush = this._ReadBrush(data, ref index, flags);

        Region region = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Region;

        if (region != null)
        {
            this.GetSource().FillRegion(brush, region);
        }
    }

    /// <summary>
    /// The payload is six float matrix elements, and bit 8192 of flags chooses Append order,
    /// otherwise Prepend.
    /// </summary>
    private void _WriteMultiplyWorldTransform(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        int size = FloatSize;

        Matrix matrix = this._ReadMatrix(data, ref index, size);
        Drawing2D.MatrixOrder order = this._GetMatrixOrder(flags);

        this.GetSource().MultiplyTransform(matrix, order);
    }

    /// <summary>
    /// Builds one object from the payload and stores it through SetSlot under the id in the low
    /// flag byte, where drawing, fill and clip records find it later.
    /// </summary>
    private void _WriteObject(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // The object kind is taken from bits 8–15 left in place, not shifted: flags 0x0305
        // compares 0x0300 against the ObjectKind2 values and stores under id 5.
        ObjectKind2 objectType = (ObjectKind2)(flags & 0xff00);
        int objectId = this._ReadObjectId(flags);
        int index = 0;
        object obj = null;

        switch (objectType)
        {
            case ObjectKind2.Pen:
                obj = this._ReadPen(data, ref index);
                break;
            case ObjectKind2.Path:
                obj = this._ReadPath(data, ref index);
                break;
            case ObjectKind2.Brush:
                obj = this._ReadBrush(data, ref index);
                break;
            case ObjectKind2.Image:
                obj = this._ReadImage(data, ref index);
                break;
            case ObjectKind2.Region:
                obj = this._ReadRegion(data, ref index);
                break;
            case ObjectKind2.Font:
                obj = this._ReadFont(data, ref index);
                break;
            case ObjectKind2.StringFormat:
                obj = this._ReadStringFormat(data, ref index);
                break;
        }

        // A kind that matches none of the cases, or a reader that returns null (such as a null
        // image), leaves the slot as it was.
        if(obj != null)
        {
            this._GetCache().SetSlot(objectId, obj);
        }
    }


    /// <summary>
    /// Shifts the current clip by two float offsets read in X, Y order.
    /// </summary>
    private void _WriteOffsetClip(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        int size = FloatSize;

        float dx = this.ReadValue(data, index, size);
        index += size;
        float dy = this.ReadValue(data, index, size);

        this.GetSource().TranslateClip(dx, dy);
    }

    /// <summary>
    /// The payload is not read; only the null check runs before the surface's ResetClip.
    /// </summary>
    private void _WriteResetClip(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        this.GetSource().ResetClip();
    }

    private void _WriteResetWorldTransform(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        this.GetSource().ResetTransform();
    }

    /// <summary>
    /// Restores the state that Save kept under the id in the first Int32; a slot holding something
    /// else passes null to Restore.
    /// </summary>
    private void _WriteRestore(byte[] data)
    {
        Drawing2D.GraphicsState state = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = BitConverter.ToInt32(data, 0);
        state = this._GetCache().GetSecondarySlot(index) as Drawing2D.GraphicsState;

        this.GetSource().Restore(state);
    }

    /// <summary>
    /// The payload is one float angle, and flags bit 8192 picks Append order, otherwise Prepend.
    /// </summary>
    private void _WriteRotateWorldTransform(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        int size = FloatSize;
        float angle = this.ReadValue(data, index, size);
        Drawing2D.MatrixOrder order = this._GetMatrixOrder(flags);

        this.GetSource().RotateTransform(angle, order);
    }

    /// <summary>
    /// Saves the surface state and keeps the handle under the id given in the payload for a later
    /// Restore record.
    /// </summary>
    private void _WriteSave(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = BitConverter.ToInt32(data, 0);
        this._GetCache().SetSecondarySlot(index, this.GetSource().Save());
    }

    /// <summary>
    /// Two float scale factors in X, Y order; flags bit 8192 picks Append order, otherwise Prepend.
    /// </summary>
    private void _WriteScaleWorldTransform(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        int size = FloatSize;

        float sx = this.ReadValue(data, index, size);
        index += size;
        float sy = this.ReadValue(data, index, size);
        index += size;
        Drawing2D.MatrixOrder order = this._GetMatrixOrder(flags);

        this.GetSource().ScaleTransform(sx, sy, order);
    }

    private void _WriteSetAntiAliasMode(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
    }

    /// <summary>
    /// The combine mode sits in bits 8–15 and the path id in bits 0–7: flags 0x0205 means
    /// CombineMode value 2 (Union) with the path in slot 5.
    /// </summary>
    private void _WriteSetClipPath(byte[] data, int flags)
    {
        Drawing2D.GraphicsPath path = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Drawing2D.CombineMode combineMode = this._GetCombineMode(flags);
        path = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Drawing2D.GraphicsPath;

        if (path != null)
        {
            this.GetSource().SetClip(path, combineMode);
        }
    }

    /// <summary>
    /// The clip rectangle is always float-width here, whatever the size bit says.
    /// </summary>
    private void _WriteSetClipRect(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        int size = FloatSize;
        RectangleF rect = this._ReadRectangleF(data, ref index, size);
        Drawing2D.CombineMode combineMode = this._GetCombineMode(flags);

        this.GetSource().SetClip(rect, combineMode);
    }

    /// <summary>
    /// Same flag split as SetClipPath, but the slot has to hold a Region.
    /// </summary>
    private void _WriteSetClipRegion(byte[] data, int flags)
    {
        Region region = null;

        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Drawing2D.CombineMode combineMode = this._GetCombineMode(flags);
        region = this._GetCache().GetSlot(this._ReadObjectId(flags)) as Region;

        if (region != null)
        {
            this.GetSource().SetClip(region, combineMode);
        }
    }

    private void _WriteSetCompositingMode(byte[] data, int flags)
    {

    }

    private void _WriteSetCompositingQuality(byte[] data, int flags)
    {

    }

    private void _WriteSetInterpolationMode(byte[] data, int flags)
    {

    }

    /// <summary>
    /// The whole flags value is the page unit, and the first four payload bytes are the page scale
    /// as a float.
    /// </summary>
    private void _WriteSetPageTransform(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        GraphicsUnit unit = (GraphicsUnit)flags;
        float scale = System.BitConverter.ToSingle(data, 0);

        this.GetSource().SetPageUnit(unit);
        this.GetSource().SetPageScale(scale);
    }

    private void _WriteSetPixelOffsetMode(byte[] data, int flags)
    {
        
    }

    /// <summary>
    /// Two Int32 values, X then Y, form the rendering origin point.
    /// </summary>
    private void _WriteSetRenderingOrigin(byte[] data)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        int size = IntSize;
        int x = BitConverter.ToInt32(data, index);
        index += size;
        int y = BitConverter.ToInt32(data, index);

        Point point = new Point(x, y);
        this.GetSource().SetRenderingOrigin(point);
    }


    private void _WriteSetTextContrast(int flags)
    {

    }

    private void _WriteSetTextRenderingHint(int flags)
    {

    }

    /// <summary>
    /// Replaces the world transform with six float elements read in Matrix constructor order.
    /// </summary>
    private void _WriteSetWorldTransform(byte[] data)
    {
        int index = 0;
        int size = FloatSize;

        Matrix transform = this._ReadMatrix(data, ref index, size);
        this.GetSource().SetTransform(transform);
    }

    /// <summary>
    /// Two float offsets; flags bit 8192 picks Append order, otherwise Prepend.
    /// </summary>
    private void _WriteTranslateWorldTransform(byte[] data, int flags)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int index = 0;
        int size = FloatSize;

        float dx = this.ReadValue(data, index, size);
        index += size;
        float dy = this.ReadValue(data, index, size);
        index += size;
        Drawing2D.MatrixOrder order = this._GetMatrixOrder(flags);

        this.GetSource().TranslateTransform(dx, dy, order);
    }


    /// <summary>
    /// Builds a Pen from an Object payload: skips two leading Int32 fields, reads a bit mask of
    /// optional fields, skips one more Int32 and reads the width. The optional fields follow in
    /// ascending bit order, so each block has to be read in that order for the next to line up. The
    /// pen's brush comes last.
    /// </summary>
    private Pen _ReadPen(byte[] data, ref int index)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Pen pen = null;

        index += IntSize;
        index += IntSize; //Version
        int type = BitConverter.ToInt32(data, index);
        index += IntSize;
        index += IntSize;
        float width = this.ReadValue(data, index, FloatSize);
        index += FloatSize;

        // Color.Empty is only a starting value; setting Brush at the end gives the pen its real
        // fill.
        pen = new Pen(Color.Empty, width);

        // Example: a mask of 0x22 (bits 2 and 32) reads a start-cap Int32 and then a dash-style
        // Int32, and no other optional block.
        if ((type & 1) != 0)
        {
            Matrix matrix = this._ReadMatrix(data, ref index, FloatSize);
            pen.Transform = matrix;
        }
        if ((type & 2) != 0)
        {
            int lineCap = BitConverter.ToInt32(data, index);
            index += IntSize;
            pen.StartCap = (Drawing2D.LineCap)lineCap;
        }
        if ((type & 4) != 0)
        {
            int lineCap = BitConverter.ToInt32(data, index);
            index += IntSize;
            pen.EndCap = (Drawing2D.LineCap)lineCap;
        }
        if ((type & 8) != 0)
        {
            int lineJoin = BitConverter.ToInt32(data, index);
            index += IntSize;
            pen.LineJoin = (Drawing2D.LineJoin)lineJoin;
        }
        if ((type & 16) != 0)
        {
            float miterLimit = BitConverter.ToSingle(data, index);
            index += FloatSize;
            pen.MiterLimit = miterLimit;
        }
        if ((type & 32) != 0)
        {
            int dashStyle = BitConverter.ToInt32(data, index);
            index += IntSize;
            Drawing2D.DashStyle temp = (Drawing2D.DashStyle)dashStyle;
            pen.DashStyle = temp;
        }
        if ((type & 64) != 0)
        {
            Drawing2D.DashCap dashCap = (Drawing2D.DashCap)BitConverter.ToInt32(data, index);
            index += IntSize;
            pen.DashCap = dashCap;
        }
        if ((type & 128) != 0)
        {
            float dashOffset = BitConverter.ToSingle(data, index);
            index += FloatSize;
            pen.DashOffset = dashOffset;
        }
        if ((type & 256) != 0)
        {
            float[] dashPattern = this._ReadFloatArray(data, ref index, FloatSize);
            pen.DashPattern = dashPattern;
        }
        if ((type & 512) != 0)
        {
            Drawing2D.PenAlignment temp = (Drawing2D.PenAlignment)BitConverter.ToInt32(data, index);
            index += IntSize;
            pen.Alignment = temp;
        }
        if ((type & 1024) != 0)
        {
            float[] compoundArray = this._ReadFloatArray(data, ref index, FloatSize);
            pen.CompoundArray = compoundArray;
        }
        // Bits 2048 and 4096 each mark a length-prefixed block whose bytes are stepped over
        // without being applied.
        if ((type & 2048) != 0)
        {
            int size = BitConverter.ToInt32(data, index);
            index += IntSize;
            index += size;
        }
        if ((type & 4096) != 0)
        {
            int size = BitConverter.ToInt32(data, index);
            index += IntSize;
            index += size;
        }
        // The brush starts right after the last optional block that was present.
        Brush brush = this._ReadBrush(data, ref index);
        pen.Brush = brush;

        return pen;
    }


    /// <summary>
    /// Decodes an image object: after a skipped Int32 comes the image kind. Bitmaps with non-zero
    /// width, height and stride are built from raw pixels, while other bitmaps and metafiles are
    /// decoded from an encoded byte stream.
    /// </summary>
    [SecuritySafeCritical]
    private Image _ReadImage(byte[] data, ref int index)
    {
        if(data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        index += IntSize;
        int size = IntSize;
        Image image = null;

        int imageType = BitConverter.ToInt32(data, index);
        index += size;
        ImageKind type = (ImageKind)imageType;

        // A null image kind returns null, so _WriteObject stores nothing for it.
        if(type == ImageKind.NullImage)
        {
            return image;
        }

        bool readFromStreamFallback = true;
        int valueToRead = 0;

        if (type == ImageKind.Bitmap)
        {
            int width = BitConverter.ToInt32(data, index);
            index += size;
            int height = BitConverter.ToInt32(data, index);
            index += size;
            int strike = BitConverter.ToInt32(data, index);
            index += size;

            PixelFormat format = (PixelFormat)BitConverter.ToInt32(data, index);
            index += size;

            // A zero among width, height or stride means the remaining bytes are an encoded image
            // stream, not raw pixels.
            readFromStreamFallback = width == 0 || height == 0 || strike == 0;
            // One more Int32 after the pixel format is stepped over before the pixel data.
            index += size;

            if (!readFromStreamFallback)
            {
                // Minimum bytes per row: width 10 at 24 bits per pixel gives (240 + 7) / 8 = 30,
                // so the stride has to be at least 30; stride 32 with height 5 then needs 160
                // bytes left in data. long arithmetic keeps these products from overflowing int.
                long rowBytes = ((long)width * Image.GetPixelFormatSize(format) + 7) / 8;
                long required = (long)strike * height;

                if (width < 0 || height < 0 || strike < rowBytes || index < 0 || index > data.Length || required > data.Length - index)
                {
                    throw new ArgumentOutOfRangeException("data");
                }

                valueToRead = (int)required;

                byte[] imageData = new byte[valueToRead];
                Array.Copy(data, index, imageData, 0, valueToRead);

                // The pixels are copied row by row into a Bitmap of the given size and format that
                // owns its own pixel memory, so nothing is left to free.
                Bitmap bitmap = new Bitmap(width, height, format);
                BitmapData bits = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, format);
                try
                {
                    for (int row = 0; row < height; row++)
                    {
                        Marshal.Copy(imageData, row * strike, bits.Scan0 + row * bits.Stride, (int)rowBytes);
                    }
                }
                finally
                {
                    bitmap.UnlockBits(bits);
                }
                image = bitmap;
            }
            else
            {
                // In the bitmap fallback, everything left in the payload is handed to the stream
                // decoder.
                valueToRead = data.Length - index;
            }
        }
        else if(type == ImageKind.Metafile)
        {
            // Metafiles carry one more Int32 before the byte count, and that count bounds the
            // stream.
            index += size;
            valueToRead = BitConverter.ToInt32(data, index);
            index += size;
        }

        // Every case that did not build a Bitmap from raw pixels decodes valueToRead bytes
        // starting at index through Image.FromStream.
        if (readFromStreamFallback)
        {
            image = Image.FromStream(new System.IO.MemoryStream(data, index, valueToRead));
        }

        return image;
    }

    /// <summary>
    /// Decodes a path: after a skipped Int32, reads the point count and the path flags, then the
    /// points at the width the path flags choose and one type byte per point. The type bytes are
    /// padded to a four-byte boundary so that the index ends aligned for whatever follows.
    /// </summary>
    private Drawing2D.GraphicsPath _ReadPath(byte[] data, ref int index)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        index += IntSize;

        Drawing2D.GraphicsPath path = null;
        int size = FloatSize;
        int pointCount = BitConverter.ToInt32(data, index);
        index += IntSize;
        int pathFlags = BitConverter.ToInt32(data, index);
        index += IntSize;
        // Path flags use the same 8192 bit as record flags: set means Winding, clear means
        // Alternate.
        Drawing2D.FillMode fillMode = this._GetFillMode(pathFlags);

        if (pointCount > 0)
        {
            size = this._GetSize(pathFlags);
            PointF[] points = this._ReadPointFs(data, ref index, pointCount, size);
            byte[] types = new byte[pointCount];
            Array.Copy(data, index, types, 0, pointCount);
            path = new Drawing2D.GraphicsPath(points, types);
            index += pointCount;
            // Padding example: 5 points leave 5 % 4 = 1, so 3 bytes are skipped; 8 points need no
            // padding.
            int valueAddition = pointCount % 4;

            if (valueAddition > 0)
            {
                index += (4 - valueAddition);
            }
        }
        else
        {
            // A zero or negative count yields an empty path, and no point or type bytes are
            // consumed.
            path = new Drawing2D.GraphicsPath();
        }

        path.FillMode = fillMode;
        return path;
    }

    /// <summary>
    /// Decodes a region: after a skipped Int32 comes a value that, halved, gives the number of
    /// combine modes. The modes follow, then the first region node, then one node per mode, and
    /// each node is combined into the running result.
    /// </summary>
    private Region _ReadRegion(byte[] data, ref int index)
    {
        if(data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Region region = null;
        index += IntSize;
        int size = IntSize;
        int length = BitConverter.ToInt32(data, index);
        index += size;
        // Example: a stored value of 4 gives 2 modes, and a value of 0 gives none, so only the
        // first node is read.
        length /= 2;
        this._EnsureAvailable(data, index, length, size);
        Drawing2D.CombineMode[] modes = new Drawing2D.CombineMode[length];

        for (int i = 0; i < length; i++)
        {
            int combineMode = BitConverter.ToInt32(data, index);
            index += size;

            Drawing2D.CombineMode mode = (Drawing2D.CombineMode)combineMode;

            // The modes are stored back to front: with two modes read as A then B, modes[0] is B
            // and modes[1] is A, so B combines the second node and A the third.
            modes[modes.Length - 1 - i] = mode;
        }

        region = this._ReadInitialRegion(data, ref index, size);

        // Combining stops early when the payload runs out, and the modes not yet reached are not
        // applied.
        if (index < data.Length && modes.Length > 0)
        {
            for (int i = 0; i < modes.Length; i++)
            {
                if (index >= data.Length)
                {
                    break;
                }

                Drawing2D.CombineMode mode = modes[i];
                Region r = this._ReadInitialRegion(data, ref index, size);

                region = this._CombineRegion(region, r, mode);
            }
        }

        return region;
    }


    /// <summary>
    /// Decodes a font from, in order: a skipped Int32, the em size as a float, the GraphicsUnit,
    /// the FontStyle bits, another skipped Int32, the family name's character count and the UTF-16
    /// family name.
    /// </summary>
    private Font _ReadFont(byte[] data, ref int index)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        index += IntSize;
        int size = FloatSize;
        Font font;
        float emSize = this.ReadValue(data, index, size);
        index += size;
        int attributes;
        int length;

        int g = BitConverter.ToInt32(data, index);
        index += IntSize;
        GraphicsUnit test = (GraphicsUnit)g;

        int fontStyle = BitConverter.ToInt32(data, index);
        index += IntSize;
        FontStyle style = (FontStyle)fontStyle;

        index += IntSize;
        length = BitConverter.ToInt32(data, index);
        index += IntSize;

        // Doubling the character count gives the byte count, so a 5-character name takes 10 bytes.
        attributes = length << 1;
        char[] chars = Encoding.Unicode.GetChars(data, index, attributes);
        index += attributes;
        font = new Font(new string(chars), emSize, style, test);

        return font;
    }

    /// <summary>
    /// Decodes a string format field by field in a fixed order: flags, alignment, line alignment,
    /// digit substitution, tab offset, hotkey prefix, a skipped 12-byte block and trimming,
    /// followed by the counts and contents of the tab stops and the measurable ranges.
    /// </summary>
    private StringFormat _ReadStringFormat(byte[] data, ref int index)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        index += IntSize;
        int size = IntSize;
        int attributes = BitConverter.ToInt32(data, index);
        index += size;
        StringFormat format = new StringFormat((StringFormatFlags)attributes);
        index += size;
        int alignment = BitConverter.ToInt32(data, index);
        index += size;
        format.Alignment = (StringAlignment)alignment;
        int lineAlignment = BitConverter.ToInt32(data, index);
        index += size;
        format.LineAlignment = (StringAlignment)lineAlignment;
        int digitSubstitute = BitConverter.ToInt32(data, index);
        index += size;
        StringDigitSubstitute digitType = (StringDigitSubstitute)digitSubstitute;
        // Only the low 16 bits of this Int32 are used, as the language value passed to
        // SetDigitSubstitution.
        int substitution = (BitConverter.ToInt32(data, index) & 0xffff);
        index += size;
        format.SetDigitSubstitution(substitution, digitType);

        float tabOffset = BitConverter.ToSingle(data, index);
        index += FloatSize;
        int hotKeyIndex = BitConverter.ToInt32(data, index);
        index += size;

        System.Drawing.Text.HotkeyPrefix hotKeyPrefix = (System.Drawing.Text.HotkeyPrefix)hotKeyIndex;
        format.HotkeyPrefix = hotKeyPrefix;
        // The twelve bytes between the hotkey prefix and the trimming value are stepped over.
        index += 12;
        int stringTrimming = BitConverter.ToInt32(data, index);
        index += size;
        StringTrimming trimming = (StringTrimming)stringTrimming;
        format.Trimming = trimming;

        int tabCount = BitConverter.ToInt32(data, index);
        index += size;
        int measureCount = BitConverter.ToInt32(data, index);
        index += size;

        // Tab stops are read before ranges because they come first in the payload, and each count
        // is checked against the remaining bytes before its array is created.
        if (tabCount > 0)
        {
            this._EnsureAvailable(data, index, tabCount, FloatSize);
            float[] tabs = new float[tabCount];

            for (int i = 0; i < tabCount; i++)
            {
                tabs[i] = BitConverter.ToSingle(data, index);
                index += FloatSize;
            }

            format.SetTabStops(tabOffset, tabs);
        }

        if (measureCount > 0)
        {
            size = IntSize;
            this._EnsureAvailable(data, index, measureCount, size * 2);
            CharacterRange[] ranges = new CharacterRange[measureCount];

            for (int i = 0; i < measureCount; i++)
            {
                int first = BitConverter.ToInt32(data, index);
                index += size;
                int last = BitConverter.ToInt32(data, index);
                index += size;
                // Ranges are stored as first and last positions and turned into a start and a
                // length: first 2 and last 7 give CharacterRange(2, 5).
                ranges[i] = new CharacterRange(first, last - first);
            }

            format.SetMeasurableCharacterRanges(ranges);
        }

        return format;
    }

    /// <summary>
    /// Decodes a brush object: skips an Int32, reads the kind and hands the rest to the matching
    /// reader; an unrecognised kind returns null.
    /// </summary>
    private Brush _ReadBrush(byte[] data, ref int index)
    {
        index += IntSize;
        int brushType = BitConverter.ToInt32(data, index);
        index += IntSize;

        BrushKind type = (BrushKind)brushType;
        Brush brush = null;

        switch (type)
        {
            case BrushKind.SolidBrush:
                brush = new SolidBrush(this._ReadColor(data, ref index));
                break;
            case BrushKind.TextureBrush:
                brush = this._ReadTextureBrush(data, ref index);
                break;
            case BrushKind.HatchBrush:
                brush = this._ReadHatchBrush(data, ref index);
                break;
            case BrushKind.LienarGradientBrush:
                brush = this._ReadLinearGradientBrush(data, ref index);
                break;
            case BrushKind.PathGradientBrush:
                brush = this._ReadPathGradiantBrush(data, ref index);
                break;
        }

        return brush;
    }


    /// <summary>
    /// A hatch-style Int32 is followed by the foreground and background colours, each in blue,
    /// green, red, alpha byte order.
    /// </summary>
    private Brush _ReadHatchBrush(byte[] data, ref int index)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int hatchStyle = BitConverter.ToInt32(data, index);
        index += IntSize;
        Color lhsColor = this._ReadColor(data, ref index);
        Color rhsColor = this._ReadColor(data, ref index);

        return new Drawing2D.HatchBrush((Drawing2D.HatchStyle)hatchStyle, lhsColor, rhsColor);
    }


    /// <summary>
    /// Reads the option flags, the wrap mode, a float rectangle and four colours, and builds the
    /// brush from the first two colours at angle 0. The optional parts follow in a fixed order: a
    /// matrix when bit 2 is set, a blend when bit 8 is set, a colour blend when bit 4 is set. Bit
    /// 128 turns gamma correction on.
    /// </summary>
    private Brush _ReadLinearGradientBrush(byte[] data, ref int index)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Drawing2D.LinearGradientBrush lgb = null;

        BrushFlags flags;
        int dataType = 4;
        int size = IntSize;
        flags = this._ReadBrushDataFlags(data, ref index);
        Drawing2D.WrapMode wrapMode = this._ReadWrapMode(data, ref index);
        size = FloatSize;
        RectangleF rect = this._ReadRectangleF(data, ref index, size);


        // All four colours are read so that the index moves past them, although only temp[0] and
        // temp[1] reach the brush.
        Color[] temp = new Color[dataType];
        Color tempColor;
        for (int i = 0; i < dataType; i++)
        {
            tempColor = this._ReadColor(data, ref index);
            temp[i] = tempColor;
        }

        lgb = new Drawing2D.LinearGradientBrush(rect, temp[0], temp[1], 0f);
        lgb.WrapMode = wrapMode;

        if (((int)flags & 2) > 0)
        {
            Matrix m = this._ReadMatrix(data, ref index, size);
            lgb.Transform = m;
        }
        if (((int)flags & 8) > 0)
        {
            float[] positions;
            float[] factors;

            // _ReadBlends returns the advanced index instead of taking it by ref, so its result is
            // assigned back.
            index = this._ReadBlends(data, index, FloatSize, out positions, out factors);

            Drawing2D.Blend blend = new Drawing2D.Blend(positions.Length);
            blend.Positions = positions;
            blend.Factors = factors;
            lgb.Blend = blend;
        }
        // The colour blend is read only while bytes remain in the payload.
        if (((int)flags & 4) > 0 && index < data.Length)
        {
            Drawing2D.ColorBlend colorBlend = this._ReadColorBlends(data, ref index, FloatSize);
            lgb.InterpolationColors = colorBlend;
        }

        lgb.GammaCorrection = ((int)flags & 128) > 0;

        return lgb;
    }

    /// <summary>
    /// Reads the flags, the wrap mode, the centre colour and point, a count of surround colours
    /// with the colours, a skipped Int32, and a boundary path whose points shape the brush. When
    /// their BrushFlags bits are set, a transform, a blend, a colour blend and focus scales follow
    /// in that order.
    /// </summary>
    private Brush _ReadPathGradiantBrush(byte[] data, ref int index)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Drawing2D.PathGradientBrush pgb = null;
        BrushFlags flags = this._ReadBrushDataFlags(data, ref index);
        int u = 0;

        Drawing2D.WrapMode wrapMode = this._ReadWrapMode(data, ref index);
        Color centerColor = this._ReadColor(data, ref index);
        PointF centerPoint = this._ReadPointF(data, ref index, FloatSize);
        u = BitConverter.ToInt32(data, index);
        index += IntSize;

        // Four bytes per colour are checked before allocating; a count of 0 gives no surround
        // colours.
        this._EnsureAvailable(data, index, u, 4);
        Color[] colors = new Color[u];
        Color temp;

        for (int i = 0; i < u; i++)
        {
            temp = this._ReadColor(data, ref index);
            colors[i] = temp;
        }

        BitConverter.ToInt32(data, index);
        index += IntSize;

        // The path is decoded with _ReadPath only for its points; the brush is built from the
        // points and the wrap mode alone.
        PointF[] points = this._ReadPath(data, ref index).PathPoints;
        pgb = new Drawing2D.PathGradientBrush(points, wrapMode);
        pgb.CenterColor = centerColor;
        pgb.CenterPoint = centerPoint;
        pgb.SurroundColors = colors;

        if ((flags & BrushFlags.Matrix) != 0)
        {
            Matrix transform = this._ReadMatrix(data, ref index, FloatSize);
            pgb.Transform = transform;
        }
        if ((flags & BrushFlags.Blend) != 0)
        {
            float[] positions;
            float[] factors;

            index = this._ReadBlends(data, index, FloatSize, out positions, out factors);
            Drawing2D.Blend blend = new Drawing2D.Blend(positions.Length);
            blend.Positions = positions;
            blend.Factors = factors;
            pgb.Blend = blend;
        }
        if ((flags & BrushFlags.ColorBlend) != 0)
        {
            Drawing2D.ColorBlend colorBlend = this._ReadColorBlends(data, ref index, FloatSize);
            pgb.InterpolationColors = colorBlend;
        }
        // One Int32 before the focus-scale point is stepped over.
        if ((flags & BrushFlags.FocusScales) != 0)
        {
            index += IntSize;
            PointF focusScales = this._ReadPointF(data, ref index, FloatSize);
            pgb.FocusScales = focusScales;
        }

        return pgb;
    }

    /// <summary>
    /// Reads the option flags (bit 2 means a matrix is present), the wrap mode, the optional matrix
    /// and then the image object. The matrix comes before the image in the payload, so it is read
    /// first and applied only once the TextureBrush exists.
    /// </summary>
    private Brush _ReadTextureBrush(byte[] data, ref int index)
    {
        int optionFlags = BitConverter.ToInt32(data, index);
        index += IntSize;
        bool hasMatrix = (optionFlags & 2) != 0;
        Drawing2D.WrapMode wrapMode = this._ReadWrapMode(data, ref index);

        Drawing2D.Matrix matrix = null;

        if (hasMatrix)
        {
            matrix = this._ReadMatrix(data, ref index, FloatSize);
        }

        TextureBrush texture = new TextureBrush(this._ReadImage(data, ref index), wrapMode);

        if (hasMatrix)
        {
            texture.Transform = matrix;
        }

        return texture;
    }


    /// <summary>
    /// Reads one Int32 as a WrapMode and moves index past it by IntSize.
    /// </summary>
    private Drawing2D.WrapMode _ReadWrapMode(byte[] data, ref int index)
    {
        int wrapMode = BitConverter.ToInt32(data, index);
        index += IntSize;
        return (Drawing2D.WrapMode)wrapMode;
    }

    /// <summary>
    /// Reads one Int32 as BrushFlags and moves index past it by IntSize.
    /// </summary>
    private BrushFlags _ReadBrushDataFlags(byte[] data, ref int index)
    {
        int flags = BitConverter.ToInt32(data, index);
        index += IntSize;
        return (BrushFlags)flags;
    }

    #region EmfPlus Parser

    /// <summary>
    /// Reads the brush field inside a drawing record. When bit 32768 of the record flags is set,
    /// the payload holds a colour and a shared SolidBrush is set to it; otherwise it holds a brush
    /// id that GetBrush resolves from the cache.
    /// </summary>
    private Brush _ReadBrush(byte[] data, ref int index, int flags)
    {
        Brush brush;

        if (this._IsSolidColor(flags))
        {
            Color color = this._ReadColor(data, ref index);

            if (this._solidBrush == null)
            {
                this._solidBrush = new SolidBrush(color);
            }
            else
            {
                this._solidBrush.Color = color;
            }

            brush = this._solidBrush;
        }
        else
        {
            int brushId = BitConverter.ToInt32(data, index);
            index += IntSize;
            brush = this._GetCache().GetBrush(brushId);
        }

        return brush;
    }


    /// <summary>
    /// The object id is the low 8 bits of flags, so ids run from 0 to 255; flags 0x8203, for
    /// example, gives id 3.
    /// </summary>
    private int _ReadObjectId(int flags)
    {
        int value = flags;
        return (value & 255);
    }


    /// <summary>
    /// Bit 32768 (0x8000) set means the record carries an inline colour instead of a brush id.
    /// </summary>
    private bool _IsSolidColor(int flags)
    {
        int value = flags;
        return (value & 32768) > 0;
    }

    /// <summary>
    /// Bit 8192 (0x2000) set selects Winding, and clear selects Alternate; the same test is used
    /// for record flags and for path flags.
    /// </summary>
    private Drawing2D.FillMode _GetFillMode(int flags)
    {
        if ((flags & 8192) != 0)
        {
            return Drawing2D.FillMode.Winding;
        }
        else
        {
            return Drawing2D.FillMode.Alternate;
        }
    }

    /// <summary>
    /// Bits 8–15 are shifted down into a CombineMode: flags 0x0405 gives 4, which is
    /// CombineMode.Exclude.
    /// </summary>
    private Drawing2D.CombineMode _GetCombineMode(int flags)
    {
        int value = (flags >> 8) & 255;
        return (Drawing2D.CombineMode)value;
    }

    /// <summary>
    /// Applies right to left in place and returns left, except for Replace, which returns a clone
    /// of right instead. A null argument on either side throws, and a mode outside the listed cases
    /// returns left unchanged.
    /// </summary>
    private Region _CombineRegion(Region left, Region right, Drawing2D.CombineMode mode)
    {
        if (left == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        if (right == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        switch (mode)
        {
            case Drawing2D.CombineMode.Complement:
                left.Complement(right);
                break;
            case Drawing2D.CombineMode.Exclude:
                left.Exclude(right);
                break;
            case Drawing2D.CombineMode.Intersect:
                left.Intersect(right);
                break;
            case Drawing2D.CombineMode.Replace:
                left = right.Clone();
                break;
            case Drawing2D.CombineMode.Union:
                left.Union(right);
                break;
            case Drawing2D.CombineMode.Xor:
                left.Xor(right);
                break;
        }

        return left;
    }


    /// <summary>
    /// Bit 8192 set picks Append and clear picks Prepend; the multiply, rotate, scale and translate
    /// records all use this test.
    /// </summary>
    private Drawing2D.MatrixOrder _GetMatrixOrder(int flags)
    {
        int value = flags;

        if ((value & 8192) != 0)
        {
            return Drawing2D.MatrixOrder.Append;
        }
        else
        {
            return Drawing2D.MatrixOrder.Prepend;
        }
    }

    /// <summary>
    /// Steps over the Int32 ahead of the path data in a region node, then decodes the path with
    /// _ReadPath.
    /// </summary>
    private Drawing2D.GraphicsPath _ReadRegionPath(byte[] data, ref int index, int size)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        BitConverter.ToInt32(data, index);
        index += IntSize;
        return this._ReadPath(data, ref index);
    }

    /// <summary>
    /// Reads one region node: a type Int32 followed by a rectangle at the given width, a path, or
    /// nothing for the empty and infinite kinds. An unrecognised type returns null, which makes
    /// _CombineRegion throw when that node is combined.
    /// </summary>
    private Region _ReadInitialRegion(byte[] data, ref int index, int size)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        Region region = null;
        int value;
        RegionKind type;

        value = BitConverter.ToInt32(data, index);
        index += IntSize;
        type = (RegionKind)value;

        switch (type)
        {
            case RegionKind.Rectangle:
                region = new Region(this._ReadRectangleF(data, ref index, size));
                break;
            case RegionKind.GraphpicsPath:
                Drawing2D.GraphicsPath path = this._ReadRegionPath(data, ref index, size);

                if (path == null) { break; }

                region = new Region(path);
                break;
            case RegionKind.Empty:
                region = new Region(RectangleF.Empty);
                region.MakeEmpty();
                break;
            case RegionKind.Infinity:
                region = new Region();
                region.MakeInfinite();
                break;
        }

        return region;
    }

    /// <summary>
    /// Bit 16384 (0x4000) set means coordinates are stored at ShortSize, otherwise at FloatSize;
    /// every point and rectangle read after a call to this method uses the width it returns.
    /// </summary>
    private int _GetSize(int flags)
    {
        int value = flags;
        return (value & 16384) != 0 ? ShortSize : FloatSize;
    }

    #endregion

    #region EMFPlus Parser Individual Part

    /// <summary>
    /// Reads an Int32 count and then that many values at the given width, after checking that the
    /// payload is long enough.
    /// </summary>
    private float[] _ReadFloatArray(byte[] data, ref int index, int size)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        int length = BitConverter.ToInt32(data, index);
        index += IntSize;
        this._EnsureAvailable(data, index, length, size);
        float[] values = new float[length];

        for (int i = 0; i < length; i++)
        {
            float d = this.ReadValue(data, index, size);
            index += size;
            values[i] = d;
        }

        return values;
    }

    /// <summary>
    /// Reads a count, then all the positions, then all the factors, as two separate runs: a count
    /// of 3 reads three positions and then three factors. Returns the index just past the last
    /// factor.
    /// </summary>
    private int _ReadBlends(byte[] data, int index, int size, out float[] positions, out float[] factors)
    {
        int count = BitConverter.ToInt32(data, index);
        index += IntSize;
        this._EnsureAvailable(data, index, count, FloatSize * 2);
        positions = new float[count];
        factors = new float[count];

        for (int i = 0; i < count; i++)
        {
            positions[i] = this.ReadValue(data, index, FloatSize);
            index += FloatSize;
        }

        for (int i = 0; i < count; i++)
        {
            factors[i] = this.ReadValue(data, index, FloatSize);
            index += FloatSize;
        }

        return index;
    }

    /// <summary>
    /// Reads a count, then that many positions, then that many four-byte colours; the availability
    /// check uses size + 4 bytes per entry to cover one position and one colour.
    /// </summary>
    private Drawing2D.ColorBlend _ReadColorBlends(byte[] data, ref int index, int size)
    {
        int count = BitConverter.ToInt32(data, index);
        index += IntSize;
        this._EnsureAvailable(data, index, count, size + 4);
        float[] positions = new float[count];

        for (int i = 0; i < count; i++)
        {
            float temp = this.ReadValue(data, index, size);
            index += size;
            positions[i] = temp;
        }

        Color[] colors = new Color[count];

        for (int i = 0; i < count; i++)
        {
            Color value = this._ReadColor(data, ref index);
            colors[i] = value;
        }

        return new Drawing2D.ColorBlend(count) { Positions = positions, Colors = colors };
    }

    /// <summary>
    /// Checks that count points of two coordinates each fit in the payload before allocating, then
    /// reads them in order.
    /// </summary>
    private PointF[] _ReadPointFs(byte[] data, ref int index, int count, int size)
    {
        this._EnsureAvailable(data, index, count, size * 2);
        PointF[] points = new PointF[count];

        for (int i = 0; i < count; i++)
        {
            points[i] = this._ReadPointF(data, ref index, size);
        }

        return points;
    }

    /// <summary>
    /// Throws ArgumentOutOfRangeException unless count elements of elementSize bytes fit between
    /// index and the end of data. The product is computed as long so that a large count cannot wrap
    /// around. Example: data of 24 bytes, index 4, count 3 and elementSize 8 need 24 bytes, but
    /// only 20 remain, so it throws.
    /// </summary>
    private void _EnsureAvailable(byte[] data, int index, int count, int elementSize)
    {
        if (data == null || count < 0 || index < 0 || index > data.Length || (long)count * elementSize > data.Length - index)
        {
            throw new ArgumentOutOfRangeException("count");
        }
    }

    /// <summary>
    /// Reads X and then Y, each through ReadValue at the given width, and advances index by that
    /// width after each.
    /// </summary>
    private PointF _ReadPointF(byte[] data, ref int index, int size)
    {
        float x = this.ReadValue(data, index, size);
        index += size;
        float y = this.ReadValue(data, index, size);
        index += size;

        return new PointF(x, y);
    }

    /// <summary>
    /// Reads X, Y, width and height in that order at the given width.
    /// </summary>
    private RectangleF _ReadRectangleF(byte[] data, ref int index, int size)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        float x = this.ReadValue(data, index, size);
        index += size;
        float y = this.ReadValue(data, index, size);
        index += size;
        float w = this.ReadValue(data, index, size);
        index += size;
        float h = this.ReadValue(data, index, size);
        index += size;

        return new RectangleF(x, y, w, h);
    }

    /// <summary>
    /// Integer rectangle of four Int32 values, used by the EmfHeader record.
    /// </summary>
    private Rectangle _ReadRectangle(byte[] data, ref int index)
    {
        int size = IntSize;
        int x = BitConverter.ToInt32(data, index);
        index += size;
        int y = BitConverter.ToInt32(data, index);
        index += size;
        int w = BitConverter.ToInt32(data, index);
        index += size;
        int h = BitConverter.ToInt32(data, index);
        index += size;

        return new Rectangle(x, y, w, h);
    }

    /// <summary>
    /// Returns the Int32 at index without moving index.
    /// </summary>
    private int _ReadInt32(byte[] data, ref int index)
    {
        int value = BitConverter.ToInt32(data, index);
        return value;
    }

    /// <summary>
    /// Bytes are stored blue, green, red, alpha: the bytes 10 20 30 FF (hex) become alpha 255, red
    /// 0x30, green 0x20, blue 0x10.
    /// </summary>
    private Color _ReadColor(byte[] data, ref int index)
    {
        if(data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        byte blue = data[index++];
        byte green = data[index++];
        byte red = data[index++];
        byte alpha = data[index++];


        return Color.FromArgb(alpha, red, green, blue);
    }

    /// <summary>
    /// Reads six values in the order Matrix's constructor takes them: m11, m12, m21, m22, dx, dy.
    /// </summary>
    private Matrix _ReadMatrix(byte[] data, ref int index, int size)
    {
        if (data == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        float[] elements = new float[6];

        for (int i = 0; i < elements.Length; i++)
        {
            float value = this.ReadValue(data, index, size);
            index += size;
            elements[i] = value;
        }

        return new Matrix(elements[0], elements[1], elements[2], elements[3], elements[4], elements[5]);
    }


    #endregion

}
