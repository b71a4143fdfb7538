/*
 * Rewrites a loaded document in place as it walks its pages under option flags. For each page it
 * first rewrites the content stream into a compact token form and records the resource names that
 * one operator uses. It then walks the page's resource dictionaries: it drops font entries whose
 * names were never recorded, subsets or truncates embedded font files, re-encodes images, and
 * compacts nested form streams and recurses into them. Compaction runs before the resource walk
 * for each page, so the recorded names are in place when fonts are filtered. Key lists kept on the
 * instance make each shared object be handled once per optimizer. Font files are rebuilt table by
 * table through CreateTableRecord and BinaryTableWriter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Collections.Concurrent;

/// <summary>
/// encapsulate code and logic that optimizes fonts, images and content streams in a pdf
/// </summary>
sealed class DocumentOptimizer
{
    /// <summary>
    /// holds the options of the pdf document to be optimized
    /// </summary>
    RenderOptions3 options;

    /// <summary>
    /// holds the pdf document to be optimized
    /// </summary>
    PdfDocument3 document;

    /// <summary>
    /// used to remember shared font resources that have been seen
    /// </summary>
    List<IKey> seenResources = new List<IKey>();

    /// <summary>
    /// used to remember image references that have been processed
    /// </summary>
    List<IKey> processedReferences = new List<IKey>();

    /// <summary>
    /// font table tags that are kept when only the essential tables are written
    /// </summary>
    List<string> essentialTables = new List<string>();

    /// <summary>
    /// used to remember form streams that have been compacted
    /// </summary>
    List<IKey> compactedStreams = new List<IKey>();

    /// <summary>
    /// used to remember form resources that have been processed
    /// </summary>
    List<IKey> processedForms = new List<IKey>();

    /// <summary>
    /// names of resources that are used by the content streams
    /// </summary>
    List<string> usedResourceNames = new List<string>();

    /// <summary>
    /// font streams indexed by the hash of their content
    /// </summary>
    Dictionary<string, PdfObject2> fontsByHash = new Dictionary<string, PdfObject2>();

    /// <summary>
    /// whether or not a page has been processed
    /// </summary>
    bool hasPages;

    /// <summary>
    /// creates a new optimizer object and processes the document
    /// </summary>
    /// <param name="pdfDocument">pdf document to optimize</param>
    internal DocumentOptimizer(PdfDocument3 pdfDocument)
    {
        // Options come from the document, and nearly every step reads them. The parameterless
        // constructor leaves them unset; SubsetFontBytes and the table writers it calls never read
        // them.
        options = pdfDocument.advw();

        // Thirteen decoded table tags. WriteTables keeps only tags in this list when essentialOnly
        // is true, and WriteEssentialTables tests the same thirteen values inline instead of
        // reading the list.
        essentialTables.Add(StringResolver.Decode(-75517118));
        essentialTables.Add(StringResolver.Decode(-75516976));
        essentialTables.Add(StringResolver.Decode(-75517034));
        essentialTables.Add(StringResolver.Decode(-75517011));
        essentialTables.Add(StringResolver.Decode(-75516934));
        essentialTables.Add(StringResolver.Decode(-75516987));
        essentialTables.Add(StringResolver.Decode(-75516943));
        essentialTables.Add(StringResolver.Decode(-75517044));
        essentialTables.Add(StringResolver.Decode(-75516945));
        essentialTables.Add(StringResolver.Decode(-75516978));
        essentialTables.Add(StringResolver.Decode(-75667581));
        essentialTables.Add(StringResolver.Decode(-75517029));
        essentialTables.Add(StringResolver.Decode(-75517095));

        // Optimization runs inside construction, so this constructor returns only after every page
        // has been processed.
        ProcessDocument(pdfDocument);
    }

    /// <summary>
    /// creates a new optimizer object
    /// </summary>
    internal DocumentOptimizer()
    {
        // Same thirteen tags as the other constructor. This one stores no document and no options,
        // so it suits SubsetFontBytes, whose path reads neither.
        essentialTables.Add(StringResolver.Decode(-75517118));
        essentialTables.Add(StringResolver.Decode(-75516976));
        essentialTables.Add(StringResolver.Decode(-75517034));
        essentialTables.Add(StringResolver.Decode(-75517011));
        essentialTables.Add(StringResolver.Decode(-75516934));
        essentialTables.Add(StringResolver.Decode(-75516987));
        essentialTables.Add(StringResolver.Decode(-75516943));
        essentialTables.Add(StringResolver.Decode(-75517044));
        essentialTables.Add(StringResolver.Decode(-75516945));
        essentialTables.Add(StringResolver.Decode(-75516978));
        essentialTables.Add(StringResolver.Decode(-75667581));
        essentialTables.Add(StringResolver.Decode(-75517029));
        essentialTables.Add(StringResolver.Decode(-75517095));
    }

    /// <summary>
    /// begins the process of collecting and optimizing the resources of a document
    /// </summary>
    /// <param name="pdfDocument">pdf document to optimize</param>
    internal void ProcessDocument(PdfDocument3 pdfDocument)
    {
        // Kept for OptimizeImage, which reads this document's recalc mode and isLoading flag when
        // it re-compresses images.
        document = pdfDocument;

        pdfDocument.apnz().mkc(false);

        // Set before any image is touched. OptimizeImage picks CompressionLevel2.Best while this
        // is true, and nothing in this class sets it back.
        pdfDocument.isLoading = true;
        // Pages are walked only when at least one flag is on. GetGridVisible gates image
        // re-encoding. GetHeadersVisible gates font work and name recording. GetIsCompact gates
        // content and form compaction and the dropping of unrecorded fonts.
        if (options.GetGridVisible() || options.GetHeadersVisible() || options.GetIsCompact())
        {
            foreach (DocumentCanvas element in pdfDocument.GetPages())
            {
                // Compaction comes first so that the names used by this page's content are
                // recorded before ProcessResources filters the page's fonts against them.
                if (options.GetIsCompact())
                    CompactElementContent(element);

                // Runs for every page whenever the outer flags allow, even with compaction off, so
                // fonts and images are still optimized without any content rewriting.
                ProcessResources(element);

                if (options.GetIsCompact())
                {
                    // Only PageElement instances have the starting streams of their node
                    // compacted; other canvases skip this step.
                    if (element is PageElement)
                    {
                        ProcessElementContents(element as PageElement);
                    }
                }
            }
        }

        // Runs after the page walk and independently of it, on the object returned by apoe().
        if (options.GetSmoothingEnabled())
        {
            ProcessAnnotation(pdfDocument.apoe());
        }
    }

    /// <summary>
    /// allows one to reset the manager so it can be re-used
    /// many different times across several documents
    /// </summary>
    internal void ClearCaches()
    {
        // Empties the font and image key lists so that shared fonts and images are handled again.
        // fontsByHash is emptied too; compactedStreams, processedForms and usedResourceNames keep
        // their contents.
        seenResources.Clear();
        processedReferences.Clear();
        fontsByHash.Clear();
    }

    /// <summary>
    /// compacts the content streams referenced by an element
    /// </summary>
    /// <param name="element">element whose content streams are compacted</param>
    private void ProcessElementContents(PageElement element)
    {
        element.GetObjectIds();

        ObjectArray2 startingStreams = null;
        // The node entry under this decoded key is resolved through WriteObject. A value that is
        // not an array leaves startingStreams null, and nothing is compacted.
        if (element.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
        {
            startingStreams =
                (element.GetDocument().WriteObject(element.GetDocumentNode()
                .GetValue(StringResolver.Decode(-75575491)))
                as ObjectArray2);

            element.GetHost();

            if (startingStreams != null)
            {
                for (int i = 0; i < startingStreams.GetCount(); i++)
                {
                    // Each entry is resolved to a dictionary. Entries that are not dictionaries
                    // give null, which CompactAppearanceStream ignores.
                    PropertyBag3 startStream = element.GetDocument().WriteObject(startingStreams[i]) as PropertyBag3;

                    CompactAppearanceStream(startStream);
                }
            }
        }
    }

    /// <summary>
    /// compacts the appearance stream held by a dictionary
    /// </summary>
    /// <param name="dictionary">dictionary that may hold an appearance stream</param>
    private void CompactAppearanceStream(PropertyBag3 dictionary)
    {
        PropertyBag3 appearance = null;

        // Does nothing unless compaction is on, the dictionary exists and it holds the decoded
        // key.
        if (options.GetIsCompact() && dictionary != null &&
            dictionary.ContainsKey2(StringResolver.Decode(-75574937)))
        {
            appearance = (GetResolvedDictionary(dictionary,
                new PdfName(StringResolver.Decode(-75574937)))) as PropertyBag3;

            if (appearance != null)
            {
                // The stream sits one level down, under a second decoded key in the resolved
                // dictionary, either inline or by reference. Its bytes are replaced only when the
                // rewrite is smaller.
                if (appearance.ContainsKey2(StringResolver.Decode(-75685673)))
                {
                    PdfStream2 fileObj = ((ResolveDictionary(appearance.GetValue(StringResolver.Decode(-75685673))) as PdfStream2));

                    if (fileObj != null)
                    {
                        CompactStream(fileObj, false);
                    }
                }
            }
        }
    }

    /// <summary>
    /// processes the resource dictionary of an element
    /// </summary>
    /// <param name="element">element whose resources are processed</param>
    private void ProcessResources(DocumentCanvas element)
    {
        ImageResourceCache resources = element.__nb507e7ba8e4e38eddee13c9a();
        // The cast requires the element's resource object to be a PropertyBag3.
        // ProcessResourceDictionary then recurses through fonts, images and forms with this
        // element as the owner.
        ProcessResourceDictionary((PropertyBag3)resources, element);
    }

    /// <summary>
    /// replaces the content of an element with a compacted content stream
    /// </summary>
    /// <param name="element">element whose content is compacted</param>
    private void CompactElementContent(DocumentCanvas element)
    {
        // Once any PdfPage4 is seen, hasPages stays true for the rest of this optimizer's life.
        // From then on both compaction routines also write a separator after the last operator.
        if (element is PdfPage4)
        {
            this.hasPages = true;
        }

        element.GetOrCreateContainer();

        //capture uncompressed content stream...
        //necessary to determine what fonts and content is on a specific page

        MemoryStream tempStream = new MemoryStream();
        element.GetPageList().akvu(tempStream);

        // CompactContentStream either returns tempStream unchanged, or closes it and returns a new
        // stream holding fewer bytes; that is why the variable is reassigned.
        tempStream = CompactContentStream(tempStream);

        // The compacted bytes go into a fresh stream object flagged new. It becomes the sole
        // content when the node holds an array, and its bytes are copied over when the node holds
        // a single stream.
        PdfStream2 formObj = new PdfStream2();
        formObj.SetBytes(tempStream.ToArray());
        formObj.SetNew(true);
        tempStream.Dispose();

        // The content entry takes one of two shapes handled below: an array of references, or one
        // stream object. Any other value leaves the page content unchanged.
        if (element.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75671123)))
        {
            ObjectArray2 contents = (element.GetDocumentNode().GetValue(StringResolver.Decode(-75671123))) as ObjectArray2;

            if (contents != null)
            {
                // Every old content part from GetOrCreateContainer gets its arpl flag set before
                // the array is emptied. Example: a page whose content is split over three streams
                // ends up with a single reference to one new stream.
                foreach (PdfObject2 key in element.GetOrCreateContainer())
                {
                    PropertyBag3 item = ResolveDictionary(key);

                    if (item != null)
                    {
                        item.arpl = true;
                    }
                }

                // The array object itself is kept and refilled, so whatever holds the array sees
                // the single new entry.
                contents.Clear();

                contents.Add(new ValueReference(formObj));
            }
            else
            {
                // Single stream: its content is cleared, the entry under the decoded key is
                // removed, and the compacted bytes replace the old ones in the same object.
                // References to that object therefore stay valid.
                PdfStream2 obj = (element.GetDocumentNode().GetValue(StringResolver.Decode(-75671123))) as PdfStream2;

                if (obj != null)
                {
                    obj.ClearContent();

                    obj.GetEntries().Remove(new PdfName(StringResolver.Decode(-75624396)));
                    obj.SetBytes(formObj.GetBytes());
                    obj.SetNew(true);
                }
            }
        }
    }

    /// <summary>
    /// rewrites a content stream in a compact form
    /// </summary>
    /// <param name="content">content stream to compact</param>
    /// <returns>the compacted content stream, or the original one when it is not smaller</returns>
    private System.IO.MemoryStream CompactContentStream(System.IO.MemoryStream content)
    {
        // Streams of zero or one byte come back untouched; only longer ones are parsed.
        if (content != null && content.Length > 0 && content.Length > 1)
        {
            ContentParser imageParser = new ContentParser(content.ToArray());

            // Parse yields one child per operator. Each child carries the operator name together
            // with either its operand strings or raw data.
            ChildList2 page = imageParser.Parse();

            NamedValue pageContent;
            PdfStream2 outDocument = new PdfStream2();

            int elementCount = page.GetChildren().Count;

            for (int j = 0; j < elementCount; j++)
            {
                pageContent = page.GetChildren()[j];

                if (pageContent.GetValues() != null)
                {
                    if (pageContent.GetValues().Length >= 1)
                    {
                        // When GetHeadersVisible is on, the first operand of the operator matched
                        // here is stored without leading slashes, once per name.
                        // SubsetFontResources later removes font entries whose names never reached
                        // this list. The list only grows across pages and forms.
                        if (options.GetHeadersVisible() && pageContent.GetName() == StringResolver.Decode(-75525749) && !usedResourceNames.Contains(pageContent.GetValues()[0].TrimStart(new char[] { '/' })))
                        {
                            usedResourceNames.Add(pageContent.GetValues()[0].TrimStart(new char[] { '/' }));
                        }

                        // For this operator the operands are re-joined. An operand containing the
                        // decoded marker is written with the following operand after one space,
                        // and both are consumed; any other operand is written alone. Each group
                        // ends with the decoded separator. Example: operands [m, b, c], where only
                        // m holds the marker, give "m b", separator, "c", separator.
                        if (pageContent.GetName() == StringResolver.Decode(-75526030))
                        {
                            StringBuilder longString = new StringBuilder();
                            for (int i = 0; i < pageContent.GetValues().Length; i++)
                            {
                                if (i + 1 < pageContent.GetValues().Length)
                                {
                                    if (pageContent.GetValues()[i].Contains(StringResolver.Decode(-75671065)) && pageContent.GetValues()[i + 1].Contains(StringResolver.Decode(-75671065)))
                                    {
                                        longString.Append(pageContent.GetValues()[i]);
                                        longString.Append(' ');
                                        longString.Append(pageContent.GetValues()[i + 1]);
                                        longString.Append(StringResolver.Decode(-75751888));
                                        i++;
                                    }
                                    else if (pageContent.GetValues()[i].Contains(StringResolver.Decode(-75671065)))
                                    {
                                        longString.Append(pageContent.GetValues()[i]);
                                        longString.Append(' ');
                                        longString.Append(pageContent.GetValues()[i + 1]);
                                        longString.Append(StringResolver.Decode(-75751888));
                                        i++;
                                    }
                                    else
                                    {
                                        longString.Append(pageContent.GetValues()[i]);
                                        longString.Append(StringResolver.Decode(-75751888));
                                    }

                                }
                                else
                                {
                                    longString.Append(pageContent.GetValues()[i]);
                                    longString.Append(StringResolver.Decode(-75751888));
                                }

                            }
                            string longString2 = longString.ToString();
                            // Encoding.Default is the system ANSI code page on .NET Framework, so
                            // characters outside that code page are replaced when the text is
                            // turned back into bytes.
                            byte[] b = Encoding.Default.GetBytes(longString2);
                            outDocument.AppendBytes(b);

                        }
                        else
                        {
                            // Each operand of any other operator is serialized through
                            // TextValue.acle(). Except for four decoded operator names, operands
                            // first pass through NormalizeOperand and are followed by the decoded
                            // separator. For those four, the operand bytes are written bare.
                            for (int k = 0; k < pageContent.GetValues().Length; k++)
                            {
                                string s = pageContent.GetValues()[k];

                                if (pageContent.GetName() != StringResolver.Decode(-75525342) && pageContent.GetName() != StringResolver.Decode(-75668445) && pageContent.GetName() != StringResolver.Decode(-75673161) && pageContent.GetName() != StringResolver.Decode(-75525317))
                                {
                                    s = NormalizeOperand(s);
                                }

                                TextValue temp = new TextValue(s);
                                outDocument.AppendBytes(temp.acle());
                                if (pageContent.GetName() != StringResolver.Decode(-75525342) && pageContent.GetName() != StringResolver.Decode(-75668445) && pageContent.GetName() != StringResolver.Decode(-75673161) && pageContent.GetName() != StringResolver.Decode(-75525317))
                                {
                                    outDocument.AppendString(StringResolver.Decode(-75665965));
                                }
                            }
                        }
                    }

                }
                else if (pageContent.GetValues() == null && pageContent.GetData() != null)
                {
                    // An operator with raw data instead of operands has that data copied as it
                    // is, followed by a separator, before the operator name
                    // is written.
                    byte[] b = pageContent.GetData();
                    outDocument.AppendBytes(b);
                    outDocument.AppendString(StringResolver.Decode(-75665965));
                }

                // The operator name always follows its operands.
                outDocument.AppendString(pageContent.GetName());
                // A separator follows every operator except the last; once hasPages is set, it
                // follows the last one too. Which decoded separator is used depends on the current
                // operator and, for two operators, on the name of the next one.
                if (j + 1 < elementCount || hasPages)
                {
                    if (pageContent.GetName() == StringResolver.Decode(-75526030))
                    {
                        outDocument.AppendString(StringResolver.Decode(-75673153));
                    }
                    else if (j + 1 < elementCount &&
                        (pageContent.GetName() == StringResolver.Decode(-75685414) || pageContent.GetName() == StringResolver.Decode(-75525814)) &&
                        page.GetChildren()[j + 1].GetName() == StringResolver.Decode(-75682949))
                    {
                        // When one of two operators is directly followed by a particular operator,
                        // the separator used after operands is written instead of the default.
                        outDocument.AppendString(StringResolver.Decode(-75665965));
                    }
                    else if (pageContent.GetName() == StringResolver.Decode(-75685438) || pageContent.GetName() == StringResolver.Decode(-75526069))
                    {
                        outDocument.AppendString(StringResolver.Decode(-75665965));
                    }
                    else
                    {
                        outDocument.AppendString(StringResolver.Decode(-75751888));
                    }
                }

            }

            //only use new byte array if less
            if (outDocument.GetBytes().Length < content.Length)
            {
                // Replacement happens only when the output is strictly smaller. A 1000-byte input
                // that compacts to 800 bytes is swapped; one that compacts to 1000 bytes keeps the
                // input stream and its position.
                content.Close();
                content = new MemoryStream();

                // The compacted bytes are copied in 4096-byte chunks from the start of
                // outDocument's stream. The new stream is left positioned at its end, which the
                // caller's ToArray ignores.
                byte[] buffer = new byte[4096];
                outDocument.GetStream().Position = 0;
                int ctr;
                while ((ctr = outDocument.GetStream().Read(buffer, 0, buffer.Length)) > 0)
                {
                    content.Write(buffer, 0, ctr);
                }
                // outDocument is emptied and its stream released once its bytes have been copied.
                outDocument.ClearContent();
                outDocument.GetStream().Dispose();
                outDocument.GetStream().Close();
                outDocument.SetStream(null);
            }
        }
        // Returns the input object when nothing was rewritten, so callers must not assume they get
        // a new stream.
        return content;
    }

    /// <summary>
    /// compacts a content stream
    /// </summary>
    /// <param name="stream">content stream to compact</param>
    /// <param name="forceReplace">whether or not to replace the content even when the result is not smaller</param>
    private void CompactStream(PdfStream2 stream, bool forceReplace)
    {
        // Null or empty streams are left alone, including their new flag.
        if (stream != null && stream.GetBytes().Length != 0)
        {
            // ApplyFilterChain runs before the length test and the parse, so both work on the
            // bytes it leaves in the stream.
            stream.ApplyFilterChain();

            if (stream.GetBytes().Length > 1)
            {
                // The same token rules as CompactContentStream follow and feed the same
                // usedResourceNames list. Names used inside forms and appearance streams therefore
                // also count when fonts are filtered later.
                ContentParser imageParser = new ContentParser(stream.GetStream().ToArray());

                ChildList2 page = imageParser.Parse();

                NamedValue pageContent;
                PdfStream2 outDocument = new PdfStream2();

                int elementCount = page.GetChildren().Count;

                for (int j = 0; j < elementCount; j++)
                {
                    pageContent = page.GetChildren()[j];

                    if (pageContent.GetValues() != null)
                    {
                        if (pageContent.GetValues().Length >= 1)
                        {
                            if (options.GetHeadersVisible() && pageContent.GetName() == StringResolver.Decode(-75525749) && !usedResourceNames.Contains(pageContent.GetValues()[0].TrimStart(new char[] { '/' })))
                            {
                                usedResourceNames.Add(pageContent.GetValues()[0].TrimStart(new char[] { '/' }));
                            }

                            // Same operand joining as CompactContentStream: an operand holding the
                            // marker is paired with the next operand.
                            if (pageContent.GetName() == StringResolver.Decode(-75526030))
                            {
                                StringBuilder longString = new StringBuilder();
                                for (int i = 0; i < pageContent.GetValues().Length; i++)
                                {
                                    if (i + 1 < pageContent.GetValues().Length)
                                    {
                                        if (pageContent.GetValues()[i].Contains(StringResolver.Decode(-75671065)) && pageContent.GetValues()[i + 1].Contains(StringResolver.Decode(-75671065)))
                                        {
                                            longString.Append(pageContent.GetValues()[i]);
                                            longString.Append(' ');
                                            longString.Append(pageContent.GetValues()[i + 1]);
                                            longString.Append(StringResolver.Decode(-75751888));
                                            i++;
                                        }
                                        else if (pageContent.GetValues()[i].Contains(StringResolver.Decode(-75671065)))
                                        {
                                            longString.Append(pageContent.GetValues()[i]);
                                            longString.Append(' ');
                                            longString.Append(pageContent.GetValues()[i + 1]);
                                            longString.Append(StringResolver.Decode(-75751888));
                                            i++;
                                        }
                                        else
                                        {
                                            longString.Append(pageContent.GetValues()[i]);
                                            longString.Append(StringResolver.Decode(-75751888));
                                        }

                                    }
                                    else
                                    {
                                        longString.Append(pageContent.GetValues()[i]);
                                        longString.Append(StringResolver.Decode(-75751888));
                                    }

                                }
                                string longString2 = longString.ToString();
                                byte[] b = Encoding.Default.GetBytes(longString2);
                                outDocument.AppendBytes(b);

                            }
                            else
                            {
                                for (int k = 0; k < pageContent.GetValues().Length; k++)
                                {
                                    string s = pageContent.GetValues()[k];

                                    if (pageContent.GetName() != StringResolver.Decode(-75525342) && pageContent.GetName() != StringResolver.Decode(-75668445) && pageContent.GetName() != StringResolver.Decode(-75673161) && pageContent.GetName() != StringResolver.Decode(-75525317))
                                    {
                                        s = NormalizeOperand(s);
                                    }

                                    TextValue temp = new TextValue(s);
                                    outDocument.AppendBytes(temp.acle());

                                    if (pageContent.GetName() != StringResolver.Decode(-75525342) && pageContent.GetName() != StringResolver.Decode(-75668445) && pageContent.GetName() != StringResolver.Decode(-75673161) && pageContent.GetName() != StringResolver.Decode(-75525317))
                                    {
                                        outDocument.AppendString(StringResolver.Decode(-75665965));
                                    }
                                }
                            }
                        }

                    }
                    else if (pageContent.GetValues() == null && pageContent.GetData() != null)
                    {
                        byte[] b = pageContent.GetData();
                        outDocument.AppendBytes(b);
                        outDocument.AppendString(StringResolver.Decode(-75665965));
                    }

                    outDocument.AppendString(pageContent.GetName());

                    // The separator choice matches CompactContentStream, including the hasPages
                    // rule for the last operator.
                    if (j + 1 < elementCount || hasPages)
                    {
                        if (pageContent.GetName() == StringResolver.Decode(-75526030))
                        {
                            outDocument.AppendString(StringResolver.Decode(-75673153));
                        }
                        else if (j + 1 < elementCount &&
                            (pageContent.GetName() == StringResolver.Decode(-75685414) || pageContent.GetName() == StringResolver.Decode(-75525814)) &&
                            page.GetChildren()[j + 1].GetName() == StringResolver.Decode(-75682949))
                        {
                            outDocument.AppendString(StringResolver.Decode(-75665965));
                        }
                        else if (pageContent.GetName() == StringResolver.Decode(-75685438) || pageContent.GetName() == StringResolver.Decode(-75526069))
                        {
                            outDocument.AppendString(StringResolver.Decode(-75665965));
                        }
                        else
                        {
                            outDocument.AppendString(StringResolver.Decode(-75751888));
                        }
                    }

                }

                //only use new byte array if less
                if (forceReplace || outDocument.GetBytes().Length < stream.GetBytes().Length)
                {
                    stream.ClearContent();
                    // The decoded entry is removed along with the old content, because the new
                    // bytes are stored exactly as produced here.
                    stream.GetEntries().Remove(new PdfName(StringResolver.Decode(-75624396)));

                    stream.SetBytes(outDocument.GetBytes());
                    outDocument.ClearContent();
                    outDocument.GetStream().Dispose();
                    outDocument.GetStream().Close();
                    outDocument.SetStream(null);
                }

                // The stream is flagged new whenever it was parsed, even when its bytes were kept.
                stream.SetNew(true);
            }
        }
    }

    /// <summary>
    /// converts some operands for backwards compatibility
    /// </summary>
    /// <param name="input">string of text that needs to be converted</param>
    /// <returns>string of text with some characters converted</returns>
    private string NormalizeOperand(string input)
    {
        // An operand exactly equal to the first decoded value is swapped for a second decoded
        // value. The containment test below then sees the swapped text.
        if (input == StringResolver.Decode(-75566794))
        {
            input = StringResolver.Decode(-75684773);
        }

        // An operand that holds the first decoded value, splits on '.' into exactly two parts, and
        // has a second part equal to a third decoded value is cut to its first part. An operand
        // with no dot, or with two or more dots, is returned as it is.
        if (input.Contains(StringResolver.Decode(-75566794)))
        {
            string[] list = input.Split(new char[] { '.' });
            if (list.Length == 2)
            {
                if (list[1] == StringResolver.Decode(-75510831))
                {
                    input = list[0];
                }
            }
        }
        return input;
    }

    /// <summary>
    /// marks the dictionary held under a key of an annotation and removes that key
    /// </summary>
    /// <param name="annotation">annotation to process</param>
    private void ProcessAnnotation(AnnotationObject annotation)
    {
        // If the annotation holds the decoded key, the dictionary under it, inline or behind a
        // reference, gets its arpl flag set. The key is then removed from the annotation whether
        // or not a dictionary was found.
        if (annotation.ContainsKey2(StringResolver.Decode(-75624401)))
        {
            PropertyBag3 stream = (annotation.GetValue(StringResolver.Decode(-75624401)) as PropertyBag3);
            if (stream == null)
            {
                stream = ((annotation.GetValue(StringResolver.Decode(-75624401)) as ValueReference).GetValue() as PropertyBag3);
            }

            if (stream != null)
            {
                stream.arpl = true;
            }

            annotation.Remove(new PdfName(StringResolver.Decode(-75624401)));
        }
    }

    /// <summary>
    /// processes the fonts, images and forms of a resource dictionary
    /// </summary>
    /// <param name="resourceDict">resource dictionary to process</param>
    /// <param name="element">element that owns the resources</param>
    private void ProcessResourceDictionary(PropertyBag3 resourceDict, DocumentCanvas element)
    {
        // Fonts are handled only with GetHeadersVisible on; this is the one caller of
        // SubsetFontResources.
        if (resourceDict.ContainsKey2(StringResolver.Decode(-75596960)) && options.GetHeadersVisible())
        {
            SubsetFontResources(resourceDict, element);
        }

        // Sub-resources hold images and forms; forms lead back here recursively through
        // ProcessSubResources.
        if (resourceDict.ContainsKey2(StringResolver.Decode(-75517593)))
        {
            ProcessSubResources(resourceDict, element);
        }

        // A nested dictionary under a third decoded key is processed with the same rules and
        // owner. A value that is neither a dictionary nor a reference to one is skipped.
        if (resourceDict.ContainsKey2(StringResolver.Decode(-75517609)))
        {
            PropertyBag3 stream = (GetResolvedDictionary(resourceDict, new PdfName(StringResolver.Decode(-75517609)))) as PropertyBag3;

            if (stream != null)
            {
                ProcessResourceDictionary(stream, element);
            }
        }
    }

    /// <summary>
    /// removes unused font resources and subsets the embedded font files of the others
    /// </summary>
    /// <param name="resourceDict">resource dictionary that holds the fonts</param>
    /// <param name="element">element that owns the resources</param>
    private void SubsetFontResources(PropertyBag3 resourceDict, DocumentCanvas element)
    {
        // Returns early when the font entry is neither a dictionary nor a reference to one.
        PropertyBag3 fonts = (GetResolvedDictionary(resourceDict, new PdfName(StringResolver.Decode(-75596960)))) as PropertyBag3;
        if (fonts == null)
        {
            return;
        }

        // work on a copy, since entries are removed while iterating.
        Dictionary<PdfName, PdfObject2> saveList = new Dictionary<PdfName, PdfObject2>();
        foreach (KeyValuePair<PdfName, PdfObject2> kvp in fonts.GetEntries())
        {
            saveList.Add(kvp.Key, kvp.Value);
        }

        foreach (KeyValuePair<PdfName, PdfObject2> o in saveList)
        {
            // With compaction on, font names that no content seen so far has used are removed from
            // the dictionary. With compaction off, every referenced font is kept and considered
            // for subsetting.
            if (options.GetIsCompact() && !usedResourceNames.Contains(o.Key.GetName()))
            {
                fonts.Remove(o.Key);
                continue;
            }

            // Fonts stored inline rather than by reference are kept as they are.
            ValueReference fontRef = o.Value as ValueReference;
            if (fontRef == null)
            {
                continue;
            }

            // A font shared by several pages or forms is handled once per optimizer; later owners
            // skip it until ClearCaches empties seenResources.
            if (seenResources.Contains(fontRef.GetKey()))
            {
                continue;
            }

            // The key is recorded before any lookup, so a font whose file cannot be found is not
            // retried either.
            seenResources.Add(fontRef.GetKey()); //store shared resource
            PropertyBag3 fontDict = fontRef.GetValue() as PropertyBag3;
            PdfStream2 obj = null;

            // Objects are resolved through the page root for PdfPage4 and through the owning
            // document for any other element.
            DocumentWriter2 resourceRef;
            if (element is PdfPage4)
                resourceRef = (element as PdfPage4).GetPageRoot();
            else
                resourceRef = (element as PageElement).GetDocument();

            resourceRef.WriteObject(fontDict.GetValue(StringResolver.Decode(-75528016)));
            string rev = string.Empty;
            // The subtype name selects the file lookup. For the first decoded subtype, the file
            // stream hangs off the font's own descriptor; for the second, it hangs off the
            // descriptor of the first element of its descendant array. Other subtypes leave obj
            // null and are skipped.
            if (fontDict.ContainsKey2(StringResolver.Decode(-75527467)))
            {
                PdfName txt = resourceRef.WriteObject(fontDict.GetValue(StringResolver.Decode(-75527467))) as PdfName;

                if (txt.GetName() == StringResolver.Decode(-75528598))
                {
                    rev = StringResolver.Decode(-75528598);
                    // Two levels of references: the descriptor under one decoded key, then the
                    // file stream under another. A missing link leaves obj null.
                    ValueReference child = fontDict.GetValue(StringResolver.Decode(-75518369)) as ValueReference;

                    if (child != null)
                    {
                        PropertyBag3 lastChildDoc = child.GetValue() as PropertyBag3;
                        if (lastChildDoc != null && lastChildDoc.ContainsKey2(StringResolver.Decode(-75518368)))
                        {
                            ValueReference lastChild = lastChildDoc.GetValue(StringResolver.Decode(-75518368)) as ValueReference;

                            if (lastChild != null)
                            {
                                obj = lastChild.GetValue() as PdfStream2;
                            }
                        }
                    }

                }
                else if (txt.GetName() == StringResolver.Decode(-75528626))
                {
                    rev = StringResolver.Decode(-75528626);

                    // The descendant array may be stored inline or behind a reference.
                    ObjectArray2 arr = fontDict.GetValue(StringResolver.Decode(-75518283)) as ObjectArray2;

                    if (arr == null)
                    {
                        //check for indirect ref
                        ValueReference objRef = fontDict.GetValue(StringResolver.Decode(-75518283)) as ValueReference;
                        if (objRef != null)
                        {
                            arr = objRef.GetValue() as ObjectArray2;
                        }
                    }

                    // Only the first descendant is inspected, and it may itself be inline or
                    // referenced.
                    PropertyBag3 rad = ((arr[0] is ValueReference) ? (arr[0] as ValueReference).GetValue() as PropertyBag3 : arr[0] as PropertyBag3);

                    if (rad != null)
                    {
                        ValueReference lastChild = rad.GetValue(StringResolver.Decode(-75518369)) as ValueReference;
                        if (lastChild != null)
                        {
                            PropertyBag3 lastChildDoc = lastChild.GetValue() as PropertyBag3;
                            if (lastChildDoc != null && lastChildDoc.ContainsKey2(StringResolver.Decode(-75518368)))
                            {
                                ValueReference fileRef = lastChildDoc.GetValue(StringResolver.Decode(-75518368)) as ValueReference;

                                // For this subtype the file is taken only when the owner is a
                                // PageElement.
                                if (fileRef != null && element is PageElement)
                                {
                                    obj = fileRef.GetValue() as PdfStream2;
                                }
                            }

                        }
                    }
                }
            }

            if (obj == null)
            {
                continue;
            }

            // Second subtype: the file is subset by SubsetFontFile, which is given the font's
            // reference so it can read the font dictionary's code map and rename the font.
            if (rev == StringResolver.Decode(-75528626))
            {
                if (!options.GetHeadersVisible())
                {
                    continue;
                }

                // The filter chain is applied first so that OpenTypeFontReader reads the bytes it
                // leaves; an empty result skips the font.
                obj.ApplyFilterChain();

                if (obj.GetBytes().Length == 0)
                {
                    continue;
                }

                OpenTypeFontReader reader = new OpenTypeFontReader(obj.GetBytes());
                SubsetFontFile(reader, obj, (fonts[o.Key] as ValueReference));
                continue;
            }

            // First subtype: handled only with headers visible. Its file is rewritten to the
            // essential tables when both of two decoded tables are present.
            if (rev != StringResolver.Decode(-75528598) || !options.GetHeadersVisible())
            {
                continue;
            }

            obj.ApplyFilterChain();

            OpenTypeFontReader raw = new OpenTypeFontReader(obj.GetBytes());
            if (raw.tableTags.Contains(StringResolver.Decode(-75516934)) && raw.tableTags.Contains(StringResolver.Decode(-75516945)))
            {
                MemoryStream result = WriteEssentialTables(raw) as MemoryStream;
                ReplaceStreamContent(result, obj);
                result.Dispose();
            }
            else
            {
                // Files lacking either table keep their bytes and are only flagged new.
                obj.SetNew(true);
            }
        }
    }

    /// <summary>
    /// optimizes the images, fonts and forms defined within a resource dictionary
    /// </summary>
    /// <param name="resourceDict">resource dictionary to process</param>
    /// <param name="element">element that owns the resources</param>
    private void ProcessSubResources(PropertyBag3 resourceDict, DocumentCanvas element)
    {
        // Entries are resolved one by one; entries that are not dictionaries, or that lack the
        // subtype key, are ignored.
        PropertyBag3 subsresources = (GetResolvedDictionary(resourceDict, new PdfName(StringResolver.Decode(-75517593)))) as PropertyBag3;
        if (subsresources != null)
        {
            // work on a copy, since entries are replaced while iterating.
            Dictionary<PdfName, PdfObject2> saveList = new Dictionary<PdfName, PdfObject2>();
            foreach (KeyValuePair<PdfName, PdfObject2> kvp in subsresources.GetEntries())
            {
                saveList.Add(kvp.Key, kvp.Value);
            }

            foreach (KeyValuePair<PdfName, PdfObject2> o in saveList)
            {
                PropertyBag3 subsresource = ResolveDictionary(o.Value);

                if (subsresource != null)
                {
                    if (subsresource.ContainsKey2(StringResolver.Decode(-75527467)))
                    {
                        PdfName item = (subsresource.GetValue(StringResolver.Decode(-75527467)) as PdfName);
                        // First decoded subtype: image re-encoding, then deduplication by content
                        // hash.
                        if (item.GetName() == StringResolver.Decode(-75517583))
                        {
                            bool im = false;
                            if (subsresource is PdfStream2)
                            {
                                // Streams with isReadOnly set are never re-encoded, but they still
                                // take part in deduplication.
                                im = (subsresource as PdfStream2).isReadOnly;
                            }
                            if (options.GetGridVisible() && !im)
                            {
                                // The IKey of the entry comes from the page root for PdfPage4 and
                                // from the document otherwise. OptimizeImage uses it both as the
                                // duplicate guard and to attach the replacement.
                                IKey resourceRef = (element is PdfPage4 ? (element as PdfPage4).GetPageRoot() : (element as PageElement).GetDocument()).GetReference(o.Value);
                                OptimizeImage(element, o.Key, resourceRef, subsresource, subsresources);
                            }

                            PdfStream2 ff = subsresource as PdfStream2;
                            if (ff != null)
                            {
                                string key = string.Empty;
                                // Streams with identical bytes share a hash. The first one seen is
                                // stored, and every later entry with the same bytes is repointed
                                // to that first object. Example: three entries with equal bytes
                                // end up as three references to one stream.
                                if (IsKnownFont(ff.GetStream(), out key))
                                {
                                    subsresource = fontsByHash[key] as PropertyBag3;
                                    if (subsresource != null)
                                    {
                                        // Remove then Add rewrites the entry under the same name
                                        // with a new reference to the first stream.
                                        subsresources.GetEntries().Remove(o.Key);
                                        subsresources.GetEntries().Add(o.Key, new ValueReference(subsresource));
                                    }
                                }
                                else if (key != string.Empty)
                                {
                                    // A hash not yet seen is stored with this stream as the target
                                    // that later duplicates point to.
                                    fontsByHash.Add(key, subsresource);
                                }
                            }
                        }
                        else if (item.GetName() == StringResolver.Decode(-75759573))
                        {
                            if (options.GetIsCompact())
                            {
                                // Referenced forms are compacted once per reference key. Inline
                                // ones, which have no key, are compacted every time they are met.
                                bool addme = true;
                                if (o.Value is ValueReference)
                                {
                                    IKey root = (o.Value as ValueReference).GetKey();
                                    if (root != null)
                                    {
                                        if (!compactedStreams.Contains(root))
                                        {
                                            compactedStreams.Add(root);
                                        }
                                        else
                                        {
                                            addme = false;
                                        }
                                    }
                                }
                                if (addme)
                                {
                                    PdfStream2 fileObj = (subsresource as PdfStream2);
                                    // CompactStream rewrites the stream in place. An object that
                                    // is not a stream gives null here, which CompactStream
                                    // ignores.
                                    CompactStream(fileObj, false);
                                }
                            }

                            // A separate key list guards the recursion. A referenced form already
                            // seen is not processed again, and because the key is added before
                            // recursing, a form that reaches itself through its resources does not
                            // loop.
                            bool zap = false;
                            if (o.Value is ValueReference)
                            {
                                IKey root = (o.Value as ValueReference).GetKey();
                                if (root != null)
                                {
                                    if (processedForms.Contains(root))
                                    {
                                        zap = true;
                                    }
                                    else
                                    {
                                        processedForms.Add(root);
                                    }
                                }
                            }
                            if (!zap)
                            {
                                // Recursion passes the same owning element, so images and fonts
                                // inside forms are resolved through the page's root or document.
                                ProcessResourceDictionary(subsresource, element);
                            }

                        }
                    }

                }
            }
        }
    }

    /// <summary>
    /// replaces an image with a smaller re-encoded copy
    /// </summary>
    /// <param name="element">element that owns the image</param>
    /// <param name="name">name of the image in the resource dictionary</param>
    /// <param name="reference">reference of the image</param>
    /// <param name="image">image dictionary</param>
    /// <param name="resources">resource dictionary that holds the image</param>
    private void OptimizeImage(DocumentCanvas element, PdfName name, IKey reference, PropertyBag3 image, PropertyBag3 resources)
    {
        // Each reference is handled once per optimizer; ClearCaches resets this list.
        if (!processedReferences.Contains(reference))//control duplicates
        {
            processedReferences.Add(reference);

            bool im = false;
            if (image is PdfStream2)
            {
                im = (image as PdfStream2).removeFilterOnSave;
            }
            // Streams with removeFilterOnSave set, and images that IsMaskedImage reports true for,
            // are left alone.
            if (!im && !IsMaskedImage(image))
            {
                FaxImageDecoder decoder = new FaxImageDecoder(image, new FontMetricsReader());

                // A null decoded image leaves the stream untouched.
                if (decoder.LoadDecodedImage() != null)
                {
                    FrameImage replacement = new FrameImage(decoder.LoadDecodedImage());

                    // The re-encoding quality comes from GetMaxCount, and Prepare builds the
                    // replacement stream that the size test below reads.
                    replacement.SetQuality(options.GetMaxCount());
                    replacement.Prepare();

                    if (replacement.GetOrCreatePropertyBag().GetBytes().Length < (image as PdfStream2).GetBytes().Length) //make sure we only replace if we are SMALLER
                    {
                        // When the image has an entry under this decoded key, the stream it points
                        // to, looked up again through the resource dictionary, is flagged arpl
                        // before the image is swapped.
                        if (image.ContainsKey2(StringResolver.Decode(-75601721)))
                        {
                            PropertyBag3 storageLevel0 = GetResolvedDictionary(resources, name) as PropertyBag3;
                            PdfStream2 storage = (GetResolvedDictionary(storageLevel0, new PdfName(StringResolver.Decode(-75601721))) as PdfStream2);
                            if (storage != null)
                            {
                                storage.arpl = true;
                            }
                        }

                        ValueReference replacementStream = new ValueReference(replacement.GetOrCreatePropertyBag());

                        // isTemplateMode is on only for the AttachElement call that puts the new
                        // stream under reference.ith.
                        element.isTemplateMode = true;
                        element.AttachElement(reference.ith, replacementStream);
                        element.isTemplateMode = false;
                    }
                    else if (decoder.LoadDecodedImage().RawFormat.Equals(System.Drawing.Imaging.ImageFormat.Png) && image.ContainsKey2(StringResolver.Decode(-75501114)))
                    {
                        bool limoff = false;
                        if (image.GetValue(StringResolver.Decode(-75501114)) is PdfName)
                        {
                            limoff = (image.GetValue(StringResolver.Decode(-75501114)) as PdfName).GetName() == StringResolver.Decode(-75501101)
                                &&
                                !image.ContainsKey2(StringResolver.Decode(-75573329))
                                ;
                        }

                        // The replacement must hold that same key with another decoded name, plus
                        // a third decoded key; only then are its bytes flate-encoded.
                        if (limoff &&
                            replacement.GetOrCreatePropertyBag().ContainsKey2(StringResolver.Decode(-75501114)) &&
                            StringResolver.Decode(-75601014) == ((replacement.GetOrCreatePropertyBag().GetValue(StringResolver.Decode(-75501114)) as PdfName)).GetName()
                            &&
                            replacement.GetOrCreatePropertyBag().ContainsKey2(StringResolver.Decode(-75600998))
                            )
                        {
                            // The compression level follows the document's recalc mode, raised to
                            // Best while the document is loading.
                            CompressionLevel2 compLevel = this.document.GetRecalcMode();

                            if (this.document.isLoading)
                            {
                                compLevel = CompressionLevel2.Best;
                            }

                            FlateCodec codec = new FlateCodec(compLevel);

                            byte[] result = codec.Encode(replacement.GetOrCreatePropertyBag().GetBytes());

                            // The swap happens only when the encoded bytes are smaller than the
                            // image stream's current bytes.
                            if (result.Length < (image as PdfStream2).GetBytes().Length)//make sure we only replace if we are SMALLER
                            {
                                if (image.ContainsKey2(StringResolver.Decode(-75601721)))
                                {
                                    PropertyBag3 storageLevel0 = GetResolvedDictionary(resources, name) as PropertyBag3;
                                    PdfStream2 storage = (GetResolvedDictionary(storageLevel0, new PdfName(StringResolver.Decode(-75601721))) as PdfStream2);
                                    if (storage != null)
                                    {
                                        storage.arpl = true;
                                    }
                                }

                                ValueReference replacementStream = new ValueReference(replacement.GetOrCreatePropertyBag());

                                element.isTemplateMode = true;
                                element.AttachElement(reference.ith, replacementStream);
                                element.isTemplateMode = false;
                            }

                            // The encoded buffer is zeroed and dropped whether or not the swap
                            // happened.
                            System.Array.Clear(result, 0, result.Length);
                            result = null;
                        }
                    }

                    // The FrameImage is disposed on every path that decoded an image.
                    replacement.Dispose();
                }
            }
        }
    }

    /// <summary>
    /// decides whether or not an image is masked
    /// </summary>
    /// <param name="image">dictionary that is tested</param>
    /// <returns>whether or not this image is masked</returns>
    private bool IsMaskedImage(PropertyBag3 image)
    {
        // Returns true only when the value under one decoded key is an AnnotationItem whose
        // IsHidden is true and the image also holds a second decoded key. A null image, and every
        // other combination, gives false.
        bool c = false;

        if (image != null)
        {
            if (image.ContainsKey2(StringResolver.Decode(-75573329)))
            {
                c = (image.GetValue(StringResolver.Decode(-75573329)) as AnnotationItem).IsHidden();
            }
        }

        // Example: IsHidden true without the second key gives false; IsHidden true with the key
        // gives true.
        if (c && !image.ContainsKey2(StringResolver.Decode(-75601721)))
        {
            return false;
        }

        return c;
    }

    /// <summary>
    /// writes the essential tables of a font
    /// </summary>
    /// <param name="reader">font to write</param>
    /// <returns>stream with the written font</returns>
    private System.IO.Stream WriteEssentialTables(OpenTypeFontReader reader)
    {
        string key = null;

        List<TableRecord> list = new List<TableRecord>();

        // Walks tables in reader order and keeps those whose tag is one of the same thirteen held
        // in essentialTables. Each kept table is read through GetTableBytesOrStream and skipped if
        // that returns null.
        foreach (string i in reader.tableTags)
        {
            key = i;

            if (key == StringResolver.Decode(-75517118) ||
                key == StringResolver.Decode(-75516976) ||
                key == StringResolver.Decode(-75517034) ||
                key == StringResolver.Decode(-75517011) ||
                key == StringResolver.Decode(-75516934) ||
                key == StringResolver.Decode(-75516987) ||
                key == StringResolver.Decode(-75516943) ||
                key == StringResolver.Decode(-75517044) ||
                key == StringResolver.Decode(-75516945) ||
                key == StringResolver.Decode(-75516978) ||
                key == StringResolver.Decode(-75667581) ||
                key == StringResolver.Decode(-75517029) ||
                key == StringResolver.Decode(-75517095)
                )
            {
                int index = reader.GetTableIndex(key);
                byte[] data = reader.GetTableBytesOrStream(index, true);

                if (data != null)
                {
                    // A table whose tag equals one particular decoded value is stored under the
                    // first of the thirteen tags instead.
                    list.Add(CreateTableRecord(key == StringResolver.Decode(-75594305) ? StringResolver.Decode(-75517118) : key, data));
                }
            }
        }

        // BinaryTableWriter lays the records out as a new font file. The result is rewound so
        // callers can store it from the start.
        BinaryTableWriter writer = new BinaryTableWriter();
        System.IO.MemoryStream testResult = writer.WriteEntries(list);
        testResult.Position = 0;
        return testResult;
    }

    /// <summary>
    /// subsets an embedded font file to the characters it uses
    /// </summary>
    /// <param name="fontReader">reader of the font file</param>
    /// <param name="fontStream">stream that holds the font file</param>
    /// <param name="fontRef">reference of the font dictionary</param>
    private void SubsetFontFile(OpenTypeFontReader fontReader, PdfStream2 fontStream, ValueReference fontRef)
    {
        OpenTypeFontReader reader = fontReader;
        int tableLength = 0;
        bool shortLoca = false;
        int maxCode = 0;
        bool essentialOnly = false;
        int missingCount = 0;
        bool skip = false;
        bool reachedEnd = false;
        bool subsetDone = false;
        bool handled = false;

        // Path one, full glyph subsetting. It is taken when the first table tag is one of three
        // decoded values, the font has more than 13 tables, and neither of two decoded tables is
        // present.
        if (reader.tableTags[0] == StringResolver.Decode(-75517100) || reader.tableTags[0] == StringResolver.Decode(-75517749) || reader.tableTags[0] == StringResolver.Decode(-75517731))
        {
            if (reader.tableTags.Count > 13 && !reader.tableTags.Contains(StringResolver.Decode(-75517153)) && !reader.tableTags.Contains(StringResolver.Decode(-75517184)))
            {
                BinaryReader binaryReader = null;
                // A seekable font stream is read in place; otherwise the reader works on a copy of
                // its bytes.
                if (fontStream.GetStream().CanSeek)
                {
                    binaryReader = new BinaryReader(fontStream.GetStream(), FontSubsetter2.SingleByteEncoding);
                }
                else
                {
                    binaryReader = new BinaryReader(new MemoryStream(fontStream.GetBytes()), FontSubsetter2.SingleByteEncoding);
                }

                FontSubsetter2 subsetter = new FontSubsetter2(binaryReader);
                subsetter.Load();

                // Subsetting proceeds only when the render state's aawm flag is off and its aawq
                // text lacks a decoded value. Otherwise only the highest used code is computed,
                // and essentialOnly is set for the table write below.
                if (!subsetter.GetRenderState().aawm && !subsetter.GetRenderState().aawq.Contains(StringResolver.Decode(-75598736)))
                {
                    subsetDone = true;
                    // The font dictionary's code-to-name map lists the codes this font uses.
                    EmbeddedFont2 font = new EmbeddedFont2(fontRef.GetValue(), fontRef.GetKey().ToString());
                    ConcurrentDictionary<char, char> usedChars = new ConcurrentDictionary<char, char>();
                    Dictionary<double, string> codeMap = font.GetCodeToNameMap();
                    Dictionary<int, Glyph> glyphs = new Dictionary<int, Glyph>();
                    // HasGlyphTables decides whether the subset is built from glyph ids or from
                    // used characters.
                    bool hasGlyphTables = subsetter.HasGlyphTables();

                    if (codeMap.Count > 0)
                    {
                        if (hasGlyphTables)
                        {
                            // Each code is looked up in the glyph tables. Glyphs are keyed by id,
                            // so when several codes map to one glyph, the last one wins. The glyph
                            // takes cell.Flags as its first value unless that is -1, in which case
                            // it takes the code itself.
                            foreach (KeyValuePair<double, string> entry in codeMap)
                            {
                                GlyphCell cell = subsetter.FindGlyph((int)entry.Key, true);
                                if (cell.GlyphId > -1)
                                {
                                    if (cell.Flags != -1)
                                    {
                                        glyphs[cell.GlyphId] = new Glyph(cell.Flags, cell.GlyphId, (float)cell.Cluster);
                                    }
                                    else
                                    {
                                        glyphs[cell.GlyphId] = new Glyph((int)entry.Key, cell.GlyphId, (float)cell.Cluster);
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Without glyph tables, the subset is driven by the first character of
                            // each mapped name, collected once each in usedChars.
                            foreach (KeyValuePair<double, string> entry in codeMap)
                            {
                                char ch = entry.Value.ToCharArray()[0];
                                usedChars[ch] = '\0';
                            }
                        }

                        byte[] subset = null;
                        if (hasGlyphTables)
                        {
                            // BuildSubset takes the glyph ids found above and BuildSubsetFromMap
                            // takes characters; either returns new font bytes.
                            subset = subsetter.BuildSubset(glyphs);
                        }
                        else
                        {
                            subset = subsetter.BuildSubsetFromMap(usedChars);
                        }

                        // droppedGlyphCount is carried into the truncation step, where it widens
                        // the kept length.
                        missingCount = subsetter.droppedGlyphCount;

                        if (fontRef.GetValue() is PropertyBag3)
                        {
                            // The font dictionary gets a fresh subset name before the bytes are
                            // rewritten.
                            RenameSubsetFont(fontRef.GetValue() as PropertyBag3, subsetter);
                        }

                        // From here on the reader points at the subset bytes, so the truncation
                        // and table writes below act on the subset rather than the file read from
                        // the stream.
                        reader = new OpenTypeFontReader(subset);
                    }
                    else
                    {
                        // An empty code map gives no glyphs to subset; the file is instead
                        // truncated after the highest code, keeping only essential tables.
                        essentialOnly = true;
                        maxCode = GetMaxCharCode(fontRef, subsetter, out missingCount);
                    }
                }
                else
                {
                    essentialOnly = true;
                    maxCode = GetMaxCharCode(fontRef, subsetter, out missingCount);
                }

                // On this path shortLoca comes from the subsetter; the fallback path reads it from
                // the head table instead.
                shortLoca = subsetter.shortLocaFormat;
                // The subsetter is released before any rewrite; later steps read only the reader
                // and the flags set here.
                subsetter.Release();
                handled = true;
            }
        }

        if (!handled)
        {
            // Fallback path. Because && binds tighter than ||, it runs when the first tag is one
            // of two decoded values, or when both of the two tables that block path one are
            // present.
            if (reader.tableTags[0] == StringResolver.Decode(-75517034) || reader.tableTags[0] == StringResolver.Decode(-75517118) || reader.tableTags.Contains(StringResolver.Decode(-75517153)) && reader.tableTags.Contains(StringResolver.Decode(-75517184)))
            {
                // Read up front because FindTableTruncation needs it to size each entry as 2 or 4
                // bytes.
                shortLoca = reader.GetHeadTable().apyv() == 0;

                BinaryReader binaryReader = null;
                if (fontStream.GetStream().CanSeek)
                {
                    binaryReader = new BinaryReader(fontStream.GetStream(), FontSubsetter2.SingleByteEncoding);
                }
                else
                {
                    binaryReader = new BinaryReader(new MemoryStream(fontStream.GetBytes()), FontSubsetter2.SingleByteEncoding);
                }

                FontSubsetter2 subsetter = new FontSubsetter2(binaryReader);
                subsetter.Load();
                maxCode = GetMaxCharCode(fontRef, subsetter, out missingCount);

                // With no used codes and no entry under the decoded key in the font dictionary,
                // the file is left as it is and only flagged new.
                if (maxCode == 0)
                {
                    PropertyBag3 fontDict = ResolveDictionary(fontRef);
                    if (fontDict != null && !fontDict.ContainsKey2(StringResolver.Decode(-75528085)))
                    {
                        skip = true;
                    }
                }
            }
            else
            {
                // Fonts matching neither path are never rewritten.
                skip = true;
            }
        }

        if (!skip)
        {
            // FindTableTruncation finds how many bytes to keep in one location table, and whether
            // that length is the whole table.
            FindTableTruncation(reader, shortLoca, maxCode, out tableLength, out reachedEnd);

            if (!reachedEnd && tableLength > 0)
            {
                if (missingCount != 0)
                {
                    // Each glyph the subsetter could not map widens the kept length by 2 bytes in
                    // the short format or 4 in the long one. Example: length 40 with 3 unmapped
                    // glyphs in short format becomes 46. If the table is shorter than that,
                    // nothing is rewritten.
                    tableLength += missingCount * (shortLoca ? 2 : 4);
                    int index = reader.GetTableIndex(StringResolver.Decode(-75516945));

                    if (reader.GetTableBytes(index).Length >= tableLength)
                    {
                        MemoryStream truncated = WriteTables(reader, essentialOnly, tableLength, shortLoca) as MemoryStream;
                        ReplaceStreamContent(truncated, fontStream);
                        truncated.Dispose();
                        return;
                    }

                    // The stream keeps its bytes but is still flagged new.
                    fontStream.SetNew(true);
                    return;
                }

                // With no unmapped glyphs, the font is rewritten with the truncated tables.
                MemoryStream result = WriteTables(reader, essentialOnly, tableLength, shortLoca) as MemoryStream;
                ReplaceStreamContent(result, fontStream);
                result.Dispose();
                return;
            }

            // When the match sits at the very end of the table but the file was subset, the subset
            // is still written, reduced to the essential tables. The & operator evaluates both
            // flags, which gives the same result here as &&.
            if (reachedEnd & subsetDone)
            {
                MemoryStream essential = WriteEssentialTables(reader) as MemoryStream;
                ReplaceStreamContent(essential, fontStream);
                essential.Dispose();
                return;
            }

            // Any other outcome keeps the stream's bytes and only flags the stream new; subset
            // bytes built above are not stored.
            fontStream.SetNew(true);
            return;
        }

        fontStream.SetNew(true);
    }

    /// <summary>
    /// determines the highest character code used with a font
    /// </summary>
    /// <param name="fontRef">reference of the font dictionary</param>
    /// <param name="subsetter">subsetter of the font file, may be null</param>
    /// <param name="missingCount">number of used characters that the font file does not map</param>
    /// <returns>the highest character code, or 0 when none is used</returns>
    private int GetMaxCharCode(ValueReference fontRef, FontSubsetter2 subsetter, out int missingCount)
    {
        missingCount = 0;
        EmbeddedFont2 font = null;

        // A null reference key gives the font a null name instead of the key's text.
        if (fontRef.GetKey() != null)
        {
            font = new EmbeddedFont2(fontRef.GetValue(), fontRef.GetKey().ToString());
        }
        else
        {
            font = new EmbeddedFont2(fontRef.GetValue(), (string)null);
        }

        if (font != null)
        {
            Dictionary<double, string> codeMap = font.GetCodeToNameMap();
            if (font.GetCodeToNameMap().Count > 0)
            {
                ConcurrentDictionary<char, char> usedChars = new ConcurrentDictionary<char, char>();
                double[] codes = new double[codeMap.Count];
                int index = 0;

                // Codes are gathered and sorted so the last one is the highest, which is returned
                // truncated to int. Example: codes 32, 65 and 120 give 120. The first character of
                // each name is also collected, once each, for the mapping test.
                foreach (KeyValuePair<double, string> entry in codeMap)
                {
                    codes[index++] = entry.Key;
                    char ch = entry.Value.ToCharArray()[0];
                    usedChars[ch] = '\0';
                }

                Array.Sort(codes);

                if (subsetter != null)
                {
                    // missingCount is the number of distinct collected characters that the
                    // subsetter could not map to a glyph; 5 characters with 3 mapped give 2. A
                    // null subsetter leaves it at 0.
                    Dictionary<int, int> mapped = subsetter.MapCharsToGlyphs(usedChars);
                    if (mapped.Count < usedChars.Count)
                    {
                        missingCount = usedChars.Count - mapped.Count;
                    }
                }

                return (int)codes[codes.Length - 1];
            }

            // An empty code map returns 0, which callers treat as no used codes.
            return 0;
        }

        return 0;
    }

    /// <summary>
    /// truncates a font file to the given characters
    /// </summary>
    /// <param name="fontData">font file</param>
    /// <param name="usedChars">characters that are used</param>
    /// <returns>the truncated font file, or the original one when it cannot be truncated</returns>
    internal byte[] SubsetFontBytes(System.IO.MemoryStream fontData, ConcurrentDictionary<char, char> usedChars)
    {
        // The highest character code in usedChars sets the cut-off; with 'A' (65) and 'z' (122) it
        // is 122. An empty set leaves 0, which makes FindTableTruncation fall back to searching
        // the table.
        int maxCode = 0;

        if (usedChars.Count > 0)
        {
            int index = 0;
            double[] codes = new double[usedChars.Count];
            foreach (KeyValuePair<char, char> entry in usedChars)
            {
                codes[index++] = entry.Key;
            }
            Array.Sort(codes);
            maxCode = (int)codes[codes.Length - 1];
        }

        OpenTypeFontReader reader = new OpenTypeFontReader(fontData.ToArray());
        int tableLength = 0;
        bool reachedEnd = false;
        bool essentialOnly = false;
        // The short format is read from the head table, as on the fallback path of SubsetFontFile.
        bool shortLoca = reader.GetHeadTable().apyv() == 0;

        FindTableTruncation(reader, shortLoca, maxCode, out tableLength, out reachedEnd);

        if (!reachedEnd && tableLength > 0)
        {
            // All tables are kept (essentialOnly is false); only the two location tables are cut.
            System.IO.MemoryStream result = WriteTables(reader, essentialOnly, tableLength, shortLoca) as System.IO.MemoryStream;
            byte[] bytes = result.ToArray();
            result.Dispose();
            return bytes;
        }

        // When no cut-off is found, or it reaches the table's end, a copy of the input bytes is
        // returned unchanged.
        return fontData.ToArray();
    }

    /// <summary>
    /// replaces the content of a stream object with uncompressed data
    /// </summary>
    /// <param name="content">new content</param>
    /// <param name="stream">stream object to update</param>
    private void ReplaceStreamContent(System.IO.MemoryStream content, PdfStream2 stream)
    {
        // The content is rewound so the stream object reads it from the start.
        content.Position = 0;
        stream.SetStream(content);

        // The entry under the decoded key is removed and re-added with content.Length, so it
        // matches the new byte count.
        stream.Remove(StringResolver.Decode(-75600133));

        stream.GetEntries().Add(new PdfName(StringResolver.Decode(-75600133)), new NumericValue(content.Length));
        stream.SetNew(true);
    }

    /// <summary>
    /// writes the tables of a font, truncating the glyph location tables
    /// </summary>
    /// <param name="reader">font to write</param>
    /// <param name="essentialOnly">whether or not only the essential tables are written</param>
    /// <param name="length">length of the truncated tables</param>
    /// <param name="doubleLength">whether or not the location table uses the short format</param>
    /// <returns>stream with the written font</returns>
    private System.IO.Stream WriteTables(OpenTypeFontReader reader, bool essentialOnly, int length, bool doubleLength)
    {
        string key = null;

        List<TableRecord> list = new List<TableRecord>();

        bool skipme = false;

        // Tables are written in the reader's tag order. With essentialOnly set, tags absent from
        // essentialTables are dropped, and tags the reader cannot index (-1) are skipped.
        foreach (string j in reader.tableTags)
        {
            key = j;

            skipme = false;
            if (essentialOnly)
            {
                if (!essentialTables.Contains(key))
                {
                    skipme = true;
                }
            }

            if (!skipme)
            {
                int objSize = reader.GetTableIndex(j);

                if (objSize > -1)
                {
                    // An empty table read falls back to GetTableBytesOrStream.
                    byte[] given = reader.GetTableBytes(objSize);
                    if (given.Length == 0)
                    {
                        given = reader.GetTableBytesOrStream(objSize, true);
                    }

                    // The table under one decoded tag is written under the first essential tag, as
                    // in WriteEssentialTables.
                    if (j == StringResolver.Decode(-75594305))
                    {
                        key = StringResolver.Decode(-75517118);
                    }

                    // The table that FindTableTruncation searched is cut to exactly length bytes;
                    // for example, length 46 keeps its first 46 bytes.
                    if (key == StringResolver.Decode(-75516945))
                    {
                        byte[] original = new byte[length];
                        System.Array.Copy(given, original, length);
                        list.Add(CreateTableRecord(key, original));
                    }
                    else if (key == StringResolver.Decode(-75517044))
                    {
                        // The other location table is cut relative to length: with doubleLength
                        // true it keeps length*2-4 bytes, otherwise length-4. Example: length 46
                        // keeps 88 or 42 bytes. If the table is shorter than that, it is written
                        // whole.
                        byte[] original = null;
                        if (doubleLength)
                        {
                            original = new byte[(length * 2) - 4];
                            if (original.Length <= given.Length)
                            {
                                System.Array.Copy(given, original, (length * 2) - 4);
                                list.Add(CreateTableRecord(key, original));
                            }
                            else
                            {
                                list.Add(CreateTableRecord(key, given));
                            }
                        }
                        else
                        {
                            original = new byte[length - 4];
                            if (original.Length <= given.Length)
                            {
                                System.Array.Copy(given, original, length - 4);
                                list.Add(CreateTableRecord(key, original));
                            }
                            else
                            {
                                list.Add(CreateTableRecord(key, given));
                            }
                        }
                    }
                    else
                    {
                        list.Add(CreateTableRecord(key, given));
                    }
                }
            }
        }

        // The records become one font stream. Unlike WriteEssentialTables, this result is not
        // rewound; ReplaceStreamContent does that.
        BinaryTableWriter writer = new BinaryTableWriter();
        return writer.WriteEntries(list);
    }

    /// <summary>
    /// gives a subset font and its descendant a new subset name
    /// </summary>
    /// <param name="fontDict">font dictionary</param>
    /// <param name="subsetter">subsetter that holds the font name</param>
    private void RenameSubsetFont(PropertyBag3 fontDict, FontSubsetter2 subsetter)
    {
        PdfName fontRefVar;

        if (fontDict.ContainsKey2(StringResolver.Decode(-75528016)))
        {
            PdfName family = fontDict[new PdfName(StringResolver.Decode(-75528016))] as PdfName;
            // Names that contain the decoded marker are left as they are.
            if (family != null && !family.GetName().Contains(StringResolver.Decode(-75684067)))
            {
                System.Text.StringBuilder n = new System.Text.StringBuilder();

                Random random = new Random();
                // The new name is six characters picked from indexes 0 to 25 of a decoded string,
                // then '+', then the subsetter's aawq text.
                for (int k = 0; k < 6; k++)
                {
                    int ord = random.Next(26);
                    n.Append(StringResolver.Decode(-75600378)[ord]);
                }

                n.Append('+');
                n.Append(subsetter.GetRenderState().aawq);
                fontRefVar = new PdfName(n.ToString());
                // The new name replaces the old one in the font dictionary.
                fontDict.GetEntries()[new PdfName(StringResolver.Decode(-75528016))] = fontRefVar;

                // The same name is copied to the first descendant, inline or referenced, when it
                // has the name key, and to that descendant's descriptor under another decoded key
                // when that key exists.
                if (fontDict.ContainsKey2(StringResolver.Decode(-75518283)))
                {
                    ObjectArray2 cogObj = (fontDict.GetValue(StringResolver.Decode(-75518283)) as ObjectArray2);
                    if (cogObj == null)
                    {
                        //check for indirect ref
                        ValueReference objRef = (fontDict.GetValue(StringResolver.Decode(-75518283)) as ValueReference);
                        if (objRef != null)
                        {
                            cogObj = objRef.GetValue() as ObjectArray2;
                        }
                    }

                    PropertyBag3 extStreamResource = ((cogObj[0] is ValueReference) ? (cogObj[0] as ValueReference).GetValue() as PropertyBag3 : cogObj[0] as PropertyBag3);
                    if (extStreamResource != null)
                    {
                        if (extStreamResource.ContainsKey2(StringResolver.Decode(-75528016)))
                        {
                            extStreamResource[new PdfName(StringResolver.Decode(-75528016))] = fontRefVar;
                        }

                        ValueReference objRef = (extStreamResource.GetValue(StringResolver.Decode(-75518369))
                            as ValueReference);
                        if (objRef != null)
                        {
                            PropertyBag3 objRef2 = (objRef.GetValue() as PropertyBag3);

                            if (objRef2 != null)
                            {
                                if (objRef2.ContainsKey2(StringResolver.Decode(-75597650)))
                                {
                                    objRef2[new PdfName(StringResolver.Decode(-75597650))] = fontRefVar;
                                }
                            }

                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// resolves the dictionary held under a key
    /// </summary>
    /// <param name="dictionary">dictionary that holds the key</param>
    /// <param name="entryName">pdfName of key to observe</param>
    /// <returns>the dictionary held under the key, or null</returns>
    private PdfObject2 GetResolvedDictionary(PropertyBag3 dictionary, PdfName entryName)
    {
        PropertyBag3 resourceDict = null;

        // The entry may hold a dictionary or a reference to one; either yields the dictionary, and
        // anything else yields null.
        if (dictionary[entryName] is PropertyBag3)
        {
            PropertyBag3 tempResourceDict = (dictionary[entryName] as PropertyBag3);
            resourceDict = tempResourceDict;
        }

        if (dictionary[entryName] is ValueReference)
        {
            PropertyBag3 tempResourceDict = ((dictionary[entryName] as ValueReference).GetValue() as PropertyBag3);
            resourceDict = tempResourceDict;
        }

        return resourceDict;
    }

    /// <summary>
    /// dereferences a pdf object that may be a dictionary
    /// </summary>
    /// <param name="obj">object that may be a dictionary or a reference to one</param>
    /// <returns>the dictionary, or null</returns>
    private PropertyBag3 ResolveDictionary(PdfObject2 obj)
    {
        PropertyBag3 resourceDict = null;

        // A null obj fails both type tests and returns null.
        if (obj is PropertyBag3)
        {
            PropertyBag3 tempResourceDict = (obj as PropertyBag3);
            resourceDict = tempResourceDict;
        }

        if (obj is ValueReference)
        {
            PropertyBag3 tempResourceDict = ((obj as ValueReference).GetValue() as PropertyBag3);
            resourceDict = tempResourceDict;
        }

        return resourceDict;
    }

    /// <summary>
    /// computes the checksum of a font table
    /// </summary>
    /// <param name="data">table data</param>
    /// <returns>checksum of the table</returns>
    private int ComputeChecksum(byte[] data)
    {
        if (data == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75594315));

        int offset = 0, byte0 = 0, byte1 = 0, byte2 = 0, byte3 = 0;
        // Adds bytes column by column over whole 4-byte groups, then shifts each column sum into
        // place. Trailing bytes past the last full group are ignored, and empty data gives 0.
        // Example: bytes 1 to 8 give column sums 6, 8, 10 and 12, and 12 + 10*256 + 8*65536 +
        // 6*16777216 = 101190156.
        for (int i = 0, j = data.Length / 4; i < j; ++i)
        {
            byte0 += data[offset++] & 0xff;
            byte1 += data[offset++] & 0xff;
            byte2 += data[offset++] & 0xff;
            byte3 += data[offset++] & 0xff;
        }

        return byte3 + (byte2 << 8) + (byte1 << 16) + (byte0 << 24);
    }

    /// <summary>
    /// creates the record of a font table
    /// </summary>
    /// <param name="tag">tag of the table</param>
    /// <param name="data">table data</param>
    /// <returns>record of the table</returns>
    private TableRecord CreateTableRecord(string tag, byte[] data)
    {
        // Stores the tag, the data, the checksum from ComputeChecksum and the data length in the
        // record.
        TableRecord e = new TableRecord();
        e.abkp = tag;
        e.abkt = data;
        e.abkq = ComputeChecksum(e.abkt);
        e.abks = e.abkt.Length;
        return e;
    }

    /// <summary>
    /// finds the length up to which the glyph tables of a font can be truncated
    /// </summary>
    /// <param name="reader">font to inspect</param>
    /// <param name="shortFormat">whether or not the location table uses the short format</param>
    /// <param name="maxCode">highest glyph that must be kept</param>
    /// <param name="length">length up to which the tables can be truncated</param>
    /// <param name="reachedEnd">whether or not the length reaches the end of the table</param>
    private void FindTableTruncation(OpenTypeFontReader reader, bool shortFormat, int maxCode, out int length, out bool reachedEnd)
    {
        string key = null;
        int objSize2;
        int arrayLength = 0;
        byte[] seg;

        reachedEnd = false;
        bool foundMatch = false;
        length = 0;

        // Tags are scanned in the reader's order. The first decoded table only sets arrayLength,
        // so it must come before the searched table, or the search target is 0.
        foreach (string j in reader.tableTags)
        {
            key = j;

            if (key == StringResolver.Decode(-75516934) || key == StringResolver.Decode(-75516945))
            {
                objSize2 = reader.GetTableIndex(key);
                seg = reader.GetTableBytes(objSize2);

                if (key == StringResolver.Decode(-75516934))
                {
                    arrayLength = seg.Length;
                    continue;
                }

                byte[] byteBuff;
                if (shortFormat)
                {
                    // The target is arrayLength, halved in the short format, as a big-endian int.
                    // BitConverter gives little-endian bytes on little-endian hosts, and
                    // Array.Reverse flips them. Example: arrayLength 1000 in short format gives
                    // 500, bytes 00 00 01 F4.
                    byteBuff = System.BitConverter.GetBytes(arrayLength / 2);
                }
                else
                {
                    byteBuff = System.BitConverter.GetBytes(arrayLength);
                }
                Array.Reverse(byteBuff);//fix endian

                bool skipMe = false;
                if (maxCode != 0)
                {
                    // Fast path when the highest code is known: the entry at index maxCode+1 is
                    // checked. Example: maxCode 120 in short format gives shift 244, so bytes 242
                    // and 243 are compared with the low two target bytes, and a match sets length
                    // to 244.
                    int shift = (maxCode + 2) * (shortFormat ? 2 : 4);
                    // Only the low two target bytes are compared on this path, in both formats.
                    if (shift <= seg.Length && byteBuff[2] == seg[shift - 2] && byteBuff[3] == seg[shift - 1])
                    {
                        if (shift == seg.Length && !reachedEnd)
                        {
                            reachedEnd = true;
                        }
                        length = shift;
                        foundMatch = true;
                        break;
                    }
                    else
                    {
                        skipMe = true;
                    }

                }
                else
                {
                    skipMe = true;
                }

                if (skipMe)
                { //loop it and try to find the size
                    // Otherwise the table is searched from the start for the first place the
                    // target appears, at any byte offset, and length ends just past it. In short
                    // format a match at offset 2 gives length 4; a length of 4, or of the whole
                    // table, sets reachedEnd.
                    for (int q = 0; q < seg.Length; q++)
                    {
                        if (shortFormat)
                        {
                            if (q + 1 < seg.Length && seg[q] == byteBuff[2] && seg[q + 1] == byteBuff[3])
                            {
                                length = q + 2;
                                if (length == seg.Length && !reachedEnd)
                                {
                                    reachedEnd = true;
                                }
                                else
                                {
                                    if (length - 4 == 0 && !reachedEnd)//just empty stream
                                    {
                                        reachedEnd = true;
                                    }

                                }
                                foundMatch = true;
                                break;
                            }
                        }
                        else
                        {
                            // The long format needs all four target bytes to match; length is then
                            // q+4.
                            if (q + 3 < seg.Length && seg[q] == byteBuff[0] && seg[q + 1] == byteBuff[1] && seg[q + 2] == byteBuff[2] && seg[q + 3] == byteBuff[3])
                            {
                                length = q + 4;
                                if (length == seg.Length && !reachedEnd)
                                {
                                    reachedEnd = true;
                                }
                                foundMatch = true;
                                break;
                            }
                        }
                    }
                }

                // The first match ends the scan. Without one, length stays 0, which callers read
                // as nothing to truncate.
                if (foundMatch)
                {
                    return;
                }
            }
        }
    }

    /// <summary>
    /// checks whether or not a font stream with the same content has been seen
    /// </summary>
    /// <param name="stream">font stream</param>
    /// <param name="hash">hash of the font stream</param>
    /// <returns>whether or not the font stream has been seen</returns>
    private bool IsKnownFont(System.IO.MemoryStream stream, out string hash)
    {
        hash = string.Empty;
        // The whole stream is read from position 0 and the position is put back to 0, so the
        // stream can be read again after hashing. The hash is returned even when no match exists,
        // so the caller can store it.
        stream.Position = 0;
        byte[] buffer = new byte[(int)stream.Length];
        stream.Read(buffer, 0, buffer.Length);
        stream.Position = 0;

        hash = ComputeHash(buffer);
        return fontsByHash.ContainsKey(hash);
    }

    /// <summary>
    /// computes the hash of some data
    /// </summary>
    /// <param name="data">data to hash</param>
    /// <returns>hexadecimal hash of the data</returns>
    private string ComputeHash(byte[] data)
    {
        byte[] hashValue = new byte[32];
        ArchiveProvider provider = new ArchiveProvider();

        // The algorithm is chosen by decoded name through qji. Its output is copied into a 32-byte
        // buffer, and each byte is formatted with a decoded format string, with the results joined
        // in order.
        ByteSink algo = provider.qji(StringResolver.Decode(-75594432));

        algo.WriteBytes(data, 0, data.Length);
        algo.WriteFrom(hashValue, 0);
        StringBuilder output = new StringBuilder();

        for (int p = 0; p < hashValue.Length; p++)
        {
            output.Append(hashValue[p].ToString(StringResolver.Decode(-75757944)));
        }

        hashValue = null;
        return output.ToString();
    }
}
