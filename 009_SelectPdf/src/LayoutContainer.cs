/*
 * Lays out a form's children (fields, text, images, lines, shapes, radio series and nested
 * containers) and writes them as two XML streams at once: template elements through the
 * XmlDocumentWriter, and data elements through writer. Prepare creates writer, serializes the
 * form, and stores the resulting packets and the image name tree in the document. In static mode
 * WriteBody runs two passes over the same tree. Measure and LayoutChildren first compute sizes and
 * the vertical offsets where each container's content ends on each page. WriteChildren then
 * repeats the same cursor moves to draw items, create form fields and draw borders, taking one
 * recorded offset per border segment. Cursors, line sizes and break offsets live on each
 * container, while the current page and its size belong to the instance running the pass.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Xml;

/// <summary>
/// Represents a container that lays out its child elements and writes them as form XML.
/// </summary>
public sealed class LayoutContainer : TextElement3, ICloneable
{
    #region Variables

    /// <summary>
    /// The direction in which the children are placed.
    /// </summary>
    private LayoutDirection direction;

    /// <summary>
    /// The child elements.
    /// </summary>
    private ItemList4 children;

    /// <summary>
    /// The Xml Writer for the data.
    /// </summary>
    internal XmlWriter writer;

    /// <summary>
    /// The PDF Document.
    /// </summary>
    internal PdfDocument2 host;

    /// <summary>
    /// The border settings.
    /// </summary>
    private ActionSet border;

    /// <summary>
    /// The fixed width, or 0 when the width is dynamic.
    /// </summary>
    private float widthLimit;

    /// <summary>
    /// Value indicating whether the children are kept together.
    /// </summary>
    private bool keepTogether;

    /// <summary>
    /// The page setup used by this container.
    /// </summary>
    private PageSetupWriter content;

    /// <summary>
    /// The page that is drawn on.
    /// </summary>
    internal PdfPage4 canvas;

    /// <summary>
    /// The parent container.
    /// </summary>
    internal LayoutContainer parent;

    /// <summary>
    /// The render mode.
    /// </summary>
    internal Encoding2 renderMode;

    /// <summary>
    /// The form definition.
    /// </summary>
    internal DocumentWriter definition;

    /// <summary>
    /// The height filled in the current page.
    /// </summary>
    private float filledHeight;

    /// <summary>
    /// The index of the next break offset used for the border.
    /// </summary>
    private int borderIndex;

    /// <summary>
    /// The page setup used while laying out.
    /// </summary>
    private PageSetupWriter activeContent;

    internal bool isMeasured;

    /// <summary>
    /// The counter used for image names.
    /// </summary>
    private int imageCounter = 1;

    /// <summary>
    /// The image name tree.
    /// </summary>
    internal ObjectArray2 tags = new ObjectArray2();

    /// <summary>
    /// The start point of the container.
    /// </summary>
    internal PointF origin = PointF.Empty;

    /// <summary>
    /// The Current Point.
    /// </summary>
    internal PointF cursor = PointF.Empty;

    /// <summary>
    /// The size of the current line.
    /// </summary>
    internal SizeF lineSize = SizeF.Empty;

    /// <summary>
    /// The name of the XML element.
    /// </summary>
    internal string elementName = string.Empty;

    /// <summary>
    /// The created form fields.
    /// </summary>
    internal ItemCollection15 drawOperations = new ItemCollection15();

    /// <summary>
    /// Names already used for containers.
    /// </summary>
    internal List<string> usedNames = new List<string>();

    /// <summary>
    /// Names already used for fields.
    /// </summary>
    internal List<string> reservedNames = new List<string>();

    /// <summary>
    /// The measured size of the content.
    /// </summary>
    internal SizeF contentSize = SizeF.Empty;

    /// <summary>
    /// The measured size of the current row.
    /// </summary>
    private SizeF rowSize = SizeF.Empty;

    /// <summary>
    /// The start point of the current line.
    /// </summary>
    private PointF lineStart = PointF.Empty;

    /// <summary>
    /// The size of the current page.
    /// </summary>
    private SizeF pageSize = SizeF.Empty;

    /// <summary>
    /// The vertical offsets where the content is broken.
    /// </summary>
    private List<float> breakOffsets = new List<float>();

    #endregion

    #region Public Methods

    /// <summary>
    /// SetBorder ignores null, so every public constructor leaves border null until a caller sets
    /// one. Direction is Vertical unless passed in, and a width limit of 0 means the width comes
    /// from measuring.
    /// </summary>
    public LayoutContainer(float widthLimit)
    {
        SetDirection(LayoutDirection.Vertical);
        SetBorder(null);
        SetWidthLimit(widthLimit);
    }

    public LayoutContainer(string name, float widthLimit)
    {
        SetDirection(LayoutDirection.Vertical);
        SetText(name);
        SetBorder(null);
        SetWidthLimit(widthLimit);
    }

    /// <summary>
    /// A container given its own page setup starts a new page of that setup when it is written in
    /// static mode, through CreatePage in WriteBody or WriteChildren.
    /// </summary>
    public LayoutContainer(string name, PageSetupWriter content, float widthLimit)
    {
        SetDirection(LayoutDirection.Vertical);
        this.content = content;
        SetText(name);
        SetBorder(null);
        SetWidthLimit(widthLimit);
    }

    public LayoutContainer(string name, LayoutDirection direction, float widthLimit)
    {
        SetDirection(direction);
        SetText(name);
        SetBorder(null);
        SetWidthLimit(widthLimit);
    }

    public LayoutContainer(PageSetupWriter content, LayoutDirection direction, float widthLimit)
    {
        SetDirection(direction);
        this.content = content;
        SetBorder(null);
        SetWidthLimit(widthLimit);
    }

    public LayoutContainer(LayoutDirection direction, float widthLimit)
    {
        SetDirection(direction);
        SetBorder(null);
        SetWidthLimit(widthLimit);
    }

    public LayoutContainer(string name, PageSetupWriter content, LayoutDirection direction, float widthLimit)
    {
        SetDirection(direction);
        this.content = content;
        SetText(name);
        SetBorder(null);
        SetWidthLimit(widthLimit);
    }

    /// <summary>
    /// Leaves every setting at its default, including a width limit of 0. WriteBlock uses such an
    /// instance only to keep top-level names unique and to hold the created fields.
    /// </summary>
    internal LayoutContainer()
    {
    }

    public LayoutDirection GetDirection()
    {
        return this.direction;
    }

    public void SetDirection(LayoutDirection value)
    {
        this.direction = value;
    }

    public ActionSet GetBorder()
    {
        return this.border;
    }

    /// <summary>
    /// Null is ignored rather than stored, so once a border is set it cannot be cleared through
    /// this setter.
    /// </summary>
    public void SetBorder(ActionSet value)
    {
        if (value != null)
            border = value;
    }

    /// <summary>
    /// Creates the list on first use, so callers can add children without a null check. Every
    /// traversal in this class goes through this method.
    /// </summary>
    public ItemList4 GetChildren()
    {
        if (children == null)
            children = new ItemList4();
        return children;
    }

    /// <summary>
    /// Replaces the list outright; Clone uses it to give the copy a list of its own.
    /// </summary>
    internal void SetChildren(ItemList4 value)
    {
        children = value;
    }

    public bool IsKeepTogether()
    {
        return this.keepTogether;
    }

    /// <summary>
    /// In static mode WriteChildren copies a true value down to each nested container, and
    /// WriteSeries makes a series' radio group read-only when it is set.
    /// </summary>
    public void SetKeepTogether(bool value)
    {
        this.keepTogether = value;
    }

    /// <summary>
    /// 0 means the width comes from Measure's contentSize. Any other value is the fixed width used
    /// for wrapping and for border rectangles.
    /// </summary>
    public void SetWidthLimit(float value)
    {
        this.widthLimit = value;
    }

    public float GetWidthLimit()
    {
        return this.widthLimit;
    }

    public PageSetupWriter GetContent()
    {
        return this.content;
    }

    /// <summary>
    /// Null is ignored, so the existing page setup stays in place.
    /// </summary>
    public void SetContent(PageSetupWriter value)
    {
        if (value != null)
            content = value;
    }

    #endregion

    #region Internal Methods

    /// <summary>
    /// Must run before anything is written: it stores the document and mode, and builds the whole
    /// form once per document.
    /// </summary>
    internal void Prepare(PdfDocument2 document, Encoding2 mode)
    {
        host = document;
        // DrawNotice runs only while renderMode still equals the default value of Encoding2, which
        // holds before a mode has been stored on this instance.
        if (renderMode == default(Encoding2))
            DrawNotice();
        renderMode = mode;
        // If the page-contents dictionary already has this entry, nothing below runs, so a second
        // call adds no second form.
        if (!host.GetPageContents().GetEntries().ContainsKey2(StringResolver.Decode(-75569468)))
        {
            XmlDocumentWriter xml = new XmlDocumentWriter();
            PdfStream2 stream = new PdfStream2();
            // The data XML is written with no declaration and as UTF-8 without a byte order mark,
            // because it is stored as a raw stream.
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.OmitXmlDeclaration = true;
            settings.Encoding = new UTF8Encoding(false);
            // writer must exist before SerializeDocument runs. WriteBlock, WriteBody and
            // WriteChildren write the data elements into it while the template is being
            // serialized.
            writer = XmlWriter.Create(stream.GetStream(), settings);
            xml.WriteOpenRoot(writer);
            new ImageResourceCache();
            // parts alternates a fixed name with a reference to the packet it labels. The pairs
            // are stored in the order they are added here.
            ObjectArray2 parts = new ObjectArray2();
            parts.Add(new TextValue(StringResolver.Decode(-75953785)));
            parts.Add(new ValueReference(xml.CreateEmptyDocument()));
            parts.Add(new TextValue(StringResolver.Decode(-75953770)));
            parts.Add(new ValueReference(xml.SerializeStylesheet()));
            parts.Add(new TextValue(StringResolver.Decode(-75566515)));
            // Serializing this container drives the whole layout. In static mode it creates the
            // pages, drawings and form fields, and it fills tags with image names.
            parts.Add(new ValueReference(xml.SerializeDocument(this)));
            parts.Add(new TextValue(StringResolver.Decode(-75951117)));
            // The root is closed and then writer is closed, which flushes it, before the stream is
            // referenced, so the stored data XML is complete.
            xml.WriteCloseRoot(writer);
            writer.Close();
            parts.Add(new ValueReference(stream));
            parts.Add(new TextValue(StringResolver.Decode(-75953757)));
            parts.Add(new ValueReference(xml.CreateEmptySection()));
            host.GetPageContents().GetEntries().SetEntry(StringResolver.Decode(-75569468), parts);
            // tags is created together with the instance and filled by WriteChildren for images
            // that are not embedded, so it has to be read after serialization. Its name/reference
            // pairs go into a nested dictionary under the catalog entry.
            if (tags != null)
            {
                PropertyBag3 names = new PropertyBag3();
                PropertyBag3 images = new PropertyBag3();
                images.SetEntry(StringResolver.Decode(-75576731), tags);
                names.SetEntry(StringResolver.Decode(-75951286), new ValueReference(images));
                host.GetCatalog().SetEntry(StringResolver.Decode(-75576731), new ValueReference(names));
            }
        }
    }

    /// <summary>
    /// Writes the outermost template element and data element, then every page setup, then the
    /// body. root is a separate container whose usedNames keep the top-level names unique, and in
    /// static mode it becomes the top form field.
    /// </summary>
    internal void WriteBlock(XmlDocumentWriter xml)
    {
        xml.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950315));
        LayoutContainer root = new LayoutContainer();
        // A null or empty definition name falls back to a fixed default name. That name is used
        // for both the template attribute and the data element.
        if (definition.GetName() != null && definition.GetName() != string.Empty)
            root.elementName = definition.GetName();
        else
            root.elementName = StringResolver.Decode(-75953741);
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), root.elementName);
        writer.WriteStartElement(root.elementName);
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75953841), StringResolver.Decode(-75953832));
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75951255), StringResolver.Decode(-75951238));
        xml.CurrentWriter().WriteStartElement(StringResolver.Decode(-75953675));
        // Every page setup of the definition is written. With none, the resource set's default
        // setup is written so the template still holds one.
        if (definition.GetResourceSet().setups.Count > 0)
        {
            foreach (PageSetupWriter setup in definition.GetResourceSet().setups)
                setup.WritePageXml(xml);
        }
        else
        {
            definition.GetResourceSet().GetDefaultSetup().WritePageXml(xml);
        }
        xml.CurrentWriter().WriteEndElement();
        // The first setup becomes this container's page setup and replaces one passed to a
        // constructor. With no setups, content keeps its earlier value.
        if (definition.GetResourceSet().setups.Count > 0)
            content = definition.GetResourceSet().setups[0];
        WriteBody(xml);
        // In static mode this container, with its fields, is nested under root, and root is
        // registered in the page contents' field list. Both names pass through
        // root.ReserveUniqueName, so a repeated base name gets a counter.
        if (renderMode == Encoding2.Static)
        {
            root.drawOperations.AddNamed(this, root.ReserveUniqueName(elementName));
            host.GetPageContents().IsModified = true;
            host.GetPageContents().GetFields().AddNamed(root, root.ReserveUniqueName(root.elementName));
        }
        writer.WriteEndElement();
        xml.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// In static mode this runs two passes. Measure and LayoutChildren compute sizes and the
    /// offsets where borders end on each page, then WriteChildren places, draws and writes each
    /// child using those offsets. The positional fields are reset between the passes.
    /// </summary>
    internal void WriteBody(XmlDocumentWriter xml)
    {
        xml.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950315));
        // An unnamed container gets a fixed prefix plus xml.ElementCounter, which is advanced
        // after being read, so it takes the counter's current value and the next one gets one
        // more.
        if (GetText() != null && GetText() != string.Empty)
        {
            elementName = GetText();
        }
        else
        {
            int number = xml.ElementCounter;
            xml.ElementCounter = number + 1;
            elementName = StringResolver.Decode(-75950315) + number.ToString();
        }
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), elementName);
        writer.WriteStartElement(elementName);
        WriteDirection(xml, this);
        // A width limit of 0 means dynamic width, so no spacing is written for it.
        if (GetWidthLimit() != 0f)
            xml.WriteSpacing(0f, GetWidthLimit(), 0f, 0f);
        if (IsKeepTogether())
            xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75951884), StringResolver.Decode(-75951999));
        // canvas must be set before the static branch reads its display size. A container with its
        // own setup starts on a new page built by CreatePage.
        if (content != null && renderMode == Encoding2.Static)
            canvas = CreatePage(content);
        activeContent = content;
        if (renderMode == Encoding2.Static)
        {
            pageSize = canvas.GetDisplaySize();
            Measure(this);
            // Measure leaves the height of the last row in rowSize, so it is added here together
            // with the top and bottom margins. For example, rows totalling 200, a pending row of
            // 30 and margins of 10 and 10 give 250.
            contentSize.Height += GetFormat().Bottom() + GetFormat().Top() + rowSize.Height;
            PointF start = new PointF(GetFormat().Left(), GetFormat().Top());
            cursor = start;
            origin = start;
            lineStart = start;
            // This dry run moves the same cursors WriteChildren will move, but only records
            // breakOffsets. The offset added after it marks where the last page's content ends,
            // including the height of the pending line.
            LayoutChildren(this);
            breakOffsets.Add(cursor.Y + lineSize.Height);
            // The positional state is cleared so the drawing pass below starts again from the
            // margins.
            lineStart = PointF.Empty;
            origin = PointF.Empty;
            cursor = PointF.Empty;
            lineSize = SizeF.Empty;
            filledHeight = 0f;
        }
        xml.WriteMargins(GetFormat());
        if (GetBorder() != null)
            xml.WriteStyle(GetBorder());
        // The first break offset is the bottom of the first page's segment, so this draws the
        // top-level border for that page. Incrementing borderIndex hands the next offset to
        // DrawParentBorders.
        if (renderMode == Encoding2.Static && GetBorder() != null)
        {
            Pen2 pen = GetBorder().GetPen();
            RectangleF bounds = new RectangleF(0f, 0f, GetWidthLimit() != 0f ? GetWidthLimit() : contentSize.Width, breakOffsets[0]);
            borderIndex++;
            DrawBorder(GetBorder(), pen, bounds);
        }
        PointF point = new PointF(GetFormat().Left(), GetFormat().Top());
        cursor = point;
        origin = point;
        lineStart = point;
        WriteChildren(this, xml);
        writer.WriteEndElement();
    }

    /// <summary>
    /// For each child it writes a data element into writer and a template element through xml. In
    /// static mode it also places the child at container's cursor, draws it on the current page and
    /// adds any form field to container.drawOperations. canvas and pageSize belong to the instance
    /// running the call, so nested containers share one current page.
    /// </summary>
    internal void WriteChildren(LayoutContainer container, XmlDocumentWriter xml)
    {
        for (int index = 0; index < container.GetChildren().GetCount3(); index++)
        {
            object item = container.GetChildren()[index];
            if (item is LayoutContainer)
            {
                LayoutContainer child = item as LayoutContainer;
                // Field names only need to be unique within one container, so the child starts
                // with an empty list each time it is written.
                child.reservedNames = new List<string>();
                if (child.GetText() != null && child.GetText() != string.Empty)
                {
                    child.elementName = child.GetText();
                }
                else
                {
                    int number = xml.ElementCounter;
                    xml.ElementCounter = number + 1;
                    child.elementName = StringResolver.Decode(-75950315) + number.ToString();
                }
                child.renderMode = renderMode;
                writer.WriteStartElement(child.elementName);
                child.parent = container;
                xml.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950315));
                xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), child.elementName);
                xml.WriteSpacing(0f, child.GetWidthLimit(), 0f, 0f);
                WriteDirection(xml, child);
                if (child.IsKeepTogether())
                    xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75951884), StringResolver.Decode(-75951999));
                if (child.GetBorder() != null)
                    xml.WriteStyle(child.GetBorder());
                xml.WriteMargins(child.GetFormat());
                SizeF childSize = SizeF.Empty;
                if (renderMode == Encoding2.Static)
                {
                    // Keep-together passes down the tree: once a container keeps its children
                    // together, every container nested below it does too.
                    if (container.IsKeepTogether())
                        child.keepTogether = true;
                    // The child's origin is the parent's origin moved by the child's own left and
                    // top margins. For example, a parent origin of (10, 10) with child margins of
                    // 5 and 5 gives (15, 15).
                    child.origin = new PointF(container.origin.X + child.GetFormat().Left(), container.origin.Y + child.GetFormat().Top());
                    child.lineStart = child.origin;
                    child.cursor = child.origin;
                    // A width limit overrides the measured width, while the height is always the
                    // measured one.
                    childSize = new SizeF(child.GetWidthLimit() != 0f ? child.GetWidthLimit() : child.contentSize.Width, child.contentSize.Height);
                    // This compares the absolute cursor X with the limit, so a child that would
                    // end past the limit moves to the next line before it is placed.
                    if (container.GetDirection() == LayoutDirection.Horizontal && container.GetWidthLimit() != 0f && container.cursor.X + childSize.Width > container.GetWidthLimit())
                        WrapLine(container);
                    // The child is shifted right by however far the parent has advanced along the
                    // current line. It is shifted down by the parent's advance only when it starts
                    // above the parent's cursor.
                    child.cursor.X += container.cursor.X - container.origin.X;
                    if (child.cursor.Y < container.cursor.Y)
                        child.cursor.Y += container.cursor.Y - container.origin.Y;
                    // A child with its own setup starts a new page of that setup. A page reference
                    // is written into the template, pageSize follows the new page, and the child
                    // and every ancestor restart at their origins.
                    if (child.content != null)
                    {
                        child.WriteReference(xml, child.content);
                        canvas = CreatePage(child.content);
                        pageSize = canvas.GetDisplaySize();
                        ResetCursors(child);
                        child.origin = new PointF(container.origin.X + child.GetFormat().Left(), container.origin.Y + child.GetFormat().Top());
                        child.cursor = child.origin;
                    }
                    // Everything the child draws goes on the current page, which may just have
                    // been replaced.
                    child.canvas = canvas;
                    child.lineStart = child.cursor;
                    if (child.GetBorder() != null)
                    {
                        // Ancestor borders are drawn first on the new page, so the child's own
                        // border is painted over them.
                        if (child.content != null)
                            DrawParentBorders(child);
                        Pen2 pen = child.GetBorder().GetPen();
                        float width = child.GetWidthLimit();
                        if (child.GetWidthLimit() == 0f)
                            width = child.contentSize.Width + child.GetFormat().Left() + child.GetFormat().Right();
                        // The border's height is the child's next break offset. When the child
                        // does not start at its origin, that absolute offset is reduced by the
                        // cursor Y, and then the bottom margin is added. A segment without a
                        // positive height is not drawn, but its offset is still used up.
                        RectangleF bounds = new RectangleF(child.cursor.X - child.GetFormat().Left(), child.cursor.Y - child.GetFormat().Top(), width, child.breakOffsets[child.borderIndex]);
                        if (child.origin.Y != child.cursor.Y)
                            bounds.Height -= child.cursor.Y;
                        bounds.Height += child.GetFormat().Bottom();
                        child.borderIndex++;
                        if (bounds.Height > 0f)
                            DrawBorder(child.GetBorder(), pen, bounds);
                    }
                    else if (child.content != null)
                    {
                        // A child without a border still repeats its ancestors' borders on the new
                        // page it starts.
                        DrawParentBorders(child);
                    }
                }
                else if (child.content != null)
                {
                    // Dynamic mode only records the page reference; no page is created and nothing
                    // is drawn.
                    child.WriteReference(xml, child.content);
                }
                // The child's own children are written before its elements are closed, so nested
                // data elements stay inside the child's element.
                WriteChildren(child, xml);
                if (renderMode == Encoding2.Static)
                {
                    // A name is reserved for every child, but only a child that created fields is
                    // added to the parent's field list, as a named group whose fields sit under
                    // that name.
                    string name = container.ReserveUniqueName(child.elementName);
                    if (child.drawOperations.GetCount() > 0)
                        container.drawOperations.AddNamed(child, name);
                    child.isHidden = true;
                    // The parent moves right by the child's width, and then CloseChild settles the
                    // parent's vertical position or line height.
                    container.cursor.X += childSize.Width;
                    CloseChild(container, child);
                }
                xml.CurrentWriter().WriteEndElement();
                writer.WriteEndElement();
            }
            else if (item is FormTextField)
            {
                FormTextField textField = item as FormTextField;
                textField.group = container;
                // The data element is named after the field's text and holds the field's current
                // value.
                writer.WriteStartElement(textField.GetText());
                writer.WriteString(textField.Text2());
                writer.WriteEndElement();
                textField.WriteTo(xml, renderMode);
                AddHyperlink(host, textField.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = textField.GetSize();
                    // ReserveSlot may first wrap the line or start a new page, so the returned
                    // rectangle is where the field actually goes.
                    RectangleF bounds = ReserveSlot(container, size);
                    // FieldName gives the base name, and ReserveName makes it unique within this
                    // container.
                    container.drawOperations.Add3(textField.CreateControl(canvas, bounds, container.ReserveName(FieldName(container, textField.GetText()))));
                    Advance(container, size);
                }
            }
            else if (item is XmlTextElement)
            {
                XmlTextElement numberField = item as XmlTextElement;
                numberField.owner = container;
                writer.WriteStartElement(numberField.GetText());
                // NaN means there is no value, so the data element is left empty.
                if (!double.IsNaN(numberField.Value()))
                {
                    // For integer fields the cast truncates toward zero and the field keeps the
                    // truncated value, so 3.7 becomes 3. ToString then formats the number with the
                    // invariant culture.
                    if (numberField.DataType() == DataType2.Integer)
                        numberField.Value((int)numberField.Value());
                    writer.WriteString(numberField.Value().ToString(CultureInfo.InvariantCulture));
                }
                writer.WriteEndElement();
                numberField.WriteXml(xml);
                AddHyperlink(host, numberField.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = numberField.RotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    container.drawOperations.Add3(numberField.BuildControl(canvas, bounds, container.ReserveName(FieldName(container, numberField.GetText()))));
                    Advance(container, size);
                }
            }
            else if (item is TextElement7)
            {
                TextElement7 text = item as TextElement7;
                // Plain text is drawn straight onto the page and creates no form field.
                text.children = container;
                text.WriteXml(xml);
                AddHyperlink(host, text.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = text.GetRotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    text.Draw(canvas, bounds);
                    Advance(container, size);
                }
            }
            else if (item is ImageElement)
            {
                // The counter is advanced twice for each image. The first number goes into the
                // image name and the second is passed to WriteXml, so the first image uses 1 and 2
                // and the next uses 3 and 4.
                int number = imageCounter;
                imageCounter = number + 1;
                string imageName = StringResolver.Decode(-75953836) + number.ToString();
                ImageElement image = item as ImageElement;
                // Images that are not embedded are listed in tags as a name followed by a
                // reference, and Prepare stores these pairs in the catalog.
                if (!image.isEmbedded)
                {
                    tags.Add(new TextValue(imageName));
                    tags.Add(new ValueReference(image.GetContainer()));
                }
                image.sourceKind = container;
                number = imageCounter;
                imageCounter = number + 1;
                image.WriteXml(number, imageName, xml);
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = image.GetRotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    image.Draw(canvas, bounds);
                    Advance(container, size);
                }
            }
            else if (item is LineAnnotation2)
            {
                LineAnnotation2 line = item as LineAnnotation2;
                line.content = container;
                line.WriteXml(xml);
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = line.Size();
                    RectangleF bounds = ReserveSlot(container, size);
                    line.Draw(canvas, bounds);
                    Advance(container, size);
                }
            }
            else if (item is MarkerElement)
            {
                MarkerElement checkBox = item as MarkerElement;
                checkBox.Host = container;
                writer.WriteStartElement(checkBox.GetText());
                // A checked box writes a fixed value; an unchecked box leaves the element empty.
                if (checkBox.IsChecked())
                    writer.WriteString(StringResolver.Decode(-75684756));
                writer.WriteEndElement();
                checkBox.WriteXml(xml);
                AddHyperlink(host, checkBox.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = checkBox.RotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    container.drawOperations.Add3(checkBox.BuildElement(canvas, bounds, container.ReserveName(FieldName(container, checkBox.GetText()))));
                    Advance(container, size);
                }
            }
            else if (item is DataSeries)
            {
                WriteSeries(container, item as DataSeries, xml);
            }
            else if (item is ShapeElement)
            {
                ShapeElement shape = item as ShapeElement;
                shape.owner = container;
                shape.WriteXml(xml);
                AddHyperlink(host, shape.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = shape.RotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    container.drawOperations.Add3(shape.CreateFormField(canvas, bounds, container.ReserveName(FieldName(container, shape.GetText()))));
                    Advance(container, size);
                }
            }
            else if (item is ChoiceField4)
            {
                ChoiceField4 listField = item as ChoiceField4;
                listField.parentForm = container;
                writer.WriteStartElement(listField.GetText());
                // A selected value wins. Otherwise an index from 0 to one less than the option
                // count writes that option's text, and -1 or an out-of-range index leaves the
                // element empty.
                if (listField.GetSelectedValue() != string.Empty)
                    writer.WriteString(listField.GetSelectedValue());
                else if (listField.GetSelectedIndex() != -1 && listField.GetSelectedIndex() < listField.GetOptions().Count)
                    writer.WriteString(listField.GetOptions()[listField.GetSelectedIndex()]);
                writer.WriteEndElement();
                listField.WriteXml(xml);
                AddHyperlink(host, listField.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = listField.RotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    container.drawOperations.Add3(listField.CreateControl(canvas, bounds, container.ReserveName(FieldName(container, listField.GetText()))));
                    // Placement here matches Advance. In a vertical container the height is
                    // added to filledHeight, and in a horizontal container filledHeight does
                    // not grow.
                    if (container.GetDirection() == LayoutDirection.Horizontal)
                    {
                        container.cursor.X += size.Width;
                    }
                    else
                    {
                        container.cursor.Y += size.Height;
                        container.filledHeight += size.Height;
                    }
                    GrowLine(container, size);
                }
            }
            else if (item is TextField)
            {
                TextField comboField = item as TextField;
                comboField.options = container;
                writer.WriteStartElement(comboField.GetText());
                // A typed value is written only if it is one of the items or custom entries are
                // allowed. A value that fails this check leaves the element empty, and the
                // selected index is not tried.
                if (comboField.SelectedValue() != string.Empty)
                {
                    if (comboField.Items().Contains(comboField.SelectedValue()) || comboField.AllowCustom())
                        writer.WriteString(comboField.SelectedValue());
                }
                else if (comboField.SelectedIndex() != -1 && comboField.SelectedIndex() < comboField.Items().Count)
                {
                    writer.WriteString(comboField.Items()[comboField.SelectedIndex()]);
                }
                writer.WriteEndElement();
                comboField.WriteXml(xml);
                AddHyperlink(host, comboField.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = comboField.RotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    container.drawOperations.Add3(comboField.CreateField(canvas, bounds, container.ReserveName(FieldName(container, comboField.GetText()))));
                    Advance(container, size);
                }
            }
            else if (item is DateTimeField)
            {
                DateTimeField dateField = item as DateTimeField;
                dateField.Binding = container;
                dateField.GetValue();
                writer.WriteStartElement(dateField.GetText());
                // Only a field that has a value writes text, formatted with the pattern xml
                // returns for its kind and styles. Any other kind writes nothing.
                if (dateField.hasValue)
                {
                    if (dateField.GetValueKind() == DateFormatKind.Date)
                        writer.WriteString(dateField.GetValue().ToString(xml.GetDateFormat(dateField.GetDateStyle())));
                    else if (dateField.GetValueKind() == DateFormatKind.DateTime)
                        writer.WriteString(dateField.GetValue().ToString(xml.GetDateTimeFormat(dateField.GetDateStyle(), dateField.GetTimeStyle())));
                    else if (dateField.GetValueKind() == DateFormatKind.Time)
                        writer.WriteString(dateField.GetValue().ToString(xml.GetTimeFormat(dateField.GetTimeStyle())));
                }
                writer.WriteEndElement();
                dateField.WriteTo4(xml);
                AddHyperlink(host, dateField.Font());
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = dateField.RotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    container.drawOperations.Add3(dateField.CreateControl(canvas, bounds, container.ReserveName(FieldName(container, dateField.GetText()))));
                    Advance(container, size);
                }
            }
            else if (item is AutoShape)
            {
                AutoShape autoShape = item as AutoShape;
                autoShape.owner = container;
                autoShape.WriteXml(xml);
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = autoShape.GetSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    autoShape.Draw(canvas, bounds);
                    Advance(container, size);
                }
            }
            else if (item is ShapeElement2)
            {
                ShapeElement2 frame = item as ShapeElement2;
                frame.owner = container;
                frame.WriteXml(xml);
                if (renderMode == Encoding2.Static)
                {
                    SizeF size = frame.RotatedSize();
                    RectangleF bounds = ReserveSlot(container, size);
                    frame.Render(canvas, bounds);
                    Advance(container, size);
                }
            }
            else
            {
                // Any other child type stops the whole write with NotSupportedException.
                throw new NotSupportedException();
            }
        }
    }

    /// <summary>
    /// The first request for a base name gets the name with a fixed suffix. Each later duplicate
    /// tries the base with a counter 1, 2, and so on between two other fixed strings, until the
    /// result is not in reservedNames. Every result is recorded, so the same sequence of calls
    /// gives the same names.
    /// </summary>
    internal string ReserveName(string name)
    {
        string result = name + StringResolver.Decode(-75950779);
        if (reservedNames.Count > 0)
        {
            int index = 0;
            while (reservedNames.Contains(result))
            {
                index++;
                result = name + StringResolver.Decode(-75684667) + index.ToString() + StringResolver.Decode(-75684651);
            }
        }
        reservedNames.Add(result);
        return result;
    }

    /// <summary>
    /// Works the same way as ReserveName but checks usedNames, which holds the names of groups and
    /// containers rather than of single fields.
    /// </summary>
    internal string ReserveUniqueName(string name)
    {
        string result = name + StringResolver.Decode(-75950779);
        if (usedNames.Count > 0)
        {
            int index = 0;
            while (usedNames.Contains(result))
            {
                index++;
                result = name + StringResolver.Decode(-75684667) + index.ToString() + StringResolver.Decode(-75684651);
            }
        }
        usedNames.Add(result);
        return result;
    }

    /// <summary>
    /// Writes this container for dynamic mode: its template and data elements, its page setup if
    /// that is not yet written, its margins, and then its children with no placement or drawing.
    /// The name is kept in a local, so elementName is not updated.
    /// </summary>
    internal void WriteDynamic(XmlDocumentWriter xml)
    {
        string name = string.Empty;
        if (GetText() != null && GetText() != string.Empty)
        {
            name = GetText();
        }
        else
        {
            int number = xml.ElementCounter;
            xml.ElementCounter = number + 1;
            name = StringResolver.Decode(-75950315) + number.ToString();
        }
        writer.WriteStartElement(name);
        xml.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950315));
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), name);
        xml.WriteSpacing(0f, GetWidthLimit(), 0f, 0f);
        WriteDirection(xml, this);
        if (IsKeepTogether())
            xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75951884), StringResolver.Decode(-75951999));
        // IsWritten keeps a setup that is already in the template from being written again.
        if (content != null && !content.IsWritten)
            content.WritePageXml(xml);
        xml.WriteMargins(GetFormat());
        // Setting the mode before WriteChildren makes every static branch there skip, and nested
        // containers inherit the mode.
        renderMode = Encoding2.Dynamic;
        WriteChildren(this, xml);
        xml.CurrentWriter().WriteEndElement();
        writer.WriteEndElement();
    }

    /// <summary>
    /// Writes a template element that refers to the setup by a fixed prefix plus its PageIndex, and
    /// marks the setup as printed.
    /// </summary>
    internal void WriteReference(XmlDocumentWriter xml, PageSetupWriter setup)
    {
        xml.CurrentWriter().WriteStartElement(StringResolver.Decode(-75951895));
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75950267), StringResolver.Decode(-75950230));
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75693947), StringResolver.Decode(-75619295) + setup.PageIndex.ToString());
        xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75950325), StringResolver.Decode(-75684756));
        xml.CurrentWriter().WriteEndElement();
        setup.IsPrinted = true;
    }

    #endregion

    #region Private Methods

    /// <summary>
    /// Both directions write the same attribute with one of two fixed values. WriteBody,
    /// WriteChildren and WriteDynamic call this for every container.
    /// </summary>
    private static void WriteDirection(XmlDocumentWriter xml, LayoutContainer container)
    {
        if (container.GetDirection() == LayoutDirection.Horizontal)
            xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75951255), StringResolver.Decode(-75951245));
        else
            xml.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75951255), StringResolver.Decode(-75951238));
    }

    /// <summary>
    /// In a horizontal container an element is named by its own text. In a vertical one it is named
    /// by this instance's text, so ReserveName adds counters to tell the siblings apart.
    /// </summary>
    private string FieldName(LayoutContainer container, string elementText)
    {
        return container.GetDirection() == LayoutDirection.Horizontal ? elementText : GetText();
    }

    /// <summary>
    /// Writes the series' data value, then in static mode places each point as a graphic in one
    /// radio group. selectedIndex counts from 1 and 0 means none, so a value of 2 is written as 2
    /// and selects group item 1.
    /// </summary>
    private void WriteSeries(LayoutContainer container, DataSeries series, XmlDocumentWriter xml)
    {
        string name = StringResolver.Decode(-75953799);
        if (series.GetText() != null && series.GetText() != string.Empty)
            name = series.GetText();
        series.axis = container;
        writer.WriteStartElement(name);
        series.WriteXml(xml);
        if (series.selectedIndex > 0)
            writer.WriteString(series.selectedIndex.ToString());
        writer.WriteEndElement();
        foreach (MarkerItem point in series.points)
            AddHyperlink(host, point.Font());
        // In dynamic mode the series stops after its XML.
        if (renderMode != Encoding2.Static)
            return;

        RadioGroup group = new RadioGroup(canvas, container.ReserveName(name));
        group.Changed = true;
        // The group is made read-only when the series' Visible() returns true or when the
        // container keeps its children together.
        if (series.Visible() || container.IsKeepTogether())
            group.SetReadOnly(true);
        float maxWidth = 0f;
        // If the whole series would pass the width limit less the side margins, measured from the
        // absolute cursor X, it moves to the next line first.
        if (container.GetWidthLimit() != 0f && container.cursor.X + series.size.Width > container.GetWidthLimit() - (container.GetFormat().Left() + container.GetFormat().Right()))
        {
            container.cursor.X = container.origin.X;
            container.cursor.Y += container.lineSize.Height;
            container.filledHeight += container.lineSize.Height;
            container.lineSize.Height = 0f;
        }
        // The series' own top and left margins offset its first point.
        container.cursor.Y += series.GetFormat().Top();
        container.cursor.X += series.GetFormat().Left();
        foreach (MarkerItem point in series.points)
        {
            point.host = series;
            SizeF size = point.RotatedSize();
            if (container.GetDirection() == LayoutDirection.Horizontal)
            {
                if (container.GetWidthLimit() != 0f)
                {
                    // Points wrap within the container: against the limit less the margins when
                    // there is a limit, otherwise against the measured content width, both
                    // measured from the origin X.
                    if (container.cursor.X + size.Width - container.origin.X > container.GetWidthLimit() - (container.GetFormat().Left() + container.GetFormat().Right()))
                    {
                        container.cursor.X = container.origin.X;
                        container.cursor.Y += container.lineSize.Height;
                        container.lineSize.Height = 0f;
                    }
                }
                else if (container.cursor.X + size.Width - container.origin.X > container.contentSize.Width)
                {
                    container.cursor.X = container.origin.X;
                    container.cursor.Y += container.lineSize.Height;
                    container.lineSize.Height = 0f;
                }
                // A point that would pass the page's top and bottom margins starts a new page
                // before it is added.
                if (container.cursor.Y + size.Height > canvas.GetDisplaySize().Height - (container.GetFormat().Top() + container.GetFormat().Bottom()))
                    BreakSeriesPage(container);
                group.GetItems().Add(point.CreateGraphic(canvas, new RectangleF(container.cursor, new SizeF(size.Width, size.Height))));
            }
            else
            {
                if (container.cursor.Y + size.Height > canvas.GetDisplaySize().Height - (container.GetFormat().Top() + container.GetFormat().Bottom()))
                    BreakSeriesPage(container);
                group.GetItems().Add(point.CreateGraphic(canvas, new RectangleF(container.cursor, new SizeF(size.Width, size.Height))));
            }
            // The series' own direction, not the container's, decides whether points stack
            // downward or run across.
            if (series.Kind() == LayoutDirection.Vertical)
                container.cursor.Y += size.Height;
            else
                container.cursor.X += size.Width;
            GrowLine(container, size);
            if (maxWidth < size.Width)
                maxWidth = size.Width;
        }
        container.drawOperations.Add3(group);
        // A vertical series moves the cursor past its widest point. In a horizontal container the
        // cursor is then lifted by the series height so the next sibling starts at the series'
        // top, and the line height grows to at least that height.
        if (series.Kind() == LayoutDirection.Vertical)
            container.cursor.X += maxWidth;
        if (container.GetDirection() == LayoutDirection.Horizontal)
            container.cursor.Y -= series.size.Height;
        if (container.lineSize.Height < series.size.Height)
            container.lineSize.Height = series.size.Height;
        if (series.selectedIndex > 0)
            group.SetSelectedIndex(series.selectedIndex - 1);
    }

    /// <summary>
    /// Works like BreakPage but does not refresh pageSize; the series checks read
    /// canvas.GetDisplaySize() directly.
    /// </summary>
    private void BreakSeriesPage(LayoutContainer container)
    {
        canvas = canvas.GetDocument().GetController().AddPage();
        container.cursor = container.origin;
        ResetCursors(container);
        DrawParentBorders(container);
        container.filledHeight = 0f;
    }

    /// <summary>
    /// Moves the cursor to where an item of the given size fits and returns that rectangle. For
    /// example, with a limit of 300, side margins of 10 and 10, lineStart.X of 10, cursor.X of 230
    /// and a width of 70: 230 + 70 − 10 = 290 exceeds 280, so the line wraps.
    /// </summary>
    private RectangleF ReserveSlot(LayoutContainer container, SizeF size)
    {
        if (container.GetDirection() == LayoutDirection.Horizontal)
        {
            if (container.GetWidthLimit() != 0f && container.cursor.X + size.Width - container.lineStart.X > container.GetWidthLimit() - (container.GetFormat().Left() + container.GetFormat().Right()))
                WrapLine(container);
            // Horizontal placement checks both the top and bottom margins against the page height.
            if (container.cursor.Y + size.Height > pageSize.Height - (container.GetFormat().Top() + container.GetFormat().Bottom()))
                BreakPage(container);
        }
        else
        {
            // Vertical placement starts each item at the line start and checks only the bottom
            // margin.
            container.cursor.X = container.lineStart.X;
            if (container.cursor.Y + size.Height > pageSize.Height - container.GetFormat().Bottom())
                BreakPage(container);
        }
        return new RectangleF(container.cursor, size);
    }

    /// <summary>
    /// Moves down by the current line's height, counts that height as filled, and starts an empty
    /// line at the line start. The line width is kept.
    /// </summary>
    private static void WrapLine(LayoutContainer container)
    {
        container.cursor.X = container.lineStart.X;
        container.cursor.Y += container.lineSize.Height;
        container.filledHeight += container.lineSize.Height;
        container.lineSize.Height = 0f;
    }

    /// <summary>
    /// The new page comes from the controller of the current page's document, so it uses that
    /// document's format. Every cursor up the parent chain returns to its origin, and each
    /// ancestor's border is drawn again on the new page.
    /// </summary>
    private void BreakPage(LayoutContainer container)
    {
        canvas = canvas.GetDocument().GetController().AddPage();
        pageSize = canvas.GetDisplaySize();
        container.cursor = container.origin;
        ResetCursors(container);
        DrawParentBorders(container);
        container.filledHeight = 0f;
    }

    /// <summary>
    /// A horizontal step moves only X, because its height is carried in lineSize until WrapLine or
    /// CloseChild. A vertical step moves Y and counts the height as filled.
    /// </summary>
    private static void Advance(LayoutContainer container, SizeF size)
    {
        if (container.GetDirection() == LayoutDirection.Horizontal)
        {
            container.cursor.X += size.Width;
        }
        else
        {
            container.cursor.Y += size.Height;
            container.filledHeight += size.Height;
        }
        GrowLine(container, size);
    }

    /// <summary>
    /// lineSize holds the largest width and height among the items on the current line, which
    /// WrapLine and CloseChild then use.
    /// </summary>
    private static void GrowLine(LayoutContainer container, SizeF size)
    {
        if (container.lineSize.Width < size.Width)
            container.lineSize.Width = size.Width;
        if (container.lineSize.Height < size.Height)
            container.lineSize.Height = size.Height;
    }

    /// <summary>
    /// Works out how much height the child filled, including its margins, and applies it to the
    /// parent. For example, a vertical child with margins of 5 and 5 and fields of 20 and 30 has
    /// filled 50, which becomes 60 here, and a vertical parent then moves down by 60.
    /// </summary>
    private static void CloseChild(LayoutContainer container, LayoutContainer child)
    {
        // A horizontal child's last line has not been wrapped yet, so its line height is added
        // here.
        if (child.GetDirection() == LayoutDirection.Horizontal)
            child.filledHeight += child.lineSize.Height + child.GetFormat().Bottom() + child.GetFormat().Top();
        else
            child.filledHeight += child.GetFormat().Bottom() + child.GetFormat().Top();

        if (container.GetDirection() == LayoutDirection.Vertical)
        {
            container.cursor.X = container.origin.X;
            // When filledHeight is exactly the bottom margin, nothing counted was filled, so the
            // parent falls back to the child's absolute cursor Y.
            if (child.filledHeight - child.GetFormat().Bottom() != 0f)
                container.cursor.Y += child.filledHeight;
            else
                container.cursor.Y = child.cursor.Y;
            container.lineSize.Height = 0f;
        }
        else if (child.filledHeight - child.GetFormat().Bottom() != 0f)
        {
            if (container.lineSize.Height < child.filledHeight)
                container.lineSize.Height = child.filledHeight;
        }
        else if (container.lineSize.Height < child.cursor.Y)
        {
            container.lineSize.Height = child.cursor.Y;
        }
    }

    /// <summary>
    /// When any single side is set, the rectangle is filled with the brush and each set side is
    /// drawn with its own line. Otherwise the whole rectangle is stroked with the pen and filled.
    /// </summary>
    private void DrawBorder(ActionSet border, Pen2 pen, RectangleF bounds)
    {
        if (border.LeftBorder() != null || border.RightBorder() != null || border.TopBorder() != null || border.BottomBorder() != null)
        {
            canvas.GetCurrentRecord().DrawRectangle(border.GetBrush(bounds), bounds);
            if (border.LeftBorder() != null)
                DrawBorderLine(border.LeftBorder(), bounds.Location, new PointF(bounds.X, bounds.Y + bounds.Height), canvas);
            if (border.RightBorder() != null)
                DrawBorderLine(border.RightBorder(), new PointF(bounds.X + bounds.Width, bounds.Y), new PointF(bounds.X + bounds.Width, bounds.Y + bounds.Height), canvas);
            if (border.TopBorder() != null)
                DrawBorderLine(border.TopBorder(), bounds.Location, new PointF(bounds.X + bounds.Width, bounds.Y), canvas);
            if (border.BottomBorder() != null)
                DrawBorderLine(border.BottomBorder(), new PointF(bounds.X, bounds.Y + bounds.Height), new PointF(bounds.X + bounds.Width, bounds.Y + bounds.Height), canvas);
        }
        else
        {
            canvas.GetCurrentRecord().DrawRectangle(pen, border.GetBrush(bounds), bounds);
        }
    }

    /// <summary>
    /// Each side gets its own color, width and dash style, separate from the border's pen.
    /// </summary>
    private void DrawBorderLine(BorderFormat line, PointF start, PointF end, PdfPage4 page)
    {
        Pen2 pen = new Pen2(line.Color());
        pen.DashScale(line.LineWidth());
        pen.DashStyle(ToDashKind(line.LineStyle()));
        page.GetCurrentRecord().DrawLine(pen, start, end);
    }

    /// <summary>
    /// Styles with no case here, including solid, map to Solid.
    /// </summary>
    private DashKind ToDashKind(LineStyle style)
    {
        DashKind result = DashKind.Solid;
        switch (style)
        {
            case LineStyle.DashDot:
                result = DashKind.DashDot;
                break;
            case LineStyle.DashDotDot:
                result = DashKind.DashDotDot;
                break;
            case LineStyle.Dashed:
                result = DashKind.Dash;
                break;
            case LineStyle.Dotted:
                result = DashKind.Dot;
                break;
        }
        return result;
    }

    /// <summary>
    /// The first matching type wins, and an unrecognized item gets an empty size, so it takes no
    /// space. A series returns the size stored by Measure.
    /// </summary>
    private static SizeF GetItemSize(object item)
    {
        SizeF size = SizeF.Empty;
        if (item is FormTextField)
            size = (item as FormTextField).GetSize();
        else if (item is XmlTextElement)
            size = (item as XmlTextElement).RotatedSize();
        else if (item is TextElement7)
            size = (item as TextElement7).GetRotatedSize();
        else if (item is MarkerElement)
            size = (item as MarkerElement).RotatedSize();
        else if (item is ChoiceField4)
            size = (item as ChoiceField4).RotatedSize();
        else if (item is TextField)
            size = (item as TextField).RotatedSize();
        else if (item is ShapeElement)
            size = (item as ShapeElement).RotatedSize();
        else if (item is AutoShape)
            size = (item as AutoShape).GetSize();
        else if (item is ShapeElement2)
            size = (item as ShapeElement2).RotatedSize();
        else if (item is LineAnnotation2)
            size = (item as LineAnnotation2).Size();
        else if (item is DateTimeField)
            size = (item as DateTimeField).RotatedSize();
        else if (item is ImageElement)
            size = (item as ImageElement).GetRotatedSize();
        else if (item is DataSeries)
            size = (item as DataSeries).size;
        return size;
    }

    /// <summary>
    /// Repeats WriteChildren's cursor moves without drawing or writing, so that breakOffsets holds
    /// every point where a container's content ends on a page. WriteChildren takes these offsets
    /// back in the same order to size border segments, so both passes must wrap and break at the
    /// same points.
    /// </summary>
    private void LayoutChildren(LayoutContainer container)
    {
        for (int index = 0; index < container.GetChildren().GetCount3(); index++)
        {
            object item = container.GetChildren()[index];
            if (item is LayoutContainer)
            {
                LayoutContainer child = item as LayoutContainer;
                child.origin = new PointF(container.origin.X + child.GetFormat().Left(), container.origin.Y + child.GetFormat().Top());
                child.lineStart = child.origin;
                child.cursor = child.origin;
                SizeF childSize = new SizeF(child.GetWidthLimit() != 0f ? child.GetWidthLimit() : child.contentSize.Width, child.contentSize.Height);
                if (container.GetDirection() == LayoutDirection.Horizontal && container.GetWidthLimit() != 0f && container.cursor.X + childSize.Width > container.GetWidthLimit())
                    WrapLine(container);
                child.cursor.X += container.cursor.X - container.origin.X;
                if (child.cursor.Y < container.cursor.Y)
                    child.cursor.Y += container.cursor.Y - container.origin.Y;
                // A child with its own setup will start a new page, so the parent's content on the
                // current page ends here. That end, including the pending line and the bottom
                // margin, is recorded as a break offset.
                if (child.content != null && renderMode == Encoding2.Static)
                {
                    activeContent = child.content;
                    child.origin = new PointF(container.origin.X + child.GetFormat().Left(), container.origin.Y + child.GetFormat().Top());
                    child.cursor = child.origin;
                    container.breakOffsets.Add(container.cursor.Y + container.lineSize.Height + container.GetFormat().Bottom());
                }
                child.lineStart = child.cursor;
                LayoutChildren(child);
                if (renderMode == Encoding2.Static)
                {
                    container.cursor.X += childSize.Width;
                    CloseChild(container, child);
                }
                // The child's final offset includes its pending line height when it is horizontal,
                // because that line was never wrapped.
                if (child.GetDirection() == LayoutDirection.Horizontal)
                    child.breakOffsets.Add(child.cursor.Y + child.GetFormat().Bottom() + child.lineSize.Height);
                else
                    child.breakOffsets.Add(child.cursor.Y + child.GetFormat().Bottom());
                // The child's positional state is cleared because WriteChildren recomputes it from
                // the parent.
                child.lineStart = PointF.Empty;
                child.origin = PointF.Empty;
                child.cursor = PointF.Empty;
                child.lineSize = SizeF.Empty;
                child.filledHeight = 0f;
            }
            else
            {
                SizeF size = GetItemSize(item);
                if (container.GetDirection() == LayoutDirection.Horizontal)
                {
                    if (container.GetWidthLimit() != 0f && container.cursor.X + size.Width - container.lineStart.X > container.GetWidthLimit() - (container.GetFormat().Left() + container.GetFormat().Right()))
                        WrapLine(container);
                    // Pages are checked against activeContent's printable height rather than
                    // pageSize. When an item does not fit, the current Y plus the bottom margins
                    // is recorded up the parent chain, and the cursors restart at their origins as
                    // the drawing pass will on a new page.
                    if (container.cursor.Y + size.Height > activeContent.GetPrintableSize().Height - (container.GetFormat().Top() + container.GetFormat().Bottom()))
                    {
                        AddBreakOffsets(container, container.cursor.Y);
                        container.cursor = container.origin;
                        ResetCursors(container);
                        container.filledHeight = 0f;
                    }
                    container.cursor.X += size.Width;
                }
                else
                {
                    container.cursor.X = container.lineStart.X;
                    if (container.cursor.Y + size.Height > activeContent.GetPrintableSize().Height - container.GetFormat().Bottom())
                    {
                        AddBreakOffsets(container, container.cursor.Y);
                        container.cursor = container.origin;
                        ResetCursors(container);
                        container.filledHeight = 0f;
                    }
                    container.cursor.Y += size.Height;
                    container.filledHeight += size.Height;
                }
                GrowLine(container, size);
            }
        }
    }

    /// <summary>
    /// Draws one border segment for the container and each ancestor, outermost first so inner
    /// borders paint over outer ones. Each call uses up one break offset per bordered container. An
    /// index past the end of the list throws ArgumentOutOfRangeException.
    /// </summary>
    private void DrawParentBorders(LayoutContainer container)
    {
        if (container.parent != null)
            DrawParentBorders(container.parent);
        if (container.GetBorder() != null)
        {
            Pen2 pen = container.GetBorder().GetPen();
            float width = container.GetWidthLimit();
            if (container.GetWidthLimit() == 0f)
                width = container.contentSize.Width + container.GetFormat().Left() + container.GetFormat().Right();
            // The height runs from the container's cursor down to its next break offset.
            RectangleF bounds = new RectangleF(container.cursor.X - container.GetFormat().Left(), container.cursor.Y - container.GetFormat().Top(), width, container.breakOffsets[container.borderIndex] - container.cursor.Y);
            container.borderIndex++;
            // For the top-level container the height is increased by this instance's cursor Y.
            if (container.parent == null)
                bounds.Height += cursor.Y;
            // Only the last segment of the top-level border gets the bottom margin, so pages in
            // between end at their offsets.
            if (container.breakOffsets.Count == container.borderIndex && container.parent == null)
                bounds.Height += container.GetFormat().Bottom();
            DrawBorder(container.GetBorder(), pen, bounds);
        }
    }

    /// <summary>
    /// Builds a separate document whose format copies the setup's margins, page size and
    /// orientation, and returns its first page. Later pages come from that page's document, so they
    /// keep this format.
    /// </summary>
    private PdfPage4 CreatePage(PageSetupWriter setup)
    {
        ShapeContainer document = host.GetResourceRegistry().CreateDocument();
        document.GetBaseFormat().Margins().Left(setup.PageSetup.Margins().Left());
        document.GetBaseFormat().Margins().Right(setup.PageSetup.Margins().Right());
        document.GetBaseFormat().Margins().Top(setup.PageSetup.Margins().Top());
        document.GetBaseFormat().Margins().Bottom(setup.PageSetup.Margins().Bottom());
        PageLayout5 layout = document.GetBaseFormat();
        layout.Size(new SizeF(setup.PageSetup.PageSize().Width, setup.PageSetup.PageSize().Height));
        // Only landscape is set; any other orientation leaves the document's default.
        if (setup.PageSetup.Orientation() == PageOrientation.Landscape)
            document.GetBaseFormat().Orientation(Orientation.Landscape);
        return document.GetController().AddPage();
    }

    /// <summary>
    /// Resets the container and every ancestor to its origin and clears their filled heights, as
    /// happens when content continues on a new page.
    /// </summary>
    private void ResetCursors(LayoutContainer container)
    {
        if (container.parent != null)
            ResetCursors(container.parent);
        container.cursor = container.origin;
        container.filledHeight = 0f;
    }

    /// <summary>
    /// Each level adds its own bottom margin before passing the offset up. For example, a cursor Y
    /// of 700, a container bottom margin of 5 and a parent bottom margin of 10 record 705 on the
    /// container and 715 on the parent.
    /// </summary>
    private void AddBreakOffsets(LayoutContainer container, float offset)
    {
        offset += container.GetFormat().Bottom();
        if (container.parent != null)
            AddBreakOffsets(container.parent, offset);
        container.breakOffsets.Add(offset);
    }

    /// <summary>
    /// Adds up child sizes into contentSize, which holds finished rows, and rowSize, which holds
    /// the open row's height or the widest item. The caller adds the open row's height and the
    /// margins afterwards.
    /// </summary>
    private void Measure(LayoutContainer container)
    {
        float available = 0f;
        // available is the width inside the side margins. It stays 0 without a limit, and the
        // branches that use it run only when there is a limit.
        if (container.GetWidthLimit() != 0f)
            available = container.GetWidthLimit() - (container.GetFormat().Left() + container.GetFormat().Right());
        for (int index = 0; index < container.GetChildren().GetCount3(); index++)
        {
            object item = container.GetChildren()[index];
            if (item is LayoutContainer)
            {
                LayoutContainer child = item as LayoutContainer;
                // parent is linked here, so the parent chain exists before LayoutChildren and
                // WriteChildren walk it.
                child.parent = container;
                child.contentSize = SizeF.Empty;
                child.rowSize = SizeF.Empty;
                Measure(child);
                child.contentSize.Height += child.rowSize.Height;
                child.contentSize.Height += child.GetFormat().Top() + child.GetFormat().Bottom();
                // In a vertical parent, heights add up and the width is the widest child, taking a
                // child's limit in place of its measured width.
                if (container.GetDirection() == LayoutDirection.Vertical)
                {
                    container.contentSize.Height += child.contentSize.Height;
                    if (child.GetWidthLimit() != 0f)
                    {
                        if (container.contentSize.Width < child.GetWidthLimit())
                            container.contentSize.Width = child.GetWidthLimit();
                    }
                    else if (container.contentSize.Width < child.contentSize.Width)
                    {
                        container.contentSize.Width = child.contentSize.Width;
                    }
                }
                else if (container.GetWidthLimit() == 0f)
                {
                    // Without a parent limit, a child adds its limit, or its measured width when
                    // it has no limit, and the row is as tall as its tallest child.
                    container.contentSize.Width += child.GetWidthLimit();
                    if (container.rowSize.Height < child.contentSize.Height)
                        container.rowSize.Height = child.contentSize.Height;
                    if (child.GetWidthLimit() == 0f)
                        container.contentSize.Width += child.contentSize.Width;
                }
                else if (child.GetWidthLimit() != 0f)
                {
                    // When both have limits, a child that would reach or pass the parent's limit
                    // adds its height straight to contentSize. Otherwise it joins the current row.
                    if (container.contentSize.Width + child.GetWidthLimit() >= container.GetWidthLimit())
                    {
                        container.contentSize.Height += child.contentSize.Height;
                    }
                    else
                    {
                        container.contentSize.Width += child.GetWidthLimit();
                        if (container.rowSize.Height < child.contentSize.Height)
                            container.rowSize.Height = child.contentSize.Height;
                    }
                }
                else
                {
                    // A child without a limit inside a limited horizontal parent closes any open
                    // row and takes a full row of its own.
                    if (container.rowSize.Height != 0f)
                    {
                        container.contentSize.Height += container.rowSize.Height;
                        container.rowSize.Height = 0f;
                    }
                    container.contentSize.Height += child.contentSize.Height;
                    if (child.contentSize.Width < child.rowSize.Width)
                        child.contentSize.Width = child.rowSize.Width;
                }
            }
            else
            {
                SizeF size = GetItemSize(item);
                // A series is sized from its points, and its own direction decides how they are
                // summed. The result is kept in series.size for GetItemSize and WriteSeries.
                if (item is DataSeries)
                {
                    DataSeries series = item as DataSeries;
                    float rowHeight = 0f;
                    float rowWidth = 0f;
                    foreach (MarkerItem point in series.points)
                    {
                        SizeF pointSize = point.RotatedSize();
                        if (series.Kind() == LayoutDirection.Vertical)
                        {
                            series.size.Height += pointSize.Height;
                            if (series.size.Width < pointSize.Width)
                                series.size.Width = pointSize.Width;
                        }
                        else if (container.GetWidthLimit() == 0f)
                        {
                            rowWidth += pointSize.Width;
                            if (rowHeight < pointSize.Height)
                                rowHeight = pointSize.Height;
                        }
                        else if (rowWidth + pointSize.Width > container.GetWidthLimit())
                        {
                            series.size.Height += rowHeight;
                            if (series.size.Width < rowWidth)
                                series.size.Width = rowWidth;
                            rowWidth = pointSize.Width;
                            rowHeight = pointSize.Height;
                        }
                        else
                        {
                            rowWidth += pointSize.Width;
                            if (rowHeight < pointSize.Height)
                                rowHeight = pointSize.Height;
                        }
                    }
                    // A horizontal series then joins the container's rows like a single item,
                    // moving to a new row when it would pass the limit.
                    if (series.Kind() == LayoutDirection.Horizontal)
                    {
                        series.size.Height += rowHeight;
                        if (series.size.Width < rowWidth)
                            series.size.Width = rowWidth;
                        if (container.GetWidthLimit() == 0f)
                        {
                            container.contentSize.Width += series.size.Width;
                            if (container.rowSize.Height < series.size.Height)
                                container.rowSize.Height = series.size.Height;
                        }
                        else if (container.contentSize.Width + series.size.Width > container.GetWidthLimit())
                        {
                            container.contentSize.Height += container.rowSize.Height;
                            if (container.rowSize.Width < container.contentSize.Width)
                                container.rowSize.Width = container.contentSize.Width;
                            container.contentSize.Width = series.size.Width;
                            container.rowSize.Height = 0f;
                            if (container.rowSize.Height < series.size.Height)
                                container.rowSize.Height = series.size.Height;
                        }
                        else
                        {
                            container.contentSize.Width += series.size.Width;
                            if (container.rowSize.Height < series.size.Height)
                                container.rowSize.Height = series.size.Height;
                        }
                    }
                    else
                    {
                        container.contentSize.Height += series.size.Height;
                        if (container.rowSize.Width < series.size.Width)
                            container.rowSize.Width = series.size.Width;
                    }
                }
                else if (container.GetDirection() == LayoutDirection.Vertical)
                {
                    container.contentSize.Height += size.Height;
                    if (container.rowSize.Width < size.Width)
                        container.rowSize.Width = size.Width;
                }
                else if (container.GetWidthLimit() == 0f)
                {
                    container.contentSize.Width += size.Width;
                    if (container.rowSize.Height < size.Height)
                        container.rowSize.Height = size.Height;
                }
                else if (container.contentSize.Width + size.Width > available)
                {
                    // Closes the current row and starts a new one with this item. For example,
                    // with available at 280 and widths of 100, 150 and 60 at heights of 20, 25 and
                    // 30, the third item gives 250 + 60 = 310, so 25 is added to the height,
                    // rowSize.Width becomes 250, and the new row holds 60 by 30.
                    container.contentSize.Height += container.rowSize.Height;
                    if (container.rowSize.Width < container.contentSize.Width)
                        container.rowSize.Width = container.contentSize.Width;
                    container.contentSize.Width = size.Width;
                    container.rowSize.Height = 0f;
                    if (container.rowSize.Height < size.Height)
                        container.rowSize.Height = size.Height;
                }
                else
                {
                    container.contentSize.Width += size.Width;
                    if (container.rowSize.Height < size.Height)
                        container.rowSize.Height = size.Height;
                }
            }
        }
    }

    /// <summary>
    /// Adds a page through the host's context and draws two fixed strings in Times Roman: a bold
    /// title at 20 points and regular text at 12 points wrapped in a 515-by-100 box below it.
    /// </summary>
    private void DrawNotice()
    {
        PdfPage4 page = host.GetPdfaContext().AddPage();
        MeasuredText titleFont = new StandardFontMetrics(Standard14Font.TimesRoman, 20f, FontStyle2.Bold);
        MeasuredText textFont = new StandardFontMetrics(Standard14Font.TimesRoman, 12f, FontStyle2.Regular);
        page.GetCurrentRecord().DrawString(StringResolver.Decode(-75953910), titleFont, ColorBrushCache.GetBlack(), new PointF(0f, 0f));
        page.GetCurrentRecord().DrawString(StringResolver.Decode(-75953889), textFont, ColorBrushCache.GetBlack(), new RectangleF(0f, 40f, 515f, 100f));
    }

    #endregion

    /// <summary>
    /// The memberwise copy shares references such as host, writer, tags and the name lists with the
    /// original. The copy gets its own child list, a new field list and an empty offset list, so
    /// its layout results do not mix with the original's.
    /// </summary>
    public object Clone()
    {
        LayoutContainer copy = (LayoutContainer)MemberwiseClone();
        copy.SetChildren((ItemList4)GetChildren().Clone2());
        copy.drawOperations = new ItemCollection15();
        copy.breakOffsets = new List<float>();
        return copy;
    }
}
