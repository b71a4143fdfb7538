/// <summary>
/// Builds an image object from image bytes, a fill colour space and an opacity. Every setter calls
/// UpdateReference, which runs under the shared SyncRoot lock. UpdateReference reuses the object
/// already cached for this instance on the current thread, or builds a new array with CreateObject,
/// and connects the result to this instance. When the content stream signals a change, Flush
/// rewrites the stream with the current image bytes.
/// </summary>
internal sealed class ColorImage : DevToolsSessionBase {
    private int opacity;
    private byte[] imageData;
    /// <summary>
    /// Defaults to an RGB ContextBinding2, so an object built before SetFill is called takes the
    /// ContextBinding2 branch of CreateObject.
    /// </summary>
    private DevToolsSessionBase fill = new ContextBinding2(ColorSpace3.RGB);
    private PdfStream2 stream = new PdfStream2();
    
    public ColorImage() {
        // The handler is registered before the first UpdateReference, so later stream changes are
        // written through Flush.
        stream.AddChangingHandler(new FrameHandler(OnStreamChanging));
        UpdateReference();
    }

    public DevToolsSessionBase GetFill() => fill;

    public void SetFill(DevToolsSessionBase a) {
        fill = a;
        UpdateReference();
    }

    public int GetOpacity() => opacity;

    public void SetOpacity(int a) {
        opacity = a;
        UpdateReference();
    }

    public byte[] GetImageData() => imageData;

    public void SetImageData(byte[] a) {
        imageData = a;
        UpdateReference();
    }

    public byte[] GetDefaultImage() => imageData;

    /// <summary>
    /// Clears the stream before writing the whole array, so shorter new data leaves none of the old
    /// bytes behind.
    /// </summary>
    protected void Flush() {
        byte[] array = null;
        if (imageData == null) {
            array = GetDefaultImage();
        }
        else {
            array = imageData;
        }

        stream.ClearContent();
        stream.GetStream().Write(array, 0, array.Length);
    }

    /// <summary>
    /// The lock makes the cache lookup and any creation of a new object one step for all instances
    /// sharing SyncRoot.
    /// </summary>
    private void UpdateReference() {
        lock (DevToolsSessionBase.SyncRoot) {
            ILink imp = PdfDocument2.GetThreadCache().Find(this);
            PdfObject2 image = null;
            if (imp == null) {
                image = CreateObject();
            }
            else {
                image = imp.Target();
            }

            ((ILink)this).Connect(image);
        }
    }

    /// <summary>
    /// The array holds a fixed name first, then the colour space entry, then the opacity number,
    /// and the stream reference last. Transform, Transform3 and ShapeGeometry fills are added as
    /// references to the fill. A ContextBinding2 becomes one of three names chosen by its target
    /// text; a target matching none of them adds no colour space entry. With a null fill, neither
    /// the colour space nor the opacity is added, leaving only the name and the stream reference.
    /// </summary>
    private ObjectArray2 CreateObject() {
        ObjectArray2 xObject = new ObjectArray2();
        if (xObject != null) {
            string text;

            PdfName imp = new PdfName(StringResolver.Decode(-75501209));
            xObject.Add(imp);

            // The reference is created here but added after the fill branch, so it is always the
            // final element.
            ValueReference imp2 = new ValueReference(stream);
            if (fill != null) {
                if (fill is Transform) {
                    ValueReference jf = new ValueReference((ISource)fill);
                    xObject.Add((PdfObject2)jf);
                }
                else if (fill is Transform3) {
                    ValueReference img = new ValueReference((ISource)fill);
                    xObject.Add((PdfObject2)img);
                }
                else if (fill is ShapeGeometry) {
                    ValueReference img2 = new ValueReference((ISource)fill);
                    xObject.Add((PdfObject2)img2);
                }
                else if (fill is ContextBinding2) {
                    text = ((ContextBinding2)fill).GetTarget().ToString();
                    if (text == StringResolver.Decode(-75501184)) {
                        PdfName ds = new PdfName(StringResolver.Decode(-75501072));
                        xObject.Add((PdfObject2)ds);
                    }
                    else if (text == StringResolver.Decode(-75501121)) {
                        PdfName imp3 = new PdfName(StringResolver.Decode(-75501238));
                        xObject.Add((PdfObject2)imp3);
                    }
                    else if (text == StringResolver.Decode(-75501154)) {
                        PdfName imp4 = new PdfName(StringResolver.Decode(-75501138));
                        xObject.Add((PdfObject2)imp4);
                    }
                }

                xObject.Add((PdfObject2)new NumericValue(opacity));
            }

            xObject.Add(imp2);
        }

        return xObject;
    }

    private void OnStreamChanging(object a, ContextEventArgs2 c) {
        Flush();
    }
}
