/*
 * Wraps a picture as a page element that works in one of two modes: embedded, holding the encoded
 * bytes as base64 with a short format name, or container-backed, using a cleared PDF stream when
 * the FrameImage has no native image. Every constructor sets the alternate text, picks a mode
 * through isEmbedded, and ends with SetBounds, which fixes both the rectangle and the size. Draw
 * later rebuilds a picture from the base64 data or from the container stream and paints it rotated
 * inside the target area. WriteXml emits the same mode choice as XML, inlining the base64 text
 * only for embedded images.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

/// <summary>
/// The image is an element that can be added to the page of a PDF document. It represents an image that we can draw on the page
/// at a certain position. 
/// </summary>
internal sealed class ImageElement : TextElement3
{
    /// <summary>
    /// Stream behind the container mode; it is set only through SetContainer, which empties it, and
    /// Draw reads it when isEmbedded is false.
    /// </summary>
    private PdfStream2 _container;
    private RectangleF _rect;
    private string _elementName;
    private Rotation _rotation;
    internal LayoutContainer sourceKind;
    /// <summary>
    /// FrameImage the element was built from; the constructors that take an explicit size leave it
    /// null, since they never need pixel dimensions.
    /// </summary>
    private FrameImage _imgConversion;
    internal bool isEmbedded;
    /// <summary>
    /// Display size, kept apart from _rect so that SetSize can change it without moving the bounds;
    /// it starts as SizeF.Empty, which WriteXml treats as unset.
    /// </summary>
    private SizeF _size = SizeF.Empty;
    /// <summary>
    /// Base64 of the encoded picture; it only has meaning when isEmbedded is true, and Draw decodes
    /// it back into a memory stream on every call.
    /// </summary>
    internal string base64Data = string.Empty;
    /// <summary>
    /// Short format name from GetMimeFormat, such as "png"; it stays empty for unlisted formats or
    /// when the stream constructor finds no native image.
    /// </summary>
    internal string mimeType = string.Empty;

    /// <summary>
    /// Create an instance.
    /// </summary>
    /// <param name="altDescription">Alternate description property for this image. </param>
    /// <param name="fileName">The path to the image.</param>
    public ImageElement(string altDescription, string fileName)
    {
        this._imgConversion = new FrameImage(fileName);
        this.SetText(altDescription);
        // A native image means the file decoded as a System.Drawing image, so the raw file bytes
        // are embedded; otherwise the FrameImage is prepared and its property bag becomes the
        // container, and isEmbedded stays false.
        if (this._imgConversion.GetNativeImage() != null)
        {
            this.isEmbedded = true;
            this.mimeType = GetMimeFormat(this._imgConversion.GetNativeImage().RawFormat);
            // The bytes come straight from the file rather than from re-encoding, so the embedded
            // data matches the file exactly.
            this.base64Data = Convert.ToBase64String(System.IO.File.ReadAllBytes(fileName));
        }
        else
        {
            this._imgConversion.Prepare();
            this.SetContainer(this._imgConversion.GetOrCreatePropertyBag());
        }
        // Bounds start at the origin with the pixel dimensions, e.g. a 640 by 480 picture gives
        // the rectangle (0, 0, 640, 480).
        SetBounds(new RectangleF(new PointF(), new SizeF(this._imgConversion.GetPixelWidth(), this._imgConversion.GetPixelHeight())));
    }

    /// <summary>
    /// Create an instance.
    /// </summary>
    /// <param name="altDescription">Alternate description property for this image. </param>
    /// <param name="fileName">The path to the image.</param>
    /// <param name="size">The size of the image.</param>
    public ImageElement(string altDescription, string fileName, System.Drawing.SizeF size)
    {
        this.SetText(altDescription);
        this.isEmbedded = true;
        // The image is decoded only to read RawFormat and is disposed at once; the embedded bytes
        // are then read from the file again.
        System.Drawing.Image img = System.Drawing.Image.FromFile(fileName);
        this.mimeType = GetMimeFormat(img.RawFormat);
        img.Dispose();
        this.base64Data = Convert.ToBase64String(System.IO.File.ReadAllBytes(fileName));
        // The caller's size sets the bounds directly, and no pixel dimensions are consulted.
        SetBounds(new RectangleF(new PointF(), size));
    }

    /// <summary>
    /// Same as the size-taking file constructor, with width and height passed separately.
    /// </summary>
    public ImageElement(string altDescription, string fileName, float width, float height)
    {
        this.SetText(altDescription);
        this.isEmbedded = true;
        System.Drawing.Image img = System.Drawing.Image.FromFile(fileName);
        this.mimeType = GetMimeFormat(img.RawFormat);
        img.Dispose();
        this.base64Data = Convert.ToBase64String(System.IO.File.ReadAllBytes(fileName));
        SetBounds(new RectangleF(new PointF(), new SizeF(width, height)));
    }

    /// <summary>
    /// Create an instance from an image.
    /// </summary>
    /// <param name="altDescription">Alternate description property for this image. </param>
    /// <param name="image">The image that will be encoded</param>
    public ImageElement(string altDescription, System.Drawing.Image image)
    {
        this.SetText(altDescription);
        this.isEmbedded = true;
        this._imgConversion = new FrameImage(image);
        this.mimeType = GetMimeFormat(image.RawFormat);

        System.IO.MemoryStream memStream = new System.IO.MemoryStream();

        // Saving in the image's own RawFormat re-encodes it in that format, so the stored format
        // name and the base64 bytes agree.
        image.Save(memStream, image.RawFormat);
        this.mimeType = GetMimeFormat(image.RawFormat);
        this.base64Data = Convert.ToBase64String(memStream.ToArray());

        SetBounds(new RectangleF(new PointF(), new SizeF(this._imgConversion.GetPixelWidth(), this._imgConversion.GetPixelHeight())));
    }

    /// <summary>
    /// Embeds a System.Drawing image at an explicit width and height, re-encoding it through a
    /// memory stream as the constructor above does.
    /// </summary>
    public ImageElement(string altDescription, System.Drawing.Image image, float width, float height)
    {
        this.SetText(altDescription);
        this.isEmbedded = true;
        System.IO.MemoryStream memStream = new System.IO.MemoryStream();

        image.Save(memStream, image.RawFormat);
        this.mimeType = GetMimeFormat(image.RawFormat);
        this.base64Data = Convert.ToBase64String(memStream.ToArray());

        SetBounds(new RectangleF(new PointF(), new SizeF(width, height)));
    }

    public ImageElement(string altDescription, System.Drawing.Image img, System.Drawing.SizeF size)
    {
        this.SetText(altDescription);
        this.isEmbedded = true;
        System.IO.MemoryStream memStream = new System.IO.MemoryStream();

        img.Save(memStream, img.RawFormat);
        this.mimeType = GetMimeFormat(img.RawFormat);
        this.base64Data = Convert.ToBase64String(memStream.ToArray());
        SetBounds(new RectangleF(new PointF(), size));
    }

    /// <summary>
    /// Create an instance from an image
    /// </summary>
    /// <param name="altDescription">Alternate description property for this image. </param>
    /// <param name="img">The image</param>
    public ImageElement(string altDescription, FrameImage img)
    {
        this._imgConversion = img;
        this.SetText(altDescription);
        // Same branching as the file constructor, except that the embedded bytes come from saving
        // the native image, since there is no file to read.
        if (this._imgConversion.GetNativeImage() != null)
        {
            this.isEmbedded = true;
            this.mimeType = GetMimeFormat(this._imgConversion.GetNativeImage().RawFormat);

            System.IO.MemoryStream memStream = new System.IO.MemoryStream();

            img.GetNativeImage().Save(memStream, img.GetNativeImage().RawFormat);
            this.base64Data = Convert.ToBase64String(memStream.ToArray());
        }
        else
        {
            this._imgConversion.Prepare();
            this.SetContainer(this._imgConversion.GetOrCreatePropertyBag());
        }
        SetBounds(new RectangleF(new PointF(), new SizeF(img.GetPixelWidth(), img.GetPixelHeight())));
    }

    /// <summary>
    /// Create an instance from a stream
    /// </summary>
    /// <param name="altDescription">Alternate description property for this image. </param>
    /// <param name="stream">A stream which conatins the image</param>
    public ImageElement(string altDescription, System.IO.Stream stream)
    {
        // The whole stream is read from its start whatever its position, and the position is
        // restored, so the full content is embedded even after part of the stream has been read.
        this.base64Data = Convert.ToBase64String(DrawingHelpers.ReadStreamBytesOrLength(stream, true));
        this.isEmbedded = true;
        this.SetText(altDescription);
        this._imgConversion = new FrameImage(stream);
        // Without a native image, mimeType stays empty, yet the element is still treated as
        // embedded.
        if (this._imgConversion.GetNativeImage() != null)
        {
            this.mimeType = GetMimeFormat(this._imgConversion.GetNativeImage().RawFormat);
        }
        SetBounds(new RectangleF(new PointF(), new SizeF(this._imgConversion.GetPixelWidth(), this._imgConversion.GetPixelHeight())));
    }

    public ImageElement(string altDescription, System.IO.Stream stream, System.Drawing.SizeF size)
    {
        this.base64Data = Convert.ToBase64String(DrawingHelpers.ReadStreamBytesOrLength(stream, true));
        this.isEmbedded = true;
        this.SetText(altDescription);
        // Decoded only to learn the format; the size comes from the argument.
        System.Drawing.Image image = System.Drawing.Image.FromStream(stream);
        this.mimeType = GetMimeFormat(image.RawFormat);
        image.Dispose();

        SetBounds(new RectangleF(new PointF(), size));
    }

    public ImageElement(string altDescription, System.IO.Stream stream, float width, float height)
    {
        this.base64Data = Convert.ToBase64String(DrawingHelpers.ReadStreamBytesOrLength(stream, true));
        this.isEmbedded = true;
        this.SetText(altDescription);
        System.Drawing.Image image = System.Drawing.Image.FromStream(stream);
        this.mimeType = GetMimeFormat(image.RawFormat);
        image.Dispose();

        SetBounds(new RectangleF(new PointF(), new SizeF(width, height)));
    }

    /// <summary>
    /// Always uses the container mode: isEmbedded keeps its default of false, so Draw reads the
    /// prepared property bag stream.
    /// </summary>
    internal ImageElement(FrameImage imgConversion, RectangleF rect)
    {
        this._imgConversion = imgConversion;
        imgConversion.Prepare();
        SetContainer(imgConversion.GetOrCreatePropertyBag());
        SetBounds(rect);
    }

    internal PdfStream2 GetContainer()
    {
        return this._container;
    }

    /// <summary>
    /// Keeps the given stream and removes every key from it.
    /// </summary>
    internal void SetContainer(PdfStream2 value)
    {
        this._container = value;
        // The keys are copied into a list first so that the removal loop does not change the
        // collection it is enumerating.
        List<PdfName> keys = new List<PdfName>();
        foreach (PdfName key in this._container.GetKeys())
        {
            keys.Add(key);
        }
        foreach (PdfName key in keys)
        {
            this._container.Remove(key);
        }
    }

    public SizeF GetSize()
    {
        return this._size;
    }

    public void SetSize(SizeF value)
    {
        this._size = value;
    }

    /// <summary>
    /// Sets both the rectangle and the size, so it overwrites any earlier SetSize.
    /// </summary>
    internal void SetBounds(RectangleF rect)
    {
        this._rect = rect;
        this._size = this._rect.Size;
    }

    internal RectangleF GetBounds()
    {
        return this._rect;
    }

    internal void SetElementName(string value)
    {
        this._elementName = value;
    }

    internal string GetElementName()
    {
        return this._elementName;
    }

    public Rotation GetRotation()
    {
        return this._rotation;
    }

    public void SetRotation(Rotation value)
    {
        this._rotation = value;
    }

    /// <summary>
    /// Maps a System.Drawing format to a short subtype name. ImageFormat.Equals compares format
    /// identifiers, and any format not listed, such as an icon, gives an empty string.
    /// </summary>
    private string GetMimeFormat(System.Drawing.Imaging.ImageFormat imageFormat)
    {
        string imageFormatMime = string.Empty;
        if (imageFormat.Equals(System.Drawing.Imaging.ImageFormat.Jpeg))
        {
            imageFormatMime = "jpeg";
        }
        else if (imageFormat.Equals(System.Drawing.Imaging.ImageFormat.Png))
        {
            imageFormatMime = "png";
        }
        else if (imageFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff))
        {
            imageFormatMime = "tiff";
        }
        else if (imageFormat.Equals(System.Drawing.Imaging.ImageFormat.Bmp))
        {
            imageFormatMime = "bmp";
        }
        else if (imageFormat.Equals(System.Drawing.Imaging.ImageFormat.Gif))
        {
            imageFormatMime = "gif";
        }
        return imageFormatMime;
    }

    internal void WriteXml(int count, string imageType, XmlDocumentWriter writer)
    {
        writer.CurrentWriter().WriteStartElement("HT_HTMLEmbeddedImage");//start HT_HTMLEmbeddedImage
        // Alternate text becomes the MCID when present; otherwise a generated value is used, e.g.
        // count 3 gives "UtagVisible3".
        if (this.GetText() != string.Empty && this.GetText() != null)
        {
            writer.CurrentWriter().WriteAttributeString("MCID", this.GetText());
        }
        else
        {
            writer.CurrentWriter().WriteAttributeString("MCID", "UtagVisible" + count.ToString());
        }
        writer.WriteOrientation(this.GetRotation(), this.GetOwner(), false);

        // An explicit size wins over the bounds; the rectangle's dimensions are written only when
        // the size equals SizeF.Empty, that is zero by zero. Height is passed before width.
        if (this.GetSize() != System.Drawing.SizeF.Empty)
        {
            writer.WriteSpacing(this.GetSize().Height, this.GetSize().Width, 0.0f, 0.0f);
        }
        else
        {
            writer.WriteSpacing(this._rect.Height, this._rect.Width, 0.0f, 0.0f);
        }

        writer.WriteElement("HT_BoundingBox", null, null);
        writer.WriteMargins(this.GetFormat());

        writer.CurrentWriter().WriteStartElement("HT_SegmentDataArray");//start sda
        writer.CurrentWriter().WriteStartElement("HT_SegmentData");//start HT_SegmentData

        // Non-embedded images take their MIME type from the caller's imageType and write no data,
        // while embedded ones carry the base64 text as element content with a zero offset.
        if (this.isEmbedded == false)
        {
            writer.CurrentWriter().WriteAttributeString("MIMEType", imageType);
            writer.CurrentWriter().WriteAttributeString("Offset", "1AB88935");
        }
        else
        {
            string imgFormat = "image/";
            if (this.mimeType != string.Empty)
            {
                imgFormat = imgFormat + this.mimeType;
            }
            writer.CurrentWriter().WriteAttributeString("MIMEType", imgFormat);
            writer.CurrentWriter().WriteAttributeString("Offset", "0");
            writer.CurrentWriter().WriteString(this.base64Data);
        }
        writer.CurrentWriter().WriteEndElement();//end HT_SegmentData

        writer.CurrentWriter().WriteEndElement();//end sda
        writer.CurrentWriter().WriteEndElement();//end HT_HTMLEmbeddedImage
    }

    internal void Draw(PdfPage4 page, RectangleF value)
    {
        // Quarter turns swap width and height here, so the margins below are taken from the
        // rotated footprint.
        SizeF size = this.GetRotatedSize();
        PointF topLeft = value.Location;
        // Margins shrink the box from both sides, e.g. location (30, 40), rotated size 200 by 100,
        // and margins of 10 left, 10 right, 5 top and 5 bottom give imgRect (40, 45, 180, 90).
        RectangleF imgRect = new RectangleF(new PointF(topLeft.X + this.GetFormat().GetLeft(), topLeft.Y + this.GetFormat().GetTop()), new SizeF(size.Width - (this.GetFormat().GetRight() + this.GetFormat().GetLeft()), size.Height - (this.GetFormat().GetTop() + this.GetFormat().GetBottom())));
        ImageSource2 resourceImage = null;
        // A fresh picture source is built on every call, from the decoded base64 bytes or from the
        // container stream.
        if (this.isEmbedded == true)
        {
            resourceImage = new FrameImage(new System.IO.MemoryStream(Convert.FromBase64String(this.base64Data)));
        }
        else
        {
            resourceImage = ImageSource2.LoadFromStream(this._container.GetStream());
        }
        PageCanvas gc = page.GetCurrentRecord();
        // Pushing and later popping the state keeps the move and rotation below from affecting
        // later drawing on the page.
        gc.PushState();
        gc.MoveTo(imgRect.X, imgRect.Y);
        // SetLeading receives the negated angle in degrees, e.g. -90 for a quarter turn.
        gc.SetLeading(-this.GetImageRotationApprox());
        RectangleF rect = RectangleF.Empty;
        // Each case places the drawing rectangle relative to the moved origin. For a 180 by 90
        // imgRect at 90 degrees the rectangle is (-90, 0, 90, 180), with width and height swapped.
        // GetImageRotationApprox returns only these four values, so rect is never left Empty.
        switch (this.GetImageRotationApprox())
        {
            case 180:
                rect = new RectangleF(-imgRect.Width, -imgRect.Height, imgRect.Width, imgRect.Height);
                break;
            case 90:
                rect = new RectangleF(-imgRect.Height, 0, imgRect.Height, imgRect.Width);
                break;
            case 270:
                rect = new RectangleF(0, -imgRect.Width, imgRect.Height, imgRect.Width);
                break;
            case 0:
                rect = new RectangleF(0, 0, imgRect.Width, imgRect.Height);
                break;
        }
        gc.DrawImageRect(resourceImage, rect);
        gc.PopState();
    }

    internal System.Drawing.SizeF GetRotatedSize()
    {
        // Quarter turns swap the dimensions, e.g. 200 by 100 at 90 degrees gives 100 by 200; 0 and
        // 180 degrees return the size unchanged.
        if (GetRotation() == Rotation.RotateAngle270 || GetRotation() == Rotation.RotateAngle90)
        {
            System.Drawing.SizeF size = this.GetSize();
            var swap = size.Width;
            size.Width = size.Height;
            size.Height = swap;
            return size;
        }
        else
        {
            return this.GetSize();
        }
    }

    /// <summary>
    /// Converts the rotation enum to degrees; any value outside the four listed stays 0, so the
    /// switch in Draw always finds a case.
    /// </summary>
    private int GetImageRotationApprox()
    {
        int rotationNumber = 0;
        switch (this.GetRotation())
        {
            case Rotation.RotateAngle0:
                rotationNumber = 0;
                break;
            case Rotation.RotateAngle90:
                rotationNumber = 90;
                break;
            case Rotation.RotateAngle180:
                rotationNumber = 180;
                break;
            case Rotation.RotateAngle270:
                rotationNumber = 270;
                break;
        }
        return rotationNumber;
    }

    /// <summary>
    /// MemberwiseClone is shallow: the copy shares the container, the FrameImage and the strings
    /// with this element.
    /// </summary>
    internal object Clone()
    {
        return this.MemberwiseClone();
    }
}
