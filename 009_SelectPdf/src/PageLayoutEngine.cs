/*
 * Lays out a possibly nested bulleted or numbered list and draws it onto one or more pages.
 * MeasureCore runs one pass per page: it raises Selected, lays out items through LayoutItems,
 * raises Changed, then either stops or moves to the next page. LayoutItems walks items depth-first
 * and keeps the outer lists on the parents stack. LayoutItem places each item's label and wrapped
 * body. When text does not fit, the leftover body and label text are stored in the shared
 * LayoutState2, and the same item resumes at the top of the next page. Brush, pen, font and format
 * are inherited downward and restored when a sublist ends.
 */
using System.Collections.Generic;
using System.Drawing;
using System;

internal sealed class PageLayoutEngine : ShapeMeasurerBase
{
    /// <summary>
    /// Drawing target; replaced by the current page's record whenever a page is available.
    /// </summary>
    private PageCanvas canvas;
    /// <summary>
    /// Set only when the outermost list has no more items; ends the page loop in MeasureCore.
    /// </summary>
    private bool completed;
    /// <summary>
    /// List whose items are being laid out now. It changes as LayoutItems enters and leaves
    /// sublists.
    /// </summary>
    private ShapeBase currentList;
    /// <summary>
    /// Position within currentList. It survives between page passes, so an overflowing item is
    /// resumed rather than restarted.
    /// </summary>
    private int itemIndex;
    /// <summary>
    /// Sum of the margins of every list from the outermost down to currentList; the x offset at
    /// which labels start.
    /// </summary>
    private float indent;
    private float totalHeight;
    private System.Drawing.RectangleF bounds;
    private PdfPage4 page;
    private System.Drawing.SizeF available;
    /// <summary>
    /// The next four fields hold the style inherited so far, which an item or sublist can override.
    /// They are saved in a Descriptor on entering a sublist.
    /// </summary>
    private CloneableNode currentBrush;
    private Pen2 currentPen;
    private MeasuredText currentFont;
    private Paragraph2 currentFormat;
    /// <summary>
    /// Width of the widest number label in the current numbered list, so that all its labels share
    /// one column.
    /// </summary>
    private float labelWidth;
    /// <summary>
    /// Outer lists still waiting to resume, each holding its saved style, label width and the item
    /// index where it branched.
    /// </summary>
    private System.Collections.Generic.Stack<Descriptor> parents;
    /// <summary>
    /// Cleared once a Selected handler supplies bounds, so transform bounds no longer overwrite
    /// them on later pages.
    /// </summary>
    private bool useTransformBounds;


    public PageLayoutEngine(ShapeBase a) : base(a)
    {

        this.parents = new System.Collections.Generic.Stack<Descriptor>();
        this.useTransformBounds = true;
    }

    public ShapeBase GetContainer()
    {
        return this.Source() as ShapeBase;
    }


    /// <summary>
    /// A zero size means MeasureCore derives the width and height from the page, measured from this
    /// point.
    /// </summary>
    public void LayoutAt(PageCanvas a, float c, float e)
    {
        System.Drawing.PointF i = new System.Drawing.PointF(c, e);
        System.Drawing.RectangleF p = new System.Drawing.RectangleF(i, System.Drawing.SizeF.Empty);
        this.LayoutInBounds(a, p);
    }

    public void LayoutAtPoint(PageCanvas a, System.Drawing.PointF c)
    {
        System.Drawing.RectangleF e = new System.Drawing.RectangleF(c, System.Drawing.SizeF.Empty);

        this.LayoutInBounds(a, e);
    }

    public void LayoutInBounds(PageCanvas a, System.Drawing.RectangleF c)
    {
        if (a == null)
        {
            // A canvas is required because every label and body is drawn through it.
            throw new System.ArgumentNullException(StringResolver.Decode(-75565739));
        }

        this.canvas = a;

        ElementLayout e = new ElementLayout();

        e.SetBounds(c);

        e.SetTransform(new ImageDescriptor());

        // OnePage makes MeasureCore's loop run a single pass, so text that overflows is not
        // continued on another page.
        e.GetTransform().SetPrimaryLayer(PageMode.OnePage);

        this.MeasureCore(e);

    }

    protected override PlacedItem MeasureCore(ElementLayout layout)
    {
        // Keeps the page and bounds in fields because LayoutItem and the draw helpers read them
        // directly.
        this.page = layout.GetPaint();
        this.bounds = layout.GetBounds();

        // With no explicit size, the area runs from the origin to the page edge. Example: page
        // 595x842 with origin (50,40) gives width 545 and height 802.
        if (layout.GetBounds().Size == System.Drawing.SizeF.Empty)
        {
            if (this.page != null)
            {
                this.bounds.Size = this.page.GetDisplaySize();
                this.bounds.Width -= this.bounds.X;
                this.bounds.Height -= this.bounds.Y;
            }
        }

        if (this.page != null)
        {
            this.canvas = this.page.GetCurrentRecord();
        }
        // aqoz marks a continuation in progress and aqpa records the top y of the laid-out area.
        LayoutState2 state = new LayoutState2();
        state.aqoz = false;
        state.aqpa = this.bounds.Y;

        this.currentList = this.GetContainer();
        this.indent = this.GetContainer().GetMargin();

        this.ApplyListStyle(this.GetContainer());

        // Fallbacks used only when the container gives no brush or font of its own; otherwise
        // ApplyListStyle has already set them.
        if (this.GetContainer().GetFont() == null)
        {
            this.currentBrush = ColorBrushCache.GetBlack();
        }

        if (this.GetContainer().GetContent() == null)
        {
            this.currentFont = PdfDocument2.GetDefaultFont();
        }

        // Numbered lists measure their label column before any item is drawn. The parents stack is
        // still empty at this point, so no outer labels are prefixed.
        if (this.currentList is ConfiguredBinding) this.labelWidth = this.MeasureLabelWidth(
            this.currentList as ConfiguredBinding, this.parents);



        bool handled;
        bool singlePage = layout.GetTransform().GetPrimaryLayer() == PageMode.OnePage;
        while (!this.completed)
        {
            // A Selected handler may replace the bounds or mark the page handled. In that case
            // this pass draws nothing and the loop stops.
            handled = this.RaiseSelected(this.bounds, this.page, this.currentList);
            state.aqpa = this.bounds.Y;

            ItemPart part = null;
            if (!handled)
            {
                // If the page's root content embeds attachments or the list already has a style,
                // the shared cache is flagged and the list is given a List style. This lets its
                // parts be tagged.
                if (layout.GetPaint() != null && layout.GetPaint()
                    .GetRootContent() != null && layout.GetPaint().GetRootContent().GetEmbedAttachments() ||
                    this.currentList.GetStyle() != null)
                {
                    AnnotationObject.GetSharedCache().zkr(true);
                    if (this.currentList.GetStyle() == null) this.currentList.SetStyle(new StyleSettings(AnnotationKind.List));
                }
                state = this.LayoutItems(state);
                // A Changed handler may stop the layout, or supply through GetState the page to
                // continue on.
                part = this.RaiseChanged(this.bounds, this.page, this.currentList);
                handled = part != null && part.IsHandled();
            }
            // The loop also stops once every item is done, because `completed` is then true.
            if (singlePage || handled)
            {
                break;
            }
            if (this.page != null && !this.completed)
            {
                if (part != null && part.GetState() != null)
                {
                    this.page = part.GetState();
                }
                else
                {
                    this.page = this.NextSibling(this.page);
                }
                this.canvas = this.page.GetCurrentRecord();

                // The new page's size is re-derived only when the caller gave no size; fixed
                // bounds keep their size on every page.
                if (layout.GetBounds().Size == System.Drawing.SizeF.Empty)
                {
                    this.bounds.Size = this.page.GetDisplaySize();
                    this.bounds.Width -= this.bounds.X;
                    this.bounds.Height -= this.bounds.Y;
                }
                // Transform bounds replace the per-page bounds unless a Selected handler has
                // already set them.
                if (layout.GetTransform() != null && layout.GetTransform().IsBoundsSet() && this.useTransformBounds)
                {
                    this.bounds = layout.GetTransform().GetBounds();
                }
            }
        }

        // Leaves the stack empty so that a later layout starts from the outermost list.
        this.parents.Clear();
        // The height comes from totalHeight, which is set only when the layout completes. After an
        // overflow, aqpa has been reset to 0.
        System.Drawing.RectangleF area = new System.Drawing.RectangleF(this.bounds.X, state.aqpa, this.bounds.Width, this.totalHeight);

        return new PlacedItem(this.page, area);
    }




    private float MeasureLabelWidth(ConfiguredBinding a, Stack<Descriptor> c)
    {
        // Starts at -1, so a list with no items yields -1.
        float width = -1f;
        for (int i = 0; i < a.GetLines().adqr(); i++)
        {
            // Each label is built for its item index plus the source's repeat count, in measuring
            // mode. Measuring mode uses the full available size rather than the label column.
            TextLayout3 label = this.BuildLabel(
                a, a.GetLines()[i], i + a.GetSource().GetRepeatCount(), c, true);
            if (width < label.GetSize().Width)
            {
                width = label.GetSize().Width;
            }
        }
        return width;
    }

    private void ApplyListStyle(ShapeBase a)
    {
        // Only non-null values override, so anything the list leaves unset keeps the inherited
        // value.
        if (a.GetFont() != null) this.currentBrush = a.GetFont();
        if (a.GetPen() != null) this.currentPen = a.GetPen();
        if (a.GetContent() != null) this.currentFont = a.GetContent();
        if (a.GetFormat() != null) this.currentFormat = a.GetFormat();
    }


    private void ApplyItemStyle(ItemContext a)
    {
        if (a.Notifier() != null) this.currentBrush = a.Notifier();
        if (a.Options() != null) this.currentPen = a.Options();
        if (a.SourceModel() != null) this.currentFont = a.SourceModel();
        if (a.Handler() != null) this.currentFormat = a.Handler();
    }

    private LayoutState2 LayoutItems(LayoutState2 state)
    {
        // tempHeight carries the previous item's height into LayoutItem and is updated there by
        // reference. vSpace carries the previous item's top.
        float tempHeight = 0f;
        float sumHeight = 0f;

        float hSpace;
        float vSpace = this.bounds.Y;
        hSpace = this.bounds.X;
        this.available = this.bounds.Size;

        // The body width excludes the current nesting indent. Entering a sublist reduces it
        // further, and leaving it restores the width.
        this.available.Width -= this.indent;
        while (true)
        {
            // itemIndex is a field, not a local. After an overflow return, the next page's pass
            // resumes the same item.
            for (; this.itemIndex < this.currentList.GetLines().adqr(); this.itemIndex++)
            {
                ItemContext item = this.currentList.GetLines()[this.itemIndex];
                if (this.page != null)
                {
                    // Painting is raised once per item. It is skipped when the item is being
                    // resumed on a new page.
                    if (!state.aqoz)
                    {
                        this.RaisePainting(item, this.page);
                    }
                }

                // When tagging applies, the shared cache is flagged and an item without a style
                // receives a ListItem style. LayoutItem links that style to its list.
                if (this.page != null &&
                    this.page.GetRootContent() != null &&
                    this.page.GetRootContent().GetEmbedAttachments() ||
                    item.Layout() != null || this.currentList.GetStyle() != null)
                {
                    AnnotationObject.GetSharedCache().zkq(true);
                    if (item.Layout() == null) item.Layout(new StyleSettings(AnnotationKind.ListItem));
                }

                this.LayoutItem(
                    ref state, hSpace, this.currentList,
                    this.itemIndex, this.indent, this.parents,
                    item, ref tempHeight, ref vSpace);

                sumHeight += tempHeight;
                // The item overflowed. Returning leaves itemIndex and aqpd unchanged, so the next
                // page finishes this item without redrawing its label.
                if (state.aqoz)
                {
                    return state;
                }

                if (this.page != null)
                {
                    this.RaiseActivated(item, this.page);
                }

                // On a list's last item, any zkg flag set on entering a tagged sublist is cleared.
                if (AnnotationObject.GetSharedCache() != null && this.itemIndex == this.currentList.GetLines().adqr() - 1)
                {
                    if (AnnotationObject.GetSharedCache().zkg)
                    {
                        AnnotationObject.GetSharedCache().zkg = false;
                    }
                }

                // The label-drawn flag resets only after an item finishes, so the next item draws
                // its own label.
                state.aqpd = false;
                // An item with a non-empty template opens a sublist. The current list, item index
                // and inherited style are pushed so they can be restored later.
                if (item.Template() != null && item.Template()
                    .GetLines().adqr() > 0)
                {
                    if (this.currentList is ConfiguredBinding)
                    {
                        ConfiguredBinding binding = this.currentList as ConfiguredBinding;

                        // The offset is set to this item before BuildText. The parent's label text
                        // then becomes the prefix for locked child numbers.
                        binding.GetSource().SetOffset(this.itemIndex);
                        Descriptor parent = new Descriptor(this.currentList, this.itemIndex, binding.GetSource().BuildText());

                        parent.SetPaint(this.currentBrush);
                        parent.SetStroke(this.currentFont);
                        parent.SetFill(this.currentFormat);
                        parent.SetArrowCap(this.currentPen);
                        // The parent's label column width is saved so it can be restored when the
                        // sublist ends.
                        parent.Scale = this.labelWidth;
                        this.parents.Push(parent);

                    }
                    else
                    {
                        Descriptor parent = new Descriptor(this.currentList, this.itemIndex);
                        parent.SetPaint(this.currentBrush);
                        parent.SetStroke(this.currentFont);
                        parent.SetFill(this.currentFormat);
                        parent.SetArrowCap(this.currentPen);
                        this.parents.Push(parent);

                    }

                    this.currentList = item.Template();

                    if ((this.page != null && this.page.GetRootContent() != null &&
                        this.page.GetRootContent().GetEmbedAttachments()) || item.Template().GetStyle() != null)
                    {
                        AnnotationObject.GetSharedCache().zkr(true);
                        AnnotationObject.GetSharedCache().zkg = true;

                        if (item.Template().GetStyle() == null) item.Template().SetStyle(new StyleSettings(AnnotationKind.List));
                    }

                    if (this.currentList is ConfiguredBinding)
                    {
                        this.labelWidth = this.MeasureLabelWidth(
                        this.currentList as ConfiguredBinding, this.parents);
                    }
                    // -1 because the for loop's increment runs next, so the sublist starts at item
                    // 0.
                    this.itemIndex = -1;
                    this.indent += this.currentList.GetMargin();
                    this.available.Width -= this.currentList.GetMargin();

                    // The item's style is applied first and the sublist's own style second, so the
                    // sublist wins where both set a value.
                    this.ApplyItemStyle(item);
                    this.ApplyListStyle(this.currentList);
                }
            }

            // An empty stack after the last item means the whole list is done. The heights summed
            // on this pass become totalHeight.
            if (this.parents.Count == 0)
            {
                this.totalHeight = sumHeight;

                this.completed = true;

                return state;
            }
            // Resumes the outer list at the item after the one that opened the sublist. The indent
            // is reduced by the sublist's margin before currentList switches back.
            Descriptor previous = this.parents.Pop();

            this.itemIndex = previous.GetIndex() + 1;
            this.indent -= this.currentList.GetMargin();
            this.available.Width += this.currentList.GetMargin();
            this.labelWidth = previous.Scale;
            this.currentBrush = previous.GetPaint();
            this.currentPen = previous.GetArrowCap();
            this.currentFont = previous.GetStroke();
            this.currentFormat = previous.GetFill();
            this.currentList = previous.GetSource();
        }
    }

    /// <summary>
    /// Lays out one item at the position after the previous item. It returns the item's height in
    /// inc_x. If the body or label does not fit, it stores the leftover text in state and marks a
    /// continuation.
    /// </summary>
    private void LayoutItem(
        ref LayoutState2 state, float startX,
        ShapeBase listing,
        int itemCount, float previousWidth, Stack<Descriptor> stack, ItemContext item, ref float inc_x, ref float vSpace)
    {
        ParagraphLayout layout = new ParagraphLayout();

        // bodySize keeps the full available size only if the body is never laid out; otherwise it
        // is recomputed below.
        System.Drawing.SizeF bodySize = this.available;

        TextLayout3 bodyLayout = null;
        TextLayout3 labelLayout = null;

        bool drawn = false;
        float padding, top;
        float bodyHeight, labelHeight;
        padding = listing.GetPadding();

        // The item's top is the previous top plus the previous height. Example: top 100 and height
        // 14 give 114.
        top = inc_x + vSpace;
        bodyHeight = 0f;
        labelHeight = 0f;

        // The label column begins at the nesting indent; the label's own width is added below.
        float labelX = previousWidth + startX;

        string text = item.Path();
        string labelText = null;

        // Each of the four style values below prefers the item's own setting over the inherited
        // one.
        CloneableNode fontColor = this.currentBrush;
        if (item.Notifier() != null)
        {
            fontColor = item.Notifier();
        }

        Pen2 backColor = this.currentPen;
        if (item.Options() != null)
        {
            backColor = item.Options();
        }

        MeasuredText font = this.currentFont;
        if (item.SourceModel() != null)
        {
            font = item.SourceModel();
        }

        Paragraph2 format = this.currentFormat;
        if (item.Handler() != null)
        {
            format = item.Handler();
        }

        // With a page present, an indent that leaves no room or less than one font size is an
        // error. Without a page, layout continues.
        if (this.available.Width <= 0f ||
            this.available.Width < font.GetBaseSize())
        {
            if (this.page != null)
            {
                throw new System.Exception(StringResolver.Decode(-75565728));
            }
        }
        // The previous item's height is taken from the remaining height, so the space left shrinks
        // as items stack down the page.
        this.available.Height -= inc_x;
        Formatting2 listStyle = null;

        // Bullet lists take their marker from the sink and numbered lists from the source. The
        // item's style is parented to the list's style for tagging.
        if (listing is ContentWrapper)
        {
            listStyle = (listing as ContentWrapper).GetSink();

            if ((listing as ContentWrapper).GetStyle() != null)
            {
                (item.Layout() as StyleSettings).SetParent((listing as ContentWrapper).GetStyle() as StyleSettings);
            }
        }
        else
        {
            listStyle = (listing as ConfiguredBinding).GetSource();

            if ((listing as ConfiguredBinding).GetStyle() != null)
            {
                (item.Layout() as StyleSettings).SetParent((listing as ConfiguredBinding).GetStyle() as StyleSettings);
            }
        }

        // On a continuation, the body and label resume from the text left over on the previous
        // page.
        if (state.aqoz)
        {
            text = state.aqpb;
            labelText = state.aqpc;
        }

        // we do this to avoid the huge empty bullet at the bottom
        // of the page
        bool passFlag = true;
        // This branch applies only on a continuation with carried label text and a custom-string
        // bullet. It lays out the leftover label text.
        if (labelText != null &&
            listStyle is PointSymbol &&
            (listStyle as PointSymbol).Kind() == ElementKind.CustomString)
        {

            labelLayout = layout.LayoutTextInSize(labelText, this.ResolveFont(listStyle, item),
                this.ResolveFormat(listStyle, item), this.available);

            labelX = labelX + labelLayout.GetSize().Width;
            state.aqpe = (labelLayout.GetSize().Width);
            labelHeight = labelLayout.GetSize().Height;

            passFlag = true;
        }
        else
        {
            // A label that fails the remaining-height check, or is empty, leaves passFlag false.
            labelLayout = this.CreateLabel(
                itemCount, listing, stack, item);
            if (labelLayout != null)
            {
                // In numbered lists every label occupies the shared labelWidth column, so bodies
                // line up whatever each number's own width is.
                if (listing is ConfiguredBinding)
                {
                    labelX += this.labelWidth;
                    state.aqpe = this.labelWidth;
                }
                else
                {
                    labelX += labelLayout.GetSize().Width;

                    state.aqpe = (labelLayout.GetSize().Width);
                }

                labelHeight = labelLayout.GetSize().Height;

                if (this.page != null)
                {
                    passFlag = labelHeight < this.available.Height;

                }

                if (labelLayout.IsEmpty())
                {
                    passFlag = false;
                }
            }
            else
            {
                // With no layout, as for image or template bullets, the symbol size recorded in
                // CreateBullet is used.
                labelX += (listStyle as PointSymbol).Size().Width;
                state.aqpe = ((listStyle as PointSymbol).Size().Width);

                labelHeight = (listStyle as PointSymbol).Size().Height;

                if (this.page != null)
                {
                    passFlag = labelHeight < this.available.Height;
                }
            }
        }

        // With no carried label text, passFlag is forced back to true, so the body is still laid
        // out.
        if (labelText == null || labelText == string.Empty)
        {
            passFlag = true;
        }
        if (text != null & passFlag)
        {
            bodySize = this.available;

            // The body width is the available width minus the label width and the gap. The gap is
            // the item's Scale, or the list padding when Scale is 0. Example: 400 − 20 − 5 = 375.
            bodySize.Width -= state.aqpe;
            if (item.Scale() == 0)
            {
                bodySize.Width -= padding;
            }
            else
            {
                bodySize.Width -= item.Scale();
            }

            if (bodySize.Width <= 0f ||
                bodySize.Width < font.GetBaseSize())
            {
                if (this.page != null)
                {
                    throw new System.Exception(StringResolver.Decode(-75565808));
                }
            }

            float bodyX = labelX;
            // Normally the body starts after the label and the gap. For right-aligned labels it
            // moves back by the label width, and also by the indent when the text is right- or
            // center-aligned.
            if (!listStyle.IsRightAligned())
            {
                if (item.Scale() == 0)
                {
                    bodyX += padding;
                }
                else
                {
                    bodyX += item.Scale();
                }
            }
            else
            {
                bodyX -= state.aqpe;
                if (format != null)
                {
                    if (format.GetSource() == TextAlignment.Right ||
                        format.GetSource() == TextAlignment.Center)
                    {
                        bodyX -= previousWidth;
                    }
                }
            }

            // Without a page, the body is laid out left-aligned using a copy of the format.
            if (this.page == null && format != null)
            {
                format = (Paragraph2)format.Clone();
                format.icv(TextAlignment.Left);
            }

            bodyLayout = layout.LayoutTextInSize(text, font, format, bodySize);

            System.Drawing.RectangleF all =
                new System.Drawing.RectangleF(
                    bodyX, top, bodySize.Width, bodySize.Height);

            // When tagging applies, the body is tagged ListBody, with the item's style as its
            // parent.
            if (this.page != null && this.page.GetRootContent() != null &&
            this.page.GetRootContent().GetEmbedAttachments() || item.Layout() != null)
            {
                this.canvas.SetCurrentElement(new StyleSettings(AnnotationKind.ListBody));
                ((this.canvas.GetCurrentElement()) as StyleSettings).SetParent(item.Layout() as StyleSettings);
            }

            canvas.DrawLayout(bodyLayout, font, backColor,
                fontColor, all, format);

            vSpace = top;
            bodyHeight = bodyLayout.GetSize().Height;
        }

        // The item's height is the taller of body and label.
        inc_x = bodyHeight < labelHeight ? labelHeight : bodyHeight;

        // Leftover text in the body or label layout, or a label that did not fit, means the item
        // continues on the next page. The height is zeroed and layout restarts at y 0.
        if ((bodyLayout != null && !IsBlank(bodyLayout.GetText()))
            || (labelLayout != null && !IsBlank(labelLayout.GetText())) || !passFlag)
        {
            vSpace = 0f;
            inc_x = 0f;

            if (bodyLayout != null)
            {
                state.aqpb = bodyLayout.GetText();

                // If none of the body fitted, passFlag becomes false, so no label is drawn on this
                // page.
                if (bodyLayout.GetText() == item.Path())
                {
                    passFlag = false;
                }
            }
            else if (!passFlag)
            {
                state.aqpb = item.Path();
            }
            else
            {
                state.aqpb = null;
            }

            if (labelLayout != null)
            {
                state.aqpc = labelLayout.GetText();
            }
            else
            {
                state.aqpc = null;
            }

            state.aqoz = true;
            state.aqpa = 0f;
            this.bounds.Y = 0f;
        }
        else
        {
            state.aqoz = false;
        }

        // aqpf is the x where the label is drawn. It shifts for centered or right-aligned bodies.
        // Example: labelX 100, width 300 and text 120 centered give 100 + 150 − 60 = 190.
        if (bodyLayout != null)
        {
            state.aqpf = labelX;
            if (format != null)
            {
                TextAlignment align = format.GetSource();
                if (align != TextAlignment.Center)
                {
                    if (align == TextAlignment.Right)
                    {
                        state.aqpf = labelX + bodySize.Width - bodyLayout.GetSize().Width;
                    }
                }
                else
                {
                    state.aqpf = labelX + bodySize.Width / 2f - bodyLayout.GetSize().Width / 2f;
                }
            }
            // For right-aligned labels the label is drawn after the body's end, plus the gap.
            if (listStyle.IsRightAligned())
            {
                state.aqpf += bodyLayout.GetSize().Width;
                if (item.Scale() == 0)
                {
                    state.aqpf += padding;
                }
                else
                {
                    state.aqpf += item.Scale();
                }

                if (format != null)
                {
                    if (format.GetSource() == TextAlignment.Right ||
                        format.GetSource() == TextAlignment.Center)
                    {
                        state.aqpf -= previousWidth;
                    }
                }
            }
        }
        // Custom-string labels are drawn whenever one exists. Other labels are drawn only if they
        // fit and have not already been drawn for this item.
        if (listStyle is PointSymbol &&
            ((listStyle as PointSymbol).Kind() == ElementKind.CustomString))
        {
            if (labelLayout != null)
            {
                drawn = this.DrawLabel(
                    listing, item, labelLayout, top, state.aqpf);
                state.aqpd = true;
                state.aqpe = (labelLayout.GetSize().Width);
            }
        }
        else if (passFlag && !state.aqpd)
        {
            drawn = this.DrawLabel(
                listing, item, labelLayout, top, state.aqpf);
            state.aqpd = drawn;

            // After drawing, aqpe holds the drawn label's width for the next continuation.
            if (listing is ConfiguredBinding)
            {
                state.aqpe = (labelLayout.GetSize().Width);
            }
            else
            {
                state.aqpe = ((listStyle as PointSymbol).Size().Width);

            }
        }

    }


    /// <summary>
    /// Null counts as blank as well as the empty string.
    /// </summary>
    private static bool IsBlank(string a)
    {
        if (a != null)
        {
            return a == string.Empty;
        }
        return true;
    }
    private void RaiseActivated(ItemContext a, PdfPage4 page)
    {
        PageContext item = new PageContext(a, page);
        this.GetContainer().OnActivated(item);
    }
    private void RaisePainting(ItemContext a, PdfPage4 page)
    {
        NodePair item = new NodePair(a, page);
        this.GetContainer().OnPainting(item);
    }

    /// <summary>
    /// Changed is raised only when handlers exist and a page is present. Otherwise null is
    /// returned, and MeasureCore moves on to the next page.
    /// </summary>
    private ItemPart RaiseChanged(System.Drawing.RectangleF a, PdfPage4 b, ShapeBase d)
    {
        ItemPart part = null;
        if (this.GetContainer().HasChangedHandlers())
        {
            if (b != null)
            {
                part = new ItemPart(new PlacedItem(b, a), d);
                this.GetContainer().OnChanged(part);
            }
        }
        return part;
    }

    private bool RaiseSelected(System.Drawing.RectangleF a, PdfPage4 b, ShapeBase d)
    {
        bool flag = false;
        if (this.GetContainer().HasSelectedHandlers())
        {
            if (b != null)
            {
                ViewState view = new ViewState(a, b, d);
                this.GetContainer().OnSelected(view);
                flag = view.IsHandled();
                // The handler's bounds replace the current ones, even if the handler did not mark
                // the page handled.
                this.bounds = view.GetBounds();
                this.useTransformBounds = false;
            }
        }

        return flag;
    }


    private TextLayout3 CreateLabel(int itemCount, ShapeBase listing, Stack<Descriptor> c, ItemContext item)
    {
        TextLayout3 bx = null;
        if (listing is ConfiguredBinding)
        {
            bx = this.BuildLabel(
                listing, item, itemCount, c, false);
        }
        else
        {
            // Bullets return a layout only for string and standard symbols. Image and template
            // bullets return null and record their size on the symbol.
            System.Drawing.SizeF size = System.Drawing.SizeF.Empty;
            bx = this.CreateBullet(listing, item, ref size);
        }

        return bx;
    }

    private TextLayout3 CreateBullet(
        ShapeBase listing, ItemContext item,
        ref System.Drawing.SizeF size)
    {
        PointSymbol symbol = (listing as ContentWrapper).GetSink();
        TextLayout3 region = null;

        ParagraphLayout layout = new ParagraphLayout();
        MeasuredText style = this.ResolveFont(symbol, item);
        Paragraph2 format = this.ResolveFormat(symbol, item);

        switch (symbol.Kind())
        {
            case ElementKind.CustomString:
                {
                    region = layout.LayoutTextInSize(symbol.SymbolText(), style, format, available);
                    break;
                }
            case ElementKind.CustomImage:
                {
                    // Image and template bullets are a square one font size wide.
                    size = new System.Drawing.SizeF(style.GetBaseSize(), style.GetBaseSize());
                    symbol.Size(size);
                    break;
                }
            case ElementKind.CustomTemplate:
                {
                    size = new System.Drawing.SizeF(style.GetBaseSize(), style.GetBaseSize());
                    symbol.Size(size);
                    break;
                }
            default:
                {
                    // Standard bullets are drawn by symbol name in the standard ZapfDingbats font
                    // at the item's font size.
                    StandardFontMetrics style2 = new StandardFontMetrics(Standard14Font.ZapfDingbats, style.GetBaseSize());
                    region = layout.LayoutTextInSize(symbol.SymbolName(), style2, null, available);
                    symbol.Size(region.GetSize());
                    // A symbol with a pen grows by twice its DashScale on each side. Example:
                    // 10x12 with DashScale 1 becomes 12x14.
                    if (symbol.GetLayout() != null)
                    {
                        region.Size = new SizeF(
                            region.GetSize().Width + 2 * symbol.GetLayout().DashScale(),
                            region.GetSize().Height + 2 * symbol.GetLayout().DashScale());
                    }

                    break;
                }
        }
        return region;
    }

    /// <summary>
    /// Builds a number label. When f is true it measures the label at the full available size. When
    /// false it lays out the label for drawing in the labelWidth column, with label alignment
    /// applied.
    /// </summary>
    private TextLayout3 BuildLabel(ShapeBase a, ItemContext c, int d, Stack<Descriptor> e, bool f)
    {
        ConfiguredBinding binding = a as ConfiguredBinding;
        TextRun2 run = binding.GetSource();
        run.SetOffset(d);
        string txt = string.Empty;

        // If the source has no font, the text stays empty.
        if (binding.GetSource().GetFont() != null)
        {
            txt = binding.GetSource().BuildText() + binding.GetSource().GetSecondaryText();
        }

        // A locked list prefixes its number with the labels of its numbered parents. It walks from
        // the innermost parent outward, because Stack.ToArray returns items in pop order. It stops
        // at a parent that is not numbered, has no font, or is not locked itself.
        if (binding.IsLocked())
        {
            Descriptor[] array = e.ToArray();

            for (int i = 0; i < array.Length; i++)
            {
                Descriptor parent = array[i];
                binding = parent.GetSource() as ConfiguredBinding;
                if (binding == null)
                {
                    break;
                }
                if (binding.GetSource().GetFont() == null)
                {
                    break;
                }

                run = binding.GetSource();
                // Each parent adds its saved label and its run's primary text in front of the text
                // built so far.
                txt = parent.GetLabel() + run.GetPrimaryText() + txt;

                if (!binding.IsLocked())
                {
                    break;
                }
            }
        }

        ParagraphLayout fc = new ParagraphLayout();
        TextRun2 itemFontInfo = (a as ConfiguredBinding).GetSource();
        MeasuredText fontData = this.ResolveFont(itemFontInfo, c);
        Paragraph2 format = this.ResolveFormat(itemFontInfo, c);
        SizeF size = new SizeF(available.Width, available.Height);
        if (!f)
        {
            size.Width = this.labelWidth;
            format = this.AlignLabelFormat(itemFontInfo, format);
        }

        return fc.LayoutTextInSize(txt, fontData, format, size);
    }

    /// <summary>
    /// Always returns a new or cloned format, so the caller's format is not altered. With no style
    /// on the run, labels right-align in their column, or left-align if the run is right-aligned.
    /// </summary>
    private Paragraph2 AlignLabelFormat(TextRun2 a, Paragraph2 b)
    {
        if (b == null)
        {
            b = new Paragraph2();
        }
        else
        {
            b = (Paragraph2)b.Clone();
        }
        if (a.GetStyle() == null)
        {
            b.icv(TextAlignment.Right);
            if (a.IsRightAligned())
            {
                b.icv(TextAlignment.Left);
            }
        }
        // Without a page, labels are always left-aligned.
        if (this.page == null && b != null)
        {
            b = (Paragraph2)b.Clone();
            b.icv(TextAlignment.Left);
        }
        return b;
    }



    private bool DrawLabel(
        ShapeBase listing,
        ItemContext item,
        TextLayout3 sa,
        float startY, float startX)
    {
        // A label shorter than the list's font size is moved down to center it on that size.
        // Example: size 12 and height 8 move it down by 2.
        if (listing is ConfiguredBinding)
        {
            if (listing.GetContent() != null &&
                sa != null &&
                listing.GetContent().GetBaseSize() > sa.Size.Height)
            {
                startY += listing.GetContent().GetBaseSize() / 2f - sa.Size.Height / 2f;
                sa.Size.Height += startY;
            }
            this.DrawNumberLabel(listing, sa, item, startX, startY);
        }
        else
        {
            if (listing.GetContent() != null &&
                sa != null &&
                listing.GetContent().GetBaseSize() > sa.Size.Height)
            {
                startY += listing.GetContent().GetBaseSize() / 2f - sa.Size.Height / 2f;
                sa.Size.Height += startY;
            }
            this.DrawBullet(listing, sa, item, startX, startY);
        }
        return true;

    }

    /// <summary>
    /// The third argument is the x where the label ends and the fourth is the item's top. The
    /// bullet is drawn to the left of that x by its width.
    /// </summary>
    private TextLayout3 DrawBullet(ShapeBase listing, TextLayout3 sa, ItemContext item, float startY, float startX)
    {
        PointSymbol symbol = (listing as ContentWrapper).GetSink();
        MeasuredText font = this.ResolveFont(symbol, item);
        Pen2 pen = this.ResolvePen(symbol, item);

        CloneableNode brush = this.ResolveBrush(symbol, item);

        Paragraph2 format = this.ResolveFormat(symbol, item);

        // When tagging applies, the bullet is tagged Label, with the item's style as its parent.
        if (this.page != null && (this.page.GetRootContent() != null &&
            this.page.GetRootContent().GetEmbedAttachments()) || item.Layout() != null)
        {

            this.canvas.SetCurrentElement(new StyleSettings(AnnotationKind.Label));
            (this.canvas.GetCurrentElement() as StyleSettings).SetParent(item.Layout() as StyleSettings);
        }

        if (sa != null)
        {
            PointF point2 = new PointF(startY - sa.GetSize().Width, startX);
            symbol.Size(sa.GetSize());
            if (symbol.Kind() == ElementKind.CustomString)
            {
                RectangleF rectangleF2 = new RectangleF(point2, sa.GetSize());
                canvas.DrawLayout(sa, font, pen, brush, rectangleF2, format);
            }
            else
            {
                // Non-string symbols are rendered with a ZapfDingbats encoding at the item font
                // size.
                symbol.Encoding(new StandardFontMetrics(Standard14Font.ZapfDingbats, font.GetBaseSize()));
                symbol.Render(this.canvas, point2, brush, pen);
            }
        }
        else
        {
            // Image and template bullets are a font-size square placed to the left of the label x.
            symbol.Size(new System.Drawing.SizeF(font.GetBaseSize(), font.GetBaseSize()));

            PointF point7 = new PointF(startY - font.GetBaseSize(), startX);
            symbol.Render(this.canvas, point7, brush, pen);
        }
        return null;

    }

    private TextLayout3 DrawNumberLabel(ShapeBase listing, TextLayout3 sa, ItemContext item, float startY, float startX)
    {
        TextRun2 run = (listing as ConfiguredBinding).GetSource();
        MeasuredText font = this.ResolveFont(run, item);
        Paragraph2 format = this.ResolveFormat(run, item);
        Pen2 pen = this.ResolvePen(run, item);
        CloneableNode brush = this.ResolveBrush(run, item);

        // The label fills the labelWidth column, which ends at the given x. Its alignment inside
        // the column comes from AlignLabelFormat.
        PointF point2 = new PointF(startY - this.labelWidth, startX);
        RectangleF layoutRectangle = new RectangleF(point2, sa.GetSize());
        layoutRectangle.Width = this.labelWidth;

        format = this.AlignLabelFormat(run, format);
        if (page != null &&
            (page.GetRootContent() != null &&
            page.GetRootContent().GetEmbedAttachments()) || item.Layout() != null)
        {

            this.canvas.SetCurrentElement(new StyleSettings(AnnotationKind.Label));
            (this.canvas.GetCurrentElement() as StyleSettings).SetParent(item.Layout() as StyleSettings);
        }

        this.canvas.DrawLayout(sa, font, pen, brush, layoutRectangle, format);


        return sa;
    }

    /// <summary>
    /// The symbol's or run's own font wins, then the item's, then the inherited one. The chosen
    /// font is also written back to the symbol or run through idr.
    /// </summary>
    private MeasuredText ResolveFont(Formatting2 a, ItemContext c)
    {
        MeasuredText sd = a.GetPen();
        if (a.GetPen() == null)
        {
            sd = c.SourceModel();

            if (c.SourceModel() == null)
            {
                sd = this.currentFont;
            }
        }

        a.idr(sd);
        return sd;
    }

    /// <summary>
    /// The format is chosen in the same order: the symbol's or run's own, then the item's, then the
    /// inherited one.
    /// </summary>
    private Paragraph2 ResolveFormat(Formatting2 a, ItemContext c)
    {
        Paragraph2 aligment = a.GetStyle();
        if (a.GetStyle() == null)
        {
            aligment = c.Handler();
            if (c.Handler() == null)
            {
                aligment = this.currentFormat;
            }
        }

        return aligment;

    }

    /// <summary>
    /// The pen is chosen in the same order: the symbol's or run's own, then the item's, then the
    /// inherited one.
    /// </summary>
    private Pen2 ResolvePen(Formatting2 a, ItemContext c)
    {
        Pen2 zd = a.GetLayout();
        if (a.GetLayout() == null)
        {
            zd = c.Options();
            if (c.Options() == null)
            {
                zd = this.currentPen;
            }

        }
        return zd;
    }

    /// <summary>
    /// The brush is chosen in the same order: the symbol's or run's own border value, then the
    /// item's, then the inherited one.
    /// </summary>
    private CloneableNode ResolveBrush(Formatting2 a, ItemContext c)
    {
        CloneableNode zd = a.GetBorder();
        if (a.GetBorder() == null)
        {
            zd = c.Notifier();
            if (c.Notifier() == null)
            {
                zd = this.currentBrush;
            }
        }
        return zd;
    }
}
