/*
 * Serialises a laid-out document to XML through one shared XmlWriter. SerializeDocument opens a
 * root element and hands control to the layout container, whose WriteBlock calls back into the
 * Write* methods to emit elements, styles, borders, fills, fonts and text. SerializeStylesheet
 * emits a fixed style part into a memory buffer. Every Write* method targets whichever writer
 * SetWriter last installed, and the methods that add only attributes must run while a start tag is
 * still open. The Get* and Resolve* methods turn date and time enums, or pattern names, into
 * output format strings and fall back to the Default format.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Xml;
using System.Drawing;
using System.Text;

/// <summary>
/// Holds no output state of its own beyond the current writer. Each serialiser installs a fresh
/// XmlWriter, and everything the layout writes in between goes through that one writer.
/// </summary>
internal sealed class XmlDocumentWriter
{
    /// <summary>
    /// Layout whose WriteBlock drives the body of SerializeDocument. It is replaced on every
    /// SerializeDocument call.
    /// </summary>
    private LayoutContainer container;
    /// <summary>
    /// The single writer shared by every Write* method. SerializeDocument and SerializeStylesheet
    /// overwrite it and close it before returning, so it still refers to a closed writer afterwards
    /// until SetWriter is called again.
    /// </summary>
    private System.Xml.XmlWriter xmlWriter;
    private DocumentWriter documentWriter;
    internal int firstIndex = 1;
    internal int secondIndex = 1;

    /// <summary>
    /// Every emitting method reads the writer through this call rather than caching it. A SetWriter
    /// issued between calls therefore redirects all later output.
    /// </summary>
    internal System.Xml.XmlWriter CurrentWriter()
    {
        return this.xmlWriter;
    }

    /// <summary>
    /// Replaces the shared writer without closing the previous one. The caller owns closing
    /// whatever writer it installs.
    /// </summary>
    internal void SetWriter(System.Xml.XmlWriter writer)
    {
        this.xmlWriter = (writer);
    }

    /// <summary>
    /// Writes the whole document part into a new PdfStream2 and returns it. The root element is
    /// opened here and the layout fills its body by calling back into this writer. Closing the
    /// writer flushes its buffered output into the stream, so the returned stream is complete only
    /// because Close runs before the return.
    /// </summary>
    internal PdfStream2 SerializeDocument(LayoutContainer layout)
    {
        // Stored before the writer is created so that WriteBlock below runs on the layout passed
        // in, not on one left from an earlier call.
        container = (layout);

        System.Xml.XmlWriterSettings settings = new System.Xml.XmlWriterSettings();
        PdfStream2 output = new PdfStream2();

        // No XML declaration and UTF-8 without a byte-order mark, so the part starts directly with
        // the root element's bytes.
        settings.OmitXmlDeclaration = (true);
        settings.Encoding = (new System.Text.UTF8Encoding(false));

        // The XmlWriter writes straight into the result stream, so nothing is copied afterwards,
        // unlike SerializeStylesheet.
        this.SetWriter(System.Xml.XmlWriter.Create(output.GetStream(), settings));

        // Opens the root element in the namespace given by the second resolved string. WriteBlock
        // must leave the nesting balanced, or the single WriteEndElement below closes the wrong
        // element.
        this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75566515)), (StringResolver.Decode(-75954642)));
        // Control passes to the layout here; it calls WriteElement, WriteStyle, WriteFont and the
        // other methods of this class, which all write into the writer installed above.
        this.container.WriteBlock(this);
        this.CurrentWriter().WriteEndElement();

        // Flushes and closes the writer. The shared field is left pointing at this closed writer.
        this.CurrentWriter().Close();

        return output;
    }

    /// <summary>
    /// Returns a stream holding one fixed resolved string, written directly without an XmlWriter,
    /// so no settings or escaping apply.
    /// </summary>
    internal PdfStream2 CreateEmptyDocument()
    {
        PdfStream2 output = new PdfStream2();

        output.AppendString(StringResolver.Decode(-75954212));

        return output;
    }

    /// <summary>
    /// Opens two nested elements on the writer passed in rather than the shared one, and must be
    /// paired with WriteCloseRoot on the same writer. The inner element passes a null namespace, so
    /// XmlWriter resolves its prefix against the namespace the outer element just declared.
    /// </summary>
    internal void WriteOpenRoot(XmlWriter writer)
    {
        writer.WriteStartElement((StringResolver.Decode(-75951230)), (StringResolver.Decode(-75951117)), (StringResolver.Decode(-75951208)));
        writer.WriteStartElement((StringResolver.Decode(-75951230)), (StringResolver.Decode(-75664203)), null);
    }

    /// <summary>
    /// Closes the two elements opened by WriteOpenRoot, in reverse order. Calling it with anything
    /// else still open closes the wrong elements.
    /// </summary>
    internal void WriteCloseRoot(XmlWriter writer)
    {
        writer.WriteEndElement();
        writer.WriteEndElement();
    }

    /// <summary>
    /// Like CreateEmptyDocument, this appends a fixed resolved string to a fresh stream without
    /// involving any XmlWriter.
    /// </summary>
    internal PdfStream2 CreateEmptySection()
    {
        PdfStream2 output = new PdfStream2();

        output.AppendString(StringResolver.Decode(-75954245));

        return output;
    }

    /// <summary>
    /// Emits a constant style part: a root element with a namespace holding two branches. The first
    /// is a deep branch of settings elements with fixed text values, and the second a three-level
    /// branch with one value. Output goes to a MemoryStream whose bytes are copied into the result
    /// once the writer is closed.
    /// </summary>
    internal PdfStream2 SerializeStylesheet()
    {
        System.IO.MemoryStream buffer;
        System.Xml.XmlWriterSettings settings;

        PdfStream2 resultBuffer = new PdfStream2();

        // The buffer is disposed when this block ends, so its bytes have to be copied out inside
        // it.
        using (buffer = new MemoryStream())
        {
            settings = new System.Xml.XmlWriterSettings();
            settings.Encoding = (new System.Text.UTF8Encoding(false));
            settings.OmitXmlDeclaration = (true);
            using (XmlWriter writer = XmlWriter.Create(buffer, settings))
            {
                // Installs the stylesheet writer as the shared writer, so CurrentWriter below and
                // any later Write* call use it until SetWriter runs again.
                this.SetWriter(writer);

                // Root of the stylesheet part, qualified with the namespace from the second
                // resolved string. It is closed by the final WriteEndElement before Close.
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75953770)), (StringResolver.Decode(-75954360)));

                // Opens two container levels that stay open until the pair of WriteEndElement
                // calls after the last leaf of this branch.
                this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75954335));
                this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75652869));

                // This level holds a single child and is closed right after it, so the leaves that
                // follow sit beside it one level up.
                this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75954317));

                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954430)));
                // Several leaves in this part are given the same resolved text value, id
                // -75684756.
                this.CurrentWriter().WriteString(StringResolver.Decode(-75684756));
                this.CurrentWriter().WriteEndElement();

                // Closes the single-child level opened above; the following leaves are siblings of
                // it.
                this.CurrentWriter().WriteEndElement();
                this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75954402));
                this.CurrentWriter().WriteString(StringResolver.Decode(-75954392));
                this.CurrentWriter().WriteEndElement();

                this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75954393));
                this.CurrentWriter().WriteString(StringResolver.Decode(-75954383));
                this.CurrentWriter().WriteEndElement();

                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955007)));
                this.CurrentWriter().WriteString(StringResolver.Decode(-75954383));
                this.CurrentWriter().WriteEndElement();

                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954992)));
                this.CurrentWriter().WriteString(StringResolver.Decode(-75569468));
                this.CurrentWriter().WriteEndElement();

                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954970)));
                this.CurrentWriter().WriteString(StringResolver.Decode(-75684756));
                this.CurrentWriter().WriteEndElement();

                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75729472)));
                this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                this.CurrentWriter().WriteEndElement();

                // Opens a group with one inner element holding nine leaf settings. Both levels are
                // closed explicitly after the ninth leaf.
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954956)));
                {
                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955067)));

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955029)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955021)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955135)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955096)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955085)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75729789)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955194)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955159)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75955142)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();

                    // Closes the inner element of the nine-leaf group; the next call closes the
                    // group itself.
                    this.CurrentWriter().WriteEndElement();
                }
                this.CurrentWriter().WriteEndElement();

                // Opens a two-leaf group. It is closed inside the braces, so the leaf after them
                // is back at the level of the earlier settings.
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954750)));
                {
                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75633806)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684411)));
                    this.CurrentWriter().WriteEndElement();

                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954736)));
                    this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                    this.CurrentWriter().WriteEndElement();
                    this.CurrentWriter().WriteEndElement();

                }
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954701)));
                this.CurrentWriter().WriteString((StringResolver.Decode(-75684756)));
                this.CurrentWriter().WriteEndElement();

                // These two calls close the two container levels opened at the start of the first
                // branch. The next element is therefore a direct child of the root.
                this.CurrentWriter().WriteEndElement();
                this.CurrentWriter().WriteEndElement();

                // Second branch of the root: three nested elements with one text value, closed in
                // reverse order by the three calls that follow.
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954816)));
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954798)));
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954771)));
                this.CurrentWriter().WriteString((StringResolver.Decode(-75633733)));

                this.CurrentWriter().WriteEndElement();
                this.CurrentWriter().WriteEndElement();
                this.CurrentWriter().WriteEndElement();

                // Closes the stylesheet root; the nesting is balanced here.
                this.CurrentWriter().WriteEndElement();

                // Close flushes the writer into the buffer. Without it, ToArray below could miss
                // output still held in the writer.
                this.CurrentWriter().Close();

                // Copies the finished bytes out of the MemoryStream before the using blocks
                // dispose it.
                resultBuffer.AppendBytes(buffer.ToArray());
            }
        }
        return resultBuffer;
    }

    /// <summary>
    /// Shortest form of WriteFullElement, with no rotation and no measures.
    /// </summary>
    internal void WriteElement(string path, Dictionary<string, string> attributeList, ActionSet occ)
    {
        WriteIndexedElement(path, attributeList, occ, 0);
    }

    /// <summary>
    /// Writes an element followed by a measures element built from the given bounds, with no
    /// rotation.
    /// </summary>
    internal void WriteElementWithOptions(string path, Dictionary<string, string> attributeList, ActionSet occ, Bounds fTransform)
    {
        WriteFullElement(path, attributeList, occ, 0, fTransform);
    }

    /// <summary>
    /// Writes an element with rotation but no measures. A rotate of zero or less adds nothing.
    /// </summary>
    internal void WriteIndexedElement(string path, Dictionary<string, string> attributeList, ActionSet occ, int rotate)
    {
        WriteFullElement(path, attributeList, occ, rotate, null);
    }

    /// <summary>
    /// Central element writer used by the three wrappers above. It writes a fixed wrapper element
    /// and inside it the element named by path. Then come its attributes, an optional rotation
    /// attribute and child, the style block from occ and an optional measures element. The order
    /// matters: XmlWriter accepts attributes only before any child content, so every attribute is
    /// written before WriteStyle or the rotation child starts.
    /// </summary>
    internal void WriteFullElement(string path, Dictionary<string, string> attributeList, ActionSet occ, int rotate, Bounds fTransform)
    {
        XmlWriter writer = this.CurrentWriter();
        {
            {
                // The wrapper element opened here is closed by the final WriteEndElement, after
                // the path element has been closed inside it.
                writer.WriteStartElement(StringResolver.Decode(-75950881));
            }

            writer.WriteStartElement(path);
            if (attributeList != null)
            {
                foreach (KeyValuePair<string, string> attribute in attributeList)
                {
                    // Entries with a null value, or a value equal to one resolved constant, are
                    // skipped, so a caller can leave an attribute out by giving either. Keys are
                    // written in the dictionary's enumeration order.
                    if (attribute.Value != null && (attribute.Value != StringResolver.Decode(-75685263)))
                        writer.WriteAttributeString(attribute.Key, attribute.Value);
                }
            }

            // Only a positive angle writes anything; 0 or a negative value leaves the element
            // without rotation.
            if (rotate > 0)
            {
                // This fixed attribute still belongs to the path element's start tag, so it has to
                // come before the child element opened next.
                writer.WriteAttributeString(StringResolver.Decode(-75952543), StringResolver.Decode(-75634077));

                writer.WriteStartElement(StringResolver.Decode(-75952088));

                // Rotation is written as plain integer text, for example rotate 90 gives "90" on
                // the child element.
                writer.WriteAttributeString(StringResolver.Decode(-75952089), rotate.ToString());

                writer.WriteEndElement();
            }

            // Writes nothing when occ is null; otherwise it writes a style child element of the
            // path element.
            WriteStyle(occ);

            // With no bounds no measures element is written. With bounds, WriteMeasures omits any
            // side that is exactly zero.
            if (fTransform != null)
                WriteMeasures(fTransform.GetLeft(), fTransform.GetTop(), fTransform.GetBottom(), fTransform.GetRight());

            writer.WriteEndElement();
        }
        writer.WriteEndElement();
    }

    /// <summary>
    /// Writes an outer element holding an inner element whose text is the given string; the text is
    /// escaped by XmlWriter. A count of zero or less omits the count attribute, so
    /// WriteParagraphStyle's count of 0 never produces it.
    /// </summary>
    internal void WriteCountedText(string text, int count)
    {
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75634055));
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75665529));

        if (count > 0)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75952461), count.ToString());
        }

        this.CurrentWriter().WriteString(text);
        this.CurrentWriter().WriteEndElement();
        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Same shape as WriteCountedText, but the caller chooses the inner element's name through
    /// codePage. That name must be a valid XML name or XmlWriter throws.
    /// </summary>
    internal void WriteNamedValue(string localized, string codePage, int noDod)
    {
        this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75634055)));
        this.CurrentWriter().WriteStartElement(codePage);

        // Only positive values are written, so 0 and negative values leave the attribute out.
        if (noDod > 0)
        {
            this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75952461)), noDod.ToString());
        }

        this.CurrentWriter().WriteString(localized);
        this.CurrentWriter().WriteEndElement();
        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes one measures element with an attribute for each non-zero value, each followed by the
    /// same resolved unit suffix. The test is an exact comparison, so 0.0001 is written and -0 is
    /// not. float.ToString() follows the current culture, which decides the decimal separator in
    /// the output.
    /// </summary>
    internal void WriteMeasures(float x, float y, float right, float bottom)
    {
        XmlWriter writer = this.CurrentWriter();

        writer.WriteStartElement(StringResolver.Decode(-75951048));
        // Each side is independent, so an all-zero call still writes an empty measures element.
        if (right != 0)
        {
            writer.WriteAttributeString(StringResolver.Decode(-75950806), (string.Concat((right.ToString()), StringResolver.Decode(-75575426))));
        }

        // bottom
        if (bottom != 0)
        {
            writer.WriteAttributeString(StringResolver.Decode(-75950792), (string.Concat((bottom.ToString()), StringResolver.Decode(-75575426))));
        }

        // x
        if (x != 0F)
        {
            writer.WriteAttributeString(StringResolver.Decode(-75951413), (string.Concat((x.ToString()), StringResolver.Decode(-75575426))));
        }

        // y
        if (y != 0F)
        {
            writer.WriteAttributeString(StringResolver.Decode(-75951397), (string.Concat((y.ToString()), StringResolver.Decode(-75575426))));
        }

        writer.WriteEndElement();
    }

    /// <summary>
    /// Forwards the four margins to WriteMeasures in the order shown, so zero margins are omitted
    /// from the element like any zero measure.
    /// </summary>
    internal void WriteMargins(Margins margins)
    {
        this.WriteMeasures(margins.GetLeft(), margins.GetRight(), margins.GetBottom(), margins.GetTop());
    }

    /// <summary>
    /// With a measured font, its text, base size and style are written. With null, a fixed resolved
    /// family name is used with size 0, so no size attribute, and Regular, so no style attribute.
    /// The colour is written in both cases.
    /// </summary>
    internal void WriteFont(MeasuredText useFont, DeviceColor color)
    {
        if (useFont != null)
        {
            this.WriteFontElement(useFont.GetText().ToString(), useFont.GetBaseSize(), useFont.GetFont(), color);
        }
        else
        {
            this.WriteFontElement(StringResolver.Decode(-75753657), 0F, FontStyle2.Regular, color);
        }
    }

    /// <summary>
    /// Writes one font element with the family name, an optional size, at most one style attribute
    /// and a nested colour element. The family name is always written, even when empty.
    /// </summary>
    private void WriteFontElement(string useFont, float fontSize, FontStyle2 style, DeviceColor color)
    {
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75599821));

        this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75952393), useFont);

        // A size of 0 or less leaves the size attribute out; 12 is written as "12" plus the unit
        // suffix.
        if (fontSize > 0.0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75626709), (string.Concat((fontSize.ToString()), StringResolver.Decode(-75575426))));
        }

        //font style
        if (style == FontStyle2.Bold)
        {
            // Bold and Italic write the member's lowercased name, for example "bold".
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75952506), style.ToString().ToLower());
        }
        else if (style == FontStyle2.Italic)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75952493), style.ToString().ToLower());
        }
        else if (style == FontStyle2.Strikeout)
        {
            // Strikeout and Underline write a fixed resolved value under their own attribute name
            // instead of the member's name.
            this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75954767)), (StringResolver.Decode(-75684756)));
        }
        else if (style == FontStyle2.Underline)
        {
            this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75620864)), (StringResolver.Decode(-75684756)));
        }

        // Nested inside the font element. It writes nothing for black, so black text gets no
        // colour child.
        this.WriteCharacterFormat(color);

        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Same as WriteSpacingAll with both clip paddings zero, so those two attributes never appear.
    /// </summary>
    internal void WriteSpacing(float x, float y, float dx, float dy)
    {
        WriteSpacingAll(x, y, dx, dy, 0F, 0F);
    }

    /// <summary>
    /// Adds up to six attributes to the element currently open and writes no element of its own. It
    /// must be called before that element gets any child or text. Each value is written only when
    /// it is not exactly zero, with the unit suffix appended.
    /// </summary>
    internal void WriteSpacingAll(float x, float y, float dx, float dy, float clipRectPaddingLeft, float clipRectPaddingTop)
    {
        if (x != 0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75685055), (string.Concat((x.ToString()), StringResolver.Decode(-75575426))));
        }

        if (y != 0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75685438), (string.Concat((y.ToString()), StringResolver.Decode(-75575426))));
        }

        if (dx != 0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75950747), (string.Concat((dx.ToString()), StringResolver.Decode(-75575426))));
        }

        if (dy != 0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75950738), (string.Concat((dy.ToString()), StringResolver.Decode(-75575426))));
        }

        if (clipRectPaddingLeft != 0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75950736), (string.Concat((clipRectPaddingLeft.ToString()), StringResolver.Decode(-75575426))));
        }
        if (clipRectPaddingTop != 0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75950765), (string.Concat((clipRectPaddingTop.ToString()), StringResolver.Decode(-75575426))));
        }
    }

    /// <summary>
    /// Writes a border as four nested levels: an outer element, the border element with an optional
    /// name, a stroke element with the width and a colour element. The colour is written exactly as
    /// the caller passes it, with no formatting.
    /// </summary>
    internal void WriteBorder(float borderWidth, string borderName, string borderColor)
    {
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75634055));
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75731133));

        // Only the empty string is tested here. A null name passes and reaches
        // WriteAttributeString, which writes it as an empty value.
        if (borderName != string.Empty)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75954873), borderName);
        }

        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75951938));
        // The width is always written, even 0, unlike WriteCellProperties, which omits negative
        // widths.
        this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75953931), (string.Concat((borderWidth.ToString(System.Globalization.CultureInfo.InvariantCulture)), StringResolver.Decode(-75575426))));
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75626721));
        this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75634055), borderColor);
        this.CurrentWriter().WriteEndElement();
        this.CurrentWriter().WriteEndElement();
        this.CurrentWriter().WriteEndElement();
        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes a paragraph element with an optional size, a text child and an alignment child. A
    /// size of 0 or less omits the size attribute.
    /// </summary>
    internal void WriteParagraphStyle(string text, float size, HorizontalAlign3 horizontal, VerticalAlign vertical)
    {
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75591322));

        if (size > 0F)
        {
            this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75952214), (string.Concat((size.ToString()), StringResolver.Decode(-75575426))));
        }

        // A count of 0 means the count attribute is never written from here.
        this.WriteCountedText(text, 0);
        this.WriteAlignment(vertical, horizontal);

        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes two nested elements around the text; XmlWriter escapes it.
    /// </summary>
    internal void WriteTextElement(string text)
    {
        this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950945));
        {
            this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950933));
            {
                this.CurrentWriter().WriteString(text);
            }
            this.CurrentWriter().WriteEndElement();
        }
        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes a text container with up to two child elements. Both carry the same attribute name,
    /// with different resolved values that tell them apart. A null or empty argument skips its
    /// child, so with both empty the container is written with no children.
    /// </summary>
    internal void WriteLinkedText(string codePage, string characters)
    {
        {

            this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75950945));
            if (codePage != null && codePage != string.Empty)
            {
                this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75665529));
                this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), StringResolver.Decode(-75954861));
                this.CurrentWriter().WriteString(codePage);
                this.CurrentWriter().WriteEndElement();
            }

            if (characters != null && characters != string.Empty)
            {
                this.CurrentWriter().WriteStartElement(StringResolver.Decode(-75665529));
                this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75667581), StringResolver.Decode(-75954846));
                this.CurrentWriter().WriteString(characters);
                this.CurrentWriter().WriteEndElement();
            }

            this.CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Writes one container with a child per glyph, in list order. An empty list gives an empty
    /// container, while a null list throws when Count is read. The bidiLevel attribute is written
    /// only when non-null; an empty string is still written.
    /// </summary>
    internal void WriteList(List<string> glyphs, string bidiLevel)
    {
        this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75950945)));
        if (bidiLevel != null)
        {
            this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75954823)), bidiLevel);
        }

        if (glyphs.Count > 0)
        {
            foreach (string glyph in glyphs)
            {
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75665529)));
                this.CurrentWriter().WriteString(glyph);
                this.CurrentWriter().WriteEndElement();
            }
        }
        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes two nested elements around the text, like WriteTextElement but with different element
    /// names.
    /// </summary>
    internal void WriteTextRun(string text)
    {
        CurrentWriter().WriteStartElement((StringResolver.Decode(-75951747)));
        {
            CurrentWriter().WriteStartElement((StringResolver.Decode(-75951858)));
            {
                CurrentWriter().WriteString(text);
            }
            CurrentWriter().WriteEndElement();
        }
        CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes a colour element only when at least one of red, green or blue is non-zero. Pure black
    /// writes nothing, whatever the other channels hold, since only these three bytes are tested.
    /// </summary>
    internal void WriteCharacterFormat(DeviceColor useColor)
    {
        if (useColor.GetRedByte() != 0 || useColor.GetGreenByte() != 0 || useColor.GetBlueByte() != 0)
        {
            CurrentWriter().WriteStartElement((StringResolver.Decode(-75950979)));
            this.WriteFlagBits(useColor);
            CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Adds two attributes to the open element and always writes them, even for zero, unlike
    /// WriteSpacing. The X value (0, 3.5) becomes "0" plus the unit suffix and "3.5" plus the unit
    /// suffix.
    /// </summary>
    internal void WritePosition(PointF position)
    {
        CurrentWriter().WriteAttributeString((StringResolver.Decode(-75685399)), (string.Concat((position.X.ToString()), StringResolver.Decode(-75575426))));
        CurrentWriter().WriteAttributeString((StringResolver.Decode(-75685388)), (string.Concat((position.Y.ToString()), StringResolver.Decode(-75575426))));
    }

    /// <summary>
    /// Writes one alignment element with a horizontal and a vertical attribute. Both come from the
    /// enum member names lowercased, except JustifyAll, which writes a resolved constant instead of
    /// "justifyall".
    /// </summary>
    internal void WriteAlignment(VerticalAlign vertical, HorizontalAlign3 horizontal)
    {
        CurrentWriter().WriteStartElement((StringResolver.Decode(-75951848)));

        string horizontalString = horizontal.ToString().ToLower();
        if (horizontal == HorizontalAlign3.JustifyAll)
            horizontalString = StringResolver.Decode(-75951840);

        //text align
        CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951849)), horizontalString);

        // No special case on the vertical side: every VerticalAlign member is written as its
        // lowercased name.
        string verticalString = vertical.ToString().ToLower();

        CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951823)), verticalString);

        CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes nothing for null text. Otherwise it always writes the second element; when visible is
    /// true it first writes another element holding the same inner element and text.
    /// </summary>
    internal void WriteFlag(string text, bool visible)
    {
        {
            if (text != null)
            {
                if (visible)
                {
                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954828)));
                    {
                        this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75950612)));
                        this.CurrentWriter().WriteString(text);
                        this.CurrentWriter().WriteEndElement();
                    }
                    this.CurrentWriter().WriteEndElement();
                }

                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75950637)));
                {
                    this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75950612)));
                    this.CurrentWriter().WriteString(text);
                    this.CurrentWriter().WriteEndElement();
                }
                this.CurrentWriter().WriteEndElement();
            }
        }
    }

    /// <summary>
    /// Writes the border part of a style. When any of the four per-side BorderFormat getters is
    /// non-null, it writes one border element per side in the order psx, psw, psy, psv. A null side
    /// still produces an empty border element through WriteCellProperties. Otherwise it builds one
    /// shared BorderFormat from four single values and writes a single border element. The starting
    /// flag does not change the output.
    /// </summary>
    internal void WriteStyleContents(ActionSet occ, bool starting)
    {
        if (occ != null)
        {
            if (occ.psv() != null || occ.psw() != null || occ.psx() != null || occ.psy() != null)
            {
                this.WriteCellProperties(occ.psx());
                this.WriteCellProperties(occ.psw());
                this.WriteCellProperties(occ.psy());
                this.WriteCellProperties(occ.psv());
            }
            else
            {
                // A fresh format is filled from four getters. The return type of each getter picks
                // which SetBorderValue overload runs and so which field it sets.
                BorderFormat style = new BorderFormat();

                SetBorderValue(style, occ.ptb());
                SetBorderValue(style, occ.psz());
                SetBorderValue(style, occ.pta());
                SetBorderValue(style, occ.psu());

                this.WriteCellProperties(style);
            }
        }
    }

    /// <summary>
    /// These four overloads each set one BorderFormat field. C# overload resolution on the
    /// argument's type decides which one a call in WriteStyleContents reaches.
    /// </summary>
    private static void SetBorderValue(BorderFormat style, DeviceColor color)
    {
        style.Color = color;
    }

    private static void SetBorderValue(BorderFormat style, Visibility visibility)
    {
        style.Visibility = visibility;
    }

    private static void SetBorderValue(BorderFormat style, LineStyle lineStyle)
    {
        style.LineStyle = lineStyle;
    }

    private static void SetBorderValue(BorderFormat style, float lineWidth)
    {
        style.LineWidth = lineWidth;
    }

    /// <summary>
    /// Writes a style element for occ, or nothing when occ is null. Its attributes come first, then
    /// the border children, then an optional fill child. Attributes have to come before
    /// WriteStyleContents opens child elements or XmlWriter throws.
    /// </summary>
    internal void WriteStyle(ActionSet occ)
    {
        if (occ != null)
        {
            this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75591752)));

            {
                occ.pst();
                // Always written, as the lowercased ToString of pst.
                this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75952523)), occ.pst().ToString().ToLower());

                // Written only for a non-zero psu value, as its lowercased name, under the same
                // attribute name WriteCellProperties uses for Visibility.
                if (occ.psu() != 0)
                {
                    this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951712)), occ.psu().ToString().ToLower());
                }

                this.WriteStyleContents(occ, true);

                // The fill child is written only when pss is non-null.
                if (occ.pss() != null)
                {
                    this.WriteBlockContent(occ.pss());
                }
            }

            this.CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Same as WriteStyle, except that the fill comes from the caller instead of occ.pss().
    /// WriteBlockContent writes nothing for a null fill, so passing null gives a style without a
    /// fill child.
    /// </summary>
    internal void WriteStyleWithTarget(ActionSet occ, Fill2 next)
    {
        if (occ != null)
        {
            this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75591752)));

            {
                occ.pst();
                this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75952523)), occ.pst().ToString().ToLower());

                if (occ.psu() != 0)
                {
                    this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951712)), occ.psu().ToString().ToLower());
                }

                this.WriteStyleContents(occ, true);


                this.WriteBlockContent(next);
            }

            this.CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Writes one border element. A non-null format adds line style, width, visibility and colour.
    /// A null format writes an empty border element so that each side in WriteStyleContents still
    /// gets its slot.
    /// </summary>
    internal void WriteCellProperties(BorderFormat style)
    {
        if (style != null)
        {
            {
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75951938)));
                {

                    // Adds no attribute when the style's lowercased name matches the constant
                    // WriteLineStyle skips.
                    this.WriteLineStyle(style.LineStyle);

                    // A width of 0 is written and only a negative width is omitted, so -1 can
                    // serve to leave it out.
                    if (style.LineWidth >= 0)
                    {
                        this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75953931)), (string.Concat((style.LineWidth.ToString(System.Globalization.CultureInfo.InvariantCulture)), StringResolver.Decode(-75575426))));
                    }

                    if (style.Visibility != 0)
                    {
                        this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951712)), (style.Visibility.ToString().ToLower()));
                    }

                    // The colour child is left out for black, so a black border carries no colour
                    // element.
                    if (style.Color.GetRedByte() != 0 || style.Color.GetGreenByte() != 0 || style.Color.GetBlueByte() != 0)
                    {
                        this.WriteFlagBits(style.Color);
                    }
                }
                this.CurrentWriter().WriteEndElement();
            }
        }
        else
        {
            this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75951938)));
            this.CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Writes a block-format element from the layout settings, or nothing when lp is null. Offset
    /// is written under the same width attribute name used for borders. Spacing and the layout name
    /// are written together only when spacing is positive.
    /// </summary>
    internal void WriteBlockFormat(TextLayoutSettings lp)
    {
        if (lp != null)
        {
            {
                this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75954937)));
                {
                    this.WriteLineStyle(lp.BorderStyle);

                    // Only positive values are written, so an offset of 0 or below leaves the
                    // width attribute out.
                    if (lp.Offset > 0)
                    {
                        this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75953931)), (string.Concat((lp.Offset.ToString()), StringResolver.Decode(-75575426))));
                    }

                    if (lp.Spacing > 0)
                    {
                        this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75954928)), (string.Concat((lp.Spacing.ToString()), StringResolver.Decode(-75575426))));
                        // Layout is written only alongside a positive spacing; with spacing 0 it
                        // is dropped even if set.
                        this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75954899), lp.Layout.ToString().ToLower());
                    }

                    // A non-zero TextStyle is written under the attribute name used for visibility
                    // elsewhere.
                    if (lp.TextStyle != 0)
                    {
                        this.CurrentWriter().WriteAttributeString(StringResolver.Decode(-75951712), lp.TextStyle.ToString().ToLower());
                    }

                    if (lp.BrushHolder.GetRedByte() != 0 || lp.BrushHolder.GetGreenByte() != 0 || lp.BrushHolder.GetBlueByte() != 0)
                    {
                        this.WriteFlagBits(lp.BrushHolder);
                    }
                }
                this.CurrentWriter().WriteEndElement();
            }
        }
    }

    /// <summary>
    /// Writes a colour element whose value is the three channel bytes as decimal text joined by one
    /// resolved separator. Bytes 255, 128 and 0 give "255", separator, "128", separator, "0". The
    /// channels are not zero-padded and no alpha is written.
    /// </summary>
    internal void WriteFlagBits(DeviceColor color)
    {
        this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75626721)));
        {
            this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75634055)), (color.GetRedByte().ToString() + StringResolver.Decode(-75670775) + color.GetGreenByte().ToString()
                 + StringResolver.Decode(-75670775) + color.GetBlueByte().ToString()));

        }
        this.CurrentWriter().WriteEndElement();
    }

    /// <summary>
    /// Writes the line-style attribute unless the lowercased member name equals one resolved
    /// constant. Otherwise the name is written with only its first letter lowercased, so a member
    /// named DashDot would become "dashDot".
    /// </summary>
    private void WriteLineStyle(LineStyle teffect)
    {
        if (teffect.ToString().ToLower() != StringResolver.Decode(-75606765))
        {
            string tmpString = teffect.ToString();
            tmpString = string.Concat(char.ToLower(tmpString[0]), tmpString.Substring(1));
            this.CurrentWriter().WriteAttributeString((StringResolver.Decode(-75953928)), tmpString);
        }
    }

    /// <summary>
    /// Writes a fill element for a non-null fill and picks its content from the fill's runtime
    /// type. A ValueHolder2 gives a solid colour, SessionLink goes to WriteTextDirection and
    /// EndpointPair to WriteTextAlignment. Any other Fill2 type, or a black ValueHolder2, leaves
    /// the fill element empty.
    /// </summary>
    internal void WriteBlockContent(Fill2 next)
    {
        ValueHolder2 tmpocc;
        if (next != null)
        {
            this.CurrentWriter().WriteStartElement((StringResolver.Decode(-75950979)));
            {
                if (next != null)
                {
                    // The type tests run in this order, so a fill matching more than one type is
                    // handled by the first test it passes.
                    if (next is ValueHolder2)
                    {
                        tmpocc = next as ValueHolder2;
                        if (tmpocc.GetValue().GetRedByte() != 0 || tmpocc.GetValue().GetGreenByte() != 0 || tmpocc.GetValue().GetBlueByte() != 0)
                        {
                            this.WriteFlagBits(tmpocc.GetValue());
                        }
                    }
                    else
                    {
                        if (next is SessionLink)
                        {
                            this.WriteTextDirection(next as SessionLink);
                        }
                        else
                        {
                            if (next is EndpointPair)
                            {
                                this.WriteTextAlignment(next as EndpointPair);
                            }
                        }
                    }
                }
            }
            this.CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Writes the First colour, then a child element whose mode attribute depends on Anchor, with
    /// the Second colour nested inside it. Anchor 0 and EdgeToCenter each map to a resolved
    /// constant. Any other value leaves the mode null, which XmlWriter writes as an empty
    /// attribute.
    /// </summary>
    internal void WriteTextAlignment(EndpointPair useBrush)
    {
        if (useBrush != null)
        {
            // Written through WriteFlagBits directly, so a black First colour is still written,
            // unlike the black check in WriteBlockContent.
            this.WriteFlagBits(useBrush.First);

            CurrentWriter().WriteStartElement((StringResolver.Decode(-75952600)));
            string mappingMode = null;
            Alignment2 gLMode = useBrush.Anchor;
            if (gLMode == 0)
            {
                mappingMode = StringResolver.Decode(-75952130);
            }
            else if (gLMode == Alignment2.EdgeToCenter)
            {
                mappingMode = StringResolver.Decode(-75952145);
            }

            CurrentWriter().WriteAttributeString((StringResolver.Decode(-75525295)), mappingMode);
            this.WriteFlagBits(useBrush.Second);
            CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Writes the primary colour, then a direction element whose mode attribute comes from the
    /// token, with the secondary colour nested inside it. The four directions each map to a
    /// resolved constant. Any other token leaves the mode null and writes it as an empty attribute.
    /// </summary>
    internal void WriteTextDirection(SessionLink usePen)
    {
        if (usePen != null)
        {
            usePen.GetPrimary();

            WriteFlagBits(usePen.GetPrimary());

            CurrentWriter().WriteStartElement((StringResolver.Decode(-75952609)));

            string gradientMappingStr = null;
            switch (usePen.GetToken())
            {
                case ContextToken.TopToBottom:
                    gradientMappingStr = (StringResolver.Decode(-75952603));
                    break;

                case ContextToken.RightToLeft:
                    gradientMappingStr = (StringResolver.Decode(-75952588));
                    break;

                case ContextToken.LeftToRight:
                    gradientMappingStr = (StringResolver.Decode(-75952191));
                    break;

                case ContextToken.BottomToTop:
                    gradientMappingStr = (StringResolver.Decode(-75952173));
                    break;
            }

            CurrentWriter().WriteAttributeString((StringResolver.Decode(-75525295)), gradientMappingStr);

            this.WriteFlagBits(usePen.GetSecondary());

            CurrentWriter().WriteEndElement();
        }
    }

    /// <summary>
    /// Adds up to three attributes to the open element and writes no element of its own. Rotation 0
    /// and Visibility 0 are left out and aliased false adds nothing.
    /// </summary>
    internal void WriteOrientation(Rotation edgeMode, Visibility blackMode, bool aliased)
    {
        if (edgeMode != 0)
        {
            // Starts from a default resolved value, which is kept for any non-zero Rotation other
            // than the three angles handled below.
            string edgeModeStr = (StringResolver.Decode(-75684773));

            switch (edgeMode)
            {
                case Rotation.RotateAngle180:
                    edgeModeStr = StringResolver.Decode(-75951767);
                    break;
                case Rotation.RotateAngle270:
                    edgeModeStr = StringResolver.Decode(-75951769);
                    break;
                case Rotation.RotateAngle90:
                    edgeModeStr = StringResolver.Decode(-75512177);
                    break;
            }
            CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951780)), edgeModeStr);
        }

        if (aliased)
        {
            CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951884)), (StringResolver.Decode(-75951999)));
        }

        if (blackMode != 0)
        {
            // Written as the member's lowercased name under the same attribute name used for
            // visibility in WriteCellProperties and WriteStyle.
            CurrentWriter().WriteAttributeString((StringResolver.Decode(-75951712)), blackMode.ToString().ToLower());
        }
    }

    /// <summary>
    /// Maps a DateFormat member to its output format string. Members not listed return the empty
    /// string. Several members share one resolved string: Default, Medium and MMMD_YYYY all use id
    /// -75952953, and Short and MDYYYY share -75952939. Long and MMMMD_YYYY share -75952924, and
    /// Full and EEEEMMMMDDYYYY share -75953013.
    /// </summary>
    internal string GetDateFormat(DateFormat a)
    {
        string output = string.Empty;

        switch (a)
        {
            default:
                break;

            case DateFormat.Default:
                output = (StringResolver.Decode(-75952953));
                break;

            case DateFormat.Short:
                output = (StringResolver.Decode(-75952939));
                break;

            case DateFormat.Medium:
                output = (StringResolver.Decode(-75952953));
                break;

            case DateFormat.Long:
                output = (StringResolver.Decode(-75952924));
                break;

            case DateFormat.Full:
                output = (StringResolver.Decode(-75953013));
                break;

            case DateFormat.DDMMMMYYYY:
                output = (StringResolver.Decode(-75953007));
                break;

            case DateFormat.DDMMMYY:
                output = StringResolver.Decode(-75952987);
                break;

            case DateFormat.EEEEDDMMMMYYYY:
                output = (StringResolver.Decode(-75952971));
                break;

            case DateFormat.EEEE_MMMMD_YYYY:
                output = (StringResolver.Decode(-75953069));
                break;

            case DateFormat.EEEEMMMMDDYYYY:
                output = (StringResolver.Decode(-75953013));
                break;

            case DateFormat.MDYY:
                output = (StringResolver.Decode(-75953032));
                break;

            case DateFormat.MDYYYY:
                output = StringResolver.Decode(-75952939);
                break;

            case DateFormat.MMDDYY:
                output = StringResolver.Decode(-75953035);
                break;

            case DateFormat.MMDDYYYY:
                output = StringResolver.Decode(-75953148);
                break;

            case DateFormat.MMMD_YYYY:
                output = StringResolver.Decode(-75952953);
                break;

            case DateFormat.MMMMD_YYYY:
                output = (StringResolver.Decode(-75952924));
                break;

            case DateFormat.MMMMDDYYYY:
                output = (StringResolver.Decode(-75953131));
                break;

            case DateFormat.MMMMYYYY:
                output = (StringResolver.Decode(-75953090));
                break;

            case DateFormat.YYMMDD:
                output = (StringResolver.Decode(-75952689));
                break;

            case DateFormat.YYYYMMDD:
                output = (StringResolver.Decode(-75952674));
                break;

            case DateFormat.DDMMYYYY:
                output = (StringResolver.Decode(-75954888));
                break;
        }

        return output;
    }

    /// <summary>
    /// Maps a TimeFormat member to its output format string. Members not listed return the empty
    /// string. Default, Medium and H_MM_SS_A all use the same resolved string, id -75955511.
    /// </summary>
    internal string GetTimeFormat(TimeFormat a)
    {
        string output = string.Empty;

        switch (a)
        {
            default:
                break;

            case TimeFormat.Default:
                output = StringResolver.Decode(-75955511);
                break;

            case TimeFormat.Short:
                output = (StringResolver.Decode(-75685763));
                break;

            case TimeFormat.Medium:
                output = (StringResolver.Decode(-75955511));
                break;

            case TimeFormat.Long:
                output = (StringResolver.Decode(-75685771));
                break;

            case TimeFormat.Full:
                output = (StringResolver.Decode(-75955483));
                break;

            case TimeFormat.H_MM_A:
                output = (StringResolver.Decode(-75955583));
                break;

            case TimeFormat.H_MM_SS:
                output = (StringResolver.Decode(-75955565));
                break;

            case TimeFormat.H_MM_SS_A:
                output = (StringResolver.Decode(-75955511));
                break;

            case TimeFormat.H_MM_SS_A_Z:
                output = (StringResolver.Decode(-75955539));
                break;

            case TimeFormat.HH_MM_SS:
                output = (StringResolver.Decode(-75955640));
                break;

            case TimeFormat.HH_MM_SS_A:
                output = StringResolver.Decode(-75955621);
                break;
        }

        return output;
    }

    internal string GetDateTimeFormat(DateFormat a, TimeFormat c)
    {
        // Joins the date and time strings with one resolved separator. An unmapped member adds an
        // empty string, but the separator is always present.
        return GetDateFormat(a) + StringResolver.Decode(-75665965) + GetTimeFormat(c);
    }

    /// <summary>
    /// Turns a date pattern name into an output format string in three steps: the name's length
    /// picks a group, one character at a fixed index picks a candidate, and an exact ordinal,
    /// case-sensitive comparison with that candidate decides. Null, an unknown length or a failed
    /// comparison all return the Default format. For a 10-character name with '-' at index 4, only
    /// one constant is compared; if equal, the result is GetDateFormat(YYYYMMDD), otherwise the
    /// Default format.
    /// </summary>
    internal string ResolveDateFormatName(string format)
    {
        string output = GetDateFormat(DateFormat.Default);

        if (format != null)
        {
            // Each group's index lies inside its length (index 4 for 12 characters, index 1 for
            // 8), so the character reads cannot go out of range.
            switch (format.Length)
            {
                // The seven lengths that branch on a character (12, 13, 11, 19, 25, 14 and 8) each
                // test a set index against a few characters. A character matching no case leaves
                // the Default format in place.
                case 12:
                    {
                        switch (format[4])
                        {
                            case ' ':
                                {
                                    if (format == (StringResolver.Decode(-75955607)))
                                    {
                                        output = GetDateFormat(DateFormat.MMMMD_YYYY);
                                    }
                                }
                                break;
                            case '.':
                                {
                                    if (format == (StringResolver.Decode(-75952800)))
                                    {
                                        output = GetDateFormat(DateFormat.Short);
                                    }
                                }
                                break;
                            case '{':
                                {
                                    if (format == (StringResolver.Decode(-75953586)))
                                    {
                                        output = GetDateFormat(DateFormat.MDYY);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                case 13:
                    {
                        switch (format[0])
                        {
                            case 'D':
                                {
                                    if (format == (StringResolver.Decode(-75955588)))
                                    {
                                        output = GetDateFormat(DateFormat.DDMMMMYYYY);
                                    }
                                }
                                break;
                            case 'M':
                                {
                                    if (format == (StringResolver.Decode(-75955712)))
                                    {
                                        output = GetDateFormat(DateFormat.MMMMDDYYYY);
                                    }
                                }
                                break;
                            case 'd':
                                {
                                    if (format == (StringResolver.Decode(-75952777)))
                                    {
                                        output = GetDateFormat(DateFormat.Medium);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                case 11:
                    {
                        switch (format[5])
                        {
                            case ',':
                                {
                                    if (format == (StringResolver.Decode(-75955692)))
                                    {
                                        output = GetDateFormat(DateFormat.MMMD_YYYY);
                                    }
                                }
                                break;
                            case 'f':
                                {
                                    if (format == (StringResolver.Decode(-75952855)))
                                    {
                                        output = GetDateFormat(DateFormat.Full);
                                    }
                                }
                                break;
                            case 'l':
                                {
                                    if (format == (StringResolver.Decode(-75952869)))
                                    {
                                        output = GetDateFormat(DateFormat.Long);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                // Both spellings under the space case give EEEEMMMMDDYYYY, as do both 25-character
                // spellings below, so four different names select that one format.
                case 19:
                    {
                        switch (format[5])
                        {
                            case ' ':
                                {
                                    if (format == (StringResolver.Decode(-75955654)))
                                    {
                                        output = GetDateFormat(DateFormat.EEEEMMMMDDYYYY);
                                    }
                                    else if (format == (StringResolver.Decode(-75955264)))
                                    {
                                        output = GetDateFormat(DateFormat.EEEEMMMMDDYYYY);
                                    }
                                }
                                break;
                            case ',':
                                {
                                    if (format == (StringResolver.Decode(-75955218)))
                                    {
                                        output = GetDateFormat(DateFormat.EEEE_MMMMD_YYYY);
                                    }
                                }
                                break;
                            case 'D':
                                {
                                    if (format == (StringResolver.Decode(-75952833)))
                                    {
                                        output = GetDateFormat(DateFormat.DDMMMMYYYY);
                                    }
                                }
                                break;
                            case 'M':
                                {
                                    if (format == (StringResolver.Decode(-75953213)))
                                    {
                                        output = GetDateFormat(DateFormat.MMMMDDYYYY);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                case 25:
                    {
                        switch (format[11])
                        {
                            case 'D':
                                {
                                    if (format == (StringResolver.Decode(-75953425)))
                                    {
                                        output = GetDateFormat(DateFormat.EEEEMMMMDDYYYY);
                                    }
                                }
                                break;
                            case 'M':
                                {
                                    if (format == (StringResolver.Decode(-75953490)))
                                    {
                                        output = GetDateFormat(DateFormat.EEEEMMMMDDYYYY);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                // The 14- and 8-character groups pick among the same three formats (MDYYYY,
                // MMDDYY, YYMMDD) with the same index characters, so each format accepts a long
                // and a short spelling.
                case 14:
                    {
                        switch (format[6])
                        {
                            case '/':
                                {
                                    if (format == (StringResolver.Decode(-75953571)))
                                    {
                                        output = GetDateFormat(DateFormat.MDYYYY);
                                    }
                                }
                                break;

                            case 'M':
                                {
                                    if (format == (StringResolver.Decode(-75953562)))
                                    {
                                        output = GetDateFormat(DateFormat.MMDDYY);
                                    }
                                }
                                break;

                            case 'Y':
                                {
                                    if (format == (StringResolver.Decode(-75953168)))
                                    {
                                        output = GetDateFormat(DateFormat.YYMMDD);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                case 8:
                    {
                        switch (format[1])
                        {
                            case '/':
                                {
                                    if (format == (StringResolver.Decode(-75955311)))
                                    {
                                        output = GetDateFormat(DateFormat.MDYYYY);
                                    }
                                }
                                break;

                            case 'M':
                                {
                                    if (format == (StringResolver.Decode(-75955296)))
                                    {
                                        output = GetDateFormat(DateFormat.MMDDYY);
                                    }
                                }
                                break;

                            case 'Y':
                                {
                                    if (format == (StringResolver.Decode(-75955277)))
                                    {
                                        output = GetDateFormat(DateFormat.YYMMDD);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                // The 16- and 10-character groups likewise pick among MMMMYYYY, YYYYMMDD, MMDDYYYY
                // and DDMMYYYY using the same four index characters.
                case 16:
                    {
                        switch (format[9])
                        {
                            case ',':
                                {
                                    if (format == (StringResolver.Decode(-75953175)))
                                    {
                                        output = GetDateFormat(DateFormat.MMMMYYYY);
                                    }
                                }
                                break;

                            case '-':
                                {
                                    if (format == (StringResolver.Decode(-75953275)))
                                    {
                                        output = GetDateFormat(DateFormat.YYYYMMDD);
                                    }
                                }
                                break;

                            case 'D':
                                {
                                    if (format == (StringResolver.Decode(-75953653)))
                                    {
                                        output = GetDateFormat(DateFormat.MMDDYYYY);
                                    }
                                }
                                break;

                            case 'M':
                                {
                                    if (format == (StringResolver.Decode(-75955390)))
                                    {
                                        output = GetDateFormat(DateFormat.DDMMYYYY);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                case 10:
                    {
                        switch (format[4])
                        {
                            case ',':
                                {
                                    if (format == (StringResolver.Decode(-75955334)))
                                    {
                                        output = GetDateFormat(DateFormat.MMMMYYYY);
                                    }
                                }
                                break;
                            case '-':
                                {
                                    if (format == (StringResolver.Decode(-75955445)))
                                    {
                                        output = GetDateFormat(DateFormat.YYYYMMDD);
                                    }
                                }
                                break;

                            case 'D':
                                {
                                    if (format == (StringResolver.Decode(-75955371)))
                                    {
                                        output = GetDateFormat(DateFormat.MMDDYYYY);
                                    }
                                }
                                break;

                            case 'M':
                                {
                                    if (format == (StringResolver.Decode(-75955432)))
                                    {
                                        output = GetDateFormat(DateFormat.DDMMYYYY);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                // The lengths handled from here on each have a single candidate, so a name is
                // compared directly without a character test.
                case 15:
                    {
                        if (format == (StringResolver.Decode(-75953467)))
                        {
                            output = GetDateFormat(DateFormat.DDMMMYY);
                        }
                    }
                    break;

                case 9:
                    {
                        if (format == (StringResolver.Decode(-75955212)))
                        {
                            output = GetDateFormat(DateFormat.DDMMMYY);
                        }
                    }
                    break;

                case 24:
                    {
                        if (format == (StringResolver.Decode(-75953521)))
                        {
                            output = GetDateFormat(DateFormat.EEEE_MMMMD_YYYY);
                        }
                    }
                    break;

                case 6:
                    {
                        if (format == (StringResolver.Decode(-75955324)))
                        {
                            output = GetDateFormat(DateFormat.MDYY);
                        }
                    }
                    break;

                case 17:
                    {
                        if (format == (StringResolver.Decode(-75953646)))
                        {
                            output = GetDateFormat(DateFormat.MMMD_YYYY);
                        }
                    }
                    break;

                case 18:
                    {
                        if (format == (StringResolver.Decode(-75953606)))
                        {
                            output = GetDateFormat(DateFormat.MMMMD_YYYY);
                        }
                    }
                    break;
            }
        }

        return output;
    }

    /// <summary>
    /// Works like ResolveDateFormatName for times. It picks a group by length, narrows by one
    /// character where a group has several candidates, then compares exactly. Null, an unknown
    /// length or no match returns the Default time format. A 7-character name gives H_MM_SS only
    /// when it equals its one constant.
    /// </summary>
    internal string ResolveTimeFormatName(string format)
    {
        string output = GetTimeFormat(TimeFormat.Default);

        if (format != null)
        {
            switch (format.Length)
            {
                // Lengths 12, 13 and 11 branch on one character, a fixed index inside each length.
                // The 12- and 13-character groups test index 4 and the 11-character group tests
                // index 5.
                case 12:
                    {
                        switch (format[4])
                        {
                            case '.':
                                {
                                    if (format == (StringResolver.Decode(-75953236)))
                                    {
                                        output = GetTimeFormat(TimeFormat.Short);
                                    }
                                }
                                break;
                            case '{':
                                {
                                    if (format == (StringResolver.Decode(-75953285)))
                                    {
                                        output = GetTimeFormat(TimeFormat.H_MM_A);
                                    }
                                }
                                break;
                        }
                    }
                    break;
                case 13:
                    {
                        switch (format[4])
                        {
                            case '.':
                                {
                                    if (format == (StringResolver.Decode(-75953229)))
                                    {
                                        output = GetTimeFormat(TimeFormat.Medium);
                                    }
                                }
                                break;
                            case '{':
                                {
                                    if (format == (StringResolver.Decode(-75953394)))
                                    {
                                        output = GetTimeFormat(TimeFormat.H_MM_SS);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                case 11:
                    {
                        switch (format[5])
                        {
                            case 'S':
                                {
                                    if (format == (StringResolver.Decode(-75955415)))
                                    {
                                        output = GetTimeFormat(TimeFormat.H_MM_SS_A_Z);
                                    }
                                }
                                break;
                            case 'f':
                                {
                                    if (format == (StringResolver.Decode(-75953337)))
                                    {
                                        output = GetTimeFormat(TimeFormat.Long);
                                    }
                                }
                                break;
                            case 'l':
                                {
                                    if (format == (StringResolver.Decode(-75953323)))
                                    {
                                        output = GetTimeFormat(TimeFormat.Full);
                                    }
                                }
                                break;
                        }
                    }
                    break;

                // The lengths from here on each have a single candidate. Pairs of lengths, 15 and
                // 9, 17 and 11, 14 and 8, and 16 and 10, give the same TimeFormat, so each of
                // those formats accepts two spellings.
                case 6:
                    {
                        if (format == (StringResolver.Decode(-75955393)))
                        {
                            output = GetTimeFormat(TimeFormat.H_MM_A);
                        }
                    }
                    break;

                case 7:
                    {
                        if (format == (StringResolver.Decode(-75956024)))
                        {
                            output = GetTimeFormat(TimeFormat.H_MM_SS);
                        }
                    }
                    break;

                case 15:
                    {
                        if (format == (StringResolver.Decode(-75953390)))
                        {
                            output = GetTimeFormat(TimeFormat.H_MM_SS_A);
                        }
                    }
                    break;

                case 9:
                    {
                        if (format == (StringResolver.Decode(-75956006)))
                        {
                            output = GetTimeFormat(TimeFormat.H_MM_SS_A);
                        }
                    }
                    break;

                case 17:
                    {
                        if (format == (StringResolver.Decode(-75953372)))
                        {
                            output = GetTimeFormat(TimeFormat.H_MM_SS_A_Z);
                        }
                    }
                    break;

                case 14:
                    {
                        if (format == (StringResolver.Decode(-75953972)))
                        {
                            output = GetTimeFormat(TimeFormat.HH_MM_SS);
                        }
                    }
                    break;

                case 8:
                    {
                        if (format == (StringResolver.Decode(-75955990)))
                        {
                            output = GetTimeFormat(TimeFormat.HH_MM_SS);
                        }
                    }
                    break;

                case 16:
                    {
                        if (format == (StringResolver.Decode(-75953967)))
                        {
                            output = GetTimeFormat(TimeFormat.HH_MM_SS_A);
                        }
                    }
                    break;

                case 10:
                    {
                        if (format == (StringResolver.Decode(-75955995)))
                        {
                            output = GetTimeFormat(TimeFormat.HH_MM_SS_A);
                        }
                    }
                    break;
            }
        }

        return output;
    }
}
