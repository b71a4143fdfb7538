/*
 * Represents a note overlay element that keeps each setting both in a field and in its property
 * dictionary, writing the entry when a setter runs. When dirty, Draw builds an 18×18 form holding
 * a small note icon and paints it into the form writer of its appearance holder. A locked element
 * skips base drawing and draws the appearance form straight into the current record of its parent
 * document or layout, and when IsVisible holds it then removes itself from that parent. Otherwise
 * the base drawing runs, and the appearance holder is stored in the properties once its form
 * exists.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed class SelectionOverlay : ContentElement
{
    bool visible;
    NoteTagType label;

    /// <summary>
    /// Created lazily by Handle(), but Draw reads the field directly, so while it is null the
    /// locked branch draws nothing and the unlocked branch stores nothing.
    /// </summary>
    ShapeFormat zoom;
    DataStamp viewFit;
    Bounds2 pageMode;

    public NoteTagType Label2()
    {
        return label;
    }

    /// <summary>
    /// Always rewrites the property entry, even for an unchanged value, using the enum member name
    /// as the text.
    /// </summary>
    public void Label(NoteTagType value)
    {
        label = value;
        GetProperties().SetKeyText(StringResolver.Decode(-75528125), label.ToString());
    }

    public bool Visible()
    {
        return visible;
    }

    /// <summary>
    /// Writes the property only when the value actually changes, so repeated calls with the same
    /// value leave the dictionary untouched.
    /// </summary>
    public void Visible(bool value)
    {
        if (visible != value)
        {
            visible = value;
            GetProperties().SetBool(StringResolver.Decode(-75685308), visible);
        }
    }

    /// <summary>
    /// Created on first access with this element as owner; later calls return the same instance.
    /// </summary>
    public ShapeFormat Handle()
    {
        if (zoom == null)
        {
            zoom = new ShapeFormat(this);
        }
        return zoom;
    }

    /// <summary>
    /// Replaces the holder without touching the properties; a property entry for it is written only
    /// later, by Draw.
    /// </summary>
    public void Handle(ShapeFormat value)
    {
        if ((object)zoom != (object)value)
        {
            zoom = value;
        }
    }

    public DataStamp Fill()
    {
        return viewFit;
    }

    /// <summary>
    /// The dictionary receives the ToString text of the value, not the object itself.
    /// </summary>
    public void Fill(DataStamp value)
    {
        viewFit = value;
        GetProperties().SetEntry(StringResolver.Decode(-75579202), new TextValue(viewFit.ToString()));
    }

    public Bounds2 Stroke()
    {
        return pageMode;
    }

    public void Stroke(Bounds2 value)
    {
        pageMode = value;
        GetProperties().SetEntry(StringResolver.Decode(-75579318), new TextValue(pageMode.ToString()));
    }

    /// <summary>
    /// Built on first use; the true flag is the only difference from the collection EndAnchor
    /// builds with false.
    /// </summary>
    public NodeCollection StartAnchor()
    {
        if (handleA != null)
        {
            return handleA;
        }
        else
        {
            return handleA = new NodeCollection(this, true);
        }
    }

    public NodeCollection EndAnchor()
    {
        if (handleB != null)
        {
            return handleB;
        }
        else
        {
            return handleB = new NodeCollection(this, false);
        }
    }

    /// <summary>
    /// Base setup runs first, then one name-valued entry is added to the properties.
    /// </summary>
    protected override void Initialize()
    {
        base.Initialize();

        GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75623356)));
    }

    protected override void Draw()
    {
        PrepareDraw();

        // The icon goes into the writer of the appearance form; Handle() creates the holder if it
        // does not exist yet.
        if (IsDirty())
        {
            PageCanvas canvas = Handle().Fill().GetOrCreateWriter();
            SetInitialDestination(canvas);
        }
        // Locked elements bypass base drawing entirely and paint the existing appearance form at
        // the link area's location and size.
        if (IsLocked())
        {
            GetProperties().HideToolbar = true;
            if (zoom != null)
            {
                if (zoom.Fill() != null)
                {
                    if (ParentDocument() != null)
                    {
                        // Opacity below 1 wraps the drawing in a pushed state, so the value
                        // written by WriteFontSize applies only to this form and is undone by
                        // RestoreState; at 1 or more the form is drawn directly.
                        if (Opacity() < 1)
                        {
                            RenderContext state = ParentDocument().GetCurrentRecord().PushState();
                            ParentDocument().GetCurrentRecord().WriteFontSize(Opacity());
                            ParentDocument().GetCurrentRecord().DrawFormCore(zoom.Fill(), GetLinkArea().Location, GetLinkArea().Size);
                            ParentDocument().GetCurrentRecord().RestoreState(state);
                        }
                        else
                        {
                            ParentDocument().GetCurrentRecord().DrawFormCore(zoom.Fill(), GetLinkArea().Location, GetLinkArea().Size);
                        }
                    }
                    else if (ParentLayout() != null)
                    {
                        if (Opacity() < 1)
                        {
                            RenderContext state = ParentLayout().GetCurrentRecord().PushState();
                            ParentLayout().GetCurrentRecord().WriteFontSize(Opacity());
                            ParentLayout().GetCurrentRecord().DrawFormCore(zoom.Fill(), GetLinkArea().Location, GetLinkArea().Size);
                            ParentLayout().GetCurrentRecord().RestoreState(state);
                        }
                        else
                        {
                            ParentLayout().GetCurrentRecord().DrawFormCore(zoom.Fill(), GetLinkArea().Location, GetLinkArea().Size);
                        }
                    }
                }
            }

            // The document case only removes the element; the layout case also takes its written
            // object out of the writer's cross-reference table and its properties out of the
            // layout's object list.
            if (IsVisible())
            {
                ReleaseResources();
                if (ParentDocument() != null)
                {
                    RemoveElement((DocumentCanvas)ParentDocument(), this);
                    return;
                }
                else if (layout != null)
                {
                    RemoveElement((DocumentCanvas)layout, this);
                    PdfObject2 written = ParentLayout().GetWriter().WriteObject(GetProperties());
                    // IndexOf returns -1 when the object is not in the table, in which case
                    // nothing is removed.
                    int blockIndex = ParentLayout().GetWriter().GetXrefTable().IndexOf(written);
                    if (blockIndex != -1)
                    {
                        ParentLayout().GetWriter().GetXrefTable().RemoveAt(blockIndex);
                    }
                    ParentLayout().GetObjects().Remove(GetProperties());
                    return;
                }
            }
        }
        else
        {
            // Unlocked elements use the base drawing and then store the appearance holder under a
            // property key, but only when its form is present.
            base.Draw();

            if (zoom != null && zoom.Fill() != null)
            {
                GetProperties().SetWrapped(StringResolver.Decode(-75574937), zoom);
            }
        }
    }

    /// <summary>
    /// Invalidates the parent first, the layout when there is no document. The icon is drawn only
    /// when the label entry equals one specific value and a second entry is an array; its first two
    /// items are written through the document's writer or, without a document, the layout's writer.
    /// </summary>
    void SetInitialDestination(PageCanvas canvas)
    {
        if (ParentDocument() == null)
        {
            layout.Invalidate();
        }
        else
        {
            ParentDocument().Invalidate();
        }

        if (GetProperties().ContainsKey2(StringResolver.Decode(-75528125)) && GetProperties().GetValue(StringResolver.Decode(-75528125)).ToString() == StringResolver.Decode(-75564111)
              && GetProperties().GetValue(StringResolver.Decode(-75575781)) != null)
        {
            ObjectArray2 open = GetProperties().GetValue(StringResolver.Decode(-75575781)) as ObjectArray2;
            DocumentWriter2 d;
            if (ParentDocument() != null)
            {
                d = ParentDocument().GetDocument();
            }
            else
            {
                d = layout.GetWriter();
            }

            if (open != null)
            {
                // Indexes 0 and 1 are read without a count check, so the array must hold at least
                // two items.
                d.WriteObject(open[0]);
                d.WriteObject(open[1]);

                var borderPen = new Pen2(new DeviceColor(0, 0, 0), 0.3f);

                // An empty fill color falls back to the cached gold brush.
                CloneableNode whiteBrush = new ColorStyle(FillColor());
                if (FillColor().IsEmpty())
                {
                    whiteBrush = ColorBrushCache.GetGold();
                }

                // All icon shapes use form units inside the 18×18 form: a 15×14 rectangle at the
                // origin, this triangle, an 11×8 ellipse at (2,2), an arc on the same ellipse
                // starting at 108 degrees and sweeping 12.7, and a line from (4,12) to (6.5,10).
                PointF[] trianglePoints =
                {
                    new PointF(6, 8),
                    new PointF(9, 8),
                    new PointF(4, 12),
                };

                BezierPath rect2 = new BezierPath();
                Pen2 outlinePen = new Pen2(new ColorStyle(new DeviceColor(255, 255, 255), true));

                PdfPage3 formXObject = new PdfPage3(18, 18);

                formXObject.GetOrCreateWriter().PaintRectangle(borderPen, whiteBrush, new RectangleF(0, 0, 15, 14));

                formXObject.GetOrCreateWriter().PaintPolyline(borderPen, ColorBrushCache.GetWhite(), trianglePoints);

                rect2.AddEllipse(2, 2, 11, 8);
                formXObject.GetOrCreateWriter().PaintPath(borderPen, ColorBrushCache.GetWhite(), rect2);

                formXObject.GetOrCreateWriter().StrokeArc(outlinePen, new RectangleF(2, 2, 11, 8), 108, 12.7f);

                formXObject.GetOrCreateWriter().DrawLine(borderPen, new PointF(4, 12), new PointF(6.5f, 10));

                // The finished form is placed at the canvas origin.
                canvas.DrawForm(formXObject, new PointF(0, 0));
            }
        }
    }
}
