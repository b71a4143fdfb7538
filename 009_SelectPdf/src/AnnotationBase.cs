/*
 * Base for annotations that keeps its bounds in a field and writes color, title, flags and page
 * into its dictionary as soon as they change. InitializeHandlers hooks OnSaving to the
 * dictionary's changing event, and SaveState runs from there. SaveState applies a conformance
 * check for four exact types, stores the additional actions if they were created, and writes the
 * rectangle, moved into page space when a page is set. ISource.Provide exposes the same
 * dictionary.
 */
using System;
using System.Drawing;

/// <summary>
/// Root base for PDF widget (form fields) objects.
/// </summary>
internal abstract class AnnotationBase : ISource
{
    RectangleF bounds
        = RectangleF.Empty;

    DeviceColor color = DeviceColor.GetEmpty();
    string title = string.Empty;
    /// <summary>
    /// Starts at the enum's zero value, and nothing is written to the dictionary until
    /// SetVisibility changes it.
    /// </summary>
    AnnotationFlags flags;

    ColorSource2 additionalActions;
    PropertyBag3 dictionary = new PropertyBag3();
    PdfPage4 page;

    AnnotationCollection2 annotations;

    /// <summary>
    /// Class constructor.
    /// </summary>
    protected AnnotationBase()
    {
        if (GetDictionary().ContainsKey2(StringResolver.Decode(-75575491)))
        {
            annotations.SetStore(GetDictionary().GetValue(StringResolver.Decode(-75575491)) as ObjectArray2);
        }

        // InitializeHandlers is virtual, so an override runs here before the derived constructor
        // body.
        InitializeHandlers();
    }

    /// <summary>
    /// Class constructor.
    /// </summary>
    protected AnnotationBase(RectangleF pdfRect)
    {
        InitializeHandlers();
        // The rectangle is only kept in the field; it reaches the dictionary when SaveState runs.
        SetBounds(pdfRect);
    }

    /// <summary>
    /// Gets the color.
    /// </summary>
    public DeviceColor GetColor()
    {
        return color;
    }

    /// <summary>
    /// Sets the color.
    /// </summary>
    public void SetColor(DeviceColor value)
    {
        // Nothing is written when the color is unchanged.
        if (color != value)
        {
            color = value;
            // RGB is used when no page is attached; otherwise the color mode of the page's
            // document decides the components.
            ColorSpace3 s = ColorSpace3.RGB;

            if (GetPage() != null)
            {
                s = GetPage().GetDocument().GetParent().nhq().GetColorMode();
            }

            ObjectArray2 l = color.ToComponents(s);
            dictionary.SetEntry(StringResolver.Decode(-75684922), l);
        }
    }

    /// <summary>
    /// Gets the additional actions, creating them on first use.
    /// </summary>
    public ColorSource2 GetAdditionalActions()
    {
        if (additionalActions == null)
        {
            // Created on first request; SaveState writes it only if it exists.
            additionalActions = new ColorSource2();
        }

        return additionalActions;
    }

    /// <summary>
    /// Sets the additional actions.
    /// </summary>
    public void SetAdditionalActions(ColorSource2 value)
    {
        additionalActions = value;
    }

    /// <summary>
    /// Gets boundary dimensions for the form field.
    /// </summary>
    public RectangleF GetBounds()
    {
        return bounds;
    }

    /// <summary>
    /// Sets boundary dimensions for the form field.
    /// </summary>
    public void SetBounds(RectangleF value)
    {
        if (bounds != value)
        {
            bounds = value;
        }
    }

    /// <summary>
    /// Gets the location of the form field.
    /// </summary>
    public PointF GetLocation()
    {
        return bounds.Location;
    }

    /// <summary>
    /// Sets the location of the form field.
    /// </summary>
    public void SetLocation(PointF value)
    {
        bounds.Location = value;
    }

    /// <summary>
    /// Gets width and height of the form field.
    /// </summary>
    public SizeF GetSize()
    {
        return bounds.Size;
    }

    /// <summary>
    /// Sets width and height of the form field.
    /// </summary>
    public void SetSize(SizeF value)
    {
        bounds.Size = value;
    }

    /// <summary>
    /// Gets the page.
    /// </summary>
    public PdfPage4 GetPage()
    {
        return page;
    }

    /// <summary>
    /// Gets the form field name.
    /// </summary>
    public string GetTitle()
    {
        return title;
    }

    /// <summary>
    /// Sets the form field name.
    /// </summary>
    public void SetTitle(string value)
    {
        if (value == null)
        {
            // Null is rejected. An empty string is accepted, but it writes nothing while the title
            // is still empty.
            throw new ArgumentNullException(StringResolver.Decode(-75623356));
        }

        if (title != value)
        {
            title = value;
            dictionary.SetText(StringResolver.Decode(-75671123), title);
        }
    }

    /// <summary>
    /// Gets control description flags.
    /// </summary>
    public AnnotationFlags GetVisibility()
    {
        return flags;
    }

    /// <summary>
    /// Sets control description flags.
    /// </summary>
    public void SetVisibility(AnnotationFlags value)
    {
        if (flags != value)
        {
            flags = value;
            // Stored as the flags' integer value.
            dictionary.SetInt(StringResolver.Decode(-75684969), (int)flags);
        }
    }

    internal PropertyBag3 GetDictionary()
    {
        return dictionary;
    }

    internal void SetPage(PdfPage4 source)
    {
        page = source;

        if (page == null)
        {
            // Detaching removes the page entry instead of leaving a reference to the old page.
            dictionary.Remove(new PdfName(StringResolver.Decode(-75685735)));
        }
        else
        {
            dictionary.SetEntry(StringResolver.Decode(-75685735), new ValueReference(page));
        }
    }

    internal void ApplyLocation(PointF point)
    {
        // Same effect as SetLocation; neither one touches the dictionary.
        bounds.Location = point;
    }

    internal void ApplySize(SizeF size)
    {
        bounds.Size = size;
    }

    protected virtual void InitializeHandlers()
    {
        // SaveState is tied to the dictionary's changing event, so the rectangle and actions are
        // written from the field values current at that moment.
        dictionary.AddChangingHandler(new FrameHandler(OnSaving));

        dictionary.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75573006)));
    }

    void OnSaving(object sender, ContextEventArgs2 e)
    {
        SaveState();
    }

    protected virtual void SaveState()
    {
        // These are exact type checks, so subclasses of these four types skip the conformance
        // check.
        if (GetType() == typeof(TextStyleElement)
            || GetType() == typeof(TextElement)
            || GetType() == typeof(TextShape2)
            || GetType() == typeof(StatusElement))
        {
            // Any nonzero conformance setting makes these types fail with a ConformanceException.
            if (PdfDocument2.conformance != 0)
            {
                throw new ConformanceException(StringResolver.Decode(-75576262));
            }
        }

        if (additionalActions != null)
        {
            dictionary.SetWrapped(StringResolver.Decode(-75574190), additionalActions);
        }

        // The location is moved to the bottom edge. Example: bounds (10, 20, 100, 30) become
        // location (10, 50), keeping the 100 by 30 size.
        RectangleF pr = new RectangleF(bounds.X,
            bounds.Bottom, bounds.Width,
            bounds.Height);

        if (page != null)
        {
            ShapeContainer rm = page.GetDocument();
            // Only the location is transformed through the document; width and height are written
            // unchanged.
            pr.Location = rm.TransformPoint(GetPage(), pr.Location);
        }

        dictionary.SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(pr));
    }

    PdfObject2 ISource.Provide()
    {
        return dictionary;
    }
}   // class
