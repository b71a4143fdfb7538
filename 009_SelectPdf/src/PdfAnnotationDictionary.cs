/*
 * Keeps an annotation's action and its five appearance entries: normal, rollover, down, alternate
 * and focus. Each setter stores the value in a field and, only when it differs from the current
 * one, pushes it out. The action goes onto the wrapped AnnotationObject. The appearances go into
 * the properties bag that ISource.Provide hands back.
 */
using System;

public sealed class PdfAnnotationDictionary : ISource
{
    private NodeBase action;
    private LabelItem normalAppearance;
    private LabelItem rolloverAppearance;
    private LabelItem downAppearance;
    private LabelItem alternateAppearance;
    private LabelItem focusAppearance;
    private AnnotationObject annotation;
    private PropertyBag3 properties = new PropertyBag3();

    internal PdfAnnotationDictionary(AnnotationObject objd)
    {
        if (objd == null)
        {
            throw new ArgumentNullException("objd");
        }
        // Creating one is refused with ConformanceException whenever the shared
        // PdfDocument2.conformance is PDF/A-1A or PDF/A-1B.
        if (PdfDocument2.conformance == PdfConformance.Pdf_A1B || PdfDocument2.conformance == PdfConformance.Pdf_A1A)
        {
            throw new ConformanceException("PDF/A-1 standards doesn't allow LZW compression.");
        }
        this.annotation = objd;
    }

    public NodeBase Action()
    {
        return this.action;
    }

    public void Action(NodeBase value)
    {
        if (value != this.action)
        {
            this.action = value;
            // The action is written to the annotation object, not to this instance's properties
            // bag.
            PropertyBag3.PutWrapped(this.annotation, "A", this.action);
        }
    }

    /// <summary>
    /// Getters return the last value stored, which is null until the setter runs.
    /// </summary>
    public LabelItem NormalAppearance()
    {
        return this.normalAppearance;
    }

    public void NormalAppearance(LabelItem value)
    {
        if (value != this.normalAppearance)
        {
            this.normalAppearance = value;
            // Each appearance key comes from StringResolver.Decode; assigning the same value again
            // skips this write.
            this.properties.SetWrapped(StringResolver.Decode(-75576891), this.normalAppearance);
        }
    }

    public LabelItem RolloverAppearance()
    {
        return this.rolloverAppearance;
    }

    public void RolloverAppearance(LabelItem value)
    {
        if (value != this.rolloverAppearance)
        {
            this.rolloverAppearance = value;
            this.properties.SetWrapped(StringResolver.Decode(-75576878), this.rolloverAppearance);
        }
    }

    public LabelItem DownAppearance()
    {
        return this.downAppearance;
    }

    public void DownAppearance(LabelItem value)
    {
        if (value != this.downAppearance)
        {
            this.downAppearance = value;
            this.properties.SetWrapped(StringResolver.Decode(-75574993), this.downAppearance);
        }
    }

    public LabelItem AlternateAppearance()
    {
        return this.alternateAppearance;
    }

    public void AlternateAppearance(LabelItem value)
    {
        if (value != this.alternateAppearance)
        {
            this.alternateAppearance = value;
            this.properties.SetWrapped(StringResolver.Decode(-75576853), this.alternateAppearance);
        }
    }

    public LabelItem FocusAppearance()
    {
        return this.focusAppearance;
    }

    public void FocusAppearance(LabelItem value)
    {
        if (value != this.focusAppearance)
        {
            this.focusAppearance = value;
            this.properties.SetWrapped(StringResolver.Decode(-75525966), this.focusAppearance);
        }
    }

    PdfObject2 ISource.Provide()
    {
        // Returns the live bag, so appearances set later still show up in it.
        return this.properties;
    }
}
