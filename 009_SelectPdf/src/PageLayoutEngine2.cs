/*
 * Lays out a bounded source element across one or more pages. Each entry point runs the same loop:
 * raise Selected, lay out one step (size the bounds, draw the source, clamp to the available
 * area), raise Changed, then shift the available area down and move to the next page until a step
 * is final or handled. PlaceContent trims a step's height to break values and shape positions and
 * adds label and link annotations. The break and shape collections are replaced on every
 * PlaceContent call. Thread-static fields carry limit progress between calls for BoundedItem2
 * items, and ItemStartIndex tracks which page-content items have had their backgrounds repainted.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
#nullable disable
internal class PageLayoutEngine2 : ShapeMeasurerBase
{
  /// <summary>
  /// Index into the page contents from which form-field backgrounds are repainted; moved forward
  /// after each pass so items painted earlier are skipped.
  /// </summary>
  internal int ItemStartIndex;
  /// <summary>
  /// Position in the item's Coordinates of the next height limit to reach. It is kept per thread
  /// across calls and reset only when the document's alpp() is 1.
  /// </summary>
  [ThreadStatic]
  private static int limitIndex;
  [ThreadStatic]
  private static float carriedOffset;
  /// <summary>
  /// Set once the last limit in Coordinates is being processed; from then on the result stays on
  /// the current page instead of pointing at the next one.
  /// </summary>
  [ThreadStatic]
  private static bool lastLimitReached;
  /// <summary>
  /// When true, MeasureCore(ElementLayout) uses ClipBounds as the available area and runs its loop
  /// only once. ComputeBounds also subtracts BottomMargin from the height.
  /// </summary>
  internal bool SplitAcrossPages;
  internal float BottomMargin;
  /// <summary>
  /// Running height for FindCore: starts at the entry style's appo, grows by each step's height,
  /// and ends the loop once it exceeds appl.
  /// </summary>
  private double accumulatedHeight;
  internal RectangleF ClipBounds = System.Drawing.RectangleF.Empty;
  /// <summary>
  /// Break values and the two shape lists are overwritten from the entry style on every
  /// PlaceContent call.
  /// </summary>
  private ValueCollection2 breakValues = new ValueCollection2();
  private ShapeList primaryShapes = new ShapeList();
  private ShapeList secondaryShapes = new ShapeList();

  public PageLayoutEngine2(BoundedElement3 source) : base(source)
  {
  }

  public BoundedElement3 GetPageSource() => this.Source() as BoundedElement3;

  private ValueCollection2 GetBreakValues() => this.breakValues;

  private void SetBreakValues(ValueCollection2 values) => this.breakValues = values;

  private ShapeList GetPrimaryShapes() => this.primaryShapes;

  private void SetPrimaryShapes(ShapeList shapes) => this.primaryShapes = shapes;

  private ShapeList GetSecondaryShapes() => this.secondaryShapes;

  private void SetSecondaryShapes(ShapeList shapes) => this.secondaryShapes = shapes;

  /// <summary>
  /// Returns the page and bounds of the last step laid out. The do/while repeats only while
  /// SplitAcrossPages is false, and leaves early when a step is final or a handler claims it.
  /// </summary>
  protected override PlacedItem MeasureCore(ElementLayout layout)
  {
    if (layout == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627267));
    ResourceCollection content;
    PdfPage4 page = layout.GetPaint();
    RectangleF bounds = layout.GetBounds();
    // A QuadrilateralShape takes its area from the layout bounds; any other source uses its own
    // bounds. The location is zeroed either way, so Y counts how much of the source is already
    // placed.
    RectangleF available = !(this.GetPageSource() is QuadrilateralShape) ? this.GetPageSource().Bounds() : bounds;
    available.Location = PointF.Empty;
    if (this.SplitAcrossPages && this.ClipBounds != RectangleF.Empty)
      available = this.ClipBounds;
    PageLayoutEngine2.LayoutStep step = new PageLayoutEngine2.LayoutStep() { Page = page };
    bool handled;
    ConnectionContext context;
    do
    {
      // A Selected handler may change the bounds and claim the step; then no layout runs and the
      // step keeps its previous page and bounds.
      handled = this.RaiseSelected(page, ref bounds);
      context = (ConnectionContext) null;
      if (!handled)
      {
        step = this.LayOutElement(page, bounds, available, layout);
        context = this.RaiseChanged(step);
        handled = context != null && context.IsHandled();
      }
      content = step.Page.GetRootContent().GetPageContents().akxi();
      // For each RadioGroup from ItemStartIndex on, earlier groups whose name is contained in this
      // group's name are counted, and that many leading items are skipped. Items are filled from
      // the last one down, stopping at the first whose bottom (Y + Height) passes the page display
      // height. With 4 items and one match, items 3, 2 and 1 are filled if they fit.
      for (int groupIndex = content.GetCount() - 1; groupIndex >= this.ItemStartIndex; --groupIndex)
      {
        if (content[groupIndex] is RadioGroup group)
        {
          int skipped = 0;
          for (int previousIndex = this.ItemStartIndex - 1; previousIndex >= 0; --previousIndex)
          {
            if (content[previousIndex] is RadioGroup other && group.GetName().Contains(other.GetName()))
              ++skipped;
          }
          for (int itemIndex = group.GetItems().GetCount() - 1; itemIndex >= skipped && (double) page.GetDisplaySize().Height >= (double) group.GetItems()[itemIndex].Bounds().Height + (double) group.GetItems()[itemIndex].Bounds().Y; --itemIndex)
          {
            CheckableItem groupItem = group.GetItems()[itemIndex];
            ColorStyle groupStyle = new ColorStyle(groupItem.DefaultColour());
            page.GetCurrentRecord().FillRectangle((CloneableNode) groupStyle, groupItem.Bounds());
          }
        }
      }
      // Every other field type from ItemStartIndex on gets its whole bounds filled with its
      // default colour.
      for (int index = content.GetCount() - 1; index >= this.ItemStartIndex; --index)
      {
        if (content[index] is IFieldContainer field)
        {
          ColorStyle fieldStyle = new ColorStyle(field.DefaultColour());
          page.GetCurrentRecord().FillRectangle((CloneableNode) fieldStyle, field.Bounds());
        }
        else if (content[index] is CheckBox checkBox)
        {
          ColorStyle checkBoxStyle = new ColorStyle(checkBox.DefaultColour());
          page.GetCurrentRecord().FillRectangle((CloneableNode) checkBoxStyle, checkBox.Bounds());
        }
        else if (content[index] is CaptionLabel caption)
        {
          ColorStyle captionStyle = new ColorStyle(caption.DefaultColour());
          page.GetCurrentRecord().FillRectangle((CloneableNode) captionStyle, caption.Bounds());
        }
        else if (content[index] is SelectionElement selection)
        {
          ColorStyle selectionStyle = new ColorStyle(selection.DefaultColour());
          page.GetCurrentRecord().FillRectangle((CloneableNode) selectionStyle, selection.Bounds());
        }
        else if (content[index] is EditableComboBox2 comboBox)
        {
          ColorStyle comboBoxStyle = new ColorStyle(comboBox.DefaultColour());
          page.GetCurrentRecord().FillRectangle((CloneableNode) comboBoxStyle, comboBox.Bounds());
        }
      }
      // The start index moves to the value ztj() returns, so the next pass repaints only items
      // added after this one.
      this.ItemStartIndex = content.GetChildren().ztj();
      bool isNativeMetafile = this.GetPageSource() is MetafileDrawing && (this.GetPageSource() as MetafileDrawing).atje;
      // A native metafile (atje) whose root content's apnz().mkh() is true returns after a
      // non-final, unhandled step, without advancing to another page.
      if (step.Page.GetRootContent().apnz().mkh() && !step.IsFinal && !handled && isNativeMetafile)
        return new PlacedItem(step.Page, step.Bounds);
      if (step.IsFinal || handled)
        return this.CreateResult(step);
      bounds = this.GetBounds(layout);
      // The consumed height moves the top of the available area down. Example: Y=0, H=1000 and a
      // 700-high step give Y=700, H=300.
      available = this.AdvanceBounds(available, step);
      // A Changed handler may name the next page in its state; otherwise the next sibling page is
      // used.
      page = context == null || context.GetState() == null ? this.NextSibling(page) : context.GetState();
      // The new page's record continues with the same current element as the page just left.
      page.GetCurrentRecord().SetCurrentElement(step.Page.GetCurrentRecord().GetCurrentElement());
    }
    while (!this.SplitAcrossPages);
    return this.CreateResult(step);
  }

  /// <summary>
  /// With no bounds on the style, the entry's X, width and height are kept but Y is reset to 0, so
  /// continuation pages start at their top.
  /// </summary>
  protected RectangleF GetAvailableBounds(LayoutEntry2 entry)
  {
    if (entry == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627384));
    if (!entry.GetStyle().HasBounds())
      return new RectangleF(entry.GetBounds().X, 0.0f, entry.GetBounds().Width, entry.GetBounds().Height);
    return entry.GetStyle().Bounds();
  }

  /// <summary>
  /// Same page loop as MeasureCore, but it also stops once accumulatedHeight exceeds the style's
  /// appl. The final total is passed to the result through Angle.
  /// </summary>
  protected override PlacedItem FindCore(LayoutEntry2 entry)
  {
    if (entry == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627385));
    PdfPage4 page = entry.GetOwner();
    RectangleF bounds = entry.GetBounds();
    RectangleF available = this.GetPageSource().Bounds();
    available.Location = PointF.Empty;
    this.accumulatedHeight = (double) entry.GetStyle().appo;
    PageLayoutEngine2.LayoutStep step = new PageLayoutEngine2.LayoutStep() { Page = page };
    while (true)
    {
      bool handled = this.RaiseSelected(page, ref bounds);
      ConnectionContext context = (ConnectionContext) null;
      if (!handled)
      {
        // When bounds.Y equals bounds.Height, the layout moves to the next page and restarts at Y
        // 0 before laying out.
        if ((double) bounds.Y == (double) bounds.Height)
        {
          page = this.NextSibling(page);
          bounds.Y = 0.0f;
        }
        step = this.LayOutEntry(page, bounds, available, entry);
        this.accumulatedHeight += (double) step.Bounds.Height;
        context = this.RaiseChanged(step);
        handled = context != null && context.IsHandled();
        if (this.accumulatedHeight > (double) entry.GetStyle().appl)
          handled = true;
      }
      if (step.IsFinal || handled)
        break;
      bounds = this.GetAvailableBounds(entry);
      available = this.AdvanceBounds(available, step);
      page = context == null || context.GetState() == null ? this.NextSibling(page) : context.GetState();
    }
    PlacedItem result = this.CreateResult(step);
    result.Angle(this.accumulatedHeight);
    return result;
  }

  /// <summary>
  /// One coordinate, or a style with aiul set, uses the plain ElementLayout path. Otherwise each
  /// value in Coordinates is a height limit that is filled page by page, one limit per call, with
  /// progress kept in limitIndex.
  /// </summary>
  protected override PlacedItem MeasureCore(BoundedItem2 item)
  {
    if (item == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627374));
    ElementLayout layout = new ElementLayout();
    layout.SetBounds(item.Bounds());
    layout.SetTransform(item.Style());
    layout.SetPaint(item.Target());
    if (item.Coordinates().Length == 1 || (item.Style() as FlagSet3).aiul)
      return this.MeasureCore(layout);
    PdfPage4 page = item.Target();
    RectangleF bounds = item.Bounds();
    RectangleF available = this.GetPageSource().Bounds();
    available.Location = PointF.Empty;
    PageLayoutEngine2.LayoutStep step = new PageLayoutEngine2.LayoutStep() { Page = page };
    if (item.Target().GetDocument().alpp() == 1)
    {
      PageLayoutEngine2.lastLimitReached = false;
      PageLayoutEngine2.limitIndex = 0;
      PageLayoutEngine2.carriedOffset = 0.0f;
    }
    float height = 0.0f;
    float consumed = 0.0f;
    int length = item.Coordinates().Length;
    // Only the limit whose value equals Coordinates[limitIndex] is processed, or any limit once
    // limitIndex is past the end. Equal values elsewhere in the array also match.
    foreach (float limit in item.Coordinates())
    {
      if (PageLayoutEngine2.limitIndex > length - 1 || (double) item.Coordinates()[PageLayoutEngine2.limitIndex] == (double) limit)
      {
        while (true)
        {
          // The step height is the clip height capped at the limit. If it would pass the limit, it
          // is cut to the remainder and the transform is marked ready for that one layout.
          // Example: limit 500, clip 400, consumed 400 gives 100.
          if ((double) limit != 0.0)
          {
            height = Math.Min(page.GetCurrentRecord().GetClipSize().Height, limit);
            if ((double) consumed + (double) height > (double) limit)
            {
              height = limit - consumed;
              (layout.GetTransform() as FlagSet3).SetReady(true);
            }
          }
          else
            height = Math.Min(page.GetCurrentRecord().GetClipSize().Height, available.Height);
          // Width 0 lets ComputeBounds take the width from the clip size; the height is measured
          // below the item's Y.
          bounds = new RectangleF(0.0f, item.Bounds().Y, 0.0f, height - item.Bounds().Y);
          bool handled = this.RaiseSelected(page, ref bounds);
          ConnectionContext context = (ConnectionContext) null;
          bool limitReached = false;
          if (PageLayoutEngine2.limitIndex == length - 1)
            PageLayoutEngine2.lastLimitReached = true;
          if (!handled)
          {
            step = this.LayOutElement(page, bounds, available, layout);
            context = this.RaiseChanged(step);
            handled = context != null && context.IsHandled();
            (layout.GetTransform() as FlagSet3).SetReady(false);
          }
          // A step that laid out nothing (zero height, for example a handled one) still counts its
          // planned height, so the loop always moves toward the limit.
          consumed += (double) step.Bounds.Height > 0.0 ? step.Bounds.Height : height;
          // The comparison uses truncated values: consumed 499.7 against limit 500 gives 499 ≠
          // 500, so the limit is not yet reached.
          if ((int) consumed == (int) limit)
          {
            limitReached = true;
            ++PageLayoutEngine2.limitIndex;
          }
          if (step.IsFinal || handled || limitReached)
          {
            // Before the last limit, the result points at the next page with empty bounds so the
            // following call starts there.
            if (!PageLayoutEngine2.lastLimitReached)
            {
              step.Page = context == null || context.GetState() == null ? this.NextSibling(page) : context.GetState();
              step.Bounds = RectangleF.Empty;
            }
            return this.CreateResult(step);
          }
          available = this.AdvanceBounds(available, step);
          page = context == null || context.GetState() == null ? this.NextSibling(page) : context.GetState();
        }
      }
    }
    // Reached only when no coordinate matched limitIndex.
    return (PlacedItem) null;
  }

  /// <summary>
  /// Zero or negative sizes are filled from the clip size minus the offset. Example: clip 612×792,
  /// X=36, Y=72, W=H=0 gives W=576, H=720, then less BottomMargin when splitting. A metafile source
  /// prefers the available width when it is positive.
  /// </summary>
  protected virtual RectangleF ComputeBounds(
    PdfPage4 page,
    RectangleF bounds,
    RectangleF available,
    ElementLayout layout)
  {
    if (page == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627351));
    SizeF clipSize = page.GetCurrentRecord().GetClipSize();
    if (this.GetPageSource() is MetafileDrawing)
      bounds.Width = (double) bounds.Width > 0.0 ? bounds.Width : ((double) available.Width > 0.0 ? available.Width : clipSize.Width - bounds.X);
    else
      bounds.Width = (double) bounds.Width > 0.0 ? bounds.Width : clipSize.Width - bounds.X;
    bounds.Height = (double) bounds.Height > 0.0 ? bounds.Height : clipSize.Height - bounds.Y;
    if (this.SplitAcrossPages)
      bounds.Height -= this.BottomMargin;
    return bounds;
  }

  private PlacedItem CreateResult(PageLayoutEngine2.LayoutStep step) => new PlacedItem(step.Page, step.Bounds);

  protected virtual RectangleF ComputeBounds(
    PdfPage4 page,
    RectangleF bounds,
    RectangleF available,
    LayoutEntry2 entry)
  {
    if (page == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627356));
    SizeF clipSize = page.GetCurrentRecord().GetClipSize();
    bounds.Width = (double) bounds.Width > 0.0 ? bounds.Width : clipSize.Width - bounds.X;
    bounds.Height = (double) bounds.Height > 0.0 ? bounds.Height : clipSize.Height - bounds.Y;
    return bounds;
  }

  /// <summary>
  /// Sizes the bounds, then pulls the bottom up to a break value, a primary shape and a secondary
  /// shape, in that order. It then adds annotations for labels and headings reached and shifts the
  /// remaining labels. Each snap converts the absolute bottom (available.Y + height) out of points
  /// with a 96 DpiConverter, snaps it, and converts it back.
  /// </summary>
  internal RectangleF PlaceContent(PdfPage4 page, RectangleF bounds, RectangleF available, LayoutEntry2 entry)
  {
    if (entry == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627341));
    this.SetBreakValues(entry.GetStyle().Options());
    this.SetPrimaryShapes(entry.GetStyle().Attributes());
    this.SetSecondaryShapes(entry.GetStyle().Metadata());
    RectangleF result = this.ComputeBounds(page, bounds, available, entry);
    PageItem pageItem = entry.GetStyle();
    bool visible = pageItem != null ? pageItem.Visible() : false;
    bool locked = pageItem != null ? pageItem.Locked() : false;
    // All snapping is skipped when IsDirty() is true.
    if (!this.IsDirty())
    {
      if (this.GetBreakValues() != null && !visible)
      {
        DpiConverter breakConverter = new DpiConverter(96f);
        float breakValue = breakConverter.ToBase(available.Y + result.Height, MeasureUnit2.Point);
        breakValue = this.GetBreakValues().GetLowestValue(breakValue);
        // When the height is taller than the page display height, GetLowestValue is asked again 2
        // units lower.
        if ((double) result.Height > (double) page.GetDisplaySize().Height)
          breakValue = this.GetBreakValues().GetLowestValue(breakValue - 2f);
        breakValue = breakConverter.FromBase(breakValue, MeasureUnit2.Point);
        float breakOffset = 0.0f;
        // The height becomes the distance from the available top to the break, 0 if the break is
        // not below it, capped at the page display height.
        if ((double) breakValue > (double) available.Y)
          breakOffset = breakValue - available.Y;
        result.Height = page != null && (double) page.GetDisplaySize().Height < (double) breakOffset ? page.GetDisplaySize().Height : breakOffset;
        // For bounds starting below the page top, overflow past the display height is removed and
        // the break is looked up again. Example: Y=100, offset 750, display 792 gives a bottom of
        // 850 and a height of 692.
        if ((double) result.Y != 0.0)
        {
          float breakBottom = result.Y + breakOffset;
          if ((double) breakBottom > (double) page.GetDisplaySize().Height)
          {
            result.Height = breakOffset - (breakBottom - page.GetDisplaySize().Height);
            breakValue = breakConverter.ToBase(available.Y + result.Height, MeasureUnit2.Point);
            breakValue = this.GetBreakValues().GetLowestValue(breakValue);
            breakValue = breakConverter.FromBase(breakValue, MeasureUnit2.Point);
            if ((double) breakValue > (double) available.Y)
              breakOffset = breakValue - available.Y;
            result.Height = page != null && (double) page.GetDisplaySize().Height < (double) breakOffset ? page.GetDisplaySize().Height : breakOffset;
          }
        }
      }
      if (this.GetPrimaryShapes() != null && !locked)
      {
        float originalHeight = result.Height;
        DpiConverter shapeConverter = new DpiConverter(96f);
        float shapeValue = shapeConverter.ToBase(available.Y + result.Height, MeasureUnit2.Point);
        shapeValue = this.GetPrimaryShapes().HitDistance(shapeValue);
        shapeValue = shapeConverter.FromBase(shapeValue, MeasureUnit2.Point);
        // When the snapped and original bottoms round differently, the snapped value is floored.
        if (Math.Round((double) shapeValue) != Math.Round((double) (available.Y + result.Height)))
          shapeValue = (float) Math.Floor((double) shapeValue);
        float shapeOffset = 0.0f;
        if ((double) shapeValue > (double) available.Y)
        {
          shapeOffset = shapeValue - available.Y;
          result.Height = shapeOffset;
        }
        // Without a shape offset or without any break values, the height computed before shape
        // snapping is restored.
        if ((double) shapeOffset == 0.0 || this.GetBreakValues() == null || this.GetBreakValues().GetCount() == 0)
        {
          result.Height = originalHeight;
        }
        else
        {
          if ((double) available.Height > (double) entry.GetOwner().__n2233a72ebfd72adeb1235ea9().Height)
            result.Height = shapeOffset;
          // The break value is used only when it lies between available.Y and the current height.
          // A zero height that is still under the display height falls back to the original
          // height.
          if (this.GetBreakValues() != null && !visible)
          {
            shapeValue = shapeConverter.ToBase(available.Y + result.Height, MeasureUnit2.Point);
            shapeValue = this.GetBreakValues().GetLowestValue(shapeValue);
            shapeValue = shapeConverter.FromBase(shapeValue, MeasureUnit2.Point);
            if ((double) shapeValue > (double) available.Y && (double) shapeValue < (double) result.Height)
              shapeOffset = shapeValue - available.Y;
            result.Height = page != null && (double) page.GetDisplaySize().Height < (double) shapeOffset ? page.GetDisplaySize().Height : shapeOffset;
            if ((double) result.Height == 0.0 && (double) page.GetDisplaySize().Height > (double) shapeOffset)
              result.Height = originalHeight;
          }
          else
            result.Height = shapeOffset;
        }
      }
      // Secondary shapes use the same cap and overflow handling as break values, but they do not
      // depend on Visible() or Locked().
      if (this.GetSecondaryShapes() != null)
      {
        DpiConverter converter = new DpiConverter(96f);
        float value = converter.ToBase(available.Y + result.Height, MeasureUnit2.Point);
        value = this.GetSecondaryShapes().HitDistance(value);
        value = converter.FromBase(value, MeasureUnit2.Point);
        float offset = 0.0f;
        if ((double) value > (double) available.Y)
          offset = value - available.Y;
        result.Height = page != null && (double) page.GetDisplaySize().Height < (double) offset ? page.GetDisplaySize().Height : offset;
        if ((double) result.Y != 0.0)
        {
          float bottomEdge = result.Y + offset;
          if ((double) bottomEdge > (double) page.GetDisplaySize().Height)
          {
            result.Height = offset - (bottomEdge - page.GetDisplaySize().Height);
            value = converter.ToBase(available.Y + result.Height, MeasureUnit2.Point);
            value = this.GetSecondaryShapes().HitDistance(value);
            value = converter.FromBase(value, MeasureUnit2.Point);
            if ((double) value > (double) available.Y)
              offset = value - available.Y;
            result.Height = page != null && (double) page.GetDisplaySize().Height < (double) offset ? page.GetDisplaySize().Height : offset;
          }
        }
      }
    }
    ArrayList placedEntries = new ArrayList();
    float bottom = 0.0f;
    // Labels whose top is above the placed bottom get an annotation: a TextLabel when they have no
    // style name, otherwise a named LabeledRect. They are collected so ShiftItems can drop them.
    foreach (PositionedLabel label in pageItem.Entries())
    {
      bottom = result.Height + result.Y;
      if ((double) bottom > (double) label.GetBounds().Y)
      {
        if (string.IsNullOrEmpty(label.GetStyleName()))
        {
          TextLabel textLabel = new TextLabel(label.GetBounds(), label.GetCaption());
          textLabel.__n423304cbc5e3c86bffada9c8().aqhh(0.0f);
          page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606((ContentElement) textLabel);
        }
        else
        {
          LabeledRect namedRect = new LabeledRect(label.GetBounds());
          namedRect.__n423304cbc5e3c86bffada9c8().aqhh(0.0f);
          namedRect.ApplyName(label.GetStyleName());
          page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606((ContentElement) namedRect);
        }
        placedEntries.Add((object) label);
      }
    }
    // Every heading gets an annotation. Its top stays when above the bottom, otherwise it is
    // lifted by the placed height. PageElement targets get a named rect; others get a link to a
    // destination at the heading's location.
    foreach (HeadingNode heading in pageItem.Elements())
    {
      bottom = result.Height + result.Y;
      RectangleF headingBounds = heading.GetBounds();
      float top = (double) bottom > (double) headingBounds.Y ? headingBounds.Y : headingBounds.Y - result.Height;
      if (heading.GetElement() is PageElement)
      {
        LabeledRect namedRect = new LabeledRect(new RectangleF(headingBounds.X, top, headingBounds.Width, headingBounds.Height));
        namedRect.__n423304cbc5e3c86bffada9c8().aqhh(0.0f);
        namedRect.ApplyName(heading.GetTitle());
        page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606((ContentElement) namedRect);
      }
      else
      {
        PdfDestination2 destination = new PdfDestination2(heading.GetElement());
        destination.Location(heading.GetLocation());
        LabeledRect linkRect = new LabeledRect(new RectangleF(headingBounds.X, top, headingBounds.Width, headingBounds.Height), destination);
        linkRect.__n423304cbc5e3c86bffada9c8().aqhh(0.0f);
        page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606((ContentElement) linkRect);
      }
    }
    // bottom stays 0 when there are no labels or headings, so nothing is shifted.
    this.ShiftItems(placedEntries, bottom, pageItem);
    return result;
  }

  /// <summary>
  /// Removes placed labels and moves the rest up by offset so they are measured from the next
  /// page's top. Example: a label at Y=1000 with offset 792 moves to Y=208.
  /// </summary>
  internal void ShiftItems(ArrayList placed, float offset, PageItem pageItem)
  {
    foreach (PositionedLabel label in placed)
      pageItem.Entries().Remove((object) label);
    placed.Clear();
    ArrayList collection = pageItem.Entries().Clone() as ArrayList;
    pageItem.Entries().Clear();
    foreach (PositionedLabel label in collection)
    {
      RectangleF rectangleF = label.GetBounds();
      label.SetBounds(new RectangleF(rectangleF.X, rectangleF.Y - offset, rectangleF.Width, rectangleF.Height));
      pageItem.Entries().Add((object) label);
    }
  }

  /// <summary>
  /// Drawing is skipped only when the view is FitElement, the bounds are shorter than the available
  /// height and the page is the entry's owner. The step then has empty bounds and is final only for
  /// OnePage.
  /// </summary>
  private PageLayoutEngine2.LayoutStep LayOutEntry(PdfPage4 page, RectangleF bounds, RectangleF available, LayoutEntry2 entry)
  {
    if (page == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627442));
    if (entry == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627451));
    PageLayoutEngine2.LayoutStep step = new PageLayoutEngine2.LayoutStep();
    bounds = this.PlaceContent(page, bounds, available, entry);
    bool fits = this.FitsIn(bounds, available);
    bool draw = entry.GetStyle().View() != FitMode.FitElement || fits || page != entry.GetOwner();
    bool full = false;
    if (draw)
    {
      RectangleF target = this.OffsetBounds(bounds, available);
      // An available height exactly 2 under the display height, after rounding, is widened to the
      // full display height, for example 790 against 792.
      if (Math.Round((double) available.Height) + 2.0 == Math.Round((double) page.GetDisplaySize().Height))
        available.Height = page.GetDisplaySize().Height;
      this.DrawSource(page.GetCurrentRecord(), bounds, target);
      step.Bounds = this.ClampSize(bounds, available);
      // The step is final when the truncated drawn height reaches the available height.
      full = (int) bounds.Height >= (int) available.Height;
    }
    step.IsFinal = full || entry.GetStyle().Owner() == PageMode.OnePage;
    step.Page = page;
    return step;
  }

  private PageLayoutEngine2.LayoutStep LayOutElement(PdfPage4 page, RectangleF bounds, RectangleF available, ElementLayout layout)
  {
    if (page == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627440));
    if (layout == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627409));
    PageLayoutEngine2.LayoutStep step = new PageLayoutEngine2.LayoutStep();
    bounds = this.ComputeBounds(page, bounds, available, layout);
    bool fits = this.FitsIn(bounds, available);
    bool draw = layout.GetTransform().GetPixelSource() != FitMode.FitElement || fits || page != layout.GetPaint();
    bool full = false;
    if (draw)
    {
      RectangleF target = this.OffsetBounds(bounds, available);
      // A MetafileDrawing in a PdfDocument2 whose apnz().mkh() is true is played record by record,
      // and page may change to a later page.
      if (this.GetPageSource() is MetafileDrawing && page != null && page.GetDocument().alpt() is PdfDocument2 && page.GetDocument().alpt().apnz().mkh())
        this.PlayMetafile(ref page, bounds, target, available, true);
      else
        this.DrawSource(page.GetCurrentRecord(), bounds, target);
      step.Bounds = this.ClampSize(bounds, available);
      full = (int) bounds.Height >= (int) available.Height;
      if (this.GetPageSource() is MetafileDrawing && page != null && page.GetDocument().alpt() is PdfDocument2 && page.GetDocument().alpt().apnz().mkh())
      {
        // A positive zoom level left by playback marks a split: the step is not final, its height
        // is capped at that level, and the level is reset to 0 for the next page.
        if ((double) page.GetCurrentRecord().GetZoomLevel() > 0.0)
        {
          step.IsFinal = false;
          step.Page = page;
          step.Bounds = bounds;
          step.Bounds.Height = Math.Min(bounds.Height, page.GetCurrentRecord().GetZoomLevel());
          page.GetCurrentRecord().SetZoomLevel(0.0f);
          return step;
        }
        step.IsFinal = true;
        step.Page = page;
        return step;
      }
    }
    step.IsFinal = full || layout.GetTransform().GetPrimaryLayer() == PageMode.OnePage;
    step.Page = page;
    return step;
  }

  /// <summary>
  /// Plays a clone of the native metafile, which is disposed afterwards, scaled so its pixel size
  /// fills the available area. Example: a width of 600 against 1200 pixels gives 0.5. Three states
  /// are pushed (outer, after clip, after move) and restored in reverse.
  /// </summary>
  private void PlayMetafile(
    ref PdfPage4 page,
    RectangleF bounds,
    RectangleF target,
    RectangleF available,
    bool native)
  {
    MetafileDrawing drawing = this.GetPageSource() as MetafileDrawing;
    Metafile metafile = drawing.GetNativeImage().Clone() as Metafile;
    using (metafile)
    {
      using (EmfRecordingGraphics graphics = new EmfRecordingGraphics(page.GetCurrentRecord(), bounds.Location, true))
      {
        graphics.DefaultWidth(drawing.GetPixelWidth());
        using (MetafileRenderer4 renderer = new MetafileRenderer4(graphics, metafile))
        {
          renderer.GetRenderer().aces(drawing.Zoom());
          renderer.GetRenderer().aces(drawing.Unit());
          RenderContext outerState = page.GetCurrentRecord().PushState();
          page.GetCurrentRecord().ClipRectangle(bounds);
          RenderContext clipState = page.GetCurrentRecord().PushState();
          page.GetCurrentRecord().MoveTo(bounds.X, bounds.Y);
          RenderContext moveState = page.GetCurrentRecord().PushState();
          MatrixTransform3 transform = new MatrixTransform3();
          float scaleX = available.Width / drawing.GetPixelWidth();
          float scaleY = available.Height / drawing.GetPixelHeight();
          transform.Scale(scaleX, scaleY);
          page.GetCurrentRecord().GetOutput().ieh(transform);
          renderer.TryPlay();
          DpiConverter converter = new DpiConverter();
          // A positive zoom level is snapped to the lowest break value and then to a shape hit
          // distance. Everything below the split is painted white and clipped, and the split is
          // stored back in points.
          if ((double) page.GetCurrentRecord().GetZoomLevel() > 0.0)
          {
            ValueCollection2 values = graphics.ActiveObject() as ValueCollection2;
            ShapeList shapes = renderer.GetSettings() as ShapeList;
            float level = converter.ToBase(page.GetCurrentRecord().GetZoomLevel(), MeasureUnit2.Point);
            float lowest = values.GetLowestValue(level);
            float split = shapes.HitDistance(lowest);
            float width = converter.ToBase(page.GetCurrentRecord().GetClipSize().Width, MeasureUnit2.Point);
            float height = converter.ToBase(page.GetCurrentRecord().GetClipSize().Height, MeasureUnit2.Point);
            page.GetCurrentRecord().FillRectangle(ColorBrushCache.GetWhite(), new RectangleF(0.0f, split, width, height - split));
            page.GetCurrentRecord().ClipRectangle(new RectangleF(0.0f, split, width, height - split));
            page.GetCurrentRecord().SetZoomLevel(converter.FromBase(split, MeasureUnit2.Point));
          }
          page.GetCurrentRecord().RestoreState(moveState);
          page.GetCurrentRecord().RestoreState(clipState);
          page.GetCurrentRecord().RestoreState(outerState);
          // Playback may have moved to another page, so the caller's page becomes the recorder's
          // current target.
          page = graphics.Recorder().GetCurrentTarget() as PdfPage4;
        }
      }
    }
  }

  private RectangleF AdvanceBounds(RectangleF bounds, PageLayoutEngine2.LayoutStep step)
  {
    RectangleF rectangleF = step.Bounds;
    bounds.Y += rectangleF.Height;
    bounds.Height -= rectangleF.Height;
    return bounds;
  }

  private bool FitsIn(RectangleF bounds, RectangleF available)
  {
    // True when the bounds are at least as tall as the available height.
    return (double) available.Height <= (double) bounds.Height;
  }

  /// <summary>
  /// Moves the source up by the height already placed so that part sits above the page top.
  /// Example: Y=0, H=300, available Y=700 gives Y=-700, H=1000.
  /// </summary>
  private RectangleF OffsetBounds(RectangleF bounds, RectangleF available)
  {
    RectangleF rectangleF = bounds;
    rectangleF.Y -= available.Y;
    rectangleF.Height += available.Y;
    return rectangleF;
  }

  private RectangleF ClampSize(RectangleF bounds, RectangleF available)
  {
    RectangleF rectangleF = bounds;
    rectangleF.Width = Math.Min(rectangleF.Width, available.Width);
    rectangleF.Height = Math.Min(rectangleF.Height, available.Height);
    return rectangleF;
  }

  /// <summary>
  /// Draws the whole source at the target location. The canvas state is restored even when Draw
  /// throws.
  /// </summary>
  private void DrawSource(PageCanvas canvas, RectangleF bounds, RectangleF target)
  {
    if (canvas == null)
      throw new ArgumentNullException(StringResolver.Decode(-75627398));
    RenderContext state = canvas.PushState();
    try
    {
      this.GetPageSource().Draw(canvas, target.Location);
    }
    finally
    {
      canvas.RestoreState(state);
    }
  }

  /// <summary>
  /// Returns null when there are no Changed handlers, so callers treat the step as unhandled and
  /// use the next sibling page.
  /// </summary>
  private ConnectionContext RaiseChanged(PageLayoutEngine2.LayoutStep step)
  {
    ConnectionContext context = (ConnectionContext) null;
    if (this.GetPageSource().HasChangedHandlers())
    {
      context = new ConnectionContext(this.CreateResult(step));
      this.GetPageSource().OnChanged(context);
    }
    return context;
  }

  /// <summary>
  /// Handlers receive the current bounds and page; their bounds are copied back even when they do
  /// not claim the step.
  /// </summary>
  private bool RaiseSelected(PdfPage4 page, ref RectangleF bounds)
  {
    bool handled = false;
    if (this.GetPageSource().HasSelectedHandlers())
    {
      BoundedElement2 args = new BoundedElement2(bounds, page);
      this.GetPageSource().OnSelected(args);
      handled = args.IsHandled();
      bounds = args.GetBounds();
    }
    return handled;
  }

  /// <summary>
  /// Returns the bounds' height unchanged; the other parameters are not read here.
  /// </summary>
  protected virtual float GetHeight(RectangleF bounds, RectangleF available, PdfPage4 page)
  {
    return bounds.Height;
  }

  /// <summary>
  /// Result of one layout pass: the page drawn on, the bounds placed, and whether layout stops
  /// after it.
  /// </summary>
  private struct LayoutStep
  {
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public PdfPage4 Page;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public RectangleF Bounds;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public bool IsFinal;
  }
}
