/*
 * Wraps an annotation together with a fixed rotation and the dictionary it came from, and reads or
 * writes the annotation's properties as seen under that rotation. Every accessor saves the
 * annotation's current rotation, switches to the stored one, makes a single call and then puts the
 * previous rotation back. ResolveCachedEntry finds the page that lists the annotation by walking
 * every page's child list for the dictionary's reference. It keeps that result until
 * SetCachedEntry replaces it.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

internal class ElementProxy
{
    private PdfAnnotation annotation;
    /// <summary>
    /// The rotation every accessor applies before reading or writing; it is fixed at construction.
    /// </summary>
    private int rotation;
    private PropertyBag3 dictionary;
    /// <summary>
    /// Null until ResolveCachedEntry runs. A null result is not remembered, so the next call
    /// searches again, while a non-null result is returned as is without consulting the annotation.
    /// </summary>
    private DocumentCanvas cachedEntry;


    internal ElementProxy(PdfAnnotation annotation, int rotation, PropertyBag3 dictionary)
    {
        this.annotation = annotation;
        this.rotation = rotation;
        this.dictionary = dictionary;
    }

    protected PdfAnnotation GetHost()
    {
        return annotation;
    }

    internal PdfAnnotation ResolveHost()
    {
        return annotation;
    }

    /// <summary>
    /// Goes through the annotation's Resolver on every call instead of storing it, so it always
    /// follows what the annotation currently returns.
    /// </summary>
    internal DocumentWriter2 GetCachedType()
    {
        return ResolveHost().Resolver();
    }

    internal PropertyBag3 GetSource()
    {
        return dictionary;
    }

    #region Common GET/SET methods
    /// <summary>
    /// Retrieves the location and size of an element.
    /// </summary>
    /// <returns>a {@link RectangleF} of an element</returns>
    public RectangleF GetBounds()
    {
        int previous;

        previous = annotation.Rotation();
        RectangleF result;

        // Bounds depend on rotation, so the stored rotation is in force only for the Bounds call,
        // and the previous rotation is restored before returning.
        annotation.SetRotation(rotation);

        result = annotation.Bounds();
        annotation.SetRotation(previous);

        return result;
    }

    /// <summary>
    /// Sets an element's location and size.
    /// </summary>
    /// <param name="bounds">a {@link RectangleF} of an element</param>
    public void SetBounds(RectangleF bounds)
    {
        int previous;
        previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        // The rectangle is interpreted under the same stored rotation that GetBounds uses, so a
        // value read with GetBounds can be written back unchanged.
        annotation.SetBounds(bounds);

        annotation.SetRotation(previous);
    }

    /// <summary>
    /// Retrieves the element's x and y coordinates.
    /// </summary>
    /// <returns>a <seealso cref="PointF"/> of the element</returns>
    public PointF GetLocation()
    {
        return GetBounds().Location;
    }

    /// <summary>
    /// Sets the element's x and y coordinates.
    /// </summary>
    /// <param name="location">a location to set</param>
    public void SetLocation(PointF location)
    {
        // Reads the current bounds to keep the size, then writes a rectangle with the new
        // location; each half swaps the rotation separately.
        RectangleF rect = GetBounds();
        RectangleF newRect = new RectangleF(location, rect.Size);

        SetBounds(newRect);
    }

    /// <summary>
    /// Retreives a size of an element
    /// </summary>
    /// <returns>an element size.</returns>
    public SizeF GetSize()
    {
        return GetBounds().Size;
    }

    /// <summary>
    /// Sets a size of the rectangle.
    /// </summary>
    /// <param name="size">an element size</param>
    public void SetSize(SizeF size)
    {
        // Keeps the current location and replaces only the size; for example, bounds at (10, 20)
        // sized 30 by 40 become (10, 20) sized 50 by 60.
        RectangleF rect = GetBounds();
        RectangleF newRect = new RectangleF(rect.Location, size);

        SetBounds(newRect);
    }

    /// <summary>
    /// The getters from here on follow the pattern of GetBounds. Each reads exactly one annotation
    /// property under the stored rotation, whatever its own name says: GetIntValue returns
    /// BorderWidth and GetGeometry returns BackgroundColor.
    /// </summary>
    internal Pen2 GetStyle()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        Pen2 result = annotation.OutlineShape();

        annotation.SetRotation(previous);
        return result;
    }

    internal BorderStyle2 GetFormat()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        BorderStyle2 result = annotation.BorderStyle();
        annotation.SetRotation(previous);
        return result;
    }

    internal float[] GetFloatValues()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        float[] result = annotation.DashPattern();
        annotation.SetRotation(previous);
        return result;
    }

    internal int GetIntValue()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        int result = annotation.BorderWidth();
        annotation.SetRotation(previous);
        return result;
    }

    internal Paragraph2 GetObjectValue()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        Paragraph2 result = annotation.TextLayout();
        annotation.SetRotation(previous);
        return result;
    }

    internal CloneableNode GetGeometry()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        CloneableNode result = annotation.BackgroundColor();
        annotation.SetRotation(previous);
        return result;
    }

    internal CloneableNode GetTransform()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        CloneableNode result = annotation.ForegroundColor();
        annotation.SetRotation(previous);
        return result;
    }

    internal CloneableNode GetClip()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        CloneableNode result = annotation.ShadowColor();
        annotation.SetRotation(previous);
        return result;
    }

    internal MeasuredText GetRegion()
    {
        int previous = annotation.Rotation();
        annotation.SetRotation(rotation);

        MeasuredText result = annotation.Font2();
        annotation.SetRotation(previous);
        return result;
    }
    #endregion

    public DocumentCanvas ResolveCachedEntry()
    {
        if (cachedEntry == null)
        {
            int previous = annotation.Rotation();
            annotation.SetRotation(rotation);

            // CreateCanvas supplies the default result. It is kept when the annotation has no path
            // points, when the document is not a PdfDocument3, or when the parent entry does not
            // resolve to a PropertyBag3.
            cachedEntry = annotation.CreateCanvas();

            PdfName parentKey = new PdfName(StringResolver.Decode(-75685735));
            if ((annotation.PathPoints() != null) && (annotation.PathPoints().GetCount() > 0))
            {
                PdfDocument3 annots = GetCachedType().GetDocument() as PdfDocument3;
                if (annots != null)
                {
                    if (dictionary.ContainsKey3(parentKey))
                    {
                        PropertyBag3 parent = GetCachedType().WriteObject(dictionary.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3;
                        if (parent != null)
                        {
                            // page holds the reference of this annotation's own dictionary, not of
                            // a page; the loop looks for that reference in each page's child list.
                            IKey page = (GetCachedType().GetReference(dictionary) as IKey);
                            foreach (PageElement item in annots.GetPages())
                            {
                                ObjectArray2 annotsArray = item.GetChildList();
                                if (annotsArray != null)
                                {
                                    for (int i = 0; i < annotsArray.GetCount(); i++)
                                    {
                                        ValueReference reference = annotsArray[i] as ValueReference;
                                        if (reference != null && reference.GetKey() == page)
                                        {
                                            // Finding the annotation in a child list only confirms
                                            // that it is listed. The result comes from FindPage
                                            // for the parent dictionary, not from item.
                                            cachedEntry = annots.GetPages().FindPage(parent);
                                            annotation.SetRotation(previous);
                                            return cachedEntry;
                                        }
                                    }
                                }
                            }

                            // No page lists the annotation, so null is returned; because
                            // cachedEntry stays null, the search runs again on the next call.
                            annotation.SetRotation(previous);
                            cachedEntry = null;
                            return cachedEntry;
                        }
                    }
                    else
                    {
                        IKey page = GetCachedType().GetReference(dictionary) as IKey;
                        foreach (PageElement item in annots.GetPages())
                        {
                            ObjectArray2 annotsArray = item.GetChildList();
                            if (annotsArray != null)
                            {
                                for (int i = 0; i < annotsArray.GetCount(); i++)
                                {
                                    ValueReference reference = annotsArray[i] as ValueReference;
                                    if (reference != null && reference.GetKey() == page)
                                    {
                                        // Without a parent entry, the page whose child list holds
                                        // the annotation's reference is the result.
                                        cachedEntry = item;
                                        annotation.SetRotation(previous);
                                        return cachedEntry;
                                    }
                                }
                            }
                        }

                        // The canvas from CreateCanvas is discarded here, so an annotation that no
                        // page lists resolves to null.
                        cachedEntry = null;
                    }
                }
            }

            annotation.SetRotation(previous);
        }

        return cachedEntry;
    }

    /// <summary>
    /// Overrides the cached page; passing null makes the next ResolveCachedEntry call search again.
    /// </summary>
    internal void SetCachedEntry(DocumentCanvas entry)
    {
        cachedEntry = entry;
    }
}
