/*
 * Plays back parts of enhanced-metafile records onto a drawing surface. It reads record payloads
 * from unmanaged memory or byte arrays, maps logical coordinates to device coordinates with GDI's
 * LPtoDP and DPtoLP on the handle from GetDeviceContext().kkp(), builds bitmaps from DIB data, and
 * lays out and draws text and pixel records through GetSource(). The byte-array readers advance an
 * offset the caller passes by ref, so successive reads must follow the record's field order. The
 * point and size conversions read the device context's mapping at the moment they are called, so
 * any mapping change must happen before them.
 */
using Microsoft.IO;
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;

internal sealed partial class EmfRecordPlayer : MetafileRenderer
{
    /// <summary>
    /// Strokes a single-pixel record. The record's point is converted to device space and used as
    /// both ends of a two-point line, drawn with a pen of the record's colour. Drawing is skipped
    /// when the kam()/kal() test on the point's box returns true. Otherwise the clip segments and
    /// viewport blocks for that box are prepared before the stroke and released after it. The pen
    /// is disposed in the finally block, so it is freed even if drawing throws.
    /// </summary>
    private void DrawOutline(IntPtr a)
    {
        PixelColorEntry c = (PixelColorEntry)ReadStructure(a, typeof(PixelColorEntry));
        Color d = ColorFromRgb(c.crColor);
        PointF e = ToDevicePoint((PointF)c.ptlPixel);
        PointF[] f = { e, e };
        Pen p = new Pen(d);
        try
        {
            // Running min/max of the points, in the order minX, maxX, minY, maxY. The max values
            // start at 0, not float.MinValue. For the single point (5, 7) the box becomes (5, 7,
            // 0, 0).
            float c2 = float.MaxValue, c3 = 0, c4 = float.MaxValue, c5 = 0;
            foreach (PointF pointF in f)
            {
                if (pointF.Y < c4)
                {
                    c4 = pointF.Y;
                }

                if (pointF.X < c2)
                {
                    c2 = pointF.X;
                }

                if (pointF.Y > c5)
                {
                    c5 = pointF.Y;
                }

                if (pointF.X > c3)
                {
                    c3 = pointF.X;
                }
            }

            RectangleF g = new RectangleF(c2, c4, c3 - c2, c5 - c4);
            bool m = false;
            // The box's Y is shifted by __n6cb1bbe37574bdd0fefa0ae4() before the test, which is
            // the same offset used for the band and block queries below.
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                m = renderContext.__n846a445fc3a7e322428d606d().kal(g.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + g.Y, g.Width, g.Height);
            }

            if (!m)
            {
                if (clipEnabled)
                {
                    // Both ends of the line share e.Y, so the band starts at e.Y and has height 0.
                    float n = Math.Min(e.Y, e.Y);
                    float o = Math.Abs(e.Y - e.Y);
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz(renderContext.__n6cb1bbe37574bdd0fefa0ae4() + n, renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, o);
                    ReleaseSegments(segments);
                }

                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, g.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + g.Y, g.Width, g.Height);
                    ReleaseBlocks(blocks);
                }

                // Drawing goes through GetSource(). The null calls that follow pair with the
                // ReleaseSegments and ReleaseBlocks calls made before the stroke.
                GetSource().StrokeLines(p, f);
                if (clipEnabled)
                {
                    ReleaseSegments((LayoutNode[])null);
                }

                ReleaseBlocks((ViewportCell[])null);
            }
        }
        finally
        {
            p.Dispose();
        }
    }

    [System.Security.SecuritySafeCritical]
    private ValueType ReadStructure(IntPtr a, Type c)
    {
        // The type is checked here because Marshal.PtrToStructure needs a type to know the layout
        // it copies from the pointer.
        if (c == null)
        {
            throw new Exception(StringResolver.Decode(-75905716));
        }

        return (ValueType)Marshal.PtrToStructure(a, c);
    }
    /// <summary>
    /// Fills a boxed struct field by field from unmanaged memory, in the order Type.GetFields
    /// returns, with no padding between fields. Each scalar field advances the pointer by
    /// Marshal.SizeOf of its type. An array field reads as many elements as the most recent uint
    /// field held; if no uint field came before it, the count is 0 and the array is empty. The
    /// struct is passed boxed, so SetValue changes that boxed copy, and the same box is returned.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private ValueType ReadStructureFields(IntPtr a, ValueType c)
    {
        Type type = c.GetType();
        IntPtr intPtr = new IntPtr(a.ToInt64());
        FieldInfo[] fields = type.GetFields();
        uint num = 0u;
        for (int i = 0; i < fields.Length; i++)
        {
            FieldInfo fieldInfo = fields[i];
            Type fieldType = fieldInfo.FieldType;
            if (!fieldType.IsArray)
            {
                object value = Marshal.PtrToStructure(intPtr, fieldType);
                fieldInfo.SetValue(c, value, BindingFlags.Public, null, CultureInfo.InvariantCulture);
                // Only uint fields update the count, and a later uint overwrites an earlier one.
                // For fields (uint n = 3, T[] items), items gets 3 elements.
                if (fieldType == typeof(uint))
                {
                    num = (uint)value;
                }

                int num2 = Marshal.SizeOf(fieldType);
                intPtr = new IntPtr(intPtr.ToInt64() + num2);
                continue;
            }

            Type elementType = fieldType.GetElementType();
            int num3 = Marshal.SizeOf(elementType);
            ArrayList arrayList = new ArrayList();
            for (int j = 0; j < num; j++)
            {
                object obj = null;
                obj = Marshal.PtrToStructure(intPtr, elementType);
                arrayList.Add(obj);
                intPtr = new IntPtr(intPtr.ToInt64() + num3);
            }

            Array value2 = arrayList.ToArray(elementType);
            fieldInfo.SetValue(c, value2, BindingFlags.Instance, null, CultureInfo.InvariantCulture);
        }

        return c;
    }
    /// <summary>
    /// Works like ReadStructureFields, except the array length comes from the field whose name
    /// equals the third parameter. That field's boxed value is unboxed with (int), so it must be an
    /// int or the cast throws. If no field has that name, every array field is read as empty.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private ValueType ReadStructureFieldsUntil(IntPtr a, ValueType c, string e)
    {
        Type type = c.GetType();
        IntPtr intPtr = new IntPtr(a.ToInt64());
        FieldInfo[] fields = type.GetFields();
        int num = 0;
        for (int i = 0; i < fields.Length; i++)
        {
            FieldInfo fieldInfo = fields[i];
            Type fieldType = fieldInfo.FieldType;
            if (!fieldType.IsArray)
            {
                object value = Marshal.PtrToStructure(intPtr, fieldType);
                fieldInfo.SetValue(c, value, BindingFlags.Public, null, CultureInfo.InvariantCulture);
                if (fieldInfo.Name == e)
                {
                    num = (int)value;
                }

                int num2 = Marshal.SizeOf(fieldType);
                intPtr = new IntPtr(intPtr.ToInt64() + num2);
                continue;
            }

            Type elementType = fieldType.GetElementType();
            int num3 = Marshal.SizeOf(elementType);
            ArrayList arrayList = new ArrayList();
            for (int j = 0; j < num; j++)
            {
                object obj = null;
                obj = Marshal.PtrToStructure(intPtr, elementType);
                arrayList.Add(obj);
                intPtr = new IntPtr(intPtr.ToInt64() + num3);
            }

            Array value2 = arrayList.ToArray(elementType);
            fieldInfo.SetValue(c, value2, BindingFlags.Instance, null, CultureInfo.InvariantCulture);
        }

        return c;
    }
    /// <summary>
    /// Maps one logical point to device space with LPtoDP. The point is truncated to integers
    /// first. It is then multiplied by 100, converted, and divided back by 100, so the result keeps
    /// fractions that the integer conversion would otherwise drop: (12.7, 3.2) is sent as (1200,
    /// 300). If either coordinate's magnitude is above 21474836, the multiplier becomes 1, because
    /// times 100 it would no longer fit in an int.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private PointF ToDevicePoint(PointF a)
    {
        int num = 100;
        int num2 = 21474836;
        Point point = Point.Truncate(a);
        if (Math.Abs(point.X) > num2 || Math.Abs(point.Y) > num2)
        {
            num = 1;
        }

        point.X *= num;
        point.Y *= num;
        PackedPoint2[] array = new PackedPoint2[1] { (PackedPoint2)point };
        GdiNative.LPtoDP(GetDeviceContext().kkp(), array, 1);
        point = (Point)array[0];
        return new PointF((float)point.X / (float)num, (float)point.Y / (float)num);
    }
    /// <summary>
    /// Same LPtoDP mapping without the ×100 step, so the device result is whole numbers.
    /// ToDeviceRectangleScaled and the *Scaled size helpers build on it.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private PointF ToDevicePointRaw(PointF a)
    {
        Point point = Point.Truncate(a);
        PackedPoint2[] array = new PackedPoint2[1] { (PackedPoint2)point };
        GdiNative.LPtoDP(GetDeviceContext().kkp(), array, 1);
        point = (Point)array[0];
        return point;
    }
    /// <summary>
    /// Converts the location as a point, but the width and height as distances, so the mapping's
    /// origin offset moves only the location.
    /// </summary>
    public RectangleF ToDeviceRectangle(RectangleF a)
    {
        RectangleF result = RectangleF.Empty;
        result.Location = ToDevicePoint(a.Location);
        result.Width = DeviceWidth(a.Width);
        result.Height = DeviceHeight(a.Height);
        return result;
    }
    public RectangleF ToDeviceRectangleScaled(RectangleF a)
    {
        RectangleF result = RectangleF.Empty;
        result.Location = ToDevicePointRaw(a.Location);
        result.Width = DeviceWidthScaled(a.Width);
        result.Height = DeviceHeightScaled(a.Height);
        return result;
    }
    /// <summary>
    /// Converts the point (a, a) and keeps X. The Y input is irrelevant as long as the mapping does
    /// not mix axes.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private float ToDeviceX(float a)
    {
        Point point = new Point((int)a, (int)a);
        PackedPoint2[] array = new PackedPoint2[1] { (PackedPoint2)point };
        GdiNative.LPtoDP(GetDeviceContext().kkp(), array, 1);
        point = (Point)array[0];
        return point.X;
    }
    [System.Security.SecuritySafeCritical]
    private float ToDeviceY(float a)
    {
        Point point = new Point((int)a, (int)a);
        PackedPoint2[] array = new PackedPoint2[1] { (PackedPoint2)point };
        GdiNative.LPtoDP(GetDeviceContext().kkp(), array, 1);
        point = (Point)array[0];
        return point.Y;
    }
    /// <summary>
    /// Returns only the scale part of the mapping: both (a, a) and the origin are converted, and
    /// their X values subtracted, so any offset cancels. With a mapping that doubles X and adds 50,
    /// 10 gives 70 − 50 = 20.
    /// </summary>
    private float DeviceWidth(float a)
    {
        PointF pointF = new PointF(a, a);
        PointF pointF2 = ToDevicePoint(pointF);
        PointF pointF3 = ToDevicePoint(PointF.Empty);
        return pointF2.X - pointF3.X;
    }
    private float DeviceWidthScaled(float a)
    {
        PointF pointF = new PointF(a, a);
        PointF pointF2 = ToDevicePointRaw(pointF);
        PointF pointF3 = ToDevicePointRaw(PointF.Empty);
        return pointF2.X - pointF3.X;
    }
    private float DeviceHeight(float a)
    {
        PointF pointF = new PointF(a, a);
        PointF pointF2 = ToDevicePoint(pointF);
        PointF pointF3 = ToDevicePoint(PointF.Empty);
        return pointF2.Y - pointF3.Y;
    }
    private float DeviceHeightScaled(float a)
    {
        PointF pointF = new PointF(a, a);
        PointF pointF2 = ToDevicePointRaw(pointF);
        PointF pointF3 = ToDevicePointRaw(PointF.Empty);
        return pointF2.Y - pointF3.Y;
    }
    /// <summary>
    /// Inverse direction using DPtoLP. The input is truncated and no ×100 step is applied, so the
    /// result is whole numbers.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private PointF ToLogicalPoint(PointF a)
    {
        Point point = Point.Truncate(a);
        PackedPoint2[] array = new PackedPoint2[1] { (PackedPoint2)point };
        GdiNative.DPtoLP(GetDeviceContext().kkp(), array, 1);
        point = (Point)array[0];
        return point;
    }
    /// <summary>
    /// Logical distance found as the difference of two converted points, so the DPtoLP offset
    /// cancels the same way it does in DeviceWidth.
    /// </summary>
    private float LogicalWidth(float a)
    {
        PointF pointF = new PointF(a, a);
        PointF pointF2 = ToLogicalPoint(pointF);
        PointF pointF3 = ToLogicalPoint(PointF.Empty);
        return pointF2.X - pointF3.X;
    }
    private float LogicalHeight(float a)
    {
        PointF pointF = new PointF(a, a);
        PointF pointF2 = ToLogicalPoint(pointF);
        PointF pointF3 = ToLogicalPoint(PointF.Empty);
        return pointF2.Y - pointF3.Y;
    }
    private RectangleF ToLogicalRectangle(RectangleF a)
    {
        RectangleF result = RectangleF.Empty;
        result.Location = ToLogicalPoint(a.Location);
        result.Width = LogicalWidth(a.Width);
        result.Height = LogicalHeight(a.Height);
        return result;
    }
    /// <summary>
    /// Reads four consecutive Int32 values (x, y, width, height) starting at the ref offset. The
    /// offset ends IntSize × 4 further on. BitConverter throws if the array is too short.
    /// </summary>
    private GlyphBounds ReadViewport(byte[] a, ref int c)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75905705));
        }

        int num = IntSize;
        int x = BitConverter.ToInt32(a, c);
        c += num;
        int y = BitConverter.ToInt32(a, c);
        c += num;
        int width = BitConverter.ToInt32(a, c);
        c += num;
        int height = BitConverter.ToInt32(a, c);
        c += num;
        return new GlyphBounds(x, y, width, height);
    }
    /// <summary>
    /// Reads the given number of Int32 values from the ref offset; a count of 0 returns an empty
    /// array without moving the offset.
    /// </summary>
    private int[] ReadInt32Array(byte[] a, int c, ref int e)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75905676));
        }

        int[] array = new int[c];
        for (int i = 0; i < c; i++)
        {
            int num = BitConverter.ToInt32(a, e);
            e += IntSize;
            array[i] = num;
        }

        return array;
    }
    /// <summary>
    /// Reads the given number of coordinate pairs, each 32-bit when the last flag is true and
    /// 16-bit otherwise, and converts each pair to device space with ToDevicePoint. The ref offset
    /// moves past all pairs read.
    /// </summary>
    private PointF[] ReadPointArray(byte[] a, int c, ref int e, bool i)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75905775));
        }

        PointF[] array = new PointF[c];
        for (int j = 0; j < c; j++)
        {
            int x2 = ReadInt(a, ref e, i);
            int y2 = ReadInt(a, ref e, i);
            Point point = new Point(x2, y2);
            array[j] = ToDevicePoint(point);
        }

        return array;
    }
    private int ReadInt(byte[] a, ref int c, bool e)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75905740));
        }

        // Short values are sign-extended to int. The offset then advances by the matching width.
        int result = ((!e) ? ((int)BitConverter.ToInt16(a, c)) : BitConverter.ToInt32(a, c));
        c += ((!e) ? ShortSize : IntSize);
        return result;
    }
    [System.Security.SecuritySafeCritical]
    private void EnsureAdvancedGraphicsMode()
    {
        // GetGraphicsMode returns 0 on failure, and in that case nothing is changed. Mode 2 is
        // GDI's advanced mode, which is only set when the current mode differs.
        int graphicsMode = GdiNative.GetGraphicsMode(GetDeviceContext().kkp());
        if (graphicsMode > 0 && graphicsMode != 2)
        {
            GdiNative.SetGraphicsMode(GetDeviceContext().kkp(), 2);
        }
    }
    /// <summary>
    /// Converts each short point to a device point. A null array throws, and an empty one gives an
    /// empty result.
    /// </summary>
    private PointF[] ToPointFArray(ShortPoint[] a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75906345));
        }

        PointF[] array = new PointF[a.Length];
        int i = 0;
        int num = a.Length;
        for (; i < num; i++)
        {
            array[i] = ToDevicePoint((PointF)a[i]);
        }
        return array;
    }
    /// <summary>
    /// Despite the name, each point goes through ToDevicePoint, the same logical-to-device
    /// conversion as ToPointFArray.
    /// </summary>
    private PointF[] ToLogicalPoints(PackedPoint2[] a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75906345));
        }

        PointF[] array = new PointF[a.Length];
        int i = 0;
        int num = a.Length;
        for (; i < num; i++)
        {
            array[i] = ToDevicePoint((PointF)a[i]);
        }
        return array;
    }
    /// <summary>
    /// Only widens each short pair to a PackedPoint2; no coordinate conversion is applied here.
    /// </summary>
    private PackedPoint2[] ToDevicePoints(ShortPoint[] a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75906319));
        }

        PackedPoint2[] array = new PackedPoint2[a.Length];
        int i = 0;
        int num = a.Length;
        for (; i < num; i++)
        {
            ShortPoint shortPoint = a[i];
            array[i] = new PackedPoint2((int)shortPoint.x, (int)shortPoint.y);
        }

        return array;
    }
    /// <summary>
    /// Builds a new array one longer than the input: element 0 is kla() converted with
    /// ToDevicePoint, and the input points follow unchanged. kla() is called twice, and only the
    /// second result is used.
    /// </summary>
    private PointF[] PrependCurrentPoint(PointF[] a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75906319));
        }

        GetDeviceContext().kla();
        PointF[] array = new PointF[a.Length + 1];
        array[0] = ToDevicePoint(GetDeviceContext().kla());
        Array.Copy(a, 0, array, 1, a.Length);
        return array;
    }
    private Matrix CreateMatrix(Matrix2 a)
    {
        return new Matrix(a.M11, a.M12, a.M21, a.M22, a.Dx, a.Dy);
    }
    /// <summary>
    /// Direction in degrees from (a, c) to (e, i), normalised to the range [0, 360). Acos gives
    /// 0–180 from the X difference over the distance, and the sign is flipped when i &lt; c. From
    /// (0,0) to (0,−1): acos(0) = 90, negated to −90, then 270. Coincident points return 0.
    /// </summary>
    private float ComputeAngle(float a, float c, float e, float i)
    {
        double num = Math.Sqrt(Math.Pow(e - a, 2.0) + Math.Pow(i - c, 2.0));
        float num2 = 0f;
        if (num != 0.0)
        {
            num2 = (float)((float)Math.Acos((e - a) / num) / Math.PI * 180.0);
            if (i < c)
            {
                num2 = 0f - num2;
            }

            num2 = ((!(num2 >= 0f)) ? (360f + num2) : num2);
        }

        return num2;
    }
    /// <summary>
    /// Uses ArcTo with both radial points set to the same value to read the point kla() reports
    /// after the arc. The value kla() held beforehand is passed back to kkr, and the post-arc value
    /// is returned.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private PointF GetArcCurrentPoint(Rectangle a, Point c)
    {
        PointF pointF = GetDeviceContext().kla();
        GdiNative.ArcTo(GetDeviceContext().kkp(), a.Left, a.Top, a.Right, a.Bottom, c.X, c.Y, c.X, c.Y);
        PointF result = GetDeviceContext().kla();
        GetDeviceContext().kkr(pointF);
        return result;
    }
    /// <summary>
    /// Copies the DIB bits that start (first parameter − 2 × IntSize) bytes past the base pointer,
    /// with the byte count given by the second parameter. It then creates a device-dependent bitmap
    /// from them; flag 4 is CBM_INIT, so the bits are used to initialise it. Image.FromHbitmap
    /// makes a managed copy, which is why the GDI handle can be deleted straight after. When
    /// creation fails, the result is null.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private Bitmap CreateBitmapFromDib(int a, uint c, IntPtr e, IntPtr i, int p)
    {
        a -= 2 * IntSize;
        IntPtr intPtr = new IntPtr(e.ToInt64() + a);
        byte[] array = new byte[(int)c];
        byte[] array2 = array;
        Marshal.Copy(intPtr, array2, 0, array.Length);
        IntPtr intPtr2 = GdiNative.CreateDIBitmap(GetDeviceContext().kkp(), i, 4u, array, i, (uint)p);
        Bitmap result = null;
        if (intPtr2 != IntPtr.Zero)
        {
            result = Image.FromHbitmap(intPtr2);
        }

        GdiNative.DeleteObject(intPtr2);
        return result;
    }
    /// <summary>
    /// Same offset and copy as CreateBitmapFromDib, but the target is a 1-plane, 1-bit-per-pixel
    /// bitmap sized from the BitmapInfoHeader at the header pointer. Its rows (biHeight of them)
    /// are filled with SetDIBits before the managed copy is taken.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private Bitmap CreateBitmapFromBits(int a, uint c, IntPtr e, IntPtr i, int p)
    {
        a -= 2 * IntSize;
        IntPtr intPtr = new IntPtr(e.ToInt64() + a);
        byte[] array = new byte[(int)c];
        byte[] array2 = array;
        Marshal.Copy(intPtr, array2, 0, array.Length);
        BitmapInfoHeader header = (BitmapInfoHeader)ReadStructure(i, typeof(BitmapInfoHeader));
        IntPtr intPtr2 = GdiNative.CreateBitmap(header.biWidth, header.biHeight, 1u, 1u, IntPtr.Zero);
        GdiNative.SetDIBits(GetDeviceContext().kkp(), intPtr2, 0u, (uint)header.biHeight, array, i, (uint)p);
        Bitmap result = null;
        if (intPtr2 != IntPtr.Zero)
        {
            result = Image.FromHbitmap(intPtr2);
        }

        GdiNative.DeleteObject(intPtr2);
        return result;
    }
    /// <summary>
    /// Same copy and CreateDIBitmap call as CreateBitmapFromDib, but the raw GDI handle is
    /// returned; the caller owns it and must delete it.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private IntPtr CreateDibHandle(int a, uint c, IntPtr e, IntPtr i, int p)
    {
        a -= 2 * IntSize;
        IntPtr intPtr = new IntPtr(e.ToInt64() + a);
        byte[] array = new byte[(int)c];
        byte[] destination = array;
        Marshal.Copy(intPtr, destination, 0, array.Length);
        return GdiNative.CreateDIBitmap(GetDeviceContext().kkp(), i, 4u, array, i, (uint)p);
    }
    /// <summary>
    /// Turns a logical font height into points: the absolute height is converted to device units,
    /// multiplied by 72 and divided by kli().X. A device height of 20 with kli().X of 96 gives 15.
    /// </summary>
    private float ToPointSize(float a)
    {
        a = Math.Abs(a);
        float num = DeviceHeight(a) * 72f;
        PointF pointF = GetDeviceContext().kli();
        return Math.Abs(num / pointF.X);
    }
    /// <summary>
    /// Fetches outline text metrics for a font by selecting its HFONT into a 1×1 bitmap's device
    /// context. The first GetOutlineTextMetricsEx call asks for the size, and the second fills a
    /// buffer of that size. If anything throws, the ref font is replaced with the DEFAULT_GUI_FONT
    /// object from kko().annc and the same steps run again. The caller's variable then refers to
    /// that font. When the size query returns 0, default metrics are returned.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private FontFamily2 GetOutlineMetrics(ref Font a)
    {
        try
        {
            if (a == null)
            {
                throw new Exception(StringResolver.Decode(-75906416));
            }

            FontFamily2 result = default(FontFamily2);
            IntPtr hfont = a.ToHfont();
            Bitmap bitmap = new Bitmap(1, 1);
            try
            {
                Graphics graphics = Graphics.FromImage(bitmap);
                try
                {
                    IntPtr hdc = graphics.GetHdc();
                    IntPtr hdc2 = GdiNative.SelectObject(hdc, hfont);
                    int num = GdiNative.GetOutlineTextMetricsEx(hdc, 0, IntPtr.Zero);
                    if (num != 0)
                    {
                        IntPtr intPtr = Marshal.AllocHGlobal(num);
                        num = GdiNative.GetOutlineTextMetricsEx(hdc, num, intPtr);
                        if (num != 0)
                        {
                            result = (FontFamily2)ReadStructure(intPtr, typeof(FontFamily2));
                        }

                        Marshal.FreeHGlobal(intPtr);
                    }

                    // The previously selected object is put back before the HFONT is deleted, and
                    // the HDC is released before the Graphics is disposed.
                    GdiNative.SelectObject(hdc, hdc2);
                    GdiNative.DeleteObject(hfont);
                    graphics.ReleaseHdc(hdc);
                }
                finally
                {
                    if (graphics != null)
                    {
                        ((IDisposable)graphics).Dispose();
                    }
                }
            }
            finally
            {
                ((IDisposable)bitmap).Dispose();
            }

            return result;
        }
        catch
        {
            // A null font, or any exception from the steps above, leads here; this retry has no
            // catch of its own.
            a = GetDeviceContext().kko().annc(GuiFontNames.DEFAULT_GUI_FONT) as Font;
            if (a == null)
            {
                throw new Exception(StringResolver.Decode(-75906416));
            }

            FontFamily2 result2 = default(FontFamily2);
            IntPtr intPtr2 = a.ToHfont();
            Bitmap bitmap2 = new Bitmap(1, 1);
            try
            {
                Graphics graphics2 = Graphics.FromImage(bitmap2);
                try
                {
                    IntPtr hdc3 = graphics2.GetHdc();
                    IntPtr hdc4 = GdiNative.SelectObject(hdc3, intPtr2);
                    int num2 = GdiNative.GetOutlineTextMetricsEx(hdc3, 0, IntPtr.Zero);
                    if (num2 != 0)
                    {
                        IntPtr intPtr3 = Marshal.AllocHGlobal(num2);
                        num2 = GdiNative.GetOutlineTextMetricsEx(hdc3, num2, intPtr3);
                        if (num2 != 0)
                        {
                            result2 = (FontFamily2)ReadStructure(intPtr3, typeof(FontFamily2));
                        }

                        Marshal.FreeHGlobal(intPtr3);
                    }

                    GdiNative.SelectObject(hdc3, hdc4);
                    GdiNative.DeleteObject(intPtr2);
                    graphics2.ReleaseHdc(hdc3);
                }
                finally
                {
                    if (graphics2 != null)
                    {
                        ((IDisposable)graphics2).Dispose();
                    }
                }
            }
            finally
            {
                ((IDisposable)bitmap2).Dispose();
            }

            return result2;
        }
    }
    /// <summary>
    /// Prepares a typographic StringFormat and moves the ref origin according to kld()'s text-align
    /// flags. Unless the last flag is true, the string is measured with GetTextExtentPoint32 and
    /// that width converted to device units. Right alignment moves X left by the full width, and
    /// center by half the width while also setting Center alignment. With TA_UPDATECP set, the
    /// origin is replaced by kla() in device units before these shifts.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    private StringFormat CreateStringFormat(string a, FontFamily2 c, ref PointF e, bool i)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75906382));
        }

        float num = 0f;
        if (!i)
        {
            IntegerSize size;
            GdiNative.GetTextExtentPoint32(GetDeviceContext().kkp(), a, a.Length, out size);
            num = DeviceWidth((float)size.Width);
        }

        DrawMode oLbLx = GetDeviceContext().kld();
        // GenericTypographic is cloned so that setting flags here does not change the shared
        // instance.
        StringFormat stringFormat = (StringFormat.GenericTypographic.Clone() as StringFormat);
        if ((oLbLx & DrawMode.TA_UPDATECP) != 0)
        {
            e = ToDevicePoint(GetDeviceContext().kla());
        }

        switch (oLbLx & DrawMode.TA_CENTER)
        {
            case DrawMode.TA_CENTER:
                stringFormat.Alignment = StringAlignment.Center;
                e.X -= num / 2f;
                break;
            case DrawMode.TA_RIGHT:
                e.X -= num;
                break;
        }

        // Baseline alignment moves Y up by the ascent. Bottom alignment moves it up by ascent −
        // descent + line gap: with 12, −4 and 1 that is 17.
        switch (oLbLx & DrawMode.TA_BASELINE)
        {
            case DrawMode.TA_BASELINE:
                {
                    float num5 = c.otmMacAscent;
                    e.Y -= num5;
                    break;
                }
            case DrawMode.TA_BOTTOM:
                {
                    float num4 = c.otmMacAscent - c.otmMacDescent + c.otmMacLineGap;
                    e.Y -= num4;
                    break;
                }
        }

        if ((oLbLx & DrawMode.TA_RTLREADING) != 0)
        {
            stringFormat.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
        }

        return stringFormat;
    }
    /// <summary>
    /// Draws text either as a string or, when the fourth parameter is true, as the glyph array; an
    /// empty glyph array draws nothing. When not in glyph mode and klb() is true, the string is
    /// added to the path from kkx() instead of drawn. With no font, nothing is drawn. A zero angle
    /// from klj() falls back to defaultAngle. A non-zero angle rotates the drawing transform around
    /// the text location and then draws at the origin.
    /// </summary>
    private void DrawGlyphs(string a, Font c, ushort[] e, bool i, StringFormat p, RectangleF s, FontFamily2 x, float y)
    {
        if (!i && a == null)
        {
            throw new Exception(StringResolver.Decode(-75906382));
        }

        if (i && e == null)
        {
            throw new Exception(StringResolver.Decode(-75906491));
        }

        if (p == null)
        {
            throw new Exception(StringResolver.Decode(-75906433));
        }

        if (i && e.Length == 0)
        {
            return;
        }

        float num = GetDeviceContext().klj();
        if (!i && GetDeviceContext().klb() && c != null)
        {
            // This path branch returns early, so no rotation or brush is applied to text added to
            // the path.
            GetDeviceContext().kkx().AddString(a, c.FontFamily, (int)c.Style, c.SizeInPoints, s.Location, p);
            return;
        }

        if (c != null)
        {
            if (num == 0f)
            {
                num = defaultAngle;
            }

            if (num != 0f)
            {
                // State is stored through kkr(SaveState()) before the transform is changed; kkq()
                // is passed back after drawing to undo it.
                GetDeviceContext().kkr(GetSource().SaveState());
                // Width and height are swapped because the text box is laid out at a quarter-turn.
                float height = s.Height;
                s.Height = s.Width;
                s.Width = height;
                Matrix matrix = new Matrix();
                // The extra offset after rotating depends on the angle range. [−45, 0) moves by
                // the ascent on Y, (0, 45] by the ascent on X, and [135, 180] by half the ascent
                // upward. Other positive angles move 1.5 × ascent on X and half the ascent on Y.
                // Angles below −45 get the rotation only.
                if (num >= -45f && num < 0f)
                {
                    PointF pointF0 = new PointF(s.X, s.Y);
                    matrix.Translate(s.X, s.Y);
                    matrix.RotateAt(num, pointF0, MatrixOrder.Append);
                    matrix.Translate(0f, (float)x.otmMacAscent, MatrixOrder.Append);
                }
                else if (num > 0f && num <= 45f)
                {
                    PointF pointF = new PointF(s.X, s.Y);
                    matrix.Translate(s.X, s.Y);
                    matrix.RotateAt(num, pointF, MatrixOrder.Append);
                    matrix.Translate((float)x.otmMacAscent, 0f, MatrixOrder.Append);
                }
                else if (num >= 135f && num <= 180f)
                {
                    PointF pointF2 = new PointF(s.X, s.Y);
                    matrix.Translate(s.X, s.Y);
                    matrix.RotateAt(num, pointF2, MatrixOrder.Append);
                    matrix.Translate(0f, -x.otmMacAscent / 2, MatrixOrder.Append);
                }
                else if (num > 0f)
                {
                    PointF pointF3 = new PointF(s.X, s.Y);
                    matrix.Translate(s.X, s.Y);
                    matrix.RotateAt(num, pointF3, MatrixOrder.Append);
                    matrix.Translate(x.otmMacAscent * 1.5f, x.otmMacAscent / 2, MatrixOrder.Append);
                }
                else
                {
                    PointF pointF4 = new PointF(s.X, s.Y);
                    matrix.Translate(s.X, s.Y);
                    matrix.RotateAt(num, pointF4, MatrixOrder.Append);
                }

                // The matrix is prepended, so it acts before the existing transform. Location is
                // then cleared, because the translation already carries it.
                GetSource().__nafe1a1088dec31100418974f(matrix, MatrixOrder.Prepend);
                s.Location = PointF.Empty;
            }

            // The brush colour comes from kle() and the brush is disposed even if DrawGlyphText
            // throws.
            Brush brush = new SolidBrush(GetDeviceContext().kle());
            try
            {
                ((LayeredGraphics)GetSource()).DrawGlyphText(a, e, i, c, brush, s, p, y);
            }
            finally
            {
                ((IDisposable)brush).Dispose();
            }

            if (num != 0f)
            {
                GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkq());
            }
        }
    }
}
