using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// Código: Reproduz registros de metarquivo EMF sobre a superfície de desenho.
/// 
/// Code: Plays back EMF metafile records onto the drawing surface.
/// </summary>
internal sealed partial class EmfRecordPlayer : MetafileRenderer
{
    /// <summary>
    /// Código: Reproduz um registro de polígono. Converte os pontos, adiciona o
    /// polígono ao caminho ativo ou o desenha, e registra a área ocupada.
    /// 
    /// Code: Plays a polygon record. Converts the points, adds the polygon to
    /// the active path or draws it, and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    private void PlayPolygon(nint record)
    {
        GraphicsPath path;
        bool hidden;
        RectangleF bounds;
        LayoutNode[] segments;
        ViewportCell[] blocks;

        PolyPointsRecord polygon;
        polygon = default;
        polygon = (PolyPointsRecord)ReadStructureFields(record, polygon);
        PointF[] points = ToPointFArray(polygon.apts);
        try
        {
            if (GetDeviceContext().klb())
            {
                GetDeviceContext().kkx().AddPolygon(points);
            }
            else
            {
                path = new GraphicsPath(GetDeviceContext().klh());
                path.AddPolygon(points);
                bounds = path.GetBounds(GetGraphics().Transform);
                hidden = false;
                if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
                {
                    hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
                }
                if (!hidden)
                {
                    if (clipEnabled)
                    {
                        RectangleF transformedBounds =
                        path.GetBounds(GetGraphics().Transform);
                        segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                        (
                            renderContext.__n6cb1bbe37574bdd0fefa0ae4() + transformedBounds.Y,
                            renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                            transformedBounds.Height
                        );
                        ReleaseSegments(segments);
                    }
                    if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                    {
                        blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                        (
                            renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                            bounds.X,
                            renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                            bounds.Width,
                            bounds.Height
                        );
                        ReleaseBlocks(blocks);
                    }
                    if (GetDeviceContext().kkv() != null)
                    {
                        GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkv(), path);
                    }
                    if (GetDeviceContext().kkw() != null)
                    {
                        GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkw(), path);
                    }
                    if (clipEnabled)
                    {
                        ReleaseSegments(null);
                    }
                    ReleaseBlocks(null);
                }
                path.Dispose();
            }
        }
        catch
        {
        }
    }

    /// <summary>
    /// Código: Reproduz a mudança do modo ICM no contexto de dispositivo.
    /// 
    /// Code: Plays an ICM mode change on the device context.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    [SecuritySafeCritical]
    private void PlaySetIcmMode(nint record)
    {
        Type modeType = typeof(ModeInfo);
        ModeInfo modeInfo = (ModeInfo)ReadStructure(record, modeType);
        GdiNative.SetICMMode(GetDeviceContext().kkp(), modeInfo.iMode);
    }

    /// <summary>
    /// Código: Reproduz um registro StretchDIBits. Aplica a transformação do mundo
    /// do contexto de dispositivo, desenha a imagem atual ou transfere os bits DIB
    /// do registro, e registra a área ocupada.
    /// 
    /// Code: Plays a StretchDIBits record. Applies the device context's world
    /// transform, draws the current image or transfers the record's DIB bits,
    /// and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    [SecuritySafeCritical]
    private void PlayStretchDiBits(IntPtr record)
    {
        Matrix matrix = null;
        BitBltInfo bitBlt = (BitBltInfo)ReadStructure(record, typeof(BitBltInfo));
        if
        (
            bitBlt.rclBounds.Width >= 0
            || bitBlt.rclBounds.Height >= 0
            || bitBlt.rclBounds.TopLeft.X != 0
            || bitBlt.rclBounds.TopLeft.Y != 0
        )
        {
            GraphicsState graphicsState = null;
            Matrix2 xform = default;
            bool transformApplied = false;
            if
            (
                GdiNative.GetWorldTransform(GetDeviceContext().kkp(), ref xform)
                &&
                (
                    xform.M11 != 1f
                    || xform.M12 != 0f
                    || xform.M21 != 0f
                    || xform.M22 != 1f
                    || xform.Dx != 0f
                    || xform.Dy != 0f
                )
            )
            {
                try
                {
                    graphicsState = GetSource().__ndc1a8148433dd749252914eb();
                    matrix = new Matrix
                    (
                        xform.M11,
                        xform.M12,
                        xform.M21,
                        xform.M22,
                        xform.Dx,
                        xform.Dy
                    );
                    GetSource().__nafe1a1088dec31100418974f(matrix, MatrixOrder.Prepend);
                    transformApplied = true;
                }
                catch
                {
                }
            }
            if (GetDeviceContext().kky() != null)
            {
                RectangleF srcRect = default;
                srcRect.X = ToDeviceX(bitBlt.xSrc);
                srcRect.Y = ToDeviceY(bitBlt.ySrc);
                srcRect.Width = DeviceWidth(bitBlt.cxSrc);
                srcRect.Height = DeviceHeight(bitBlt.cySrc);
                RectangleF destRect = default;
                destRect.X = ToDeviceX(bitBlt.xDest);
                destRect.Y = ToDeviceY(bitBlt.yDest);
                destRect.Width = DeviceWidth(bitBlt.cxDest);
                destRect.Height = DeviceHeight(bitBlt.cyDest);
                RectangleF bounds = destRect;
                bool hidden = false;
                if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
                {
                    hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
                }
                if (!hidden)
                {
                    if (clipEnabled)
                    {
                        LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                        (
                            renderContext.__n6cb1bbe37574bdd0fefa0ae4() + destRect.Y,
                            renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                            destRect.Height
                        );
                        ReleaseSegments(segments);
                    }
                    if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                    {
                        ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                        (
                            renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                            bounds.X,
                            renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                            bounds.Width,
                            bounds.Height
                        );
                        ReleaseBlocks(blocks);
                    }
                    GetSource().__nafe1a1088dec31100418974f
                    (
                        (Image)GetDeviceContext().kky(),
                        destRect,
                        srcRect,
                        GetDeviceContext().kkz().PageUnit
                    );
                    if (clipEnabled)
                    {
                        ReleaseSegments(null);
                    }
                    ReleaseBlocks(null);
                }
            }
            else
            {
                int headerOffset = bitBlt.offBmiSrc;
                headerOffset -= 2 * MetafileRenderer.IntSize;
                IntPtr headerPointer = new IntPtr(record.ToInt64() + headerOffset);
                _ = (BitmapInfoHeader)ReadStructure(headerPointer, typeof(BitmapInfoHeader));
                int bitsOffset = bitBlt.offBitsSrc;
                uint bitsSize = (uint)bitBlt.cbBitsSrc;
                Rectangle sourceRectangle = new Rectangle(bitBlt.xSrc, bitBlt.ySrc, bitBlt.cxSrc, bitBlt.cySrc);
                Rectangle destinationRectangle = new Rectangle(bitBlt.xDest, bitBlt.yDest, bitBlt.cxDest, bitBlt.cyDest);
                DrawDib
                (
                    bitsOffset,
                    bitsSize,
                    record,
                    headerPointer,
                    destinationRectangle,
                    sourceRectangle,
                    (RasterOperation2)(uint)bitBlt.dwRop,
                    bitBlt.iUsageSrc,
                    true,
                    (Bitmap)null,
                    false
                );
            }
            if (transformApplied && graphicsState != null)
            {
                GetSource().__nafe1a1088dec31100418974f(graphicsState);
            }
        }
    }

    /// <summary>
    /// Código: Lê os bits DIB do registro para uma imagem de 32 bits, gira 180 graus
    /// com espelhamento horizontal e devolve a imagem carregada de um fluxo PNG.
    /// 
    /// Code: Reads the record's DIB bits into a 32-bit image, rotates it by 180
    /// degrees with a horizontal flip and returns the image loaded from a PNG stream.
    /// </summary>
    /// <param name="bitsOffset">
    /// Código: Deslocamento dos bits do bitmap no registro
    /// Code: Offset of the bitmap bits in the record
    /// </param>
    /// <param name="bitsSize">
    /// Código: Tamanho dos dados do bitmap em bytes
    /// Code: Bitmap data size in bytes
    /// </param>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    /// <param name="header">
    /// Código: Ponteiro para cabeçalho do bitmap
    /// Code: Pointer to bitmap header
    /// </param>
    /// <param name="headerInfo">
    /// Código: Estrutura com informações do cabeçalho do bitmap
    /// Code: Structure with bitmap header information
    /// </param>
    /// <param name="headerSize">
    /// Código: Tamanho do cabeçalho do bitmap em bytes
    /// Code: Bitmap header size in bytes
    /// </param>
    /// <returns>
    /// Código: Imagem corrigida e rotacionada
    /// Code: Corrected and rotated image
    /// </returns>
    private Image ReadDibImage(int bitsOffset, uint bitsSize, IntPtr record, nint header, BitmapInfoHeader headerInfo, int headerSize)
    {
        byte[] bits;
        bitsOffset -= 2 * MetafileRenderer.IntSize;
        IntPtr bitsPointer = new IntPtr(record.ToInt64() + bitsOffset);
        Bitmap bitmap = new Bitmap
        (
            headerInfo.biWidth,
            headerInfo.biHeight,
            PixelFormat.Format32bppPArgb
        );
        BitmapData image = new BitmapData();
        Rectangle rect = new Rectangle(0, 0, headerInfo.biWidth, headerInfo.biHeight);
        bitmap.LockBits(rect, ImageLockMode.WriteOnly,
            PixelFormat.Format32bppPArgb, image);
        long capacity = (long)Math.Abs(image.Stride) * image.Height;
        int count = (int)Math.Min((long)bitsSize, Math.Min(capacity, (long)int.MaxValue));
        bits = new byte[count];
        Marshal.Copy(bitsPointer, bits, 0, bits.Length);
        Marshal.Copy(bits, 0, image.Scan0, bits.Length);
        bitmap.UnlockBits(image);
        bitmap.RotateFlip(RotateFlipType.Rotate180FlipX);
        MemoryStream memoryStream = new MemoryStream();
        bitmap.Save(memoryStream, ImageFormat.Png);
        bitmap.Dispose();
        Image result = Image.FromStream(memoryStream);
        return result;
    }

    /// <summary>
    /// Código: Reproduz um registro PolyBezier16. Adiciona as curvas de Bézier ao
    /// caminho ativo ou as desenha com a caneta atual e registra a área ocupada.
    /// 
    /// Code: Plays a PolyBezier16 record. Adds the Bézier curves to the active
    /// path or draws them with the current pen and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    private void PlayPolyBezier16(nint record)
    {
        float minY;
        float maxY;
        float bottom;
        float top;
        float left;
        float right;
        PolyPoints16Record polyRecord;
        polyRecord = default;
        polyRecord = (PolyPoints16Record)ReadStructureFields(record, polyRecord);
        PointF[] points = ToLogicalPoints(polyRecord.apts);
        if (GetDeviceContext().klb())
        {
            GetDeviceContext().kkx().AddBeziers(points);
            return;
        }
        if (GetDeviceContext().kkw() != null)
        {
            left = float.MaxValue;
            right = float.MinValue;
            top = float.MaxValue;
            bottom = float.MinValue;
            foreach (PointF point in points)
            {
                if (point.Y < top)
                {
                    top = point.Y;
                }
                if (point.X < left)
                {
                    left = point.X;
                }
                if (point.Y > bottom)
                {
                    bottom = point.Y;
                }
                if (point.X > right)
                {
                    right = point.X;
                }
            }
            RectangleF bounds = new RectangleF(left, top, right - left, bottom - top);
            bool hidden = false;
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
            }
            if (!hidden)
            {
                if (clipEnabled)
                {
                    minY = float.MaxValue;
                    maxY = float.MinValue;
                    foreach (PointF point in points)
                    {
                        if (point.Y < minY)
                        {
                            minY = point.Y;
                        }
                        if (point.Y > maxY)
                        {
                            maxY = point.Y;
                        }
                    }
                    float height = maxY - minY;
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                    (
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + minY,
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        height
                    );
                    ReleaseSegments(segments);
                }
                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                    (
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        bounds.X,
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                        bounds.Width,
                        bounds.Height
                    );
                    ReleaseBlocks(blocks);
                }
                GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkw(), points);
                if (clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
        }
    }

    /// <summary>
    /// Código: Reproduz um registro PolyBezier. Adiciona as curvas de Bézier ao
    /// caminho ativo ou as desenha com a caneta atual e registra a área ocupada.
    /// 
    /// Code: Plays a PolyBezier record. Adds the Bézier curves to the active
    /// path or draws them with the current pen and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    private void PlayPolyBezier(nint record)
    {
        float minY;
        float maxY;
        float bottom;
        float top;
        float left;
        float right;
        PolyPointsRecord polyRecord;
        polyRecord = default;
        polyRecord = (PolyPointsRecord)ReadStructureFields(record, polyRecord);
        PointF[] points = ToPointFArray(polyRecord.apts);
        if (GetDeviceContext().klb())
        {
            GetDeviceContext().kkx().AddBeziers(points);
            return;
        }
        if (GetDeviceContext().kkw() != null)
        {
            left = float.MaxValue;
            right = float.MinValue;
            top = float.MaxValue;
            bottom = float.MinValue;
            foreach (PointF point in points)
            {
                if (point.Y < top)
                {
                    top = point.Y;
                }
                if (point.X < left)
                {
                    left = point.X;
                }
                if (point.Y > bottom)
                {
                    bottom = point.Y;
                }
                if (point.X > right)
                {
                    right = point.X;
                }
            }
            RectangleF bounds = new RectangleF(left, top, right - left, bottom - top);
            bool hidden = false;
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
            }
            if (!hidden)
            {
                if (clipEnabled)
                {
                    minY = float.MaxValue;
                    maxY = float.MinValue;
                    foreach (PointF point in points)
                    {
                        if (point.Y < minY)
                        {
                            minY = point.Y;
                        }
                        if (point.Y > maxY)
                        {
                            maxY = point.Y;
                        }
                    }
                    float height = maxY - minY;
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                    (
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + minY,
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        height
                    );
                    ReleaseSegments(segments);
                }
                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                    (
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        bounds.X,
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                        bounds.Width,
                        bounds.Height
                    );
                    ReleaseBlocks(blocks);
                }
                GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkw(), points);
                if (clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
        }
    }

    /// <summary>
    /// Código: Reproduz um registro Polygon16. Adiciona o polígono ao caminho ativo
    /// ou o preenche e contorna com o pincel e a caneta atuais, e registra a área ocupada.
    /// 
    /// Code: Plays a Polygon16 record. Adds the polygon to the active path or
    /// fills and outlines it with the current brush and pen, and registers the
    /// occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    private void PlayPolygon16(nint record)
    {
        GraphicsPath path;
        bool hidden;
        RectangleF bounds;
        LayoutNode[] segments;
        ViewportCell[] blocks;

        PolyPoints16Record polygon;
        polygon = default;
        polygon = (PolyPoints16Record)ReadStructureFields(record, polygon);
        PointF[] points = ToLogicalPoints(polygon.apts);
        try
        {
            if (GetDeviceContext().klb())
            {
                GetDeviceContext().kkx().AddPolygon(points);
            }
            else
            {
                path = new GraphicsPath(GetDeviceContext().klh());
                path.AddPolygon(points);
                bounds = path.GetBounds(GetGraphics().Transform);
                hidden = false;
                if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
                {
                    hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
                }
                if (!hidden)
                {
                    if (clipEnabled)
                    {
                        RectangleF transformedBounds =
                        path.GetBounds(GetGraphics().Transform);
                        segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                        (
                            renderContext.__n6cb1bbe37574bdd0fefa0ae4() + transformedBounds.Y,
                            renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                            transformedBounds.Height
                        );
                        ReleaseSegments(segments);
                    }
                    if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                    {
                        blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                        (
                            renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                            bounds.X,
                            renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                            bounds.Width,
                            bounds.Height
                        );
                        ReleaseBlocks(blocks);
                    }
                    if (GetDeviceContext().kkv() != null)
                    {
                        GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkv(), path);
                    }
                    if (GetDeviceContext().kkw() != null)
                    {
                        GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkw(), path);
                    }
                    if (clipEnabled)
                    {
                        ReleaseSegments(null);
                    }
                    ReleaseBlocks(null);
                }
                path.Dispose();
            }
        }
        catch
        {
        }
    }

    /// <summary>
    /// Código: Reproduz um registro Polyline16. Adiciona as linhas ao caminho ativo
    /// ou as desenha com a caneta atual e registra a área ocupada.
    /// 
    /// Code: Plays a Polyline16 record. Adds the lines to the active path or
    /// draws them with the current pen and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    private void PlayPolyline16(nint record)
    {
        float minY;
        float maxY;
        float bottom;
        float top;
        float left;
        float right;
        PolyPoints16Record polyRecord;
        polyRecord = default;
        polyRecord = (PolyPoints16Record)ReadStructureFields(record, polyRecord);
        PointF[] points = ToLogicalPoints(polyRecord.apts);
        if (GetDeviceContext().klb())
        {
            GetDeviceContext().kkx().AddLines(points);
            return;
        }
        if (GetDeviceContext().kkw() != null)
        {
            left = float.MaxValue;
            right = float.MinValue;
            top = float.MaxValue;
            bottom = float.MinValue;
            foreach (PointF point in points)
            {
                if (point.Y < top)
                {
                    top = point.Y;
                }
                if (point.X < left)
                {
                    left = point.X;
                }
                if (point.Y > bottom)
                {
                    bottom = point.Y;
                }
                if (point.X > right)
                {
                    right = point.X;
                }
            }
            RectangleF bounds = new RectangleF(left, top, right - left, bottom - top);
            bool hidden = false;
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
            }
            if (!hidden)
            {
                if (clipEnabled)
                {
                    minY = float.MaxValue;
                    maxY = float.MinValue;
                    foreach (PointF point in points)
                    {
                        if (point.Y < minY)
                        {
                            minY = point.Y;
                        }
                        if (point.Y > maxY)
                        {
                            maxY = point.Y;
                        }
                    }
                    float height = maxY - minY;
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                    (
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + minY,
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        height
                    );
                    ReleaseSegments(segments);
                }
                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                    (
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        bounds.X,
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                        bounds.Width,
                        bounds.Height
                    );
                    ReleaseBlocks(blocks);
                }
                GetSource().__n7533e28c7c5cd53355822e52(GetDeviceContext().kkw(), points);
                if (clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
        }
    }

    /// <summary>
    /// Código: Reproduz um registro Polyline. Adiciona as linhas ao caminho ativo
    /// ou as desenha com a caneta atual e registra a área ocupada.
    /// 
    /// Code: Plays a Polyline record. Adds the lines to the active path or
    /// draws them with the current pen and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    private void PlayPolyline(nint record)
    {
        float minY;
        float maxY;
        float bottom;
        float top;
        float left;
        float right;
        PolyPointsRecord polyRecord;
        polyRecord = default;
        polyRecord = (PolyPointsRecord)ReadStructureFields(record, polyRecord);
        PointF[] points = ToPointFArray(polyRecord.apts);
        if (GetDeviceContext().klb())
        {
            GetDeviceContext().kkx().AddLines(points);
            return;
        }
        if (GetDeviceContext().kkw() != null)
        {
            left = float.MaxValue;
            right = float.MinValue;
            top = float.MaxValue;
            bottom = float.MinValue;
            foreach (PointF point in points)
            {
                if (point.Y < top)
                {
                    top = point.Y;
                }
                if (point.X < left)
                {
                    left = point.X;
                }
                if (point.Y > bottom)
                {
                    bottom = point.Y;
                }
                if (point.X > right)
                {
                    right = point.X;
                }
            }
            RectangleF bounds = new RectangleF(left, top, right - left, bottom - top);
            bool hidden = false;
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
            }
            if (!hidden)
            {
                if (clipEnabled)
                {
                    minY = float.MaxValue;
                    maxY = float.MinValue;
                    foreach (PointF point in points)
                    {
                        if (point.Y < minY)
                        {
                            minY = point.Y;
                        }
                        if (point.Y > maxY)
                        {
                            maxY = point.Y;
                        }
                    }
                    float height = maxY - minY;
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                    (
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + minY,
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        height
                    );
                    ReleaseSegments(segments);
                }
                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                    (
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        bounds.X,
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                        bounds.Width,
                        bounds.Height
                    );
                    ReleaseBlocks(blocks);
                }
                GetSource().__n7533e28c7c5cd53355822e52(GetDeviceContext().kkw(), points);
                if (clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
        }
    }

    /// <summary>
    /// Código: Reproduz um registro PolyBezierTo16. Começa as curvas no ponto atual,
    /// atualiza o ponto atual do contexto de dispositivo, adiciona as curvas ao
    /// caminho ativo ou as desenha, e registra a área ocupada.
    /// 
    /// Code: Plays a PolyBezierTo16 record. Starts the curves at the current point,
    /// updates the device context's current point, adds the curves to the active
    /// path or draws them, and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    [SecuritySafeCritical]
    private void PlayPolyBezierTo16(nint record)
    {
        PolyPoints16Record polyRecord;
        polyRecord = default(PolyPoints16Record);
        polyRecord = (PolyPoints16Record)ReadStructureFields(record, polyRecord);
        PointF[] recordPoints = ToLogicalPoints(polyRecord.apts);
        PointF[] points = PrependCurrentPoint(recordPoints);
        GdiNative.PolyBezierTo(GetDeviceContext().kkp(), polyRecord.apts, polyRecord.cpts);
        if (GetDeviceContext().klb())
        {
            GetDeviceContext().kkx().AddBeziers(points);
            return;
        }
        if (GetDeviceContext().kkw() != null)
        {
            float left = float.MaxValue;
            float right = float.MinValue;
            float top = float.MaxValue;
            float bottom = float.MinValue;
            foreach (PointF point in points)
            {
                if (point.Y < top)
                {
                    top = point.Y;
                }
                if (point.X < left)
                {
                    left = point.X;
                }
                if (point.Y > bottom)
                {
                    bottom = point.Y;
                }
                if (point.X > right)
                {
                    right = point.X;
                }
            }
            RectangleF bounds = new RectangleF(left, top, right - left, bottom - top);
            bool hidden = false;
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
            }
            if (!hidden)
            {
                if (clipEnabled)
                {
                    float minY = float.MaxValue;
                    float maxY = float.MinValue;
                    foreach (PointF point in points)
                    {
                        if (point.Y < minY)
                        {
                            minY = point.Y;
                        }
                        if (point.Y > maxY)
                        {
                            maxY = point.Y;
                        }
                    }
                    float height = maxY - minY;
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                    (
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + minY,
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        height
                    );
                    ReleaseSegments(segments);
                }
                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                    (
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        bounds.X,
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                        bounds.Width,
                        bounds.Height
                    );
                    ReleaseBlocks(blocks);
                }
                GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkw(), points);
                if (clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
        }
    }

    /// <summary>
    /// Código: Reproduz um registro PolyBezierTo. Começa as curvas no ponto atual,
    /// atualiza o ponto atual do contexto de dispositivo, adiciona as curvas ao
    /// caminho ativo ou as desenha, e registra a área ocupada.
    /// 
    /// Code: Plays a PolyBezierTo record. Starts the curves at the current point,
    /// updates the device context's current point, adds the curves to the active
    /// path or draws them, and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    [SecuritySafeCritical]
    private void PlayPolyBezierTo(nint record)
    {
        PolyPointsRecord polyRecord;
        polyRecord = default(PolyPointsRecord);
        polyRecord = (PolyPointsRecord)ReadStructureFields(record, polyRecord);
        PointF[] recordPoints = ToPointFArray(polyRecord.apts);
        PointF[] points = PrependCurrentPoint(recordPoints);
        GdiNative.PolyBezierTo(GetDeviceContext().kkp(), ToDevicePoints(polyRecord.apts), polyRecord.cpts);
        if (GetDeviceContext().klb())
        {
            GetDeviceContext().kkx().AddBeziers(points);
            return;
        }
        if (GetDeviceContext().kkw() != null)
        {
            float left = float.MaxValue;
            float right = float.MinValue;
            float top = float.MaxValue;
            float bottom = float.MinValue;
            foreach (PointF point in points)
            {
                if (point.Y < top)
                {
                    top = point.Y;
                }
                if (point.X < left)
                {
                    left = point.X;
                }
                if (point.Y > bottom)
                {
                    bottom = point.Y;
                }
                if (point.X > right)
                {
                    right = point.X;
                }
            }
            RectangleF bounds = new RectangleF(left, top, right - left, bottom - top);
            bool hidden = false;
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
            }
            if (!hidden)
            {
                if (clipEnabled)
                {
                    float minY = float.MaxValue;
                    float maxY = float.MinValue;
                    foreach (PointF point in points)
                    {
                        if (point.Y < minY)
                        {
                            minY = point.Y;
                        }
                        if (point.Y > maxY)
                        {
                            maxY = point.Y;
                        }
                    }
                    float height = maxY - minY;
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                    (
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + minY,
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        height
                    );
                    ReleaseSegments(segments);
                }
                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                    (
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        bounds.X,
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                        bounds.Width,
                        bounds.Height
                    );
                    ReleaseBlocks(blocks);
                }
                GetSource().__nafe1a1088dec31100418974f(GetDeviceContext().kkw(), points);
                if (clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
        }
    }

    /// <summary>
    /// Código: Reproduz um registro PolylineTo16. Começa as linhas no ponto atual,
    /// atualiza o ponto atual do contexto de dispositivo, adiciona as linhas ao
    /// caminho ativo ou as desenha, e registra a área ocupada.
    /// 
    /// Code: Plays a PolylineTo16 record. Starts the lines at the current point,
    /// updates the device context's current point, adds the lines to the active
    /// path or draws them, and registers the occupied area.
    /// </summary>
    /// <param name="record">
    /// Código: Ponteiro para os dados do registro
    /// Code: Pointer to the record data
    /// </param>
    [SecuritySafeCritical]
    private void PlayPolylineTo16(nint record)
    {
        PolyPoints16Record polyRecord;
        polyRecord = default(PolyPoints16Record);
        polyRecord = (PolyPoints16Record)ReadStructureFields(record, polyRecord);
        PointF[] recordPoints = ToLogicalPoints(polyRecord.apts);
        PointF[] points = PrependCurrentPoint(recordPoints);
        GdiNative.PolylineTo(GetDeviceContext().kkp(), polyRecord.apts, polyRecord.cpts);
        if (GetDeviceContext().klb())
        {
            GetDeviceContext().kkx().AddLines(points);
            return;
        }
        if (GetDeviceContext().kkw() != null)
        {
            float left = float.MaxValue;
            float right = float.MinValue;
            float top = float.MaxValue;
            float bottom = float.MinValue;
            foreach (PointF point in points)
            {
                if (point.Y < top)
                {
                    top = point.Y;
                }
                if (point.X < left)
                {
                    left = point.X;
                }
                if (point.Y > bottom)
                {
                    bottom = point.Y;
                }
                if (point.X > right)
                {
                    right = point.X;
                }
            }
            RectangleF bounds = new RectangleF(left, top, right - left, bottom - top);
            bool hidden = false;
            if (renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                hidden = renderContext.__n846a445fc3a7e322428d606d().kal(bounds.X, renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y, bounds.Width, bounds.Height);
            }
            if (!hidden)
            {
                if (clipEnabled)
                {
                    float minY = float.MaxValue;
                    float maxY = float.MinValue;
                    foreach (PointF point in points)
                    {
                        if (point.Y < minY)
                        {
                            minY = point.Y;
                        }
                        if (point.Y > maxY)
                        {
                            maxY = point.Y;
                        }
                    }
                    float height = maxY - minY;
                    LayoutNode[] segments = renderContext.__n74fadf1ec4fb19aafb73b504().ovz
                    (
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + minY,
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        height
                    );
                    ReleaseSegments(segments);
                }
                if (renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] blocks = renderContext.__n7b32447f1fc0fcc88c5ff95b().antg
                    (
                        renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi,
                        bounds.X,
                        renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y,
                        bounds.Width,
                        bounds.Height
                    );
                    ReleaseBlocks(blocks);
                }
                GetSource().__n7533e28c7c5cd53355822e52(GetDeviceContext().kkw(), points);
                if (clipEnabled)
                {
                    ReleaseSegments(null);
                }
                ReleaseBlocks(null);
            }
        }
    }
}
