/*
 * Replays EMF+ metafile records onto a drawing target obtained from GetSource(), decoding each
 * record's bytes by hand. EnumerateRecord is the per-record callback. It copies the payload, lets
 * HandleGdiRecords pass GDI records through after a GetDC record, and dispatches by record type to
 * a handler. Object records build pens, brushes, paths, images, fonts, string formats and regions
 * into a resource cache keyed by the low byte of the flags, and drawing records later fetch them
 * by that id. Save and container records park states under a stack index for Restore and
 * EndContainer. Fields carry state between records: the last custom cap, the world-transform
 * rotation and one shared inline-color brush.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

/// <summary>
/// Playback renderer whose enumeration delegate is EnumerateRecord; GetSource(), PlayRecord and
/// ReadNumber come from EmfPlaybackRenderer, since this class does not define them.
/// </summary>
internal sealed class EmfPlusRenderer : EmfPlaybackRenderer
{
    private DpiConverter widthConverter;
    private DpiConverter heightConverter;
    /// <summary>
    /// Value returned by GetMetafileType and compared with EmfPlusDual in HandleGdiRecords; only
    /// the first constructor sets it, so the graphics-based constructor leaves the enum's default
    /// value.
    /// </summary>
    private MetafileType metafileType;
    /// <summary>
    /// True from a GetDC record until the first record outside the EmfMin..EmfMax range; while set,
    /// HandleGdiRecords plays each record directly.
    /// </summary>
    private bool playingGdiRecords;
    /// <summary>
    /// Outline of the custom cap parsed by the most recent ReadPen, which clears it first; it
    /// belongs to the last pen object defined, not necessarily the pen a drawing record uses.
    /// DrawCurve and DrawPath pass its points on.
    /// </summary>
    private GraphicsPath customCapPath;
    /// <summary>
    /// Set to true by a custom start cap and to false by a custom end cap; when one pen has both,
    /// the end cap is parsed second and its false wins.
    /// </summary>
    private bool customCapIsStart;
    /// <summary>
    /// Degrees derived by SetWorldTransform from each new matrix; Restore sets it back to zero, and
    /// DrawDriverString falls back to it when atff supplies no angle.
    /// </summary>
    private float rotationAngle;
    /// <summary>
    /// Latches to true once DrawDriverString draws with a nonzero rotationAngle; from then on
    /// SetWorldTransform still computes angles but applies no matrix. Nothing in this class resets
    /// it.
    /// </summary>
    private bool rotatedTextDrawn;
    /// <summary>
    /// Object table filled by ReadObject through SetSlot and by Save and container records through
    /// SetAltSlot; one instance lives as long as the renderer.
    /// </summary>
    private GraphicsResourceCache resources = new GraphicsResourceCache();
    /// <summary>
    /// Bit 8192 of a DrawLines record's flags, meaning the line run is drawn closed; GetFillMode
    /// tests the same bit to choose Winding.
    /// </summary>
    private int closedFlag = 8192;
    /// <summary>
    /// Single SolidBrush reused for every inline color read by ReadRecordBrush; FinishRecording
    /// disposes it and sets it to null.
    /// </summary>
    private SolidBrush colorBrush;

    /// <summary>
    /// Passes the size to the base and keeps the metafile type for GetMetafileType; the two
    /// converters get the width and the height separately.
    /// </summary>
    public EmfPlusRenderer(MetafileType metafileType, System.Drawing.SizeF size)
        : base(size)
    {
        this.metafileType = metafileType;
        widthConverter = new DpiConverter(size.Width);
        heightConverter = new DpiConverter(size.Height);
    }

    /// <summary>
    /// Builds the renderer around an existing recording graphics; metafileType is not assigned here
    /// and keeps its default value.
    /// </summary>
    public EmfPlusRenderer(EmfRecordingGraphics graphics, System.Drawing.SizeF size)
        : base(graphics)
    {
        widthConverter = new DpiConverter(size.Width);
        heightConverter = new DpiConverter(size.Height);
    }

    [SpecialName]
    public override MetafileType GetMetafileType()
    {
        return metafileType;
    }

    private GraphicsResourceCache GetResources()
    {
        return resources;
    }

    /// <summary>
    /// Gives the base a delegate bound to EnumerateRecord; Graphics.EnumerateMetafile calls such a
    /// delegate once per record, so all per-record work starts there.
    /// </summary>
    protected override Graphics.EnumerateMetafileProc CreateEnumerateProc()
    {
        return new Graphics.EnumerateMetafileProc(EnumerateRecord);
    }

    /// <summary>
    /// Handles one record and always returns true, so enumeration never stops early. Types not
    /// listed in the switch go to the base PlayRecord, and the record type is stored on the source
    /// after every record.
    /// </summary>
    private bool EnumerateRecord(EmfPlusRecordType recordType, int flags, int dataSize, IntPtr data, PlayRecordCallback callback)
    {
        // Managed copy of the payload; when the data pointer is zero the array stays dataSize zero
        // bytes. Every handler reads this copy rather than the pointer.
        byte[] recordData = new byte[dataSize];

        if (data != IntPtr.Zero)
            Marshal.Copy(data, recordData, 0, dataSize);

        // GDI passthrough runs before dispatch and for every record, so a record played there
        // still goes on to the switch below.
        HandleGdiRecords(recordType, flags, dataSize, data, callback);

        // Any exception from a handler, including the one thrown in the default branch, is caught
        // and dropped, so a failing record never ends enumeration.
        try
        {
            switch (recordType)
            {
                case EmfPlusRecordType.Header:
                    ProcessHeader(recordData, flags);
                    break;

                case EmfPlusRecordType.EmfHeader:
                    ProcessEmfHeader(recordData);
                    break;

                // Both end markers release the source's resources and the cached color brush.
                case EmfPlusRecordType.EmfEof:
                case EmfPlusRecordType.EndOfFile:
                    FinishRecording();
                    break;

                case EmfPlusRecordType.BeginContainer:
                    BeginContainer(recordData, flags);
                    break;

                case EmfPlusRecordType.BeginContainerNoParams:
                    BeginContainerNoParams(recordData);
                    break;

                case EmfPlusRecordType.Clear:
                    Clear(recordData);
                    break;

                case EmfPlusRecordType.DrawArc:
                    DrawArc(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawBeziers:
                    DrawBeziers(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawClosedCurve:
                    DrawClosedCurve(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawCurve:
                    DrawCurve(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawEllipse:
                    DrawEllipse(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawImage:
                    DrawImage(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawImagePoints:
                    DrawImagePoints(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawLines:
                    DrawLines(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawPath:
                    DrawPath(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawPie:
                    DrawPie(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawRects:
                    DrawRects(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawString:
                    DrawString(recordData, flags);
                    break;

                case EmfPlusRecordType.FillClosedCurve:
                    FillClosedCurve(recordData, flags);
                    break;

                case EmfPlusRecordType.FillEllipse:
                    FillEllipse(recordData, flags);
                    break;

                case EmfPlusRecordType.FillPath:
                    FillPath(recordData, flags);
                    break;

                case EmfPlusRecordType.FillPie:
                    FillPie(recordData, flags);
                    break;

                case EmfPlusRecordType.FillPolygon:
                    FillPolygon(recordData, flags);
                    break;

                case EmfPlusRecordType.FillRects:
                    FillRects(recordData, flags);
                    break;

                case EmfPlusRecordType.FillRegion:
                    FillRegion(recordData, flags);
                    break;

                case EmfPlusRecordType.Object:
                    ReadObject(recordData, flags);
                    break;

                case EmfPlusRecordType.MultiplyWorldTransform:
                    MultiplyWorldTransform(recordData, flags);
                    break;

                case EmfPlusRecordType.OffsetClip:
                    OffsetClip(recordData);
                    break;

                case EmfPlusRecordType.ResetClip:
                    ResetClip(recordData);
                    break;

                case EmfPlusRecordType.ResetWorldTransform:
                    ResetWorldTransform(recordData);
                    break;

                case EmfPlusRecordType.Restore:
                    Restore(recordData);
                    break;

                case EmfPlusRecordType.RotateWorldTransform:
                    RotateWorldTransform(recordData, flags);
                    break;

                case EmfPlusRecordType.Save:
                    Save(recordData);
                    break;

                case EmfPlusRecordType.ScaleWorldTransform:
                    ScaleWorldTransform(recordData, flags);
                    break;

                case EmfPlusRecordType.SetAntiAliasMode:
                    SetAntiAliasMode(recordData, flags);
                    break;

                case EmfPlusRecordType.SetClipPath:
                    SetClipPath(recordData, flags);
                    break;

                case EmfPlusRecordType.SetClipRect:
                    SetClipRect(recordData, flags);
                    break;

                case EmfPlusRecordType.SetClipRegion:
                    SetClipRegion(recordData, flags);
                    break;

                case EmfPlusRecordType.SetCompositingMode:
                    SetCompositingMode(recordData, flags);
                    break;

                case EmfPlusRecordType.SetCompositingQuality:
                    SetCompositingQuality(recordData, flags);
                    break;

                case EmfPlusRecordType.SetInterpolationMode:
                    SetInterpolationMode(recordData, flags);
                    break;

                // The first page-transform record flips the source into its suspended state before
                // the transform is applied; later ones find it already suspended. SetPageTransform
                // runs in both paths, and its own IsSuspended test then chooses between PageScale
                // and ApplyScale.
                case EmfPlusRecordType.SetPageTransform:
                    if (!GetSource().IsSuspended())
                    {
                        GetSource().IsSuspended(true);
                        SetPageTransform(recordData, flags);
                        break;
                    }
                    SetPageTransform(recordData, flags);
                    break;

                case EmfPlusRecordType.SetPixelOffsetMode:
                    SetPixelOffsetMode(recordData, flags);
                    break;

                case EmfPlusRecordType.SetRenderingOrigin:
                    SetRenderingOrigin(recordData);
                    break;

                case EmfPlusRecordType.SetTextContrast:
                    SetTextContrast(flags);
                    break;

                case EmfPlusRecordType.SetTextRenderingHint:
                    SetTextRenderingHint(flags);
                    break;

                case EmfPlusRecordType.EndContainer:
                    EndContainer(recordData);
                    break;

                case EmfPlusRecordType.SetWorldTransform:
                    SetWorldTransform(recordData);
                    break;

                case EmfPlusRecordType.TranslateWorldTransform:
                    TranslateWorldTransform(recordData, flags);
                    break;

                case EmfPlusRecordType.DrawDriverString:
                    DrawDriverString(recordData, flags);
                    break;

                // Unhandled types set atna on the source and are played by the base; a false
                // result from PlayRecord throws, and the empty catch below swallows that
                // exception.
                default:
                    GetSource().atna = true;
                    if (!PlayRecord(recordType, flags, dataSize, data, callback))
                        throw new Exception(StringResolver.Decode(-75601639));
                    break;
            }
        }
        catch
        {
        }

        // Stored after every record, whether it was handled, played or failed.
        GetSource().atnc = recordType;
        return true;
    }

    /// <summary>
    /// Ignores both the payload and the flags; it only copies the base renderer's unit and scale
    /// onto the source, skipping a Display unit and a scale of exactly 1.
    /// </summary>
    private void ProcessHeader(byte[] data, int flags)
    {
        if (GetUnit() != GraphicsUnit.Display)
        {
            GetSource().PageUnit(GetUnit());
        }

        if (GetScaleFactor() != 1f)
            GetSource().PageScale(GetScaleFactor());
    }

    /// <summary>
    /// Derives the page transform from the header bounds and the recorder size, then starts
    /// recording on the source, so every later draw uses that transform.
    /// </summary>
    private void ProcessEmfHeader(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75601613));

        int offset = 0;
        int intSize = MetafileRenderer3.aceg;

        // The first integer rectangle is the bounds that drive the scale below; the second
        // rectangle and the ten integers after it are read only to advance the offset.
        Rectangle bounds = ReadRectangleInt(data, ref offset);

        ReadRectangleInt(data, ref offset);
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;
        BitConverter.ToInt32(data, offset);
        offset += intSize;

        // Saved before the adjustment below zeroes the location, so later steps still see the
        // original offset.
        PointF location = bounds.Location;

        // A nonzero origin adds one unit to each dimension and moves the bounds to the origin;
        // e.g. (10,20,100,50) becomes (0,0,101,51).
        if (location != PointF.Empty)
        {
            bounds.Width += 1;
            bounds.Height += 1;
            bounds.Location = Point.Empty;
        }

        // In dual mode, or when the bounds start at the origin, the target is the adjusted bounds
        // size itself, which makes both factors 1 for origin-based bounds; otherwise it is the
        // size returned by Recorder().aonl().
        SizeF targetSize = GetSource().IsDualMode() || location == PointF.Empty ? bounds.Size : GetSource().Recorder().aonl();

        // isTransformEnabled is true only when the adjusted bounds exceed the recorder size in
        // both width and height.
        if (bounds.Size.Width > GetSource().Recorder().aonl().Width && bounds.Size.Height > GetSource().Recorder().aonl().Height)
            GetSource().isTransformEnabled = true;
        else
            GetSource().isTransformEnabled = false;

        float scaleX;
        float scaleY;

        // Each factor is target over bounds, with an exact match taken as 1; e.g. a target width
        // of 300 over bounds of 600 gives 0.5.
        if (targetSize.Width == bounds.Width)
            scaleX = 1f;
        else
            scaleX = targetSize.Width / bounds.Width;

        if (targetSize.Height + location.Y == bounds.Height)
            scaleY = 1f;
        else
            scaleY = targetSize.Height / bounds.Height;

        PointF origin = PointF.Empty;

        // With an offset the offset is added to the target before dividing. For example, with no
        // dual mode, bounds (10,10,100,100) and a recorder size of 200x200, the bounds become
        // 101x101, each factor becomes (200+10)/101, about 2.08, and the origin is (-8,-8).
        if (location != PointF.Empty)
        {
            if (location.X < 0.0f || location.X > 0.0f)
            {
                if (targetSize.Width + location.X == bounds.Width)
                    scaleX = 1f;
                else
                    scaleX = (targetSize.Width + location.X) / bounds.Width;
            }

            if (location.Y < 0.0f || location.Y > 0.0f)
            {
                if (targetSize.Width + location.Y == bounds.Height)
                    scaleY = 1f;
                else
                    scaleY = (targetSize.Height + location.Y) / bounds.Height;
            }

            // The origin negates the original location and adds 2 to each coordinate.
            origin = new PointF(-location.X + 2, -location.Y + 2);
        }

        // A page transform is set only when neither coordinate of the original location is
        // negative; with no offset it uses origin (0,0) and the factors above.
        if (location.X >= 0.0f && location.Y >= 0.0f)
        {
            GetSource().SetPageTransform(origin, new SizeF(scaleX, scaleY));
        }
        else if (location.X < 0.0f && location.Y > 0.0f)
        {
            // Negative X with positive Y takes another route: the amounts by which the bounds
            // exceed the recorder size go to aonl with the height negated, e.g. 300x200 against
            // 250x150 passes (50,-50). Other sign combinations set nothing here.
            SizeF overflow = new SizeF(0.0f, 0.0f);

            if (bounds.Height > GetSource().Recorder().aonl().Height)
            {
                overflow.Height = bounds.Height - GetSource().Recorder().aonl().Height;
            }

            if (bounds.Width > GetSource().Recorder().aonl().Width)
            {
                overflow.Width = bounds.Width - GetSource().Recorder().aonl().Width;
            }
            GetSource().Recorder().aonl(overflow.Width, -overflow.Height);
        }

        StartRecording();
    }

    private void StartRecording()
    {
        GetSource().BeginRecording();
    }

    /// <summary>
    /// Nulling colorBrush after disposal makes the next inline color in ReadRecordBrush create a
    /// fresh brush instead of reusing the disposed one.
    /// </summary>
    private void FinishRecording()
    {
        GetSource().ReleaseResources();
        if (colorBrush != null)
        {
            colorBrush.Dispose();
            colorBrush = null;
        }
    }

    /// <summary>
    /// True when the text matches the pattern in the resolved string; DrawString uses it to decide
    /// whether the glyph map must be checked before the font is swapped.
    /// </summary>
    private bool MatchesScriptPattern(string text)
    {
        return Regex.IsMatch(text, StringResolver.Decode(-75602226));
    }

    /// <summary>
    /// Opens a container that maps a source rectangle onto a destination rectangle and files it
    /// under the stack index that ends the payload. It is skipped in dual mode, as is EndContainer,
    /// so the two stay paired.
    /// </summary>
    private void BeginContainer(byte[] data, int flags)
    {
        if (GetSource().IsDualMode())
            return;

        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602209));

        int offset = 0;
        int floatSize = MetafileRenderer3.acei;

        RectangleF destination = ReadRectangle(data, ref offset, floatSize);
        RectangleF source = ReadRectangle(data, ref offset, floatSize);

        // For this record the whole flags value is taken as the GraphicsUnit of the rectangles.
        GraphicsUnit graphicsUnit = (GraphicsUnit)flags;

        GraphicsContainer graphicsContainer = GetSource().BeginContainer3(destination, source, graphicsUnit);

        // ReadInt32 reads without advancing the offset; this is the last field, so nothing after
        // depends on it. The index is the key EndContainer uses to find the container.
        int stackIndex = ReadInt32(data, ref offset);

        GetResources().SetAltSlot(stackIndex, graphicsContainer);
    }

    /// <summary>
    /// Opens a container with no rectangles, keyed by the payload's first integer. Unlike
    /// BeginContainer, this also runs in dual mode.
    /// </summary>
    private void BeginContainerNoParams(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602198));

        GraphicsContainer container = GetSource().BeginContainer2();

        int offset = 0;

        int stackIndex = ReadInt32(data, ref offset);

        GetResources().SetAltSlot(stackIndex, container);
    }

    /// <summary>
    /// Reads one color in ReadColor's byte order and clears the source with it.
    /// </summary>
    private void Clear(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602207));

        int offset = 0;
        Color color = ReadColor(data, ref offset);

        GetSource().Clear11(color);
    }

    /// <summary>
    /// The pen comes from the flags' object id; a slot holding no Pen skips the record. Start and
    /// sweep angles use acei-sized numbers, and the rectangle uses the width chosen by flag bit
    /// 0x4000.
    /// </summary>
    private void DrawArc(byte[] data, int flags)
    {
        Pen pen;
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602180));
        if ((pen = GetResources().GetSlot(GetObjectId(flags)) as Pen) != null)
        {
            int size = MetafileRenderer3.acei;
            int offset = 0;
            float startAngle = ReadNumber(data, offset, size);
            offset += size;
            float sweepAngle = ReadNumber(data, offset, size);
            offset += size;
            size = GetCoordinateSize(flags);
            RectangleF rect = ReadRectangle(data, ref offset, size);
            GetSource().DrawArc(pen, rect, startAngle, sweepAngle);
        }
    }

    /// <summary>
    /// The payload is a point count followed by that many points whose width follows flag bit
    /// 0x4000; a slot holding no Pen skips the record.
    /// </summary>
    private void DrawBeziers(byte[] data, int flags)
    {
        Pen pen;
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602293));
        if ((pen = GetResources().GetSlot(GetObjectId(flags)) as Pen) != null)
        {
            int offset = 0;
            int size = MetafileRenderer3.aceg;
            int count = BitConverter.ToInt32(data, offset);
            offset += size;
            size = GetCoordinateSize(flags);
            PointF[] points = ReadPoints(data, ref offset, count, size);
            GetSource().DrawBeziers(pen, points);
        }
    }

    /// <summary>
    /// The pen is taken from the flags' object id, followed by the tension (read at the aceg
    /// width), the point count and the points; the curve goes to the source with FillMode2.Winding.
    /// </summary>
    private void DrawClosedCurve(byte[] data, int flags)
    {
        Pen pen = GetResources().GetSlot(GetObjectId(flags)) as Pen;
        int offset = 0;
        float tension = ReadNumber(data, offset, MetafileRenderer3.aceg);
        offset += MetafileRenderer3.aceg;
        int count = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        PointF[] points = ReadPoints(data, ref offset, count, GetCoordinateSize(flags));

        GetSource().DrawClosedCurve(pen, points, tension, FillMode2.Winding);
    }

    /// <summary>
    /// The payload holds the tension, a starting offset into the points, one discarded number, the
    /// point count and then the points.
    /// </summary>
    private void DrawCurve(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602298));

        Pen pen = GetResources().GetSlot(GetObjectId(flags)) as Pen;
        int offset = 0;
        float tension = ReadNumber(data, offset, MetafileRenderer3.aceg);
        offset += MetafileRenderer3.aceg;
        float curveOffset = ReadNumber(data, offset, MetafileRenderer3.aceg);
        offset += MetafileRenderer3.aceg;
        // This third number is read and discarded; the offset still moves past it so the count is
        // read from the right place.
        ReadNumber(data, offset, MetafileRenderer3.aceg);
        offset += MetafileRenderer3.aceg;
        int length = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        PointF[] points = ReadPoints(data, ref offset, length, GetCoordinateSize(flags));
        PointF[] capPoints = null;
        // The points of the last custom cap outline are passed along when one exists; the starting
        // offset is truncated to an int and sent with the literal 1.
        if (customCapPath != null)
            capPoints = customCapPath.PathPoints;
        GetSource().DrawCurve(pen, points, capPoints, (int)curveOffset, 1, tension);
    }

    /// <summary>
    /// Reads one rectangle whose number width follows flag bit 0x4000 and passes it to the source's
    /// DrawRectangle with the pen from the flags' object id.
    /// </summary>
    private void DrawEllipse(byte[] data, int flags)
    {
        Pen pen;
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602275));
        if ((pen = GetResources().GetSlot(GetObjectId(flags)) as Pen) != null)
        {
            int offset = 0;
            int size = GetCoordinateSize(flags);
            RectangleF rect = ReadRectangle(data, ref offset, size);
            GetSource().DrawRectangle(pen, rect);
        }
    }

    /// <summary>
    /// The image comes from the flags' object id; the payload has an attributes id, the source
    /// unit, the source rectangle and the destination rectangle. A slot without an Image skips the
    /// record.
    /// </summary>
    private void DrawImage(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602264));

        Image image = GetResources().GetSlot(GetObjectId(flags)) as Image;

        if (image != null)
        {
            Image drawnImage = image;

            int offset = 0;
            int size = MetafileRenderer3.aceg;
            int attributesId = BitConverter.ToInt32(data, offset);

            if (attributesId >= 0)
                GetResources().GetSlot(attributesId);

            offset += size;

            // The source rectangle always uses acei-sized numbers, while the destination rectangle
            // follows flag bit 0x4000.
            GraphicsUnit graphicsUnit = (GraphicsUnit)BitConverter.ToInt32(data, offset);
            offset += size;
            size = MetafileRenderer3.acei;

            RectangleF srcRect = ReadRectangle(data, ref offset, size);
            size = GetCoordinateSize(flags);
            RectangleF destRect = ReadRectangle(data, ref offset, size);
            MemoryStream memoryStream = null;

            // Bitmaps are re-encoded through EncodeImage at quality 100, and the target receives
            // the reloaded copy; other images, such as metafiles, go straight through.
            if (image is Bitmap)
                EncodeImage(image, out memoryStream);

            if (memoryStream != null)
            {
                drawnImage = Image.FromStream(memoryStream);
                GetSource().DrawImage(drawnImage, destRect, srcRect, graphicsUnit);
                // The stream is disposed only after DrawImage has used the image loaded from it.
                memoryStream.Dispose();
            }
            else
                GetSource().DrawImage(drawnImage, destRect, srcRect, graphicsUnit);
        }
    }

    /// <summary>
    /// Draws an image into the parallelogram given by a list of destination points, after
    /// converting some image formats into bitmaps the target can take.
    /// </summary>
    private void DrawImagePoints(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602265));

        Image image = GetResources().GetSlot(GetObjectId(flags)) as Image;

        // A GIF is saved as PNG into memory and reloaded, so the drawn image is the PNG copy.
        if (image.RawFormat.Equals(ImageFormat.Gif))
        {
            MemoryStream memoryStream = new MemoryStream();
            image.Save(memoryStream, System.Drawing.Imaging.ImageFormat.Png);
            image = Image.FromStream(memoryStream);
        }

        // An image whose pixel format value is 8207 is redrawn onto a new 32bpp ARGB bitmap of the
        // same size, and the steps below work on that copy.
        if (image.PixelFormat == (PixelFormat)8207)
        {
            Image original = image;
            image = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb);
            Graphics graphics = Graphics.FromImage(image);
            graphics.DrawImage(original, 0, 0, image.Width, image.Height);
            graphics.Dispose();
            original.Dispose();
        }

        if (image != null)
        {
            int offset = 0;
            int size = MetafileRenderer3.aceg;
            int attributesId = BitConverter.ToInt32(data, offset);

            offset += size;

            if (attributesId >= 0)
                GetResources().GetSlot(attributesId);

            int unitValue = BitConverter.ToInt32(data, offset);
            offset += size;
            GraphicsUnit graphicsUnit = (GraphicsUnit)unitValue;
            size = MetafileRenderer3.acei;

            RectangleF srcRect = ReadRectangle(data, ref offset, size);
            // Count of destination points; the offset then moves on by the acei size before the
            // points are read in the width from flag bit 0x4000.
            int count = BitConverter.ToInt32(data, offset);

            offset += size;
            size = GetCoordinateSize(flags);

            PointF[] destPoints = ReadPoints(data, ref offset, count, size);
            bool allEmpty = false;
            int emptyCount = 0;

            // Drawing is skipped when every destination point is (0,0); a count of zero also
            // counts as all empty, since zero matches the array length.
            for (int x = 0; x < destPoints.Length; x++)
            {
                if (destPoints[x] == PointF.Empty)
                    emptyCount += 1;
            }

            if (emptyCount == destPoints.Length)
                allEmpty = true;

            if (!allEmpty)
                GetSource().DrawImageParallelogram(image, destPoints, srcRect, graphicsUnit);
        }
    }

    /// <summary>
    /// The pen comes from the flags' object id and the points follow a count; a slot holding no Pen
    /// skips the record.
    /// </summary>
    private void DrawLines(byte[] data, int flags)
    {
        Pen pen;

        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602254));

        if ((pen = GetResources().GetSlot(GetObjectId(flags)) as Pen) != null)
        {
            int offset = 0;
            int size = MetafileRenderer3.aceg;
            int length = BitConverter.ToInt32(data, offset);
            offset += size;
            size = GetCoordinateSize(flags);

            PointF[] points = ReadPoints(data, ref offset, length, size);
            // For example, flags 0x2003 draw a closed run with the pen in slot 3.
            bool closed = (flags & closedFlag) == closedFlag;

            GetSource().DrawLinesWithFlag(pen, points, closed);
        }
    }

    /// <summary>
    /// Unlike most drawing records, the pen id is the first integer of the payload, and the flags'
    /// object id names the path; both must resolve or nothing is drawn.
    /// </summary>
    private void DrawPath(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602359));

        int penId = BitConverter.ToInt32(data, 0);
        Pen pen = GetResources().GetSlot(penId) as Pen;

        if (pen != null)
        {
            GraphicsPath graphicsPath = GetResources().GetSlot(GetObjectId(flags)) as GraphicsPath;

            if (graphicsPath != null)
            {
                GetSource().DrawPath(pen, graphicsPath);

                // After the path is drawn, the last parsed custom cap outline is drawn as an arrow
                // cap at the start or the end, depending on customCapIsStart.
                if (customCapPath != null)
                    GetSource().DrawArrowCap(pen, graphicsPath.PathPoints, customCapPath.PathPoints, customCapIsStart);
            }
        }
    }

    /// <summary>
    /// A slot holding no Pen skips the record; the angles use acei-sized numbers before the
    /// rectangle in the flag-chosen width.
    /// </summary>
    private void DrawPie(byte[] data, int flags)
    {
        Pen pen;

        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602364));

        if ((pen = GetResources().GetSlot(GetObjectId(flags)) as Pen) != null)
        {
            int offset = 0;
            int size = MetafileRenderer3.acei;

            var startAngle = ReadNumber(data, offset, size);
            offset += size;
            var sweepAngle = ReadNumber(data, offset, size);
            offset += size;
            size = GetCoordinateSize(flags);

            RectangleF rect = ReadRectangle(data, ref offset, size);
            GetSource().DrawPie(pen, rect, startAngle, sweepAngle);
        }
    }

    /// <summary>
    /// A count followed by rectangles; a zero count passes an empty array to DrawRectangles.
    /// </summary>
    private void DrawRects(byte[] data, int flags)
    {
        Pen pen;
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602349));
        if ((pen = GetResources().GetSlot(GetObjectId(flags)) as Pen) != null)
        {
            int index;
            int offset = 0;
            int size = MetafileRenderer3.aceg;
            int length = BitConverter.ToInt32(data, offset);
            offset += size;
            size = GetCoordinateSize(flags);
            RectangleF[] rects = new RectangleF[length];
            index = 0;
            while (index < length)
            {
                RectangleF rect = ReadRectangle(data, ref offset, size);
                rects[index] = rect;
                index++;
            }
            GetSource().DrawRectangles(pen, rects);
        }
    }

    /// <summary>
    /// Decodes a DrawString record, works out the text direction and a replacement font, and then
    /// draws either normal text or filled glyph outlines for Devanagari.
    /// </summary>
    private void DrawString(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602322));

        int offset = 0;
        int floatSize = MetafileRenderer3.acei;
        bool isVertical = false;
        bool isDevanagari = false;

        // The vertical setting only affects the PdfFont2 measurements in the size-matching loop
        // below.
        if (GetSource().IsVerticalText())
            isVertical = true;

        Font font = GetResources().GetFont(GetObjectId(flags));
        // The brush is either an inline color or a brush id, depending on flag bit 32768, and it
        // is read first.
        Brush brush = ReadRecordBrush(data, ref offset, flags);

        GetSource().Recorder().aokn = true;

        int formatId = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        // A negative format id means no StringFormat, and the later draw then goes through the
        // format-less branch.
        StringFormat format = formatId < 0 ? null : GetResources().GetSlot(formatId) as StringFormat;
        int length = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        if (font.Name.ToLower().Contains(StringResolver.Decode(-75602331)))
            GetSource().Recorder().aoko = true;

        RectangleF layoutRect = ReadRectangle(data, ref offset, floatSize);
        // The length counts UTF-16 code units, so it spans length*2 bytes; e.g. 5 characters read
        // 10 bytes after the layout rectangle.
        char[] chars = Encoding.Unicode.GetChars(data, offset, length * 2);

        string text = new string(chars);

        // When TextValue.acky accepts the text, the font source's glyph map is asked to map it,
        // and this may lead to the text being rebuilt from the raw bytes.
        if (TextValue.acky(text))
        {
            PdfFont2 fontSource = GetSource().GetFontSource(font, true) as PdfFont2;
            string mappedText = fontSource.GetGlyphMap().zqk(text);

            if (fontSource.GetGlyphMap().zql())
            {
                // When the glyph map reports zql() and the mapped text equals or contains the
                // resolved marker, the raw text bytes are copied out again for another decoding.
                if (mappedText == StringResolver.Decode(-75685263) || mappedText.Contains(StringResolver.Decode(-75685263)))
                {
                    byte[] bytes = new byte[length * 2];
                    int count = 0;

                    for (int i = offset; i < offset + (length * 2); i++)
                    {
                        bytes[count] = data[i];
                        count++;
                    }

                    char[] textChars = text.ToCharArray();
                    // The text is rebuilt through TextValue.acky only when the first character's
                    // mapped agjn value differs from the first raw byte; a trailing zero byte is
                    // dropped first, e.g. 6 bytes ending in 0 pass 5.
                    if (fontSource.GetGlyphMap().zqk(textChars[0]).agjn != bytes[0])
                    {
                        if (bytes[bytes.Length - 1] == 0)
                        {
                            byte[] trimmedBytes = new byte[bytes.Length - 1];

                            for (int i = 0; i < bytes.Length - 1; i++)
                            {
                                trimmedBytes[i] = bytes[i];
                            }
                            chars = TextValue.acky(trimmedBytes).ToCharArray();
                        }
                        else
                            chars = TextValue.acky(bytes).ToCharArray();

                        text = new string(chars);
                    }
                }
            }
        }

        // One CT_TYPE2 class per character comes from GetStringTypeExW with locale value 2048,
        // index for index with text.
        ushort[] charTypes = new ushort[text.Length];

        KernelNativeMethods.GetStringTypeExW(2048U, CharClasses.CT_TYPE2, text, text.Length, charTypes);

        for (int index = 0; index < charTypes.Length; ++index)
        {
            // The first character of class 6, or of class 2 with a code other than 8207, sets the
            // format to DirectionRightToLeft and ends the scan; the assignment replaces any other
            // format flags.
            if ((chars[index] != 8207 && charTypes[index] == (ushort)2) || charTypes[index] == (ushort)6)
            {
                format.FormatFlags = StringFormatFlags.DirectionRightToLeft;
                break;
            }
        }

        GetSource().Recorder().aomf = false;

        // Text accepted by TextValue.acky is measured with the font source, and the font may be
        // replaced; each replacement keeps the original size and style.
        if (TextValue.acky(text))
        {
            MeasuredText measuredText = GetSource().GetFontSource(font, true);
            measuredText.MeasureText(text);

            try
            {
                PdfFont2 pdfFont = measuredText as PdfFont2;

                // A first character with code 8232 combined with the resolved font name gets a
                // replacement font.
                if (chars[0] == 8232 && font.Name == StringResolver.Decode(-75602313))
                {
                    font = new Font(StringResolver.Decode(-75602431), font.Size, font.Style);
                }
                else if (MatchesScriptPattern(text))
                {
                    // For text that matches the script pattern, the font is replaced only when the
                    // glyph map's zql(text) is false.
                    if (!pdfFont.GetGlyphMap().zql(text))
                    {
                        font = new Font(StringResolver.Decode(-75602387), font.Size, font.Style);
                    }
                }
                else if (!pdfFont.IsSymbolic())
                {
                    // Any other text gets the fallback font unless the font source reports itself
                    // as symbolic.
                    font = new Font(StringResolver.Decode(-75602387), font.Size, font.Style);
                }
            }
            catch
            {
                // If any step in the try throws, a right-to-left format first gets one resolved
                // font, and then two resolved lowercase names are mapped to their own
                // replacements.
                if ((format.FormatFlags & StringFormatFlags.DirectionRightToLeft) != 0)
                {
                    font = new Font(StringResolver.Decode(-75753657), font.Size, font.Style);
                }

                if (font.Name.ToLower().Equals(StringResolver.Decode(-75602380)))
                {
                    font = new Font(StringResolver.Decode(-75602387), font.Size, font.Style);
                }
                else if (font.Name.ToLower().Equals(StringResolver.Decode(-75601965)))
                {
                    font = new Font(StringResolver.Decode(-75598577), font.Size, font.Style);
                }
            }

            // isDevanagari can only become true inside this branch; for other text it stays false
            // and the ordinary DrawString path is used.
            isDevanagari = ContainsDevanagari(text);
        }

        // Text goes to the source's DrawString unless it contains Devanagari and the source does
        // not force non-native text; in that case the glyphs become filled outlines instead.
        if (!isDevanagari || GetSource().ForceNonNativeText())
        {
            // With a format, the layout rectangle is used as given. If the rectangle has a NaN
            // field or the font is null, neither branch runs and nothing is drawn.
            if (format != null && font != null && IsValidRectangle(layoutRect))
            {
                GetSource().DrawString(text, font, brush, layoutRect, format);

                return;
            }
            else if (font != null && IsValidRectangle(layoutRect))
            {
                // A zero-size layout rectangle with the resolved font name starts size matching.
                // measuredSize.Height minus difference equals the original font.Height, so the
                // loop grows the font until the PdfFont2 measurement is at least that tall.
                if (layoutRect.Width == 0 && layoutRect.Height == 0)
                {
                    if (font.Name.ToLower().Equals(StringResolver.Decode(-75602380)))
                    {
                        Bitmap measureBitmap = new Bitmap(1, 1);
                        try
                        {
                            SizeF measuredSize = Graphics.FromImage(measureBitmap).MeasureString(text, font);
                            SizeF targetMeasure = new PdfFont2(font, font.SizeInPoints, true, false, isVertical, true).MeasureText(text);
                            float difference = measuredSize.Height - font.Height;
                            // For example, an original height of 20 and a first measurement of
                            // 18.4 cause 0.5-point steps until the measurement reaches 20;
                            // measuredSize and difference stay fixed inside the loop.
                            while (measuredSize.Height - difference > targetMeasure.Height)
                            {
                                float newSize = font.Size + 0.5f;
                                font = new Font(font.Name, newSize, font.Style);
                                targetMeasure = new PdfFont2(font, font.SizeInPoints, true, false, isVertical, true).MeasureText(text);
                            }
                        }
                        finally
                        {
                            measureBitmap.Dispose();
                        }
                    }
                }

                GetSource().DrawString(text, font, brush, layoutRect);
                return;
            }
        }
        else
        {
            // GDI+ measures the text on a 1x1 bitmap, the layout rectangle takes that size, and
            // the string is added to a path as outlines and filled with the record brush, so no
            // font text reaches the source.
            GraphicsPath graphicsPath = new GraphicsPath();
            Bitmap map = new Bitmap(1, 1);
            Graphics graphics = Graphics.FromImage(map);

            SizeF textSize = graphics.MeasureString(text, font);

            layoutRect.Width = textSize.Width;
            layoutRect.Height = textSize.Height;

            graphicsPath.AddString(text, font.FontFamily, (int)font.Style, font.Size, layoutRect, format);
            GetSource().FillPath(brush, graphicsPath);

            graphics.Dispose();
            graphicsPath.Dispose();
            map.Dispose();
        }
    }

    /// <summary>
    /// Draws glyph text with one position per character, either character by character or as one
    /// rotated string.
    /// </summary>
    private void DrawDriverString(byte[] data, int flags)
    {
        int offset;

        Font font = GetResources().GetFont(GetObjectId(flags));
        // atfe replaces the record's font when it is set and reading its Height does not throw.
        if (this.atfe != null)
        {
            bool failed = false;
            try
            {
                var height = this.atfe.Height;
            }
            catch
            {
                failed = true;
            }
            if (!failed)
                font = atfe;
        }
        offset = 0;
        int floatSize = MetafileRenderer3.acei;

        // The brush comes first; the next two integers are read only to move past them.
        var brush = ReadRecordBrush(data, ref offset, flags);

        BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        // glyphCount is in UTF-16 code units; after the text come one acei-sized position pair per
        // glyph.
        int glyphCount = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        char[] chars = Encoding.Unicode.GetChars(data, offset, glyphCount * 2);
        string text = new string(chars);

        offset += glyphCount * 2;

        PointF location = new PointF();

        float angle = 0;

        // The angle comes from atff when atfe is set and atff is nonzero, otherwise from
        // rotationAngle; a nonzero rotationAngle latches rotatedTextDrawn, which stops later
        // SetWorldTransform records from changing the transform.
        if (this.atfe != null && atff != 0)
        {
            angle = atff;
        }
        else
        {
            angle = rotationAngle;
            if (rotationAngle != 0)
                rotatedTextDrawn = true;
        }

        if (angle == 0)
        {
            // Unrotated text is drawn one character at a time at its own recorded position, so
            // there must be one position per character.
            foreach (char ch in chars)
            {
                GetSource().Recorder().aomf = false;

                location = ReadPoint(data, ref offset, floatSize);
                // The zero-size rectangle's top is font.Size above the position; e.g. position
                // (40,100) with size 12 gives top-left (40,88).
                RectangleF charRect = new RectangleF(location.X, location.Y - font.Size, 0, 0);
                GetSource().DrawString(ch.ToString(), font, brush, charRect);
            }

            return;
        }
        GetSource().Recorder().aomf = false;

        // Rotated text uses only the first and last positions; the loop reads past the positions
        // in between to reach the last one.
        location = ReadPoint(data, ref offset, floatSize);
        PointF lastPoint = new PointF();

        for (int index = 0; index < chars.Length - 1; index++)
        {
            lastPoint = ReadPoint(data, ref offset, floatSize);
        }

        // The last position is pushed right by font.Size, and its distance from the first gives
        // the size; e.g. first (100,200), last (160,200) and size 12 give 72 by 0.
        lastPoint = new PointF(lastPoint.X + font.Size, lastPoint.Y);

        SizeF size = SizeF.Empty;

        if (lastPoint != PointF.Empty)
            size = new SizeF(lastPoint.X - location.X, lastPoint.Y - location.Y);

        // For angles of 90 or more, or -90 or less, the rectangle moves left by font.Size,
        // otherwise up by it; with the numbers above, 30 degrees gives (100,188) and 90 gives
        // (88,200).
        RectangleF rectangleF = new RectangleF();

        if (angle == 0)
            rectangleF = new RectangleF(location.X, location.Y - font.Size, size.Width, size.Height);
        else if (angle >= 90 || angle <= -90)
            rectangleF = new RectangleF(location.X - font.Size, location.Y, size.Width, size.Height);
        else
            rectangleF = new RectangleF(location.X, location.Y - font.Size, size.Width, size.Height);

        if (angle == 0)
            GetSource().DrawString(text, font, brush, rectangleF);
        else
            GetSource().DrawStringAngle(text, font, brush, rectangleF, angle);
    }

    /// <summary>
    /// Closes the container filed under the payload's stack index; when that slot holds no
    /// GraphicsContainer, null is passed to EndContainer2.
    /// </summary>
    private void EndContainer(byte[] data)
    {
        if (GetSource().IsDualMode())
            return;

        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75601937));

        int stackIndex = BitConverter.ToInt32(data, 0);

        GraphicsContainer graphicsContainer = GetResources().GetAltSlot(stackIndex) as GraphicsContainer;
        GetSource().EndContainer2(graphicsContainer);
    }

    /// <summary>
    /// The fill mode comes from flag bit 8192 and the brush is inline or by id, followed by
    /// tension, point count and points; FillPolygonMode receives the tension along with the fill
    /// mode.
    /// </summary>
    private void FillClosedCurve(byte[] data, int flags)
    {
        FillMode fillMode = GetFillMode(flags);
        int offset = 0;
        Brush brush = ReadRecordBrush(data, ref offset, flags);
        var tension = ReadNumber(data, offset, MetafileRenderer3.acei);
        offset += MetafileRenderer3.acei;
        int count = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        int size = GetCoordinateSize(flags);
        PointF[] points = ReadPoints(data, ref offset, count, size);

        GetSource().FillPolygonMode(brush, points, fillMode, tension);
    }

    /// <summary>
    /// Reads the brush and one rectangle in the flag-chosen width and passes them to the source's
    /// FillRectangle.
    /// </summary>
    private void FillEllipse(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75601926));

        int offset = 0;
        Brush brush = ReadRecordBrush(data, ref offset, flags);
        int size = GetCoordinateSize(flags);
        RectangleF rect = ReadRectangle(data, ref offset, size);
        GetSource().FillRectangle(brush, rect);
    }

    /// <summary>
    /// The path id comes from the flags and the brush from the payload; a slot without a path fills
    /// nothing.
    /// </summary>
    private void FillPath(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75601935));

        GraphicsPath path = GetResources().GetSlot(GetObjectId(flags)) as GraphicsPath;
        int offset = 0;
        Brush brush = ReadRecordBrush(data, ref offset, flags);

        if (path != null)
        {
            // Texture brushes with Clamp wrap go to FillClampedTexture using the path's bounds;
            // all other brushes are filled normally.
            if (brush is TextureBrush textureBrush)
            {
                if (textureBrush.WrapMode == WrapMode.Clamp)
                {
                    FillClampedTexture(textureBrush, RectangleF.Empty, path, false);
                    return;
                }
                GetSource().FillPath(brush, path);
                return;
            }
            GetSource().FillPath(brush, path);
        }
    }

    /// <summary>
    /// Draws a clamped texture as a clipped image instead of a repeating brush; the area is rect
    /// when useRect is true and the path otherwise, and callers pass only the one they use.
    /// </summary>
    private void FillClampedTexture(TextureBrush brush, RectangleF rect, GraphicsPath path, bool useRect)
    {
        RectangleF bounds = useRect ? rect : path.GetBounds();

        Image image = brush.Image;
        Bitmap bitmap = image as Bitmap;

        ImageSource2 imageSource = ImageSource2.Create(image);

        // A brush transform with positive m11 and negative m22 rotates the image 180 degrees and
        // flips it horizontally before drawing.
        if (brush.Transform.Elements[0] > 0)
        {
            if (brush.Transform.Elements[3] < 0)
                image.RotateFlip(RotateFlipType.Rotate180FlipX);
        }

        FrameImage frameImage = imageSource as FrameImage;
        // When atoj returns a container state for the bitmap, it becomes the image source's frame
        // provider.
        ContainerState containerState = GetSource().atoj(bitmap);

        if (containerState != null)
            frameImage.SetFrameProvider(containerState);

        // aoom and aoon bracket the clip, offset and image calls on the recorder.
        GetSource().Recorder().aoom();

        // The image is clipped and drawn at pixel size when it is at least as tall or as wide as
        // the area, or when both transform scale terms are exactly 1; e.g. a 50x50 image over
        // 200x100 with a scale of 2 is stretched into the area instead.
        if (image.Height >= bounds.Height || image.Width >= bounds.Width || (brush.Transform.Elements[0] == 1 && brush.Transform.Elements[3] == 1))
        {
            if (useRect)
                GetSource().Recorder().aonn(bounds);
            else
                GetSource().Recorder().aonl(new BezierPath(path.PathPoints, path.PathTypes));

            // The brush transform's translation offsets the image before it is drawn at its pixel
            // size.
            GetSource().Recorder().aonl(brush.Transform.OffsetX, brush.Transform.OffsetY);
            GetSource().Recorder().aonl(imageSource, new RectangleF(PointF.Empty, new SizeF((float)imageSource.GetPixelWidth(), (float)imageSource.GetPixelHeight())));
        }
        else
        {
            GetSource().Recorder().aonl(imageSource, bounds);
        }
        GetSource().Recorder().aoon();
    }

    /// <summary>
    /// Brush first, then start and sweep angles in acei-sized numbers, then the rectangle, which is
    /// unpacked into x, y, width and height for the source.
    /// </summary>
    private void FillPie(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602036));

        int offset = 0;
        Brush brush = ReadRecordBrush(data, ref offset, flags);
        int size = MetafileRenderer3.acei;
        var startAngle = ReadNumber(data, offset, size);
        offset += size;
        var sweepAngle = ReadNumber(data, offset, size);
        offset += size;
        size = GetCoordinateSize(flags);
        RectangleF rect = ReadRectangle(data, ref offset, size);

        GetSource().FillPie(brush, rect.X, rect.Y, rect.Width, rect.Height, startAngle, sweepAngle);
    }

    /// <summary>
    /// Brush, point count and points, filled as one polygon with the source's default fill rule.
    /// </summary>
    private void FillPolygon(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602021));

        int offset = 0;
        Brush brush = ReadRecordBrush(data, ref offset, flags);
        int size = MetafileRenderer3.aceg;
        int count = BitConverter.ToInt32(data, offset);

        offset += size;
        size = GetCoordinateSize(flags);

        PointF[] points = ReadPoints(data, ref offset, count, size);
        GetSource().FillPolygon(brush, points);
    }

    /// <summary>
    /// Brush, count, then that many rectangles in the flag-chosen width.
    /// </summary>
    private void FillRects(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602026));

        int offset = 0;
        Brush brush = ReadRecordBrush(data, ref offset, flags);
        int size = MetafileRenderer3.aceg;
        int length = BitConverter.ToInt32(data, offset);

        offset += size;
        size = GetCoordinateSize(flags);
        RectangleF[] rects = new RectangleF[length];

        for (int index = 0; index < length; ++index)
        {
            var rect = ReadRectangle(data, ref offset, size);
            rects[index] = rect;
        }

        // For a clamped texture, only rects[0] is passed to FillClampedTexture.
        if (brush is TextureBrush textureBrush)
        {
            if (textureBrush.WrapMode == WrapMode.Clamp)
            {
                FillClampedTexture(textureBrush, rects[0], null, true);
                return;
            }

            GetSource().FillRectangles(brush, rects);
        }
        else
            GetSource().FillRectangles(brush, rects);
    }

    /// <summary>
    /// The brush is read from the payload and the region from the flags' object id; a slot holding
    /// no Region skips the record.
    /// </summary>
    private void FillRegion(byte[] data, int flags)
    {
        Region region;
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602003));

        int offset = 0;
        Brush brush = ReadRecordBrush(data, ref offset, flags);
        if ((region = GetResources().GetSlot(GetObjectId(flags)) as Region) != null)
        {
            if (brush != null && brush is TextureBrush && (brush as TextureBrush).WrapMode == WrapMode.Clamp)
            {
                TextureBrush textureBrush = brush as TextureBrush;
                // GetRegionScans with an identity matrix splits the region into rectangles, and
                // each one gets its own clamped image.
                RectangleF[] scans = region.GetRegionScans(new Matrix());
                for (int index = 0; index < scans.Length; ++index)
                    FillClampedTexture(textureBrush, scans[index], null, true);
                return;
            }
            GetSource().FillRegion(brush, region);
        }
    }

    /// <summary>
    /// Combines a six-number matrix with the source transform; flag bit 0x2000 chooses Append over
    /// Prepend.
    /// </summary>
    private void MultiplyWorldTransform(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75601992));

        int offset = 0;
        int size = MetafileRenderer3.acei;
        Matrix matrix = ReadMatrix(data, ref offset, size);
        MatrixOrder order = GetMatrixOrder(flags);

        GetSource().MultiplyTransform2(matrix, order);
    }

    /// <summary>
    /// Builds a reusable object from an Object record and stores it under the flags' id; drawing
    /// records look it up by that id later, so a definition must come before its use.
    /// </summary>
    private void ReadObject(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75601993));

        // The kind is the flags masked with 0xFF00 and the id is the low byte; e.g. flags 0x0302
        // give kind value 0x0300 and id 2.
        ObjectKind kind = (ObjectKind)(flags & 65280);
        int objectId = GetObjectId(flags);
        int offset = 0;
        object value = null;
        switch (kind)
        {
            case ObjectKind.Pen:
                value = ReadPen(data, ref offset);
                break;

            case ObjectKind.Brush:
                value = ReadBrush(data, ref offset);
                break;

            case ObjectKind.Path:
                value = ReadPath(data, ref offset);
                break;

            case ObjectKind.Image:
                value = ReadImage(data, ref offset);
                break;

            case ObjectKind.Font:
                value = ReadFont(data, ref offset);
                break;

            case ObjectKind.StringFormat:
                value = ReadStringFormat(data, ref offset);
                break;

            case ObjectKind.Region:
                value = ReadRegion(data, ref offset);
                break;
        }
        // Kinds not listed, and readers that return null, leave the slot as it was, so a later
        // draw with that id still sees the older object.
        if (value != null)
            GetResources().SetSlot(objectId, value);
    }

    /// <summary>
    /// Two acei-sized numbers, dx then dy, shift the current clip.
    /// </summary>
    private void OffsetClip(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602110));
        int offset = 0;
        int size = MetafileRenderer3.acei;
        var dx = ReadNumber(data, offset, size);
        offset += size;
        var dy = ReadNumber(data, offset, size);
        offset += size;
        GetSource().TranslateClip2(dx, dy);
    }

    /// <summary>
    /// The payload is only checked for null; the clip returns to its reset state.
    /// </summary>
    private void ResetClip(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602087));
        GetSource().ResetClip3();
    }

    private void ResetWorldTransform(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602092));
        GetSource().ResetTransform3();
    }

    /// <summary>
    /// Restores the state that Save filed under the same stack index, then clears rotationAngle;
    /// rotatedTextDrawn stays as it was.
    /// </summary>
    private void Restore(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602077));
        int stackIndex = BitConverter.ToInt32(data, 0);
        GraphicsState graphicsState = GetResources().GetAltSlot(stackIndex) as GraphicsState;
        GetSource().RestoreState(graphicsState);
        if (rotationAngle != 0.0)
            rotationAngle = 0.0f;
    }

    /// <summary>
    /// A single acei-sized angle at the start of the payload; flag bit 0x2000 chooses Append over
    /// Prepend.
    /// </summary>
    private void RotateWorldTransform(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602050));

        int size = MetafileRenderer3.acei;
        var angle = this.ReadNumber(data, 0, size);
        MatrixOrder matrixOrder = GetMatrixOrder(flags);

        GetSource().RotateTransform2(angle, matrixOrder);
    }

    /// <summary>
    /// The state is filed under the payload's stack index, which is the key a later Restore record
    /// uses.
    /// </summary>
    private void Save(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602059));

        int stackIndex = BitConverter.ToInt32(data, 0);
        GetResources().SetAltSlot(stackIndex, GetSource().SaveState());
    }

    /// <summary>
    /// Two acei-sized factors, x then y; flag bit 0x2000 chooses Append over Prepend.
    /// </summary>
    private void ScaleWorldTransform(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602176));

        int offset = 0;
        int size = MetafileRenderer3.acei;
        var scaleX = ReadNumber(data, offset, size);
        offset += size;
        var scaleY = ReadNumber(data, offset, size);
        offset += size;

        MatrixOrder order = GetMatrixOrder(flags);

        GetSource().ScaleTransform2(scaleX, scaleY, order);
    }

    /// <summary>
    /// The record is accepted with only a null check, and the source's smoothing stays as it was.
    /// </summary>
    private void SetAntiAliasMode(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602145));
    }

    /// <summary>
    /// The path comes from the flags' object id and the combine mode from bits 8 to 15; a slot
    /// without a path changes nothing.
    /// </summary>
    private void SetClipPath(byte[] data, int flags)
    {
        GraphicsPath path;
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602134));

        CombineMode combineMode = GetCombineMode(flags);

        path = GetResources().GetSlot(GetObjectId(flags)) as GraphicsPath;

        // atni is raised for every combine mode except Exclude, even when no path is found.
        if (combineMode != CombineMode.Exclude)
            GetSource().atni = true;

        if (path != null)
        {
            // atng keeps the most recent clip path applied.
            GetSource().atng = path;
            GetSource().SetClipPath(path, combineMode);
        }
    }

    /// <summary>
    /// An acei-sized rectangle combined with the current clip using the mode in flag bits 8 to 15.
    /// </summary>
    private void SetClipRect(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602143));

        int offset = 0;
        int size = MetafileRenderer3.acei;
        RectangleF rect = ReadRectangle(data, ref offset, size);
        CombineMode combineMode = GetCombineMode(flags);

        GetSource().SetClipRect(rect, combineMode);
    }

    /// <summary>
    /// The region comes from the flags' object id; a slot holding no Region leaves the clip
    /// unchanged.
    /// </summary>
    private void SetClipRegion(byte[] data, int flags)
    {
        Region region;
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602116));

        CombineMode combineMode = GetCombineMode(flags);

        if ((region = GetResources().GetSlot(GetObjectId(flags)) as Region) != null)
            GetSource().SetClipRegion(region, combineMode);
    }

    /// <summary>
    /// Compositing mode, compositing quality, interpolation mode, pixel offset mode and text
    /// contrast records are accepted and have no effect on the source.
    /// </summary>
    private void SetCompositingMode(byte[] data, int flags)
    {
    }

    private void SetCompositingQuality(byte[] data, int flags)
    {
    }

    private void SetInterpolationMode(byte[] data, int flags)
    {
    }

    /// <summary>
    /// The whole flags value is the page unit, and the payload starts with a float scale; the World
    /// unit leaves both untouched.
    /// </summary>
    private void SetPageTransform(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602741));

        GraphicsUnit graphicsUnit = (GraphicsUnit)flags;
        float scale = BitConverter.ToSingle(data, 0);
        if (graphicsUnit != GraphicsUnit.World)
        {
            // Point stays Point, and every other non-World unit becomes Pixel; e.g. Millimeter
            // with scale 2 sets Pixel, and then the scale goes to PageScale or ApplyScale.
            GetSource().PageUnit(graphicsUnit == GraphicsUnit.Point ? graphicsUnit : GraphicsUnit.Pixel);
            if (!GetSource().IsSuspended())
            {
                GetSource().PageScale(scale);
                return;
            }
            GetSource().ApplyScale(scale);
        }
    }

    private void SetPixelOffsetMode(byte[] data, int flags)
    {
    }

    /// <summary>
    /// Two 32-bit integers, x then y, become the source's rendering origin.
    /// </summary>
    private void SetRenderingOrigin(byte[] data)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602746));

        int offset = 0;
        int size = MetafileRenderer3.aceg;
        int x = BitConverter.ToInt32(data, offset);

        offset += size;

        int y = BitConverter.ToInt32(data, offset);
        Point origin = new Point(x, y);

        GetSource().SetRenderingOrigin(origin);
    }

    private void SetTextContrast(int contrast)
    {
    }

    /// <summary>
    /// The whole flags value is cast to TextRenderingHint and set directly on the target Graphics.
    /// </summary>
    private void SetTextRenderingHint(int hint)
    {
        TextRenderingHint textRenderingHint = (TextRenderingHint)hint;
        GetSource().TargetGraphics().TextRenderingHint = textRenderingHint;
    }

    /// <summary>
    /// Reads a six-number matrix, records its rotation angle against the current transform and
    /// applies the matrix only under the conditions below.
    /// </summary>
    private void SetWorldTransform(byte[] data)
    {
        int offset = 0;
        int size = MetafileRenderer3.acei;
        Matrix matrix = ReadMatrix(data, ref offset, size);
        rotationAngle = GetRotationAngle(matrix, GetSource().CurrentTransform());

        // Once rotated driver text has been drawn, the matrix is never applied, though
        // rotationAngle keeps updating.
        if (!rotatedTextDrawn)
        {
            // The matrix is applied when the angle is 0, when it is positive, or when it is
            // negative with both current offsets non-negative; a negative angle with a negative
            // current offset leaves the transform unchanged.
            if (rotationAngle == 0)
                GetSource().SetTransform(matrix);
            else if (rotationAngle < 0 && GetSource().CurrentTransform().OffsetX >= 0 && GetSource().CurrentTransform().OffsetY >= 0)
                GetSource().SetTransform(matrix);
            else if (rotationAngle > 0)
                GetSource().SetTransform(matrix);
        }
    }

    /// <summary>
    /// Degrees of asin(new m12 / current m11); e.g. m12 0.5 over m11 1 gives 30. A ratio outside
    /// -1..1 or a zero m11 gives NaN or infinity, and 0 is returned instead.
    /// </summary>
    private float GetRotationAngle(Matrix matrix, Matrix current)
    {
        float angle = (float)(Math.Asin(matrix.Elements[1] / current.Elements[0]) * 180.0d / Math.PI);

        if (!IsFinite(angle))
            angle = 0.0f;

        return angle;
    }

    /// <summary>
    /// Two acei-sized offsets, x then y; flag bit 0x2000 chooses Append over Prepend.
    /// </summary>
    private void TranslateWorldTransform(byte[] data, int flags)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602723));

        int offset = 0;
        int size = MetafileRenderer3.acei;
        var translateX = ReadNumber(data, offset, size);
        offset += size;
        var translateY = ReadNumber(data, offset, size);
        offset += size;
        MatrixOrder order = GetMatrixOrder(flags);

        GetSource().TranslateTransform3(translateX, translateY, order);
    }

    /// <summary>
    /// Parses a pen object. The fixed fields come first, then one optional field per set flag bit
    /// in ascending bit order, then the brush. Each step moves the offset, so the order of the
    /// checks must match the data.
    /// </summary>
    private Pen ReadPen(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602712));

        // Cleared at the start so that a pen without a custom cap does not inherit the previous
        // pen's outline.
        customCapPath = null;
        Pen pen = null;

        // Two integers are skipped before the pen flags, and one more after them, before the
        // width.
        BitConverter.ToInt32(data, offset);

        offset += MetafileRenderer3.aceg;

        offset += MetafileRenderer3.aceg;
        int floatSize = MetafileRenderer3.acei;
        int penFlags = BitConverter.ToInt32(data, offset);

        offset += MetafileRenderer3.aceg;
        offset += MetafileRenderer3.aceg;

        float width = ReadNumber(data, offset, floatSize);

        offset += floatSize;
        // Color.Empty holds the place until the brush read at the end is assigned.
        pen = new Pen(Color.Empty, width);

        if ((penFlags & 1) != 0)
        {
            Matrix transform = ReadMatrix(data, ref offset, MetafileRenderer3.acei);
            pen.Transform = transform;
        }
        if ((penFlags & 2) != 0)
        {
            LineCap startCap = (LineCap)BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            pen.StartCap = startCap;
        }
        if ((penFlags & 4) != 0)
        {
            LineCap endCap = (LineCap)BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            pen.EndCap = endCap;
        }
        if ((penFlags & 8) != 0)
        {
            LineJoin lineJoin = (LineJoin)BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            pen.LineJoin = lineJoin;
        }
        if ((penFlags & 16) != 0)
        {
            float miterLimit = BitConverter.ToSingle(data, offset);
            offset += MetafileRenderer3.acei;
            pen.MiterLimit = miterLimit;
        }
        if ((penFlags & 32) != 0)
        {
            DashStyle dashStyle = (DashStyle)BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            pen.DashStyle = dashStyle;
        }
        if ((penFlags & 64) != 0)
        {
            DashCap dashCap = (DashCap)BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            pen.DashCap = dashCap;
        }
        if ((penFlags & 128) != 0)
        {
            float dashOffset = BitConverter.ToSingle(data, offset);
            offset += MetafileRenderer3.acei;
            pen.DashOffset = dashOffset;
        }
        if ((penFlags & 256) != 0)
        {
            // The dash pattern and the compound array are counted float arrays read by
            // ReadFloatArray.
            float[] dashPattern = ReadFloatArray(data, ref offset, MetafileRenderer3.acei);
            pen.DashPattern = dashPattern;
        }
        if ((penFlags & 512) != 0)
        {
            PenAlignment alignment = (PenAlignment)BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            pen.Alignment = alignment;
        }
        if ((penFlags & 1024) != 0)
        {
            float[] compoundArray = ReadFloatArray(data, ref offset, MetafileRenderer3.acei);
            pen.CompoundArray = compoundArray;
        }

        // After two skipped integers, capType chooses which set of fields follows. These values go
        // onto the source (outlineMode, outlineScaler, atne) rather than the pen, so each custom
        // cap overwrites the one before.
        if ((penFlags & 2048) != 0)
        {
            customCapIsStart = true;
            BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            offset += MetafileRenderer3.aceg;
            int capType = BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            if (capType == 0)
            {
                // With capType 0, capMode goes to outlineMode and seven values go to outlineScaler
                // (six integers, then Offset as a float), followed by 16 skipped bytes.
                int capMode = BitConverter.ToInt32(data, offset);
                GetSource().outlineMode = capMode;
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler = default(Counters);
                GetSource().outlineScaler.Lines = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Columns = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Rows = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Tiles = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Frames = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Ratio = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Offset = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                offset += 16;
                // Modes 1 and 2 both end with a path whose points and types are copied into
                // customCapPath; any other mode leaves customCapPath null.
                if (capMode == 1)
                {
                    BitConverter.ToInt32(data, offset);
                    offset += MetafileRenderer3.aceg;
                    BitConverter.ToInt32(data, offset);
                    GraphicsPath capPath = ReadPath(data, ref offset);
                    customCapPath = new GraphicsPath(capPath.PathPoints, capPath.PathTypes);
                }
                else if (capMode == 2)
                {
                    BitConverter.ToInt32(data, offset);
                    offset += MetafileRenderer3.aceg;
                    GraphicsPath capPath = ReadPath(data, ref offset);
                    customCapPath = new GraphicsPath(capPath.PathPoints, capPath.PathTypes);
                }
            }
            else if (capType == 1)
            {
                // With capType 1, atne gets three floats, four integers and two more floats,
                // followed by 16 skipped bytes.
                GetSource().atne = default(LayoutMetrics2);
                GetSource().atne.primaryScale = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.secondaryScale = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.aoke = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.primaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.secondaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.tertiaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.quaternaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.primaryOffset = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.secondaryOffset = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                offset += 16;
            }
            // The width read earlier is written back after the cap fields.
            pen.Width = width;
        }

        // The end cap block has the same layout but sets customCapIsStart to false, so with both
        // caps present DrawPath treats the cap as an end cap, and customCapPath holds the end
        // cap's outline.
        if ((penFlags & 4096) != 0)
        {
            BitConverter.ToInt32(data, offset);
            customCapIsStart = false;
            offset += MetafileRenderer3.aceg;
            offset += MetafileRenderer3.aceg;
            int capType = BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            if (capType == 0)
            {
                int capMode = BitConverter.ToInt32(data, offset);
                GetSource().outlineMode = capMode;
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler = default(Counters);
                GetSource().outlineScaler.Lines = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Columns = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Rows = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Tiles = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Frames = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Ratio = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().outlineScaler.Offset = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                offset += 16;
                if (capMode == 1)
                {
                    BitConverter.ToInt32(data, offset);
                    offset += MetafileRenderer3.aceg;
                    GraphicsPath capPath = ReadPath(data, ref offset);
                    customCapPath = new GraphicsPath(capPath.PathPoints, capPath.PathTypes);
                }
                else if (capMode == 2)
                {
                    BitConverter.ToInt32(data, offset);
                    offset += MetafileRenderer3.aceg;
                    GraphicsPath capPath = ReadPath(data, ref offset);
                    customCapPath = new GraphicsPath(capPath.PathPoints, capPath.PathTypes);
                }
            }
            else if (capType == 1)
            {
                GetSource().atne = default(LayoutMetrics2);
                GetSource().atne.primaryScale = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.secondaryScale = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.aoke = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.primaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.secondaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.tertiaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.quaternaryCount = BitConverter.ToInt32(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.primaryOffset = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                GetSource().atne.secondaryOffset = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.aceg;
                offset += 16;
            }
            pen.Width = width;
        }

        // The pen's brush is a full brush object placed at the end of the pen data.
        Brush brush = ReadBrush(data, ref offset);
        pen.Brush = brush;
        return pen;
    }

    private GraphicsPath ReadPathData(byte[] data, ref int offset, int flags)
    {
        offset += MetafileRenderer3.aceg;
        int length = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        PointF[] points = ReadPoints(data, ref offset, length, GetCoordinateSize(flags));
        byte[] types = new byte[length];
        Array.Copy(data, offset, types, 0, length);

        GraphicsPath path = new GraphicsPath(points, types);
        offset += length;

        return path;
    }

    /// <summary>
    /// Decodes an image object: a skipped integer, then the image kind; kind zero returns null, so
    /// ReadObject stores nothing for it.
    /// </summary>
    private Image ReadImage(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602713));

        offset += MetafileRenderer3.aceg;
        int length;
        int intSize = MetafileRenderer3.aceg;
        Image image = null;
        int kindValue = BitConverter.ToInt32(data, offset);
        offset += intSize;

        ImageKind2 imageKind = (ImageKind2)kindValue;

        if (imageKind == default(ImageKind2))
            return image;

        bool isRawBitmap = false;
        length = 0;

        // The bitmap header holds width, height, stride, pixel format and one skipped integer.
        if (imageKind == ImageKind2.Bitmap)
        {
            int width = BitConverter.ToInt32(data, offset);
            offset += intSize;
            int height = BitConverter.ToInt32(data, offset);
            offset += intSize;
            int stride = BitConverter.ToInt32(data, offset);
            offset += intSize;
            PixelFormat pixelFormat = (PixelFormat)BitConverter.ToInt32(data, offset);
            offset += intSize;
            // When width, height and stride are all nonzero, raw pixels follow; otherwise the rest
            // of the payload is taken as an encoded image.
            isRawBitmap = width != 0 && height != 0 && stride != 0;
            offset += MetafileRenderer3.aceg;

            if (isRawBitmap)
            {
                // rowBytes is one row's packed width rounded up to whole bytes, e.g. width 10 at
                // 24 bits gives (240+7)/8 = 30; required is stride*height, e.g. 32*5 = 160.
                long rowBytes = ((long)width * Image.GetPixelFormatSize(pixelFormat) + 7) / 8;
                long required = (long)stride * height;
                // Negative sizes, a stride shorter than one row, or fewer remaining bytes than
                // required raise ArgumentOutOfRangeException; long arithmetic keeps the products
                // from overflowing int.
                if (width < 0 || height < 0 || stride < rowBytes || required > data.Length - offset)
                    throw new ArgumentOutOfRangeException();
                length = (int)required;
                byte[] pixels = new byte[length];
                Array.Copy(data, offset, pixels, 0, length);
                Bitmap bitmap = new Bitmap(width, height, pixelFormat);
                BitmapData bits = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, pixelFormat);
                try
                {
                    // Rows are copied one by one because the record stride and the locked bitmap's
                    // Stride can differ, and only rowBytes per row are copied.
                    for (int row = 0; row < height; row++)
                        Marshal.Copy(pixels, row * stride, bits.Scan0 + row * bits.Stride, (int)rowBytes);
                }
                finally
                {
                    bitmap.UnlockBits(bits);
                }
                image = bitmap;
            }
            else
                length = data.Length - offset;
        }
        else if (imageKind == ImageKind2.Metafile)
        {
            // The metafile header holds a metafile kind and a data length.
            int metafileKind = BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            length = BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;

            // For kind 2, when the next integer equals the constant, the offset skips that integer
            // plus 20 more bytes.
            if (metafileKind == 2 && BitConverter.ToInt32(data, offset) == -1698247209)
                offset += MetafileRenderer3.aceg + 20;
        }

        // Encoded bitmaps and metafiles are decoded by Image.FromStream over a MemoryStream that
        // wraps data directly.
        if (!isRawBitmap)
            image = Image.FromStream(new MemoryStream(data, offset, length));

        return image;
    }

    /// <summary>
    /// Reads a path object: a skipped integer, point count, path flags, points in the width chosen
    /// by bit 0x4000 of those flags, one type byte per point, then padding to a multiple of 4.
    /// </summary>
    private GraphicsPath ReadPath(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602702));

        offset += MetafileRenderer3.aceg;

        GraphicsPath graphicsPath = null;

        int size = MetafileRenderer3.acei;
        int count = BitConverter.ToInt32(data, offset);

        offset += MetafileRenderer3.aceg;
        int pathFlags = BitConverter.ToInt32(data, offset);

        offset += MetafileRenderer3.aceg;
        FillMode fillMode = GetFillMode(pathFlags);

        if (count > 0)
        {
            size = GetCoordinateSize(pathFlags);
            PointF[] points = ReadPoints(data, ref offset, count, size);
            byte[] types = new byte[count];

            Array.Copy(data, offset, types, 0, count);
            graphicsPath = new GraphicsPath(points, types);
            offset += count;
            // For example, 5 points add 5 type bytes plus 3 padding bytes, and 8 points need none.
            int remainder = count % 4;
            if (remainder > 0)
            {
                offset += 4 - remainder;
            }
        }
        else
            graphicsPath = new GraphicsPath();

        // The fill mode comes from bit 8192 of the path flags, so an empty path carries it too.
        graphicsPath.FillMode = fillMode;

        return graphicsPath;
    }

    /// <summary>
    /// Reads a region object: a skipped integer, a node count, the combine modes, then the first
    /// node and one more node per mode, folded left to right through CombineRegions.
    /// </summary>
    private Region ReadRegion(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602807));

        offset += MetafileRenderer3.aceg;
        int intSize = MetafileRenderer3.aceg;
        int nodeCount = BitConverter.ToInt32(data, offset);

        offset += intSize;
        // The node count is halved with integer division to give the number of combine modes; e.g.
        // 5 gives 2.
        nodeCount /= 2;
        CombineMode[] combineModes = new CombineMode[nodeCount];
        for (int index = 0; index < nodeCount; ++index)
        {
            int modeValue = BitConverter.ToInt32(data, offset);
            offset += intSize;
            CombineMode combineMode = (CombineMode)modeValue;
            // Modes are stored in the reverse of the order read, so the last mode read combines
            // the first pair.
            combineModes[combineModes.Length - 1 - index] = combineMode;
        }

        Region region = ReadRegionNode(data, ref offset, intSize);

        // The fold stops early when the data runs out and returns what has been combined so far.
        if (offset < data.Length && combineModes.Length != 0)
        {
            for (int index = 0; index < combineModes.Length; ++index)
            {
                if (offset >= data.Length)
                    break;

                CombineMode combineMode = combineModes[index];
                Region other = ReadRegionNode(data, ref offset, intSize);
                region = CombineRegions(region, other, combineMode);
            }
        }

        return region;
    }

    /// <summary>
    /// Reads a font object: a skipped integer, em size, unit, style, one skipped integer, then the
    /// UTF-16 family name.
    /// </summary>
    private Font ReadFont(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602812));

        offset += MetafileRenderer3.aceg;
        int floatSize = MetafileRenderer3.acei;
        var emSize = ReadNumber(data, offset, floatSize);
        offset += floatSize;
        // The size is divided by the source's current PageScale; e.g. 24 at a page scale of 2
        // becomes 12.
        emSize /= GetSource().PageScale();

        int unitValue = BitConverter.ToInt32(data, offset);

        offset += MetafileRenderer3.aceg;

        GraphicsUnit graphicsUnit = (GraphicsUnit)unitValue;
        int styleValue = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        FontStyle style = (FontStyle)styleValue;
        offset += MetafileRenderer3.aceg;

        int nameLength = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        // The name length counts UTF-16 characters, so it is doubled to get bytes; e.g. 5
        // characters read 10 bytes.
        int byteCount = nameLength << 1;

        char[] charArray = Encoding.Unicode.GetChars(data, offset, byteCount);
        offset += byteCount;

        string familyName = new string(charArray);
        Font font = new Font(familyName, emSize, style, graphicsUnit);
        // When the source knows the family name, the font is rebuilt from that entry in
        // FontResources().argo().Families; otherwise the family is looked up by name.
        int familyIndex = GetSource().FindFontFamilyIndex(familyName);

        if (familyIndex > -1)
            font = new Font(GetSource().FontResources().argo().Families[familyIndex], emSize, style, graphicsUnit);

        return font;
    }

    /// <summary>
    /// Fields in order: a skipped integer, flags, a skipped integer, alignment, line alignment,
    /// digit substitution and language, first tab offset, hotkey prefix, 12 skipped bytes,
    /// trimming, tab-stop count, range count, then the tab stops and the ranges.
    /// </summary>
    private StringFormat ReadStringFormat(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602797));

        offset += MetafileRenderer3.aceg;
        int intSize = MetafileRenderer3.aceg;
        int formatFlags = BitConverter.ToInt32(data, offset);
        offset += intSize;

        StringFormat stringFormat = new StringFormat((StringFormatFlags)formatFlags);

        offset += intSize;
        int alignment = BitConverter.ToInt32(data, offset);
        offset += intSize;
        stringFormat.Alignment = (StringAlignment)alignment;

        int lineAlignment = BitConverter.ToInt32(data, offset);
        offset += intSize;
        stringFormat.LineAlignment = (StringAlignment)lineAlignment;

        int digitSubstitution = BitConverter.ToInt32(data, offset);
        offset += intSize;
        StringDigitSubstitute substitute = (StringDigitSubstitute)digitSubstitution;

        // Only the low 16 bits carry the digit-substitution language.
        int digitLanguage = BitConverter.ToInt32(data, offset) & ushort.MaxValue;
        offset += intSize;
        stringFormat.SetDigitSubstitution(digitLanguage, substitute);

        float firstTabOffset = BitConverter.ToSingle(data, offset);
        offset += MetafileRenderer3.acei;

        int hotkeyPrefix = BitConverter.ToInt32(data, offset);
        offset += intSize;
        stringFormat.HotkeyPrefix = (HotkeyPrefix)hotkeyPrefix;

        offset += 12;

        int trimming = BitConverter.ToInt32(data, offset);
        offset += intSize;
        stringFormat.Trimming = (StringTrimming)trimming;

        int tabStopCount = BitConverter.ToInt32(data, offset);
        offset += intSize;

        int rangeCount = BitConverter.ToInt32(data, offset);
        offset += intSize;

        // Tab stops are set only for a positive count; firstTabOffset is read either way.
        if (tabStopCount > 0)
        {
            float[] tabStops = new float[tabStopCount];

            for (int index = 0; index < tabStopCount; ++index)
            {
                tabStops[index] = BitConverter.ToSingle(data, offset);
                offset += MetafileRenderer3.acei;
            }

            stringFormat.SetTabStops(firstTabOffset, tabStops);
        }

        if (rangeCount <= 0)
            return stringFormat;

        CharacterRange[] ranges = new CharacterRange[rangeCount];

        for (int index = 0; index < rangeCount; ++index)
        {
            int first = BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            int last = BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            // Ranges are stored as first and last and are turned into first plus length; e.g. 3
            // and 7 become CharacterRange(3,4).
            ranges[index] = new CharacterRange(first, last - first);
        }

        stringFormat.SetMeasurableCharacterRanges(ranges);

        return stringFormat;
    }

    /// <summary>
    /// Skips an integer, reads the brush kind and hands off to the matching reader; an unknown kind
    /// returns null without moving further.
    /// </summary>
    private Brush ReadBrush(byte[] data, ref int offset)
    {
        offset += MetafileRenderer3.aceg;
        BrushKind2 brushKind = (BrushKind2)BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        Brush brush = null;
        switch (brushKind)
        {
            case BrushKind2.SolidBrush:
                brush = new SolidBrush(ReadColor(data, ref offset));
                break;
            case BrushKind2.TextureBrush:
                brush = ReadTextureBrush(data, ref offset);
                break;
            case BrushKind2.HatchBrush:
                brush = ReadHatchBrush(data, ref offset);
                break;
            case BrushKind2.LienarGradientBrush:
                brush = ReadLinearGradientBrush(data, ref offset);
                break;
            case BrushKind2.PathGradientBrush:
                brush = ReadPathGradientBrush(data, ref offset);
                break;
        }

        return brush;
    }

    /// <summary>
    /// Hatch style, then two colors, foreground before background, each in ReadColor's byte order.
    /// </summary>
    private Brush ReadHatchBrush(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602770));

        int intSize = MetafileRenderer3.aceg;
        int hatchStyle = BitConverter.ToInt32(data, offset);
        offset += intSize;
        Color foreColor = ReadColor(data, ref offset);

        Color backColor = ReadColor(data, ref offset);

        HatchBrush hatchBrush = new HatchBrush((HatchStyle)hatchStyle, foreColor, backColor);
        return hatchBrush;
    }

    /// <summary>
    /// Reads gradient flags, wrap mode, the rectangle and four colors, then the optional matrix,
    /// blend and color blend in that order as the flags require.
    /// </summary>
    private Brush ReadLinearGradientBrush(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602779));

        LinearGradientBrush brush = null;
        int length = 4;
        int size = MetafileRenderer3.aceg;
        GradientFlags flags = ReadGradientFlags(data, ref offset);
        WrapMode wrapMode = ReadWrapMode(data, ref offset);
        size = MetafileRenderer3.acei;
        RectangleF rect = ReadRectangle(data, ref offset, size);
        Color[] colors = new Color[length];
        for (int index = 0; index < length; ++index)
        {
            Color color = ReadColor(data, ref offset);
            colors[index] = color;
        }
        // Only colors[0] and colors[1] seed the brush, at angle 0; the other two are read so the
        // offset stays in step.
        brush = new LinearGradientBrush(rect, colors[0], colors[1], 0.0f);

        // The Blend is reset to a new default before optional data can replace it.
        Blend blend = new Blend();
        brush.Blend = blend;
        brush.WrapMode = wrapMode;
        if ((flags & GradientFlags.Matrix) > 0)
        {
            Matrix transform = ReadMatrix(data, ref offset, size);
            brush.Transform = transform;
        }
        if ((flags & GradientFlags.Blend) > 0)
        {
            offset = ReadBlend(data, offset, MetafileRenderer3.acei, out float[] positions, out float[] factors);
            Blend factorBlend = new Blend();
            factorBlend.Factors = factors;
            factorBlend.Positions = positions;
            brush.Blend = factorBlend;
        }
        // The color blend is applied only when bytes remain after the earlier fields.
        if ((flags & GradientFlags.ColorBlend) > 0 && offset < data.Length)
        {
            ColorBlend colorBlend = ReadColorBlend(data, ref offset, MetafileRenderer3.acei);
            brush.InterpolationColors = colorBlend;
        }
        brush.GammaCorrection = ((flags & GradientFlags.GammaCorrection) > 0);
        return brush;
    }

    /// <summary>
    /// Reads flags, wrap mode, center color, center point, surround colors, a skipped integer and
    /// the boundary path, then the optional matrix, blend, color blend and focus scales.
    /// </summary>
    private Brush ReadPathGradientBrush(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602768));

        PathGradientBrush brush = null;
        GradientFlags flags = ReadGradientFlags(data, ref offset);

        Blend factorBlend;
        int index;

        int length;

        WrapMode wrapMode = ReadWrapMode(data, ref offset);
        Color color = ReadColor(data, ref offset);

        PointF centerPoint = ReadPoint(data, ref offset, MetafileRenderer3.acei);

        length = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        Color[] surroundColors = new Color[length];

        for (index = 0; index < length; index++)
        {
            Color surroundColor = ReadColor(data, ref offset);
            surroundColors[index] = surroundColor;
        }

        BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        // Only the boundary path's points build the brush; its types and fill mode are not passed
        // on.
        brush = new PathGradientBrush(ReadPath(data, ref offset).PathPoints, wrapMode);

        brush.CenterColor = color;
        brush.CenterPoint = centerPoint;
        brush.SurroundColors = surroundColors;

        Blend blend = new Blend();
        brush.Blend = blend;

        if ((flags & GradientFlags.Matrix) != 0)
        {
            Matrix transform = ReadMatrix(data, ref offset, MetafileRenderer3.acei);
            brush.Transform = transform;
        }

        if ((flags & GradientFlags.Blend) != 0)
        {
            offset = ReadBlend(data, offset, MetafileRenderer3.acei, out float[] positions, out float[] factors);
            factorBlend = new Blend();
            factorBlend.Factors = factors;
            factorBlend.Positions = positions;
            brush.Blend = factorBlend;
        }

        if ((flags & GradientFlags.ColorBlend) != 0)
        {
            ColorBlend colorBlend = ReadColorBlend(data, ref offset, MetafileRenderer3.acei);
            brush.InterpolationColors = colorBlend;
        }

        PointF focusScales;
        // Focus scales skip one integer and read a point whose X and Y become FocusScales.
        if ((flags & GradientFlags.FocusScales) != 0)
        {
            offset += MetafileRenderer3.aceg;
            focusScales = ReadPoint(data, ref offset, MetafileRenderer3.acei);
            brush.FocusScales = focusScales;
        }

        return brush;
    }

    /// <summary>
    /// Reads brush flags (bit 2 means a matrix follows), wrap mode, the optional matrix, then an
    /// image object through ReadImage; the matrix is applied after construction.
    /// </summary>
    private Brush ReadTextureBrush(byte[] data, ref int offset)
    {
        int brushFlags = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        bool hasTransform = (brushFlags & 2) != 0;
        WrapMode wrapMode = ReadWrapMode(data, ref offset);
        Matrix transform = null;

        if (hasTransform)
            transform = ReadMatrix(data, ref offset, MetafileRenderer3.acei);

        TextureBrush textureBrush = new TextureBrush(ReadImage(data, ref offset), wrapMode);

        if (hasTransform)
            textureBrush.Transform = transform;

        return textureBrush;
    }

    /// <summary>
    /// Flag bit 0x4000 selects aceh-sized coordinates; otherwise they are acei-sized, the width
    /// used for the other floats.
    /// </summary>
    private int GetCoordinateSize(int flags)
    {
        int value = flags;
        if ((value & 0x4000) == 0)
            return MetafileRenderer3.acei;
        else
            return MetafileRenderer3.aceh;
    }

    private WrapMode ReadWrapMode(byte[] data, ref int offset)
    {
        int value = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        return (WrapMode)value;
    }

    private GradientFlags ReadGradientFlags(byte[] data, ref int offset)
    {
        int value = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        return (GradientFlags)value;
    }

    /// <summary>
    /// Reads a count, then that many positions and factors, and sorts the positions with the
    /// factors reordered alongside; e.g. [1,0,0.5] with [a,b,c] become [0,0.5,1] and [b,c,a]. It
    /// returns the new offset instead of taking it by ref.
    /// </summary>
    private int ReadBlend(byte[] data, int offset, int size, out float[] positions, out float[] factors)
    {
        int position = offset;
        int count = BitConverter.ToInt32(data, position);
        position += MetafileRenderer3.aceg;
        positions = new float[count];
        factors = new float[count];
        for (int index = 0; index < count; ++index)
        {
            positions[index] = ReadNumber(data, position, MetafileRenderer3.acei);
            position += MetafileRenderer3.acei;
        }

        for (int index = 0; index < count; ++index)
        {
            factors[index] = ReadNumber(data, position, MetafileRenderer3.acei);
            position += MetafileRenderer3.acei;
        }

        Array.Sort(positions, factors);
        return position;
    }

    /// <summary>
    /// Count, positions, then colors; Array.Sort orders the positions ascending and moves each
    /// color with its position.
    /// </summary>
    private ColorBlend ReadColorBlend(byte[] data, ref int offset, int size)
    {
        int count = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        ColorBlend colorBlend = new ColorBlend(count);
        float[] positions = new float[count];
        for (int index = 0; index < count; ++index)
        {
            float position = ReadNumber(data, offset, size);
            offset += size;
            positions[index] = position;
        }
        Color[] colors = new Color[count];
        for (int index = 0; index < count; ++index)
        {
            Color color = ReadColor(data, ref offset);
            colors[index] = color;
        }
        Array.Sort(positions, colors);
        colorBlend.Positions = positions;
        colorBlend.Colors = colors;
        return colorBlend;
    }

    /// <summary>
    /// Reads count points in sequence, each an x then a y of the given width; a count of 0 gives an
    /// empty array.
    /// </summary>
    private PointF[] ReadPoints(byte[] data, ref int offset, int count, int size)
    {
        PointF[] points = new PointF[count];

        for (int index = 0; index < count; ++index)
        {
            points[index] = ReadPoint(data, ref offset, size);
        }
        return points;
    }

    /// <summary>
    /// The offset advances by two widths, one for x and one for y.
    /// </summary>
    private PointF ReadPoint(byte[] data, ref int offset, int size)
    {
        float x = ReadNumber(data, offset, size);
        offset += size;
        float y = ReadNumber(data, offset, size);
        offset += size;
        return new PointF(x, y);
    }

    /// <summary>
    /// Four numbers in the order x, y, width, height, each advancing the offset by size.
    /// </summary>
    private RectangleF ReadRectangle(byte[] data, ref int offset, int size)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602865));

        var x = ReadNumber(data, offset, size);
        offset += size;
        var y = ReadNumber(data, offset, size);
        offset += size;
        var width = ReadNumber(data, offset, size);
        offset += size;
        var height = ReadNumber(data, offset, size);
        offset += size;
        RectangleF rect = new RectangleF(x, y, width, height);

        return rect;
    }

    /// <summary>
    /// Reads at the offset but leaves it unchanged despite the ref parameter, so callers that read
    /// further must add the size themselves.
    /// </summary>
    private int ReadInt32(byte[] data, ref int offset)
    {
        int value = BitConverter.ToInt32(data, offset);
        return value;
    }

    /// <summary>
    /// Four bytes in blue, green, red, alpha order; e.g. hex 10 20 30 FF gives alpha 255, red 0x30,
    /// green 0x20, blue 0x10.
    /// </summary>
    private Color ReadColor(byte[] data, ref int offset)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602854));

        byte blue = data[offset];
        ++offset;
        byte green = data[offset];
        ++offset;
        byte red = data[offset];
        ++offset;
        byte alpha = data[offset];
        ++offset;

        return Color.FromArgb(alpha, red, green, blue);
    }

    /// <summary>
    /// Six numbers in the order m11, m12, m21, m22, dx, dy, matching the Matrix constructor.
    /// </summary>
    private Matrix ReadMatrix(byte[] data, ref int offset, int size)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602863));

        float[] elements = new float[6];
        for (int index = 0; index < elements.Length; ++index)
        {
            var element = ReadNumber(data, offset, size);
            offset += size;
            elements[index] = element;
        }

        return new Matrix(elements[0], elements[1], elements[2], elements[3], elements[4], elements[5]);
    }

    /// <summary>
    /// Bits 8 to 15 of the flags; e.g. 0x0103 gives mode 1, while GetObjectId gives 3.
    /// </summary>
    private CombineMode GetCombineMode(int flags)
    {
        int mode = (flags >> 8) & 0xFF;
        return (CombineMode)mode;
    }

    /// <summary>
    /// Flag bit 0x2000 set means Append, and clear means Prepend.
    /// </summary>
    private MatrixOrder GetMatrixOrder(int flags)
    {
        int value = flags;
        if ((value & 0x2000) == 0)
            return MatrixOrder.Prepend;

        return MatrixOrder.Append;
    }

    /// <summary>
    /// A count followed by that many numbers of the given width; a count of zero gives an empty
    /// array.
    /// </summary>
    private float[] ReadFloatArray(byte[] data, ref int offset, int size)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602836));
        int count = BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;
        float[] values = new float[count];
        for (int index = 0; index < count; ++index)
        {
            float value = ReadNumber(data, offset, size);
            offset += size;
            values[index] = value;
        }
        return values;
    }

    /// <summary>
    /// Skips one integer before the nested path object.
    /// </summary>
    private GraphicsPath ReadRegionPath(byte[] data, ref int offset, int size)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602821));

        BitConverter.ToInt32(data, offset);
        offset += MetafileRenderer3.aceg;

        return ReadPath(data, ref offset);
    }

    /// <summary>
    /// The node type comes first; rectangle, path, empty and infinite nodes each produce a new
    /// Region. An unrecognized type returns null, which CombineRegions rejects with
    /// ArgumentNullException.
    /// </summary>
    private Region ReadRegionNode(byte[] data, ref int offset, int size)
    {
        if (data == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602826));

        Region region = null;
        int nodeType = BitConverter.ToInt32(data, offset);

        offset += MetafileRenderer3.aceg;

        switch ((RegionKind2)nodeType)
        {
            case RegionKind2.Rectangle:
                region = new Region(ReadRectangle(data, ref offset, size));
                break;

            case RegionKind2.GraphpicsPath:
                GraphicsPath path = ReadRegionPath(data, ref offset, size);
                if (path == null)
                    break;

                region = new Region(path);
                break;

            case RegionKind2.Empty:
                region = new Region(RectangleF.Empty);
                region.MakeEmpty();
                break;

            case RegionKind2.Infinity:
                region = new Region();
                region.MakeInfinite();
                break;
        }
        return region;
    }

    /// <summary>
    /// Replace returns a clone of other; every other listed mode changes region in place and
    /// returns it, and an unlisted mode returns region unchanged.
    /// </summary>
    private Region CombineRegions(Region region, Region other, CombineMode combineMode)
    {
        if (region == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602931));

        if (other == null)
            throw new ArgumentNullException(StringResolver.Decode(-75602920));

        switch (combineMode)
        {
            case CombineMode.Replace:
                region = other.Clone();
                break;

            case CombineMode.Intersect:
                region.Intersect(other);
                break;

            case CombineMode.Union:
                region.Union(other);
                break;

            case CombineMode.Xor:
                region.Xor(other);
                break;

            case CombineMode.Exclude:
                region.Exclude(other);
                break;

            case CombineMode.Complement:
                region.Complement(other);
                break;
        }

        return region;
    }

    /// <summary>
    /// The low byte of the flags, so ids run from 0 to 255.
    /// </summary>
    private int GetObjectId(int flags)
    {
        int value = flags;

        int objectId = (value & 0xFF);
        return objectId;
    }

    /// <summary>
    /// Bit 32768 set means the record carries an inline color instead of a brush id.
    /// </summary>
    private bool IsColorBrush(int flags)
    {
        int value = flags;

        return (value & 32768) > 0;
    }

    /// <summary>
    /// Bit 8192 set means Winding, and clear means Alternate.
    /// </summary>
    private FillMode GetFillMode(int flags)
    {
        FillMode fillMode;
        if ((flags & 8192) != 0)
            fillMode = FillMode.Winding;
        else
            fillMode = FillMode.Alternate;
        return fillMode;
    }

    /// <summary>
    /// With the color bit set, reads four color bytes and returns the shared colorBrush recolored.
    /// The next inline color changes that same object, so the result must not be kept beyond the
    /// current draw. Otherwise it reads a brush id and looks it up.
    /// </summary>
    private Brush ReadRecordBrush(byte[] data, ref int offset, int flags)
    {
        Brush brush;
        if (IsColorBrush(flags))
        {
            Color color = ReadColor(data, ref offset);
            if (colorBrush == null)
                colorBrush = new SolidBrush(color);
            else
                colorBrush.Color = color;
            brush = colorBrush;
        }
        else
        {
            int brushId = BitConverter.ToInt32(data, offset);
            offset += MetafileRenderer3.aceg;
            brush = GetResources().GetBrush(brushId);
        }
        return brush;
    }

    /// <summary>
    /// Four 32-bit integers, x, y, width and height, each advancing the offset by the aceg size.
    /// </summary>
    private Rectangle ReadRectangleInt(byte[] data, ref int offset)
    {
        int size = MetafileRenderer3.aceg;
        int x = BitConverter.ToInt32(data, offset);
        offset += size;
        int y = BitConverter.ToInt32(data, offset);
        offset += size;
        int width = BitConverter.ToInt32(data, offset);
        offset += size;
        int height = BitConverter.ToInt32(data, offset);
        offset += size;
        return new Rectangle(x, y, width, height);
    }

    /// <summary>
    /// A GetDC record in any metafile other than EmfPlusDual turns passthrough on. While it is on,
    /// each record typed between EmfMin and EmfMax is played with PlayRecord, and the first record
    /// outside that range turns it off. The GetDC record itself is not played here.
    /// </summary>
    private void HandleGdiRecords(EmfPlusRecordType recordType, int flags, int dataSize, IntPtr data, PlayRecordCallback callback)
    {
        if (recordType == EmfPlusRecordType.GetDC && GetMetafileType() != MetafileType.EmfPlusDual)
        {
            playingGdiRecords = true;
        }
        else
        {
            if (!playingGdiRecords)
                return;
            if (!(recordType >= EmfPlusRecordType.EmfMin && recordType <= EmfPlusRecordType.EmfMax))
            {
                playingGdiRecords = false;
                return;
            }
            PlayRecord(recordType, flags, dataSize, data, callback);
        }
    }

    /// <summary>
    /// Only NaN fields are rejected; infinite or negative sizes pass.
    /// </summary>
    private bool IsValidRectangle(RectangleF rect)
    {
        return !float.IsNaN(rect.X) && !float.IsNaN(rect.Y) && (!float.IsNaN(rect.Width) && !float.IsNaN(rect.Height));
    }

    /// <summary>
    /// False for NaN and for either infinity; GetRotationAngle uses it to fall back to 0.
    /// </summary>
    private bool IsFinite(double value)
    {
        return !double.IsNaN(value) && !double.IsInfinity(value);
    }

    /// <summary>
    /// Saves the image at quality 100 with the encoder whose MIME type equals the resolved string.
    /// If no encoder matches, the stream stays empty; any exception sets it to null.
    /// </summary>
    private void EncodeImage(Image image, out MemoryStream stream)
    {
        try
        {
            EncoderParameter qualityParameter = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 100L);
            EncoderParameters parameters = new EncoderParameters(1);
            parameters.Param[0] = qualityParameter;
            ImageCodecInfo encoder = null;
            stream = new MemoryStream();

            foreach (ImageCodecInfo codec in ImageCodecInfo.GetImageEncoders())
            {
                if (codec.MimeType == StringResolver.Decode(-75602921))
                {
                    encoder = codec;
                    break;
                }
            }

            if (encoder != null)
                image.Save(stream, encoder, parameters);
        }
        catch (Exception)
        {
            stream = null;
        }
    }

    /// <summary>
    /// True if any character lies between 2304 and 2431 inclusive (0x0900 to 0x097F); an empty
    /// string gives false.
    /// </summary>
    private bool ContainsDevanagari(string text)
    {
        string value = text;

        for (int index = 0; index < value.Length; ++index)
        {
            char c = value[index];

            if ((uint)c >= 2304U)
            {
                if ((int)c <= 2431)
                    return true;
            }
        }

        return false;
    }
}
