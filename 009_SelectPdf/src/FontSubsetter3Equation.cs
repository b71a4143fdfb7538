/*
 * Rewrites a PdfDocument3 in place through a fixed series of passes over the catalog, the form
 * fields and their appearance streams, each page's content and resources, the metadata and the
 * trailer. ParsePageContents parses every page's content once into ChildList2 operator lists and
 * records in usedFontKeys which font names text uses without embedded data. RewritePages then
 * replays those lists through RewritePageContent, which regenerates the content bytes item by
 * item, folds stored alpha values into colour operands and re-encodes text for fonts that
 * ReplaceFont substituted. Font maps, the current colour parser and alpha values live in instance
 * fields shared between these passes, so the call order in ProcessDocument matters. Helpers follow
 * reference chains to a wanted type, rewrite form streams recursively, turn four-component colour
 * values into three with (1 − c)(1 − k), and build bit sets of glyph codes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Text;
using System.Xml;

internal sealed partial class FontSubsetter3
{
    #region Fields

    /// <summary>
    /// Starts true. GetStandardFont sets it to false when a family name cannot be parsed as a
    /// Standard14Font, and ReplaceFont then skips the standard-font substitution for any base name
    /// that differs from its mapped family, sending that font to the name-based substitution
    /// instead.
    /// </summary>
    private bool standardFontResolved = true;
    private List<string> processedKeys = new List<string>();
    /// <summary>
    /// Parser picked by the most recent colour-space operator in RewritePageContent; later
    /// colour-setting operators that arrive while transparentState is set use it to turn their
    /// operands into a Color. ResetState does not clear it, so a choice made on one page is still
    /// in place at the start of the next.
    /// </summary>
    private ColorParser colorParser;
    /// <summary>
    /// One parsed operator list per page, appended by ParsePageContents in page order and read back
    /// by RewritePageContent through pageIndex, so both passes must enumerate document.GetPages()
    /// in the same order and each page must add exactly one list.
    /// </summary>
    private List<ChildList2> contentLists = new List<ChildList2>();
    /// <summary>
    /// Set when a colour-space operator selects certain families in RewritePageContent, and reset
    /// to an empty string by ResetState after every page.
    /// </summary>
    private string colorSpaceName;
    private string alternateColorSpaceName;
    /// <summary>
    /// strokeAlpha and fillAlpha hold the two numeric values read from the last state dictionary
    /// that set transparentState; hasStrokeAlpha and hasFillAlpha tell the colour conversions
    /// whether to pass the stored value to ApplyAlpha or the sentinel -1, which means no scaling.
    /// </summary>
    private float strokeAlpha;
    private float fillAlpha;
    private bool hasStrokeAlpha;
    private bool hasFillAlpha;
    private Dictionary<string, ValueReference> references;
    /// <summary>
    /// Font resource names that CollectFontKeys found selected by text on some page and judged to
    /// have no embedded file entries and no code maps; ReplaceFont only records originals and
    /// replacements for names in this list. Created on first use by GetUsedFontKeys and set back to
    /// null when ProcessDocument finishes.
    /// </summary>
    private List<string> usedFontKeys;
    /// <summary>
    /// Maps a font resource name to the PdfFont2 that took its place. RewritePageContent reads it
    /// to decide whether text shown with the current font must be re-encoded, and stores the entry
    /// back into the page resources under the same name when it does.
    /// </summary>
    private Dictionary<string, PdfFont2> replacementFonts;
    /// <summary>
    /// Keeps the font dictionary that ReplaceFont removed from a font map under the same name, so
    /// RewritePageContent can still build an EmbeddedFont2 from it and decode the existing text
    /// operands before encoding them for the replacement.
    /// </summary>
    private Dictionary<string, PropertyBag3> originalFonts;
    /// <summary>
    /// True while the page being handled is a PdfPage4. It suppresses annotation handling in
    /// ProcessPageAnnotations and makes RewritePageContent write a separator after the final item
    /// as well; RewritePageContent clears it through ResetState at the end of each page.
    /// </summary>
    private bool isPdfPage;

    #endregion

    #region Constructor

    /// <summary>
    /// All state comes from the field initialisers or is created on first use by the three getters
    /// below.
    /// </summary>
    public FontSubsetter3()
    {
    }

    #endregion

    /// <summary>
    /// Method for temporary lists initialization to make sure they are created once
    /// </summary>
    /// <returns>List of used font names</returns>
    private List<string> GetUsedFontKeys()
    {
        // The methods in this class read these collections through the getters because
        // ProcessDocument sets the fields back to null at the end of a run, so a direct field
        // access in a later run could meet null instead of an empty collection.
        if (this.usedFontKeys == null)
            this.usedFontKeys = new List<string>();
        return this.usedFontKeys;
    }

    /// <summary>
    /// Method for temporary lists initialization to make sure they are created once
    /// </summary>
    /// <returns>Dictionary with new names and font names</returns>
    private Dictionary<string, PdfFont2> GetReplacementFonts()
    {
        if (this.replacementFonts == null)
            this.replacementFonts = new Dictionary<string, PdfFont2>();
        return this.replacementFonts;
    }

    /// <summary>
    /// Method for temporary lists initialization to make sure they are created once
    /// </summary>
    /// <returns>Dictionary with new names and used fonts pieces</returns>
    private Dictionary<string, PropertyBag3> GetOriginalFonts()
    {
        if (this.originalFonts == null)
            this.originalFonts = new Dictionary<string, PropertyBag3>();
        return this.originalFonts;
    }

    /// <summary>
    /// The order of the passes carries dependencies: ParsePageContents must fill contentLists and
    /// usedFontKeys before RewritePages runs, because ReplaceFont, reached from RewritePages
    /// through ProcessFieldsFonts, only records a replacement for names already in usedFontKeys,
    /// and RewritePageContent needs both the parsed lists and those replacements. Form fonts
    /// handled by ProcessAcroForm run while usedFontKeys is still empty, so none of them are
    /// registered for re-encoding. SetupXmpMetadata runs before ApplyPdfA1bSettings so the
    /// conformance value is set last. The same instance is modified and returned.
    /// </summary>
    internal PdfDocument3 ProcessDocument(PdfDocument3 document)
    {
        // SetAutoCompress is called on the PdfDocument2 type rather than on the document argument,
        // so this setting is not tied to the document being converted.
        PdfDocument2.SetAutoCompress(false);

        document.GetSaveOptions().SetCrossRefKind(CrossRefKind.CrossReferenceTable);
        document.GetSaveOptions().SetObjectStreams(false);

        this.CleanCatalog(document);
        this.ProcessAcroForm(document);
        this.contentLists.Clear();
        this.ParsePageContents(document);
        this.RewritePages(document);
        this.ProcessPageObjects(document);
        this.SetupXmpMetadata(document);
        this.ApplyPdfA1bSettings(document);

        // The lazily created collections are dropped so the next run on this instance starts with
        // empty font maps; the getters create fresh ones on first use.
        this.usedFontKeys = null;
        this.replacementFonts = null;
        this.originalFonts = null;

        return document;
    }

    /// <summary>
    /// Walks a chain of ValueReference objects recursively until the value is no longer a reference
    /// and returns it as an ObjectArray2, or null when the final object has another type; a direct
    /// object is cast the same way. Example: a reference to a reference to an array returns the
    /// array after one recursive call, while a reference to a dictionary returns null.
    /// </summary>
    internal ObjectArray2 ResolveArray(PdfObject2 obj)
    {
        if (obj is ValueReference reference)
        {
            if (reference.GetValue() is ValueReference)
                return this.ResolveArray(reference.GetValue());
            return reference.GetValue() as ObjectArray2;
        }
        return obj as ObjectArray2;
    }

    /// <summary>
    /// Same chain walk as ResolveArray, typed to PropertyBag3, and the lookup used for most
    /// dictionaries here. Since the final step is an as-cast, the result may also be a PdfStream2,
    /// and several callers test it for that type to tell a stream from a dictionary of named
    /// entries.
    /// </summary>
    internal PropertyBag3 ResolveDictionary(PdfObject2 obj)
    {
        if (obj is ValueReference reference)
        {
            if (reference.GetValue() is ValueReference)
                return this.ResolveDictionary(reference.GetValue());
            return reference.GetValue() as PropertyBag3;
        }
        return obj as PropertyBag3;
    }

    /// <summary>
    /// Same chain walk typed to ImageResourceCache; ProcessAcroForm uses it for field resources
    /// that are already known to hold that type.
    /// </summary>
    internal ImageResourceCache ResolveResources(PdfObject2 obj)
    {
        if (obj is ValueReference reference)
        {
            if (reference.GetValue() is ValueReference)
                return this.ResolveResources(reference.GetValue());
            return reference.GetValue() as ImageResourceCache;
        }
        return obj as ImageResourceCache;
    }

    /// <summary>
    /// Same chain walk typed to PdfStream2; a dictionary that is not a stream comes back as null,
    /// which callers use to skip non-stream entries.
    /// </summary>
    internal PdfStream2 ResolveStream(PdfObject2 obj)
    {
        if (obj is ValueReference reference)
        {
            if (reference.GetValue() is ValueReference)
                return this.ResolveStream(reference.GetValue());
            return reference.GetValue() as PdfStream2;
        }
        return obj as PdfStream2;
    }

    /// <summary>
    /// Same chain walk typed to AnnotationItem; callers use the result to clear its hidden state
    /// with SetHidden(false).
    /// </summary>
    internal AnnotationItem ResolveFlagObject(PdfObject2 obj)
    {
        if (obj is ValueReference reference)
        {
            if (reference.GetValue() is ValueReference)
                return this.ResolveFlagObject(reference.GetValue());
            return reference.GetValue() as AnnotationItem;
        }
        return obj as AnnotationItem;
    }

    /// <summary>
    /// Acts only on a PdfStream2 whose values under two keys are names equal to two expected names;
    /// anything else, including null, is left untouched. A match is rewritten by RewriteStream with
    /// its own resource dictionary and processChildren true, so the nested XObjects of that form
    /// are visited in turn and RewriteFormXObject and RewriteStream recurse into each other, depth
    /// first, following the nesting found in the document.
    /// </summary>
    private void RewriteFormXObject(PropertyBag3 dictionary, string name)
    {
        if (dictionary != null && dictionary is PdfStream2
            && dictionary.ContainsKey2(StringResolver.Decode(-75527449)) && (dictionary.GetValue(StringResolver.Decode(-75527449)) as PdfName).GetName() == StringResolver.Decode(-75517593)
            && dictionary.ContainsKey2(StringResolver.Decode(-75527467)) && (dictionary.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75759573))
        {
            this.RewriteStream((PdfStream2)dictionary, name, this.ResolveDictionary(dictionary.GetValue(StringResolver.Decode(-75517609))), true);
        }
    }

    /// <summary>
    /// Re-serialises one content stream: GraphicsRenderer splits it into NamedValue items holding
    /// an operator name and its operand strings, each item is written back as operands, operator
    /// and a terminator, and the new bytes replace the old ones. Along the way it swaps one
    /// colour-space family name for another, writes gray levels as three components, neutralises
    /// values in the state dictionaries that state operators refer to, strips nested entries from
    /// patterns and form targets, and with processChildren visits the forms listed in resources.
    /// The resources argument may be null; then pattern and state lookups are not made.
    /// </summary>
    private void RewriteStream(PdfStream2 stream, string resourceName, PropertyBag3 resources, bool processChildren)
    {
        if (stream.GetBytes().Length != 0)
        {
            ChildList2 content = new GraphicsRenderer(stream, resourceName).CreatePageNode(null, null);
            PdfStream2 output = new PdfStream2();
            int count = content.GetChildren().Count;
            // Remembers whether the last colour-space operator selected the pattern family, so
            // that only the colour-setting operators following it look their operand up in the
            // pattern resources. Another colour-space operator resets it, and so do two other
            // operators further down.
            bool patternColorSpace = false;
            for (int index = 0; index < count; index++)
            {
                NamedValue item = content.GetChildren()[index];
                string op = item.GetName();
                if (item.GetValues() != null && item.GetValues().Length >= 1)
                {
                    if (op == StringResolver.Decode(-75526015) || op == StringResolver.Decode(-75525986))
                    {
                        StringBuilder builder = new StringBuilder();
                        // Operand strings keep their source form, so the fixed prefix string is
                        // removed only for comparing against family names; the operand written out
                        // is the original one.
                        string colorSpace = item.GetValues()[0].Replace(StringResolver.Decode(-75671065), string.Empty);
                        // This family name is never copied: a different resolved name is written
                        // in its place, and the colour operands that follow are left unchanged by
                        // this method.
                        if (colorSpace == StringResolver.Decode(-75501238))
                        {
                            builder.Append(StringResolver.Decode(-75566832));
                            builder.Append(' ');
                            output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                            patternColorSpace = false;
                        }
                        else if (colorSpace == StringResolver.Decode(-75622437))
                        {
                            builder.Append(item.GetValues()[0]);
                            builder.Append(' ');
                            output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                            patternColorSpace = true;
                        }
                        else
                        {
                            builder.Append(item.GetValues()[0]);
                            builder.Append(' ');
                            output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                            patternColorSpace = false;
                        }
                    }
                    else if (patternColorSpace && (op == StringResolver.Decode(-75525686) || op == StringResolver.Decode(-75525696)))
                    {
                        StringBuilder builder = new StringBuilder();
                        // The operand names an entry in the pattern sub-dictionary of resources;
                        // when present, that pattern's nested XObjects lose one entry through
                        // StripPatternXObjectEntries. The operand itself is copied unchanged.
                        PropertyBag3 patterns = resources != null ? this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75622437))) : null;
                        string key = item.GetValues()[0].ToString().Replace(StringResolver.Decode(-75671065), string.Empty);
                        if (patterns != null && patterns.ContainsKey2(key))
                            this.StripPatternXObjectEntries(this.ResolveDictionary(patterns.GetValue(key)));
                        builder.Append(item.GetValues()[0]);
                        builder.Append(' ');
                        output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                    }
                    else if (op == StringResolver.Decode(-75526043) && resources != null)
                    {
                        StringBuilder builder = new StringBuilder();
                        PropertyBag3 states = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75622588)));
                        string key = item.GetValues()[0].ToString().Replace(StringResolver.Decode(-75671065), string.Empty);
                        if (states != null && states.GetEntries().ContainsKey(new PdfName(key)))
                        {
                            PropertyBag3 state = this.ResolveDictionary(this.ResolveDictionary(states).GetEntries()[new PdfName(key)]);
                            if (state.ContainsKey2(StringResolver.Decode(-75601721)))
                            {
                                state.Remove(StringResolver.Decode(-75601721));
                                state.MarkDirty();
                            }
                            if (state.ContainsKey2(StringResolver.Decode(-75626484)))
                            {
                                // change becomes true when the name value already was one of the
                                // two accepted names or was rewritten to the first of them. For an
                                // array value, accepted names set change, while other names are
                                // replaced in the live array by the first accepted name. Example:
                                // an array holding one accepted and one other name sets change on
                                // the first element and rewrites the second.
                                bool change = false;
                                if (state.GetValue(StringResolver.Decode(-75626484)) is PdfName)
                                {
                                    if ((state.GetValue(StringResolver.Decode(-75626484)) as PdfName).GetName() == StringResolver.Decode(-75576618) || (state.GetValue(StringResolver.Decode(-75626484)) as PdfName).GetName() == StringResolver.Decode(-75566815))
                                    {
                                        change = true;
                                    }
                                    else
                                    {
                                        state.SetValue(StringResolver.Decode(-75626484), new PdfName(StringResolver.Decode(-75576618)));
                                        state.MarkDirty();
                                        change = true;
                                    }
                                }
                                else if (state.GetValue(StringResolver.Decode(-75626484)) is ObjectArray2)
                                {
                                    // The elements are first copied into items so the loop reads a
                                    // snapshot while writes go to the live array through
                                    // GetChildren()[i]; both have the same number of elements, so
                                    // the indexes line up.
                                    List<PdfObject2> items = new List<PdfObject2>();
                                    foreach (PdfObject2 entry in state.GetValue(StringResolver.Decode(-75626484)) as ObjectArray2)
                                        items.Add(entry);
                                    for (int i = 0; i < items.Count; i++)
                                    {
                                        if (items[i] is PdfName && ((items[i] as PdfName).GetName() == StringResolver.Decode(-75576618) || (items[i] as PdfName).GetName() == StringResolver.Decode(-75566815)))
                                        {
                                            change = true;
                                            continue;
                                        }
                                        if (items[i] is PdfName)
                                        {
                                            (state.GetValue(StringResolver.Decode(-75626484)) as ObjectArray2).GetChildren()[i] = new PdfName(StringResolver.Decode(-75576618));
                                            (state.GetValue(StringResolver.Decode(-75626484)) as ObjectArray2).MarkDirty();
                                        }
                                    }
                                }
                                // Only numeric entries that already exist are overwritten with 1;
                                // a missing entry is not added.
                                if (change)
                                {
                                    if (state.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75626377))))
                                        state.GetEntries()[new PdfName(StringResolver.Decode(-75626377))] = new NumericValue(1);
                                    if (state.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75519493))))
                                        state.GetEntries()[new PdfName(StringResolver.Decode(-75519493))] = new NumericValue(1);
                                }
                            }
                            else
                            {
                                // When the state has no value under the name key at all, the same
                                // two numeric entries are still forced to 1 if present.
                                if (state.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75626377))))
                                    state.GetEntries()[new PdfName(StringResolver.Decode(-75626377))] = new NumericValue(1);
                                if (state.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75519493))))
                                    state.GetEntries()[new PdfName(StringResolver.Decode(-75519493))] = new NumericValue(1);
                            }
                        }
                        builder.Append(item.GetValues()[0]);
                        builder.Append(' ');
                        output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                    }
                    else if (op == StringResolver.Decode(-75525979))
                    {
                        StringBuilder builder = new StringBuilder();
                        // The XObject sub-dictionary is read from this stream's own resource
                        // dictionary rather than from the resources argument, and only an entry
                        // held as a ValueReference is handed to ProcessFormReference, which edits
                        // the object it points to. The operand is written unchanged either way.
                        PdfObject2 xObjects = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609))).GetValue(StringResolver.Decode(-75517593));
                        string key = item.GetValues()[0].Replace(StringResolver.Decode(-75671065), string.Empty);
                        if (xObjects != null && this.ResolveDictionary(xObjects).GetEntries().ContainsKey(new PdfName(key)))
                        {
                            ValueReference reference = this.ResolveDictionary(xObjects)[new PdfName(key)] as ValueReference;
                            this.ProcessFormReference(reference, stream, item.GetValues()[0]);
                        }
                        builder.Append(item.GetValues()[0]);
                        builder.Append(' ');
                        output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                    }
                    else if (op == StringResolver.Decode(-75685090) || op == StringResolver.Decode(-75685114))
                    {
                        // Gray levels written as RGB
                        StringBuilder builder = new StringBuilder();
                        // GradientFill.Parse yields a System.Drawing.Color whose channels are
                        // 0–255; they are scaled back to 0–1 and rounded to two places. Example: a
                        // channel of 128 gives 128 / 255 = 0.502, written as 0.5. ToString()
                        // follows the current culture's number format.
                        Color color = new GradientFill().Parse(item.GetValues());
                        float[] rgb = { color.R, color.G, color.B };
                        rgb[0] = rgb[0] / 255f;
                        rgb[1] = rgb[1] / 255f;
                        rgb[2] = rgb[2] / 255f;
                        builder.Append(Math.Round((double)rgb[0], 2).ToString());
                        builder.Append(' ');
                        builder.Append(Math.Round((double)rgb[1], 2).ToString());
                        builder.Append(' ');
                        builder.Append(Math.Round((double)rgb[2], 2).ToString());
                        builder.Append(' ');
                        output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                    }
                    else if (op == StringResolver.Decode(-75525342) || op == StringResolver.Decode(-75525317))
                    {
                        // For these two operators every operand, including string operands, goes
                        // through NormalizeOperand and is serialised by TextValue.ToBytes, each
                        // followed by the operand separator.
                        for (int valueIndex = 0; valueIndex < item.GetValues().Length; valueIndex++)
                        {
                            string text = this.NormalizeOperand(item.GetValues()[valueIndex]);
                            output.AppendBytes(new TextValue(text).ToBytes());
                            output.AppendString(StringResolver.Decode(-75665965));
                        }
                    }
                    else
                    {
                        // Operands are normalised unless the operator is one of the four listed,
                        // and after each operand the separator is written unless the operator is
                        // one of the two listed second; those operators are written back with
                        // their operands run together.
                        for (int valueIndex = 0; valueIndex < item.GetValues().Length; valueIndex++)
                        {
                            string text = item.GetValues()[valueIndex];
                            if (op != StringResolver.Decode(-75525342) && op != StringResolver.Decode(-75668445) && op != StringResolver.Decode(-75673161) && op != StringResolver.Decode(-75525317))
                                text = this.NormalizeOperand(text);
                            output.AppendBytes(new TextValue(text).ToBytes());
                            if (op != StringResolver.Decode(-75668445) && op != StringResolver.Decode(-75673161))
                                output.AppendString(StringResolver.Decode(-75665965));
                        }
                    }
                }

                // The gray-level operators were given three values above, so the operator written
                // after them is the matching three-component operator; every other operator is
                // written as read.
                if (op == StringResolver.Decode(-75685090))
                    output.AppendString(StringResolver.Decode(-75526119));
                else if (op == StringResolver.Decode(-75685114))
                    output.AppendString(StringResolver.Decode(-75526122));
                else
                {
                    // These two operators also close the pattern colour context, so later
                    // colour-setting operators are no longer checked against the pattern
                    // resources.
                    if (op == StringResolver.Decode(-75685724) || op == StringResolver.Decode(-75684984))
                        patternColorSpace = false;
                    output.AppendString(op);
                }

                // When either of two operators is directly followed by a third specific operator,
                // only the operand separator is written so the pair stays together, and continue
                // skips the terminator choice below.
                if (index + 1 < count)
                {
                    if (op == StringResolver.Decode(-75685414) || op == StringResolver.Decode(-75525814))
                    {
                        if (content.GetChildren()[index + 1].GetName() == StringResolver.Decode(-75682949))
                        {
                            output.AppendString(StringResolver.Decode(-75665965));
                            continue;
                        }
                    }
                }

                // One operator is followed by the operand separator instead of the item
                // terminator.
                if (op == StringResolver.Decode(-75685438))
                    output.AppendString(StringResolver.Decode(-75665965));
                else
                    output.AppendString(StringResolver.Decode(-75751888));
            }
            // A stream that parses into no items gets two fixed operators, each followed by the
            // terminator, so its new content is not empty.
            if (count == 0)
            {
                output.AppendString(StringResolver.Decode(-75685716));
                output.AppendString(StringResolver.Decode(-75751888));
                output.AppendString(StringResolver.Decode(-75685724));
                output.AppendString(StringResolver.Decode(-75751888));
            }
            // One entry is removed from the stream dictionary before the new bytes are set; Frozen
            // is cleared and MarkDirty called on the rewritten stream.
            stream.GetEntries().Remove(new PdfName(StringResolver.Decode(-75624396)));
            stream.SetBytes(output.GetBytes());
            stream.Frozen = false;
            stream.MarkDirty();
            // output only served as a byte buffer; its content and backing stream are cleared,
            // disposed and detached once its bytes have been copied into stream.
            output.ClearContent();
            output.GetStream().Dispose();
            output.GetStream().Close();
            output.SetStream(null);
        }
        else
        {
            // An empty stream is not parsed; it gets a single byte of value 32 so it never stays
            // zero-length.
            stream.SetBytes(new byte[] { 32 });
            stream.Frozen = false;
            stream.MarkDirty();
        }

        // Keys are copied into a new list before the loop because RewriteFormXObject may change
        // entries of the same dictionary while it works.
        if (processChildren && resources != null && resources.ContainsKey2(StringResolver.Decode(-75517593)))
        {
            PropertyBag3 xObjects = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75517593)));
            if (xObjects != null && xObjects.GetEntries().Count > 0)
            {
                foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)xObjects.GetKeys()))
                    this.RewriteFormXObject(this.ResolveDictionary(xObjects[key]), key.GetName());
            }
        }
    }

    /// <summary>
    /// Walks from a pattern to its resource dictionary and then to the XObject sub-dictionary, and
    /// removes one entry from every XObject whose name value under the first key equals a specific
    /// name and which has that entry. A null pattern or a missing level ends the walk with no
    /// change.
    /// </summary>
    private void StripPatternXObjectEntries(PropertyBag3 pattern)
    {
        if (pattern != null && pattern.ContainsKey2(StringResolver.Decode(-75517609)))
        {
            PropertyBag3 patternResources = this.ResolveDictionary(pattern.GetValue(StringResolver.Decode(-75517609)));
            if (patternResources != null && patternResources.ContainsKey2(StringResolver.Decode(-75517593)))
            {
                PropertyBag3 xObjects = this.ResolveDictionary(patternResources.GetValue(StringResolver.Decode(-75517593)));
                if (xObjects != null && xObjects.CountEntries() > 0)
                {
                    foreach (PdfObject2 entry in xObjects.GetValues())
                    {
                        PropertyBag3 xObject = this.ResolveDictionary(entry);
                        if (xObject != null && xObject.ContainsKey2(StringResolver.Decode(-75527467)) && (xObject.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75517583) && xObject.ContainsKey2(StringResolver.Decode(-75601721)))
                        {
                            xObject.Remove(StringResolver.Decode(-75601721));
                            xObject.MarkDirty();
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// One exact operand is replaced by another fixed string. An operand containing that same text
    /// which splits on '.' into exactly two parts, the second equal to a specific suffix, is cut
    /// back to the part before the dot. All other operands come back unchanged. Example: an operand
    /// a.b, where b is that suffix, becomes a.
    /// </summary>
    private string NormalizeOperand(string value)
    {
        if (value == StringResolver.Decode(-75566794))
            value = StringResolver.Decode(-75684773);
        if (value.Contains(StringResolver.Decode(-75566794)))
        {
            string[] parts = value.Split('.');
            if (parts.Length == 2 && parts[1] == StringResolver.Decode(-75510831))
                value = parts[0];
        }
        return value;
    }

    private void ProcessFormReference(ValueReference reference, PdfStream2 owner, string name)
    {
        // The loop stops at the last ValueReference in the chain, so GetValue() on it returns the
        // final object.
        while (reference != null && reference.GetValue() is ValueReference)
            reference = reference.GetValue() as ValueReference;

        if (reference.GetValue() is PdfStream2 xObject)
        {
            // Only a stream whose name under the first key matches a specific name is edited: one
            // entry is removed, and the AnnotationItem found directly on the stream or inside a
            // nested dictionary has its hidden state cleared. The enclosing dictionary, not the
            // item, is marked dirty.
            if ((xObject.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75517583))
            {
                if (xObject.ContainsKey2(StringResolver.Decode(-75601721)))
                {
                    xObject.Remove(StringResolver.Decode(-75601721));
                    xObject.MarkDirty();
                }
                if (xObject.ContainsKey2(StringResolver.Decode(-75621415)))
                {
                    PropertyBag3 properties = this.ResolveDictionary(xObject.GetValue(StringResolver.Decode(-75621415)));
                    if (properties != null && properties.ContainsKey2(StringResolver.Decode(-75573329)))
                    {
                        this.ResolveFlagObject(properties.GetValue(StringResolver.Decode(-75573329))).SetHidden(false);
                        properties.MarkDirty();
                    }
                }
                if (xObject.ContainsKey2(StringResolver.Decode(-75573329)))
                {
                    this.ResolveFlagObject(xObject.GetValue(StringResolver.Decode(-75573329))).SetHidden(false);
                    xObject.MarkDirty();
                }
            }
        }
    }

    /// <summary>
    /// Finds the descriptor dictionary of a font and, for fonts with a descendants entry, its first
    /// descendant. The descriptor starts as the font's own entry and is replaced by the
    /// descendant's when the descendant has one. The descendants value may be a direct array or a
    /// reference to one, and only element 0 is read. Both outputs start as null, so a null font
    /// returns two nulls.
    /// </summary>
    internal void ResolveFontReferences(PropertyBag3 font, out PropertyBag3 fontDescriptor, out PropertyBag3 descendantFont)
    {
        fontDescriptor = null;
        descendantFont = null;

        if (font != null)
        {
            fontDescriptor = this.ResolveDictionary(font.GetValue(StringResolver.Decode(-75518369)));
            if (font.ContainsKey2(StringResolver.Decode(-75518283)))
            {
                if (font.GetValue(StringResolver.Decode(-75518283)) is ObjectArray2)
                {
                    descendantFont = this.ResolveDictionary((font.GetValue(StringResolver.Decode(-75518283)) as ObjectArray2).GetChildren()[0]);
                    if (descendantFont.ContainsKey2(StringResolver.Decode(-75518369)))
                        fontDescriptor = this.ResolveDictionary(descendantFont.GetValue(StringResolver.Decode(-75518369)));
                }
                else if (font.GetValue(StringResolver.Decode(-75518283)) is ValueReference)
                {
                    ObjectArray2 descendants = this.ResolveArray(font.GetValue(StringResolver.Decode(-75518283)));
                    descendantFont = this.ResolveDictionary(descendants.GetChildren()[0]);
                    if (descendantFont.ContainsKey2(StringResolver.Decode(-75518369)))
                        fontDescriptor = this.ResolveDictionary(descendantFont.GetValue(StringResolver.Decode(-75518369)));
                }
            }
        }
    }

    /// <summary>
    /// For each page, copies the content from GetPageList into a MemoryStream, parses it with
    /// ContentParser (hasFilter set), appends the resulting list to contentLists and collects font
    /// names from the page's font sub-dictionary. RewritePageContent reuses these lists instead of
    /// parsing again, so the list position equals the page's position in GetPages().
    /// </summary>
    private void ParsePageContents(PdfDocument3 document)
    {
        foreach (DocumentCanvas page in document.GetPages())
        {
            // isPdfPage is only set here, never cleared in this loop; ResetState inside
            // RewritePageContent clears it later.
            if (page is PdfPage4)
                this.isPdfPage = true;

            MemoryStream memoryStream = new MemoryStream();
            page.GetPageList().CopyTo(memoryStream);
            ChildList2 content = new ContentParser(memoryStream.ToArray()) { hasFilter = true }.Parse();
            this.contentLists.Add(content);

            ImageResourceCache resources = page.GetResources();
            PropertyBag3 fonts = null;
            if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75596960)))
                fonts = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960)));

            this.CollectFontKeys(content, fonts);
        }
    }

    /// <summary>
    /// Scans one page's items for the font-selecting operator and adds its name to usedFontKeys
    /// once. A name that the page's fonts do not define, or that is already listed, is skipped; a
    /// page without a font sub-dictionary adds nothing.
    /// </summary>
    private void CollectFontKeys(ChildList2 content, PropertyBag3 fonts)
    {
        if (fonts == null)
            return;

        int count = content.GetChildren().Count;
        for (int index = 0; index < count; index++)
        {
            NamedValue item = content.GetChildren()[index];
            if (item.GetValues() == null || item.GetValues().Length < 1 || item.GetName() != StringResolver.Decode(-75525749))
                continue;

            string key = item.GetValues()[0].Replace(StringResolver.Decode(-75671065), string.Empty);
            if (fonts.GetValue(key) == null || this.GetUsedFontKeys().Contains(key))
                continue;

            PropertyBag3 font = this.ResolveDictionary(fonts.GetValue(key));
            PropertyBag3 fontDescriptor = null;
            PropertyBag3 descendantFont = null;
            this.ResolveFontReferences(font, out fontDescriptor, out descendantFont);

            // Fonts of one subtype that carry a base name qualify only when GetStandardFont maps
            // them to Helvetica or TimesRoman, none of the three file keys is on the descriptor,
            // EmbeddedFont2 reports neither a code-to-name map nor a string map, and the
            // descriptor does not count as symbolic.
            if (font.ContainsKey2(StringResolver.Decode(-75527467))
                && (font.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75528586)
                && font.ContainsKey2(StringResolver.Decode(-75528016)))
            {
                string baseFont = (font.GetValue(StringResolver.Decode(-75528016)) as PdfName).GetName();
                // GetStandardFont can clear standardFontResolved as a side effect when the family
                // part does not parse, which later changes how ReplaceFont treats fonts.
                Standard14Font standardFont = this.GetStandardFont(baseFont);
                bool embedded = fontDescriptor != null && (fontDescriptor.ContainsKey2(StringResolver.Decode(-75518908)) || fontDescriptor.ContainsKey2(StringResolver.Decode(-75518368)) || fontDescriptor.ContainsKey2(StringResolver.Decode(-75518968)));
                if ((standardFont == Standard14Font.Helvetica || standardFont == Standard14Font.TimesRoman) && !embedded)
                {
                    EmbeddedFont2 glyphs = new EmbeddedFont2((PdfObject2)font);
                    bool hasMaps = (glyphs.GetCodeToNameMap() != null && glyphs.GetCodeToNameMap().Count > 0) || (glyphs.GetStringMap() != null && glyphs.GetStringMap().Count > 0);
                    // symbolic here means a descriptor exists and its integer value under the
                    // checked key is missing, 4 or 32; a font without a descriptor is not treated
                    // as symbolic in this branch.
                    bool symbolic = fontDescriptor != null && (!fontDescriptor.ContainsKey2(StringResolver.Decode(-75605507))
                        || (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() == 4
                        || (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() == 32);
                    if (!hasMaps && !symbolic)
                        this.GetUsedFontKeys().Add(key);
                }
            }
            else if (fontDescriptor == null || (!fontDescriptor.ContainsKey2(StringResolver.Decode(-75518908)) && !fontDescriptor.ContainsKey2(StringResolver.Decode(-75518368)) && !fontDescriptor.ContainsKey2(StringResolver.Decode(-75518968))))
            {
                EmbeddedFont2 glyphs = new EmbeddedFont2((PdfObject2)font);
                if ((glyphs.GetCodeToNameMap() == null || glyphs.GetCodeToNameMap().Count <= 0)
                    && (glyphs.GetStringMap() == null || glyphs.GetStringMap().Count <= 0))
                {
                    if (fontDescriptor == null || (fontDescriptor.ContainsKey2(StringResolver.Decode(-75605507))
                        && (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() != 4
                        && (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() != 32))
                    {
                        this.GetUsedFontKeys().Add(key);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Builds the new content for one page from contentLists[pageIndex]; the source stream is only
    /// closed and replaced, and the caller must use the returned MemoryStream. While a state
    /// operator has set transparentState, colour operators are converted to three components scaled
    /// by the stored alpha, and the state operator itself is dropped from the output and its state
    /// queued for removal. The current font name and size are tracked so text drawn with a
    /// substituted font can be decoded with the original font and re-encoded for the replacement,
    /// and inline image data with either of two filters is re-encoded with FlateCodec.
    /// </summary>
    private MemoryStream RewritePageContent(MemoryStream source, DocumentCanvas page, int pageIndex)
    {
        List<string> removedStates = new List<string>();
        PdfStream2 output = new PdfStream2();
        ImageResourceCache resources = page.GetResources();
        PropertyBag3 fonts = null;
        if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75596960)))
            fonts = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960)));

        string fontKey = null;
        // Defaults to 12 until a font-selecting operator sets it; it is passed to SetFontSize on
        // the original font when text is re-encoded.
        float fontSize = 12f;
        PropertyBag3 currentFont = null;
        ChildList2 content = this.contentLists[pageIndex];
        int count = content.GetChildren().Count;
        bool transparentState = false;
        // Links an inline image dictionary item to the data item that follows it: set when a
        // filter entry names one of two values, then consumed and cleared by the data operator.
        bool lzwImage = false;

        for (int index = 0; index < count; index++)
        {
            NamedValue item = content.GetChildren()[index];
            string op = item.GetName();
            if (item.GetValues() != null && item.GetValues().Length >= 1)
            {
                // transparentState is cleared at every state operator and set again only when the
                // named state has an accepted or rewritten name value. In that case the two alpha
                // values are read into the fields, the name is queued in removedStates, and the
                // operand is not written; otherwise existing numeric entries are forced to 1 and
                // the operand is written.
                if (op == StringResolver.Decode(-75526043))
                {
                    transparentState = false;
                    StringBuilder builder = new StringBuilder();
                    PdfObject2 states = resources.GetValue(StringResolver.Decode(-75622588));
                    string key = item.GetValues()[0].ToString().Replace(StringResolver.Decode(-75671065), string.Empty);
                    if (states != null && this.ResolveDictionary(states).GetEntries().ContainsKey(new PdfName(key)))
                    {
                        PropertyBag3 state = this.ResolveDictionary(this.ResolveDictionary(states).GetEntries()[new PdfName(key)]);
                        bool change = false;
                        if (state.ContainsKey2(StringResolver.Decode(-75626484)))
                        {
                            if (state.GetValue(StringResolver.Decode(-75626484)) is PdfName)
                            {
                                if ((state.GetValue(StringResolver.Decode(-75626484)) as PdfName).GetName() == StringResolver.Decode(-75576618) || (state.GetValue(StringResolver.Decode(-75626484)) as PdfName).GetName() == StringResolver.Decode(-75566815))
                                {
                                    change = true;
                                }
                                else
                                {
                                    state.SetValue(StringResolver.Decode(-75626484), new PdfName(StringResolver.Decode(-75576618)));
                                    state.MarkDirty();
                                    change = true;
                                }
                            }
                            else if (state.GetValue(StringResolver.Decode(-75626484)) is ObjectArray2)
                            {
                                List<PdfObject2> items = new List<PdfObject2>();
                                foreach (PdfObject2 entry in state.GetValue(StringResolver.Decode(-75626484)) as ObjectArray2)
                                    items.Add(entry);
                                for (int i = 0; i < items.Count; i++)
                                {
                                    if (items[i] is PdfName && ((items[i] as PdfName).GetName() == StringResolver.Decode(-75576618) || (items[i] as PdfName).GetName() == StringResolver.Decode(-75566815)))
                                    {
                                        change = true;
                                        continue;
                                    }
                                    if (items[i] is PdfName)
                                    {
                                        (state.GetValue(StringResolver.Decode(-75626484)) as ObjectArray2).GetChildren()[i] = new PdfName(StringResolver.Decode(-75576618));
                                        (state.GetValue(StringResolver.Decode(-75626484)) as ObjectArray2).MarkDirty();
                                    }
                                }
                            }
                        }
                        if (change)
                        {
                            if (state.ContainsKey2(StringResolver.Decode(-75626377)))
                            {
                                // A missing value clears the matching has flag, so later
                                // conversions pass -1 to ApplyAlpha and the colour is only scaled
                                // to 0–1.
                                this.strokeAlpha = (state.GetValue(StringResolver.Decode(-75626377)) as NumericValue).FloatValue();
                                this.hasStrokeAlpha = true;
                            }
                            else
                            {
                                this.hasStrokeAlpha = false;
                            }

                            if (state.ContainsKey2(StringResolver.Decode(-75519493)))
                            {
                                this.fillAlpha = (state.GetValue(StringResolver.Decode(-75519493)) as NumericValue).FloatValue();
                                this.hasFillAlpha = true;
                            }
                            else
                            {
                                this.hasFillAlpha = false;
                            }

                            // A name is queued once even if the page applies the same state many
                            // times, so the cleanup after the loop removes it only once.
                            if (!removedStates.Contains(key))
                                removedStates.Add(key);
                            transparentState = true;
                        }
                        else
                        {
                            if (state.ContainsKey2(StringResolver.Decode(-75626377)))
                            {
                                state.SetValue(StringResolver.Decode(-75626377), new NumericValue(1));
                                state.MarkDirty();
                            }
                            if (state.ContainsKey2(StringResolver.Decode(-75519493)))
                            {
                                state.SetValue(StringResolver.Decode(-75519493), new NumericValue(1));
                                state.MarkDirty();
                            }
                        }
                    }
                    if (!transparentState && states != null)
                    {
                        builder.Append(item.GetValues()[0]);
                        builder.Append(' ');
                        output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                    }
                }
                else if (op == StringResolver.Decode(-75525749) && fonts != null)
                {
                    // The first operand containing the prefix string is the font name, and the
                    // operand after it is parsed as the size with float.Parse, which follows the
                    // current culture. currentFont changes only when the page's fonts define that
                    // name, so an unknown name leaves the previous dictionary in place while
                    // fontKey already holds the new name.
                    int valueIndex = 0;
                    for (; valueIndex < item.GetValues().Length; valueIndex++)
                    {
                        if (item.GetValues()[valueIndex].Contains(StringResolver.Decode(-75671065)))
                        {
                            fontKey = item.GetValues()[valueIndex].Replace(StringResolver.Decode(-75671065), string.Empty);
                            break;
                        }
                    }
                    fontSize = float.Parse(item.GetValues()[valueIndex + 1]);
                    if (fonts.ContainsKey2(fontKey))
                        currentFont = this.ResolveDictionary(fonts.GetValue(fontKey));
                    for (int i = 0; i < item.GetValues().Length; i++)
                    {
                        string text = this.NormalizeOperand(item.GetValues()[i]);
                        output.AppendBytes(new TextValue(text).ToBytes());
                        output.AppendString(StringResolver.Decode(-75665965));
                    }
                }
                else if (op == StringResolver.Decode(-75525979))
                {
                    StringBuilder builder = new StringBuilder();
                    // Unlike RewriteStream, the name is looked up in the page resources, and
                    // ProcessResourceReference edits the target, including nested forms and their
                    // font maps. The operand and operator are written unchanged.
                    PdfObject2 xObjects = resources.GetValue(StringResolver.Decode(-75517593));
                    string key = item.GetValues()[0].Replace(StringResolver.Decode(-75671065), string.Empty);
                    if (xObjects != null && this.ResolveDictionary(xObjects).GetEntries().ContainsKey(new PdfName(key)))
                    {
                        ValueReference reference = this.ResolveDictionary(xObjects)[new PdfName(key)] as ValueReference;
                        this.ProcessResourceReference(reference, resources, item.GetValues()[0]);
                    }
                    builder.Append(item.GetValues()[0]);
                    builder.Append(' ');
                    output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                }
                else if (op == StringResolver.Decode(-75526015) || op == StringResolver.Decode(-75525986))
                {
                    StringBuilder builder = new StringBuilder();
                    string colorSpace = item.GetValues()[0].Replace(StringResolver.Decode(-75671065), string.Empty);
                    // CreateColorParser proposes a parser from the name or from the page's
                    // colour-space resources. For a named resource, the chain below tests the
                    // proposal's runtime type and creates a fresh instance of that type
                    // initialised from the resource's array; the proposal itself is only used for
                    // its type.
                    ColorParser parser = this.CreateColorParser(item.GetValues(), resources);
                    if (colorSpace == StringResolver.Decode(-75501072))
                    {
                        // Built-in families replace colorParser directly; one of them is also
                        // written under a different name, just as RewriteStream does.
                        this.colorParser = new ColorBrushProvider();
                    }
                    else if (colorSpace == StringResolver.Decode(-75501238))
                    {
                        builder.Append(StringResolver.Decode(-75566832));
                        builder.Append(' ');
                        output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                        this.colorSpaceName = StringResolver.Decode(-75501238);
                        this.colorParser = new GradientFill();
                    }
                    else if (colorSpace == StringResolver.Decode(-75501138))
                    {
                        this.colorParser = new PenBrushFactory();
                    }
                    else if (resources.ContainsKey3(new PdfName(StringResolver.Decode(-75522340))))
                    {
                        PropertyBag3 colorSpaces = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75522340)));
                        if (colorSpaces != null && colorSpaces.ContainsKey2(colorSpace))
                        {
                            PdfObject2 definition = colorSpaces.GetValue(colorSpace);
                            List<PdfObject2> parts = new List<PdfObject2>();
                            // definition may be a reference to an array or a direct array; parts
                            // holds the array elements in both cases.
                            if (definition is ValueReference)
                                parts = ((definition as ValueReference).GetValue() as ObjectArray2).GetChildren();
                            else if (definition is ObjectArray2)
                                parts = (definition as ObjectArray2).GetChildren();

                            if (parts != null)
                            {
                                if (parser is ColorMapper)
                                {
                                    this.colorParser = new ColorMapper();
                                    (this.colorParser as ColorMapper).Initialize((definition as ValueReference).GetValue() as ObjectArray2);
                                    this.alternateColorSpaceName = StringResolver.Decode(-75501999);
                                    // When the array still contains the family name being
                                    // replaced, ReplaceCmykAlternate swaps it and converts the
                                    // four-value arrays in the attributes dictionary that follows
                                    // it, changing the resource itself rather than just this
                                    // stream.
                                    if (parts.Contains(new PdfName(StringResolver.Decode(-75501238))))
                                        this.ReplaceCmykAlternate(parts, definition as ValueReference, resources, page);
                                }
                                else if (parser is PathPaintSource)
                                {
                                    this.colorParser = new PathPaintSource();
                                    (this.colorParser as PathPaintSource).ApplyValue((definition as ValueReference).GetValue() as ObjectArray2);
                                    this.alternateColorSpaceName = StringResolver.Decode(-75622437);
                                }
                                else if (parser is IndexedColorSpace)
                                {
                                    this.colorParser = new IndexedColorSpace();
                                    (this.colorParser as IndexedColorSpace).LoadFromArray((definition as ValueReference).GetValue() as ObjectArray2);
                                    this.colorSpaceName = StringResolver.Decode(-75501209);
                                }
                                else if (parser is CalibratedColor)
                                {
                                    this.colorParser = new CalibratedColor();
                                    (this.colorParser as CalibratedColor).ApplyProperties((definition as ValueReference).GetValue() as ObjectArray2);
                                    this.colorSpaceName = StringResolver.Decode(-75501439);
                                }
                                else if (parser is ColorScheme2)
                                {
                                    this.colorParser = new ColorScheme2();
                                    (this.colorParser as ColorScheme2).Gamma((definition as ValueReference).GetValue() as ObjectArray2);
                                    this.colorSpaceName = StringResolver.Decode(-75500659);
                                }
                                else if (parser is LabColorSpace)
                                {
                                    this.colorParser = new LabColorSpace();
                                    (this.colorParser as LabColorSpace).LoadParameters((definition as ValueReference).GetValue() as ObjectArray2);
                                    this.colorSpaceName = StringResolver.Decode(-75501989);
                                }
                                else if (parser is PenColorSource)
                                {
                                    this.colorParser = new PenColorSource();
                                    (this.colorParser as PenColorSource).Initialize((definition as ValueReference).GetValue() as ObjectArray2);
                                    this.alternateColorSpaceName = StringResolver.Decode(-75573631);
                                }
                                else if (parser is ColorReference)
                                {
                                    this.colorParser = new ColorReference();
                                    (this.colorParser as ColorReference).Source(new ValueSlot((definition as ValueReference).GetValue() as ObjectArray2));
                                    this.alternateColorSpaceName = StringResolver.Decode(-75501087);
                                }
                                else if (parser is GradientFill)
                                {
                                    this.colorParser = new GradientFill();
                                }
                                else if (parser is ColorBrushProvider)
                                {
                                    this.colorParser = new ColorBrushProvider();
                                }
                                else if (parser is PenBrushFactory)
                                {
                                    this.colorParser = new PenBrushFactory();
                                }
                            }
                        }
                    }
                    // Every family except the substituted one has its operand written here; the
                    // substitute name was already written above.
                    if (colorSpace != StringResolver.Decode(-75501238))
                    {
                        builder.Append(item.GetValues()[0]);
                        builder.Append(' ');
                        output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                    }
                }
                else if ((op == StringResolver.Decode(-75526119) || op == StringResolver.Decode(-75526122)) && transparentState)
                {
                    StringBuilder builder = new StringBuilder();
                    // While transparent, operands of these two operators are parsed by
                    // ColorBrushProvider and scaled by ApplyAlpha with the fill or stroke alpha
                    // according to the operator; the operator itself is written later by the
                    // shared code after the operands.
                    Color color = new ColorBrushProvider().Parse(item.GetValues());
                    float[] rgb;
                    if (op == StringResolver.Decode(-75526119))
                        rgb = this.ApplyAlpha(color.R, color.G, color.B, this.hasFillAlpha ? this.fillAlpha : -1f);
                    else
                        rgb = this.ApplyAlpha(color.R, color.G, color.B, this.hasStrokeAlpha ? this.strokeAlpha : -1f);
                    builder.Append(Math.Round((double)rgb[0], 2).ToString());
                    builder.Append(' ');
                    builder.Append(Math.Round((double)rgb[1], 2).ToString());
                    builder.Append(' ');
                    builder.Append(Math.Round((double)rgb[2], 2).ToString());
                    builder.Append(' ');
                    output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                }
                else if (op == StringResolver.Decode(-75685090) || op == StringResolver.Decode(-75685114))
                {
                    StringBuilder builder = new StringBuilder();
                    // Gray-level operators always become three equal components, scaled by the
                    // stored alpha only while transparent. Example: a level parsed to Color 128,
                    // 128, 128 with fill alpha 0.5 gives 64 / 255 per component, written as 0.25.
                    Color color = new GradientFill().Parse(item.GetValues());
                    float[] rgb = { color.R, color.G, color.B };
                    if (transparentState)
                    {
                        if (op == StringResolver.Decode(-75685090))
                            rgb = this.ApplyAlpha(rgb[0], rgb[1], rgb[2], this.hasFillAlpha ? this.fillAlpha : -1f);
                        else
                            rgb = this.ApplyAlpha(rgb[0], rgb[1], rgb[2], this.hasStrokeAlpha ? this.strokeAlpha : -1f);
                    }
                    else
                    {
                        rgb[0] = rgb[0] / 255f;
                        rgb[1] = rgb[1] / 255f;
                        rgb[2] = rgb[2] / 255f;
                    }
                    builder.Append(Math.Round((double)rgb[0], 2).ToString());
                    builder.Append(' ');
                    builder.Append(Math.Round((double)rgb[1], 2).ToString());
                    builder.Append(' ');
                    builder.Append(Math.Round((double)rgb[2], 2).ToString());
                    builder.Append(' ');
                    output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                }
                else if ((op == StringResolver.Decode(-75684942) || op == StringResolver.Decode(-75684934)) && transparentState)
                {
                    StringBuilder builder = new StringBuilder();
                    // This pair takes one numeric operand that is written three times. For the
                    // first operator with hasFillAlpha set, a level v becomes v × a + (1 − a),
                    // moving it toward 1. Example: v = 0 and a = 0.4 give 0.6. The level is then
                    // rounded to two places.
                    float level = (float)Convert.ToDouble(item.GetValues()[0]);
                    if (op == StringResolver.Decode(-75684942) && this.hasFillAlpha)
                        level = level * this.fillAlpha + (1f - this.fillAlpha);
                    else if (op != StringResolver.Decode(-75684942) && this.hasStrokeAlpha)
                        level = level * this.strokeAlpha + (1f - this.strokeAlpha);
                    level = (float)Math.Round((double)level, 2);
                    builder.Append(level.ToString());
                    builder.Append(' ');
                    builder.Append(level.ToString());
                    builder.Append(' ');
                    builder.Append(level.ToString());
                    builder.Append(' ');
                    output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                }
                else if ((op == StringResolver.Decode(-75525686) || op == StringResolver.Decode(-75525696)) && transparentState)
                {
                    StringBuilder builder = new StringBuilder();
                    // colorParser falls back to GradientFill when no colour-space operator has
                    // chosen one yet on this or an earlier page.
                    if (this.colorParser == null)
                        this.colorParser = new GradientFill();

                    bool isResource = false;
                    // A single operand that starts with '/' and names an entry in the pattern
                    // resources is a pattern reference; it is written with its own operator
                    // unchanged, because it has no colour values to scale.
                    if (item.GetValues().Length == 1 && item.GetValues()[0][0] == '/')
                    {
                        string key = item.GetValues()[0].Substring(1);
                        if (resources.ContainsKey2(StringResolver.Decode(-75622437)))
                        {
                            PropertyBag3 patterns = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75622437)));
                            if (patterns != null && patterns.ContainsKey2(key))
                                isResource = true;
                        }
                    }

                    if (isResource)
                    {
                        builder.Append(item.GetValues()[0]);
                        builder.Append(' ');
                        builder.Append(op);
                    }
                    else
                    {
                        // Other operands are parsed by the current colorParser, scaled by
                        // ApplyAlpha and written with the three-component fill or stroke operator
                        // in place of the original. The item is completed here with the
                        // terminator, and the shared code below skips these operators through
                        // continue.
                        Color color = this.colorParser.Parse(item.GetValues());
                        float[] rgb = { color.R, color.G, color.B };
                        if (op == StringResolver.Decode(-75525686))
                            rgb = this.ApplyAlpha(rgb[0], rgb[1], rgb[2], this.hasFillAlpha ? this.fillAlpha : -1f);
                        else
                            rgb = this.ApplyAlpha(rgb[0], rgb[1], rgb[2], this.hasStrokeAlpha ? this.strokeAlpha : -1f);
                        builder.Append(Math.Round((double)rgb[0], 2).ToString());
                        builder.Append(' ');
                        builder.Append(Math.Round((double)rgb[1], 2).ToString());
                        builder.Append(' ');
                        builder.Append(Math.Round((double)rgb[2], 2).ToString());
                        builder.Append(' ');
                        if (op == StringResolver.Decode(-75525686))
                            builder.Append(StringResolver.Decode(-75526119));
                        else
                            builder.Append(StringResolver.Decode(-75526122));
                    }
                    builder.Append(StringResolver.Decode(-75751888));
                    output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                }
                else if ((op == StringResolver.Decode(-75526108) || op == StringResolver.Decode(-75526083)) && transparentState)
                {
                    StringBuilder builder = new StringBuilder();
                    // Same conversion for the second pair of colour-setting operators, which
                    // always goes through the current colorParser without a pattern check.
                    Color color = this.colorParser.Parse(item.GetValues());
                    float[] rgb = { color.R, color.G, color.B };
                    if (op == StringResolver.Decode(-75526108))
                        rgb = this.ApplyAlpha(rgb[0], rgb[1], rgb[2], this.hasFillAlpha ? this.fillAlpha : -1f);
                    else
                        rgb = this.ApplyAlpha(rgb[0], rgb[1], rgb[2], this.hasStrokeAlpha ? this.strokeAlpha : -1f);
                    builder.Append(Math.Round((double)rgb[0], 2).ToString());
                    builder.Append(' ');
                    builder.Append(Math.Round((double)rgb[1], 2).ToString());
                    builder.Append(' ');
                    builder.Append(Math.Round((double)rgb[2], 2).ToString());
                    builder.Append(' ');
                    if (op == StringResolver.Decode(-75526108))
                        builder.Append(StringResolver.Decode(-75526119));
                    else
                        builder.Append(StringResolver.Decode(-75526122));
                    builder.Append(StringResolver.Decode(-75751888));
                    output.AppendBytes(Encoding.Default.GetBytes(builder.ToString()));
                }
                else if (op == StringResolver.Decode(-75525342) || op == StringResolver.Decode(-75668445))
                {
                    bool written = false;
                    // Text is re-encoded only when the current font name has both an original and
                    // a non-null replacement whose dictionary has a specific subtype. The operands
                    // are joined, decoded to characters by an EmbeddedFont2 built from the
                    // original dictionary at the tracked size, turned into glyph codes by
                    // EncodeWithFont and written as a raw ASCII TextValue.
                    if (!string.IsNullOrEmpty(fontKey) && this.GetOriginalFonts().ContainsKey(fontKey) && this.GetReplacementFonts().ContainsKey(fontKey) && this.GetReplacementFonts()[fontKey] != null)
                    {
                        PropertyBag3 replacement = this.ResolveDictionary(this.GetReplacementFonts()[fontKey].GetLink());
                        if (replacement != null && replacement.ContainsKey2(StringResolver.Decode(-75527467)) && (replacement.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75528626))
                        {
                            EmbeddedFont2 originalFont = new EmbeddedFont2((PdfObject2)this.GetOriginalFonts()[fontKey]);
                            originalFont.SetFontSize(fontSize);
                            string text = originalFont.DecodeText(string.Join(string.Empty, item.GetValues()), true);
                            text = this.EncodeWithFont(text, this.GetReplacementFonts()[fontKey]);
                            TextValue encoded = this.CreateAsciiText(text);
                            // The replacement is stored again under the same name in the page
                            // resources each time text is re-encoded, after the old entry is
                            // removed.
                            resources.Remove(fontKey);
                            resources.StoreContentResource((MeasuredText)this.GetReplacementFonts()[fontKey], new PdfName(fontKey));
                            output.AppendBytes(encoded.Encode(null));
                            output.AppendString(StringResolver.Decode(-75665965));
                            written = true;
                        }
                    }
                    // Without a re-encoding only the first operand is written, normalised, and no
                    // separator follows it.
                    if (!written)
                        output.AppendBytes(new TextValue(this.NormalizeOperand(item.GetValues()[0])).ToBytes());
                }
                else if (op == StringResolver.Decode(-75525317))
                {
                    PropertyBag3 fontDescriptor = null;
                    PropertyBag3 descendantFont = null;
                    // This operator also checks the descriptor of currentFont: a missing
                    // descriptor, or one whose integer value exists and is neither 4 nor 32,
                    // allows re-encoding. The fallback writes only the first operand, followed by
                    // the operand separator.
                    this.ResolveFontReferences(currentFont, out fontDescriptor, out descendantFont);
                    bool written = false;
                    if (fontDescriptor == null || (fontDescriptor.ContainsKey2(StringResolver.Decode(-75605507))
                        && (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() != 4
                        && (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() != 32))
                    {
                        if (!string.IsNullOrEmpty(fontKey) && this.GetOriginalFonts().ContainsKey(fontKey) && this.GetReplacementFonts().ContainsKey(fontKey) && this.GetReplacementFonts()[fontKey] != null)
                        {
                            PropertyBag3 replacement = this.ResolveDictionary(this.GetReplacementFonts()[fontKey].GetLink());
                            if (replacement != null && replacement.ContainsKey2(StringResolver.Decode(-75527467)) && (replacement.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75528626))
                            {
                                EmbeddedFont2 originalFont = new EmbeddedFont2((PdfObject2)this.GetOriginalFonts()[fontKey]);
                                originalFont.SetFontSize(fontSize);
                                string text = originalFont.DecodeText(string.Join(string.Empty, item.GetValues()), true);
                                text = this.EncodeWithFont(text, this.GetReplacementFonts()[fontKey]);
                                TextValue encoded = this.CreateAsciiText(text);
                                resources.Remove(fontKey);
                                resources.StoreContentResource((MeasuredText)this.GetReplacementFonts()[fontKey], new PdfName(fontKey));
                                output.AppendBytes(encoded.Encode(null));
                                output.AppendString(StringResolver.Decode(-75665965));
                                written = true;
                            }
                        }
                    }
                    if (!written)
                    {
                        output.AppendBytes(new TextValue(this.NormalizeOperand(item.GetValues()[0])).ToBytes());
                        output.AppendString(StringResolver.Decode(-75665965));
                    }
                }
                else if (op == StringResolver.Decode(-75673161))
                {
                    PropertyBag3 fontDescriptor = null;
                    PropertyBag3 descendantFont = null;
                    // Same descriptor test as above, but here the string decoded is the third
                    // operand, at index 2, so the other operands are dropped when re-encoding
                    // succeeds. The fallback writes every operand, each followed by the operand
                    // separator.
                    this.ResolveFontReferences(currentFont, out fontDescriptor, out descendantFont);
                    bool written = false;
                    if (fontDescriptor == null || (fontDescriptor.ContainsKey2(StringResolver.Decode(-75605507))
                        && (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() != 4
                        && (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() != 32))
                    {
                        if (!string.IsNullOrEmpty(fontKey) && this.GetOriginalFonts().ContainsKey(fontKey) && this.GetReplacementFonts().ContainsKey(fontKey) && this.GetReplacementFonts()[fontKey] != null)
                        {
                            PropertyBag3 replacement = this.ResolveDictionary(this.GetReplacementFonts()[fontKey].GetLink());
                            if (replacement != null && replacement.ContainsKey2(StringResolver.Decode(-75527467)) && (replacement.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75528626))
                            {
                                EmbeddedFont2 originalFont = new EmbeddedFont2((PdfObject2)this.GetOriginalFonts()[fontKey]);
                                originalFont.SetFontSize(fontSize);
                                string text = originalFont.DecodeText(item.GetValues()[2], true);
                                text = this.EncodeWithFont(text, this.GetReplacementFonts()[fontKey]);
                                TextValue encoded = this.CreateAsciiText(text);
                                resources.Remove(fontKey);
                                resources.StoreContentResource((MeasuredText)this.GetReplacementFonts()[fontKey], new PdfName(fontKey));
                                output.AppendBytes(encoded.Encode(null));
                                output.AppendString(StringResolver.Decode(-75665965));
                                written = true;
                            }
                        }
                    }
                    if (!written)
                    {
                        for (int i = 0; i < item.GetValues().Length; i++)
                        {
                            string text = this.NormalizeOperand(item.GetValues()[i]);
                            output.AppendBytes(new TextValue(text).ToBytes());
                            output.AppendString(StringResolver.Decode(-75665965));
                        }
                    }
                }
                else if (op == StringResolver.Decode(-75526030))
                {
                    // inline image dictionary
                    for (int i = 0; i < item.GetValues().Length; i++)
                    {
                        // Each dictionary entry is stripped of a leading prefix string for
                        // comparison. When it equals one of two keys, the value after it is
                        // tested, and a value containing either of two filter names is overwritten
                        // in the item with a replacement name while lzwImage is set for the data
                        // that follows.
                        string entry = item.GetValues()[i];
                        if (entry.IndexOf(StringResolver.Decode(-75671065)) == 0)
                            entry = entry.Replace(StringResolver.Decode(-75671065), string.Empty);
                        if (entry == StringResolver.Decode(-75684969) || (entry == StringResolver.Decode(-75501114) && item.GetValues().Length > i + 1))
                        {
                            string filter = item.GetValues()[i + 1];
                            if (filter.Contains(StringResolver.Decode(-75573535)) || filter.Contains(StringResolver.Decode(-75522974)))
                            {
                                item.GetValues()[i + 1] = StringResolver.Decode(-75567408);
                                lzwImage = true;
                            }
                            else
                            {
                                lzwImage = false;
                            }
                        }
                        else if (i == 0)
                        {
                            lzwImage = false;
                        }
                        // The value written is re-read from the item, so a replaced filter name
                        // reaches the output, and the entry keeps its original prefix.
                        entry = this.NormalizeOperand(item.GetValues()[i]);
                        output.AppendBytes(new TextValue(entry).ToBytes());
                        output.AppendString(StringResolver.Decode(-75665965));
                    }
                }
                else
                {
                    for (int i = 0; i < item.GetValues().Length; i++)
                    {
                        string text = item.GetValues()[i];
                        if (op != StringResolver.Decode(-75525342) && op != StringResolver.Decode(-75668445) && op != StringResolver.Decode(-75673161) && op != StringResolver.Decode(-75525317))
                            text = this.NormalizeOperand(text);
                        output.AppendBytes(new TextValue(text).ToBytes());
                        if (op != StringResolver.Decode(-75668445) && op != StringResolver.Decode(-75673161))
                            output.AppendString(StringResolver.Decode(-75665965));
                    }
                }
            }

            // After re-encodable operands, a font name that has a replacement makes the string of
            // the first text operator be written ahead of this operator.
            if (op == StringResolver.Decode(-75673161) && !string.IsNullOrEmpty(fontKey) && this.GetReplacementFonts().ContainsKey(fontKey))
                output.AppendString(StringResolver.Decode(-75668445));

            // Gray-level operators, and the single-operand pair while transparent, end with the
            // three-component operators that match the values written above.
            if (op == StringResolver.Decode(-75685090) || (op == StringResolver.Decode(-75684942) && transparentState))
            {
                output.AppendString(StringResolver.Decode(-75526119));
            }
            else if (op == StringResolver.Decode(-75685114) || (op == StringResolver.Decode(-75684934) && transparentState))
            {
                output.AppendString(StringResolver.Decode(-75526122));
            }
            else
            {
                // A state operator that produced transparency, and the colour operators already
                // completed above, write neither their operator nor a terminator.
                if (op == StringResolver.Decode(-75526043) && transparentState)
                    continue;
                if ((op == StringResolver.Decode(-75525686) || op == StringResolver.Decode(-75525696) || op == StringResolver.Decode(-75526108) || op == StringResolver.Decode(-75526083)) && transparentState)
                    continue;

                if (op == StringResolver.Decode(-75526069))
                {
                    // An inline data item writes its raw bytes, decoded with LzwCodec2 and
                    // re-encoded with FlateCodec when flagged, and then its operator; an empty
                    // data item writes nothing, not even the operator.
                    if (item.GetData().Length != 0)
                    {
                        if (lzwImage)
                        {
                            byte[] decoded = new LzwCodec2().Decode(item.GetData());
                            item.SetData(new FlateCodec().Encode(decoded));
                        }
                        output.AppendBytes(item.GetData());
                        output.AppendString(op);
                    }
                    lzwImage = false;
                }
                else
                {
                    // These two operators end the transparent section, so later colour operators
                    // are no longer scaled.
                    if (op == StringResolver.Decode(-75685724) || op == StringResolver.Decode(-75526050))
                        transparentState = false;
                    output.AppendString(op);
                }
            }

            // The separator choice runs after every item except the last, and after the last as
            // well on PdfPage4 pages.
            if (index + 1 < count || this.isPdfPage)
            {
                if (index + 1 < count)
                {
                    if (op == StringResolver.Decode(-75685414) || op == StringResolver.Decode(-75525814))
                    {
                        if (content.GetChildren()[index + 1].GetName() == StringResolver.Decode(-75682949))
                        {
                            output.AppendString(StringResolver.Decode(-75665965));
                            continue;
                        }
                    }
                }
                if (op == StringResolver.Decode(-75685438))
                    output.AppendString(StringResolver.Decode(-75665965));
                else
                    output.AppendString(StringResolver.Decode(-75751888));
            }
        }

        if (count == 0)
        {
            output.AppendString(StringResolver.Decode(-75685716));
            output.AppendString(StringResolver.Decode(-75751888));
            output.AppendString(StringResolver.Decode(-75685724));
            output.AppendString(StringResolver.Decode(-75751888));
        }

        // Each queued name is removed from the page's state dictionary, but once that dictionary
        // is down to one entry the whole sub-dictionary is removed from the resources instead.
        // Example: with two queued names in a dictionary of two, the first removal leaves one
        // entry and the second step removes the sub-dictionary.
        if (removedStates.Count > 0 && resources.ContainsKey2(StringResolver.Decode(-75622588)))
        {
            PdfObject2 states = resources.GetValue(StringResolver.Decode(-75622588));
            foreach (string key in removedStates)
            {
                if (this.ResolveDictionary(states).GetEntries().Count == 1)
                {
                    page.GetResources().Remove(StringResolver.Decode(-75622588));
                    page.GetResources().MarkDirty();
                }
                else
                {
                    this.ResolveDictionary(states).Remove(new PdfName(key));
                    this.ResolveDictionary(states).MarkDirty();
                }
            }
        }

        // The argument stream is closed and the local name rebound to a new MemoryStream filled
        // from output in 4 KB blocks starting at position 0.
        source.Close();
        source = new MemoryStream();
        byte[] buffer = new byte[4096];
        output.GetStream().Position = 0L;
        int read;
        while ((read = output.GetStream().Read(buffer, 0, buffer.Length)) > 0)
            source.Write(buffer, 0, read);
        output.ClearContent();
        output.GetStream().Dispose();
        output.GetStream().Close();
        output.SetStream(null);
        // ResetState clears the alpha fields and isPdfPage, so from this page only colorParser and
        // the font maps reach the next one.
        this.ResetState();
        return source;
    }

    /// <summary>
    /// The glyph-code string from EncodeWithFont is wrapped as a raw ASCII TextValue; callers
    /// serialise it with Encode(null).
    /// </summary>
    private TextValue CreateAsciiText(string text)
    {
        TextValue value = new TextValue(text);
        value.SetRawMode(true);
        value.SetEncoding(TextValue.TextEncoding.ASCII);
        return value;
    }

    /// <summary>
    /// Looks up each character with LookupCharGlyph, keeps only non-empty results and stores each
    /// GlyphId cast to char, so the result can be shorter than the input. Example: three characters
    /// of which one has no glyph give a two-character string. A null text throws
    /// ArgumentNullException.
    /// </summary>
    public string EncodeText(string text, FontSubsetter2 subsetter)
    {
        if (text == null)
            throw new ArgumentNullException(StringResolver.Decode(-75567387));

        char[] result = new char[text.Length];
        int length = 0;
        for (int index = 0, count = text.Length; index < count; index++)
        {
            GlyphCell glyph = subsetter.LookupCharGlyph(text[index]);
            if (!glyph.IsEmpty())
                result[length++] = (char)glyph.GlyphId;
        }
        return new string(result, 0, length);
    }

    /// <summary>
    /// Handles only fonts whose program is a PdfFontEmbedder; any other font yields an empty
    /// string. The text is first set on the font, glyph mappings are rebuilt from the characters
    /// and widths recomputed, isCidOrdered is set when more characters are used than the reader has
    /// glyphs, and MapText converts the text, which EncodeString and FormatString make ready for
    /// the content stream.
    /// </summary>
    private string EncodeWithFont(string text, PdfFont2 font)
    {
        string result = string.Empty;
        if (font.GetFontProgram() is PdfFontEmbedder)
        {
            FontSubsetter2 reader = ((PdfFontEmbedder)font.GetFontProgram()).GetFontReader();
            PdfFontEmbedder embedder = (PdfFontEmbedder)font.GetFontProgram();

            font.SetText(text);
            embedder.SetGlyphMappings(embedder.GetGlyphMappingsFromChars());
            embedder.BuildWidthsArray();
            List<GlyphCell> glyphs = reader.GetAllGlyphs();
            if (embedder.GetUsedCharCount() > glyphs.Count)
                embedder.isCidOrdered = true;
            result = reader.MapText(text);
            result = TextValue.FormatString(TextValue.EncodeString(result, false));
        }
        return result;
    }

    /// <summary>
    /// Processes pages in order: one page entry is removed, annotations, page group and thumbnail
    /// are cleaned, fonts in the page resources are substituted, XObjects rewritten, the content
    /// rebuilt from the parsed list, colour spaces converted, and the new bytes stored. pageIndex
    /// grows once per page so it keeps matching contentLists.
    /// </summary>
    private void RewritePages(PdfDocument3 document)
    {
        int pageIndex = 0;
        foreach (DocumentCanvas page in document.GetPages())
        {
            if (page is PdfPage4)
                this.isPdfPage = true;

            page.GetOrCreateContainer();
            if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75519770)))
            {
                page.GetDocumentNode().Remove(StringResolver.Decode(-75519770));
                page.GetDocumentNode().MarkDirty();
            }

            this.ProcessPageAnnotations(page, document);
            this.RemovePageGroup(page);
            this.ProcessPageThumbnail(page);
            // Fonts are substituted before the content is rebuilt because RewritePageContent reads
            // replacementFonts and originalFonts, which ReplaceFont fills through
            // ProcessFieldsFonts and ProcessFontMap for names in usedFontKeys.
            this.ProcessFieldsFonts(page, document);
            this.ProcessPageXObjects(page);

            MemoryStream memoryStream = new MemoryStream();
            page.GetPageList().CopyTo(memoryStream);
            memoryStream = this.RewritePageContent(memoryStream, page, pageIndex);
            pageIndex++;

            // This pass runs after the rebuild; a colour space already converted by
            // ReplaceCmykAlternate no longer contains the replaced name, so it is not converted
            // twice.
            this.ProcessColorSpaces(page);

            PdfStream2 newContent = new PdfStream2();
            newContent.SetBytes(memoryStream.ToArray());
            memoryStream.Dispose();

            // A page without a contents entry keeps its old content; the new bytes are built but
            // not stored.
            if (!page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75671123)))
                continue;

            ObjectArray2 contents = this.ResolveArray(page.GetDocumentNode().GetValue(StringResolver.Decode(-75671123)));
            // For an array of contents, every entry from GetOrCreateContainer is marked Frozen and
            // the array is cut down to one reference to the new stream; for a single stream, one
            // entry is removed and its bytes replaced in place.
            if (contents != null)
            {
                foreach (PdfObject2 entry in page.GetOrCreateContainer())
                {
                    PropertyBag3 dictionary = this.AsDictionary(entry);
                    if (dictionary != null)
                        dictionary.Frozen = true;
                }
                contents.Clear();
                contents.Add(new ValueReference((PdfObject2)newContent));
            }
            else
            {
                PdfStream2 stream = this.ResolveStream(page.GetDocumentNode().GetValue(StringResolver.Decode(-75671123)));
                if (stream != null)
                {
                    stream.ClearContent();
                    stream.GetEntries().Remove(new PdfName(StringResolver.Decode(-75624396)));
                    stream.SetBytes(newContent.GetBytes());
                }
            }
        }
    }

    private void ProcessPageXObjects(DocumentCanvas page)
    {
        // Starts the recursive form rewrite from the page's XObject sub-dictionary.
        ImageResourceCache resources = page.GetResources();
        if (resources.ContainsKey2(StringResolver.Decode(-75517593)))
            this.ProcessXObjects(this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75517593))));
    }

    /// <summary>
    /// Visits every XObject stream whose name under the first key matches a specific name: an empty
    /// one gets a single byte, others are rewritten by RewriteStream with processChildren false,
    /// and this method then descends into the stream's own XObjects itself. Streams with other
    /// names, and entries that are not streams, are skipped.
    /// </summary>
    private void ProcessXObjects(PropertyBag3 xObjects)
    {
        if (xObjects != null && xObjects.GetEntries().Count > 0)
        {
            foreach (PdfName key in xObjects.GetKeys())
            {
                PdfStream2 stream = this.ResolveStream(xObjects[key]);
                if (stream == null || !stream.ContainsKey2(StringResolver.Decode(-75527467)) || (stream.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() != StringResolver.Decode(-75759573))
                    continue;

                if (stream.GetBytes().Length == 0)
                {
                    stream.SetBytes(new byte[] { 32 });
                    stream.MarkDirty();
                }
                else
                {
                    this.RewriteStream(stream, key.GetName(), this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609))), false);
                }

                if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                {
                    PropertyBag3 streamResources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                    if (streamResources != null && streamResources.GetEntries().Count > 0 && streamResources.ContainsKey2(StringResolver.Decode(-75517593)))
                        this.ProcessXObjects(this.ResolveDictionary(streamResources.GetValue(StringResolver.Decode(-75517593))));
                }
            }
        }
    }

    /// <summary>
    /// Removes either of two entries when present and reports whether any was removed; a null
    /// dictionary returns false.
    /// </summary>
    private bool RemoveTransparencyKeys(PropertyBag3 dictionary)
    {
        bool removed = false;
        if (dictionary != null && dictionary.ContainsKey2(StringResolver.Decode(-75576719)))
        {
            dictionary.Remove(StringResolver.Decode(-75576719));
            dictionary.MarkDirty();
            removed = true;
        }
        if (dictionary != null && dictionary.ContainsKey2(StringResolver.Decode(-75577487)))
        {
            dictionary.Remove(StringResolver.Decode(-75577487));
            dictionary.MarkDirty();
            removed = true;
        }
        return removed;
    }

    /// <summary>
    /// Looks at one catalog entry. When RemoveTransparencyKeys removed anything from its target,
    /// the whole entry is dropped from the catalog. Otherwise, for a referenced target, the array
    /// stored under the same key inside its nested dictionary has each referenced item passed to
    /// RewriteFormXObject. Afterwards items of GetBookmarks whose GetRecord is set are removed.
    /// </summary>
    private void CleanCatalog(PdfDocument3 document)
    {
        if (document.GetCatalog().ContainsKey2(StringResolver.Decode(-75576731)))
        {
            if (document.GetCatalog().GetValue(StringResolver.Decode(-75576731)) is ValueReference reference)
            {
                PropertyBag3 target = this.ResolveDictionary(reference);
                if (this.RemoveTransparencyKeys(target))
                {
                    document.GetCatalog().Remove(StringResolver.Decode(-75576731));
                    document.GetCatalog().MarkDirty();
                }
                else if (target != null && target.ContainsKey2(StringResolver.Decode(-75574937)))
                {
                    PropertyBag3 appearance = this.ResolveDictionary(target.GetValue(StringResolver.Decode(-75574937)));
                    if (appearance != null && appearance.ContainsKey2(StringResolver.Decode(-75576731)))
                    {
                        PdfObject2 entry = appearance.GetValue(StringResolver.Decode(-75576731));
                        if (entry is ObjectArray2)
                        {
                            foreach (PdfObject2 child in (entry as ObjectArray2).GetChildren())
                            {
                                if (child is ValueReference)
                                    this.RewriteFormXObject(this.ResolveDictionary(child), StringResolver.Decode(-75517593));
                            }
                        }
                    }
                }
            }
            else if (document.GetCatalog().GetValue(StringResolver.Decode(-75576731)) is PropertyBag3)
            {
                PropertyBag3 target = this.ResolveDictionary(document.GetCatalog().GetValue(StringResolver.Decode(-75576731)));
                if (this.RemoveTransparencyKeys(target))
                {
                    document.GetCatalog().Remove(StringResolver.Decode(-75576731));
                    document.GetCatalog().MarkDirty();
                }
            }
        }

        EmbeddedFileCollection files = document.GetBookmarks();
        if (files != null && files.GetCount() != 0)
        {
            for (int index = files.GetCount() - 1; index >= 0; index--)
            {
                DataCompressor file = files[index];
                if (file.GetRecord() != null)
                    document.GetBookmarks().RemoveEntry(file);
            }
        }
    }

    /// <summary>
    /// Returns false for six specific names and true for every other value, including null.
    /// </summary>
    private bool IsPermittedName(string name)
    {
        if (name == StringResolver.Decode(-75564818) || name == StringResolver.Decode(-75564653) || name == StringResolver.Decode(-75576315)
            || name == StringResolver.Decode(-75567376) || name == StringResolver.Decode(-75578172))
            return false;
        return name != StringResolver.Decode(-75577487);
    }

    private void ProcessPageAnnotations(DocumentCanvas page, PdfDocument3 document)
    {
        // Annotations are skipped entirely on PdfPage4 pages, since isPdfPage was set by the
        // caller for this page.
        PageElement pageElement = page as PageElement;
        if (!this.isPdfPage && pageElement.GetRenderer().GetCount() > 0)
        {
            // The renderer's items are copied to a list first so annotations can be removed from
            // the renderer while looping. Three annotation types, and dictionaries holding either
            // of two keys, are removed; the rest go through ProcessAnnotation.
            List<SerializableNode> annotations = new List<SerializableNode>();
            foreach (SerializableNode annotation in pageElement.GetRenderer())
                annotations.Add(annotation);

            foreach (SerializableNode annotation in annotations)
            {
                if (annotation is AudioSourceStream || annotation is BorderRenderer || annotation is FileAttachmentAnnotation)
                {
                    pageElement.GetRenderer().Remove(annotation);
                    continue;
                }

                PropertyBag3 dictionary = this.ResolveDictionary(annotation.GetProperties());
                if (dictionary != null)
                {
                    if (dictionary.ContainsKey3(new PdfName(StringResolver.Decode(-75567476))) || dictionary.ContainsKey3(new PdfName(StringResolver.Decode(-75567465))))
                        pageElement.GetRenderer().Remove(annotation);
                    else
                        this.ProcessAnnotation(dictionary, page, document);
                }
            }
        }

        if (!this.isPdfPage && pageElement.GetExtraArray() != null && pageElement.GetExtraArray().GetCount() > 0)
        {
            foreach (IKey key in pageElement.GetExtraArray())
            {
                // Entries of the extra array are resolved through the object table. A match on
                // either of the two keys, or on a specific subtype, removes the entry whose key
                // equals this one from the page's annotation array; other entries go through
                // ProcessAnnotation.
                PropertyBag3 dictionary = this.ResolveDictionary(document.GetObjectTable().Resolve((PdfObject2)key));
                if (dictionary == null)
                    continue;

                if (dictionary.ContainsKey3(new PdfName(StringResolver.Decode(-75567476))) || dictionary.ContainsKey3(new PdfName(StringResolver.Decode(-75567465)))
                    || (dictionary.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75519481))
                {
                    if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
                    {
                        ObjectArray2 pageAnnotations = this.ResolveArray(page.GetDocumentNode().GetValue(StringResolver.Decode(-75575491)));
                        // The break right after the removal keeps the loop from continuing over
                        // the changed array.
                        foreach (ValueReference reference in pageAnnotations)
                        {
                            if (reference != null && reference.GetKey().Equals(key))
                            {
                                pageAnnotations.Remove(reference);
                                pageAnnotations.MarkDirty();
                                break;
                            }
                        }
                    }
                }
                else
                {
                    this.ProcessAnnotation(dictionary, page, document);
                }
            }
        }
    }

    /// <summary>
    /// Edits one annotation dictionary in place. One key is removed, the streams under two
    /// appearance entries are processed, but the second entry is removed instead when the first
    /// exists. Two more keys are removed, and an integer entry is set to 4. isWidget is passed on
    /// so ProcessAppearanceStream leaves widget content unparsed.
    /// </summary>
    private void ProcessAnnotation(PropertyBag3 annotation, DocumentCanvas page, PdfDocument3 document)
    {
        bool isWidget = false;
        if (annotation.ContainsKey2(StringResolver.Decode(-75527467)) && (annotation.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75578022))
            isWidget = true;

        if (annotation.ContainsKey2(StringResolver.Decode(-75519493)))
        {
            annotation.Remove(StringResolver.Decode(-75519493));
            annotation.MarkDirty();
        }

        if (annotation.ContainsKey2(StringResolver.Decode(-75574937)))
        {
            PropertyBag3 appearance = this.ResolveDictionary(annotation.GetValue(StringResolver.Decode(-75574937)));
            if (appearance != null)
            {
                if (appearance.ContainsKey2(StringResolver.Decode(-75685673)))
                {
                    // An appearance entry is either a stream or a dictionary of named state
                    // streams; each state stream is processed under its state name, over a copy of
                    // the key list.
                    if (!(appearance.GetValue(StringResolver.Decode(-75685673)) is PdfStream2))
                    {
                        PropertyBag3 normal = this.ResolveDictionary(appearance.GetValue(StringResolver.Decode(-75685673)));
                        if (normal is PdfStream2)
                        {
                            this.ProcessAppearanceStream(normal as PdfStream2, StringResolver.Decode(-75685673), isWidget);
                        }
                        else if (normal.GetKeys().Count > 0)
                        {
                            foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)normal.GetKeys()))
                                this.ProcessAppearanceStream(this.ResolveStream(normal[key]), key.GetName(), isWidget);
                        }
                    }
                    else
                    {
                        this.ProcessAppearanceStream(this.ResolveStream(appearance.GetValue(StringResolver.Decode(-75685673))), StringResolver.Decode(-75685673), isWidget);
                    }
                }

                if (appearance.ContainsKey2(StringResolver.Decode(-75684883)))
                {
                    if (appearance.ContainsKey2(StringResolver.Decode(-75685673)))
                    {
                        appearance.Remove(StringResolver.Decode(-75684883));
                        appearance.MarkDirty();
                    }
                    else if (!(appearance.GetValue(StringResolver.Decode(-75684883)) is PdfStream2))
                    {
                        PropertyBag3 down = this.ResolveDictionary(appearance.GetValue(StringResolver.Decode(-75684883)));
                        if (down is PdfStream2)
                        {
                            this.ProcessAppearanceStream(down as PdfStream2, StringResolver.Decode(-75684883), isWidget);
                        }
                        else if (down.GetKeys().Count > 0)
                        {
                            foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)down.GetKeys()))
                                this.ProcessAppearanceStream(this.ResolveStream(down[key]), key.GetName(), isWidget);
                        }
                    }
                    else
                    {
                        this.ProcessAppearanceStream(this.ResolveStream(appearance.GetValue(StringResolver.Decode(-75684883))), StringResolver.Decode(-75684883), isWidget);
                    }
                }
            }
        }

        if (annotation.ContainsKey2(StringResolver.Decode(-75685348)))
            annotation.Remove(StringResolver.Decode(-75685348));
        if (annotation.ContainsKey2(StringResolver.Decode(-75519770)))
            annotation.Remove(StringResolver.Decode(-75519770));
        annotation.SetValue(StringResolver.Decode(-75684969), new NumericValue(4));
        annotation.MarkDirty();
    }

    /// <summary>
    /// A null stream is ignored and an empty one gets a single byte. Non-widget content is
    /// rewritten with RewriteStream. Then its resources are walked: each state dictionary gets two
    /// numeric values set to 1 and a name value forced to an accepted name, nested XObjects lose
    /// one entry when it names a specific value, and the font map goes to ProcessFontMap with
    /// wrapped references.
    /// </summary>
    private void ProcessAppearanceStream(PdfStream2 stream, string name, bool isWidget)
    {
        if (stream == null)
            return;

        if (stream.GetBytes().Length == 0)
        {
            stream.SetBytes(new byte[] { 32 });
            stream.MarkDirty();
        }

        if (!isWidget)
            this.RewriteStream(stream, name, this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609))), true);

        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
        {
            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
            if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75622588)))
            {
                PropertyBag3 states = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75622588)));
                if (states != null && states.GetKeys().Count > 0)
                {
                    foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)states.GetKeys()))
                    {
                        PropertyBag3 state = this.ResolveDictionary(states[key]);
                        if (state == null)
                            continue;

                        if (state.ContainsKey2(StringResolver.Decode(-75519493)))
                        {
                            state.SetValue(StringResolver.Decode(-75519493), new NumericValue(1));
                            state.MarkDirty();
                        }
                        if (state.ContainsKey2(StringResolver.Decode(-75626377)))
                        {
                            state.SetValue(StringResolver.Decode(-75626377), new NumericValue(1));
                            state.MarkDirty();
                        }
                        if (state.ContainsKey2(StringResolver.Decode(-75626484)) && state.GetValue(StringResolver.Decode(-75626484)) is PdfName)
                        {
                            if ((state.GetValue(StringResolver.Decode(-75626484)) as PdfName).GetName() != StringResolver.Decode(-75576618) && (state.GetValue(StringResolver.Decode(-75626484)) as PdfName).GetName() != StringResolver.Decode(-75566815))
                            {
                                state.SetValue(StringResolver.Decode(-75626484), new PdfName(StringResolver.Decode(-75576618)));
                                state.MarkDirty();
                            }
                        }
                    }
                }
            }

            if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75517593)))
            {
                PropertyBag3 xObjects = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75517593)));
                if (xObjects != null && xObjects.GetKeys().Count > 0)
                {
                    foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)xObjects.GetKeys()))
                    {
                        PdfStream2 xObject = this.ResolveStream(xObjects[key]);
                        if (xObject != null && xObject.ContainsKey2(StringResolver.Decode(-75623279)))
                        {
                            PropertyBag3 group = this.ResolveDictionary(xObject.GetValue(StringResolver.Decode(-75623279)));
                            if (group != null && group.ContainsKey2(StringResolver.Decode(-75685778)) && group.GetValue(StringResolver.Decode(-75685778)) is PdfName
                                && (group.GetValue(StringResolver.Decode(-75685778)) as PdfName).GetName() == StringResolver.Decode(-75623341))
                            {
                                xObject.Remove(StringResolver.Decode(-75623279));
                                xObject.MarkDirty();
                            }
                        }
                    }
                }
            }

            if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75596960)))
            {
                PropertyBag3 fonts = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960)));
                this.ProcessFontMap(null, fonts, true);
            }
        }
    }

    private void DecodeFilters(ObjectArray2 filters, PdfStream2 stream)
    {
        // Each name in the filter array that equals one of two names triggers ReencodeStream;
        // entries that are not names are skipped.
        foreach (PdfObject2 filter in filters.GetChildren())
        {
            if (!(filter is PdfName))
                continue;

            if ((filter as PdfName).GetName() == StringResolver.Decode(-75573535) || (filter as PdfName).GetName() == StringResolver.Decode(-75573519))
                this.ReencodeStream(stream, (filter as PdfName).GetName());
        }
    }

    /// <summary>
    /// Decodes the stream with LzwCodec2 for two filter names and with ContentConverter for any
    /// other, encodes the result with FlateCodec, stores one new filter name, and records the new
    /// byte count. Example: data that deflates to 700 bytes leaves the count entry at 700.
    /// </summary>
    private void ReencodeStream(PdfStream2 stream, string filter)
    {
        byte[] decoded;
        if (filter == StringResolver.Decode(-75573535) || filter == StringResolver.Decode(-75522974))
            decoded = new LzwCodec2().Decode(stream.GetBytes());
        else
            decoded = new ContentConverter().Decode(stream.GetBytes());

        FlateCodec codec = new FlateCodec();
        stream.SetBytes(codec.Encode(decoded));
        stream[StringResolver.Decode(-75501114)] = new PdfName(StringResolver.Decode(-75501101));
        stream[StringResolver.Decode(-75624396)] = new NumericValue(stream.GetBytes().Length);
        stream.MarkDirty();
    }

    /// <summary>
    /// Handles a page stream stored under one key: its data is re-encoded when its filter names
    /// match, and when the array under a second key ends with a reference, that referenced stream
    /// is re-encoded the same way. The early return after a single-name re-encode of that
    /// referenced stream ends the method.
    /// </summary>
    private void ProcessPageThumbnail(DocumentCanvas page)
    {
        if (!page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75567425)))
            return;

        PdfStream2 image = this.ResolveStream(page.GetDocumentNode().GetValue(StringResolver.Decode(-75567425)));
        if (image == null)
            return;

        if (image.ContainsKey2(StringResolver.Decode(-75501114)))
        {
            if (image.GetValue(StringResolver.Decode(-75501114)) is PdfName && (image.GetValue(StringResolver.Decode(-75501114)) as PdfName).GetName() == StringResolver.Decode(-75573535))
                this.ReencodeStream(image, StringResolver.Decode(-75573535));
            else if (image.GetValue(StringResolver.Decode(-75501114)) is ObjectArray2)
                this.DecodeFilters(image.GetValue(StringResolver.Decode(-75501114)) as ObjectArray2, image);
        }

        if (image.ContainsKey2(StringResolver.Decode(-75522340)))
        {
            if (image.GetValue(StringResolver.Decode(-75522340)) is ValueReference || this.ResolveArray(image.GetValue(StringResolver.Decode(-75522340))) != null)
            {
                ObjectArray2 colorSpace = this.ResolveArray(image.GetValue(StringResolver.Decode(-75522340)));
                if (colorSpace != null && colorSpace.GetChildren().Count > 0 && colorSpace[colorSpace.GetChildren().Count - 1] is ValueReference)
                {
                    PdfStream2 lookup = this.ResolveStream(colorSpace[colorSpace.GetChildren().Count - 1]);
                    if (lookup != null && lookup.ContainsKey2(StringResolver.Decode(-75501114)))
                    {
                        if (lookup.GetValue(StringResolver.Decode(-75501114)) is PdfName && (lookup.GetValue(StringResolver.Decode(-75501114)) as PdfName).GetName() == StringResolver.Decode(-75573535))
                        {
                            this.ReencodeStream(lookup, StringResolver.Decode(-75573535));
                            return;
                        }
                        if (lookup.GetValue(StringResolver.Decode(-75501114)) is ObjectArray2)
                            this.DecodeFilters(lookup.GetValue(StringResolver.Decode(-75501114)) as ObjectArray2, lookup);
                    }
                }
            }
        }
    }

    /// <summary>
    /// IndexOf runs before Remove, so the new name takes the exact slot of the old one. The element
    /// after it must resolve to an attributes dictionary: two four-value arrays become three values
    /// through CmykToRgb, and two six-value arrays are rebuilt from their first six numbers.
    /// Example: 0, 0.5, 0, 0.2 become 0.8, 0.4, 0.8.
    /// </summary>
    private void ReplaceCmykAlternate(List<PdfObject2> colorSpace, PdfObject2 definition, ImageResourceCache resources, DocumentCanvas page)
    {
        int position = colorSpace.IndexOf(new PdfName(StringResolver.Decode(-75501238)));
        colorSpace.Remove(new PdfName(StringResolver.Decode(-75501238)));
        colorSpace.Insert(position, new PdfName(StringResolver.Decode(-75501072)));
        if (definition is ValueReference)
            ((definition as ValueReference).GetValue() as ObjectArray2).MarkDirty();
        else
            (definition as ObjectArray2).MarkDirty();

        PropertyBag3 attributes = this.ResolveDictionary(colorSpace[position + 1]);
        if (attributes.ContainsKey2(StringResolver.Decode(-75502052)) && attributes.GetValue(StringResolver.Decode(-75502052)) != null)
        {
            List<PdfObject2> values = (attributes.GetValue(StringResolver.Decode(-75502052)) as ObjectArray2).GetChildren();
            float[] rgb = this.CmykToRgb((values[0] as NumericValue).FloatValue(), (values[1] as NumericValue).FloatValue(), (values[2] as NumericValue).FloatValue(), (values[3] as NumericValue).FloatValue());
            attributes.Remove(StringResolver.Decode(-75502052));
            attributes[StringResolver.Decode(-75502052)] = new ObjectArray2(rgb);
            attributes.MarkDirty();
        }
        if (attributes.ContainsKey2(StringResolver.Decode(-75502059)) && attributes.GetValue(StringResolver.Decode(-75502059)) != null)
        {
            List<PdfObject2> values = (attributes.GetValue(StringResolver.Decode(-75502059)) as ObjectArray2).GetChildren();
            float[] rgb = this.CmykToRgb((values[0] as NumericValue).FloatValue(), (values[1] as NumericValue).FloatValue(), (values[2] as NumericValue).FloatValue(), (values[3] as NumericValue).FloatValue());
            attributes.Remove(StringResolver.Decode(-75502059));
            attributes[StringResolver.Decode(-75502059)] = new ObjectArray2(rgb);
            attributes.MarkDirty();
        }
        if (attributes.ContainsKey2(StringResolver.Decode(-75501205)) && attributes.GetValue(StringResolver.Decode(-75501205)) != null)
        {
            List<PdfObject2> values = (attributes.GetValue(StringResolver.Decode(-75501205)) as ObjectArray2).GetChildren();
            float[] range = { (values[0] as NumericValue).FloatValue(), (values[1] as NumericValue).FloatValue(), (values[2] as NumericValue).FloatValue(), (values[3] as NumericValue).FloatValue(), (values[4] as NumericValue).FloatValue(), (values[5] as NumericValue).FloatValue() };
            attributes.Remove(StringResolver.Decode(-75501205));
            attributes[StringResolver.Decode(-75501205)] = new ObjectArray2(range);
            attributes.MarkDirty();
        }
        if (attributes.ContainsKey2(StringResolver.Decode(-75621460)) && attributes.GetValue(StringResolver.Decode(-75621460)) != null)
        {
            List<PdfObject2> values = (attributes.GetValue(StringResolver.Decode(-75621460)) as ObjectArray2).GetChildren();
            float[] range = { (values[0] as NumericValue).FloatValue(), (values[1] as NumericValue).FloatValue(), (values[2] as NumericValue).FloatValue(), (values[3] as NumericValue).FloatValue(), (values[4] as NumericValue).FloatValue(), (values[5] as NumericValue).FloatValue() };
            attributes.Remove(StringResolver.Decode(-75621460));
            attributes[StringResolver.Decode(-75621460)] = new ObjectArray2(range);
            attributes.MarkDirty();
        }
    }

    /// <summary>
    /// Removes one entry from the page dictionary when present.
    /// </summary>
    private void RemovePageGroup(DocumentCanvas page)
    {
        if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623279)))
        {
            page.GetDocumentNode().Remove(StringResolver.Decode(-75623279));
            page.GetDocumentNode().MarkDirty();
        }
    }

    /// <summary>
    /// Follows the reference to its final stream. For one subtype, one entry is removed, a flag
    /// object's hidden state cleared and data whose filter names one of two codecs is re-encoded; a
    /// stream without any filter entry is marked new. For another subtype, one entry and two
    /// resource entries are removed, fonts merged and substituted, and nested XObjects visited
    /// recursively with the page resources.
    /// </summary>
    private void ProcessResourceReference(ValueReference reference, ImageResourceCache resources, string name)
    {
        while (reference != null && reference.GetValue() is ValueReference)
            reference = reference.GetValue() as ValueReference;

        if (!(reference.GetValue() is PdfStream2 xObject))
            return;

        if ((xObject.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75517583))
        {
            if (xObject.ContainsKey2(StringResolver.Decode(-75601721)))
            {
                xObject.Remove(StringResolver.Decode(-75601721));
                xObject.MarkDirty();
            }
            if (xObject.ContainsKey2(StringResolver.Decode(-75573329)))
            {
                this.ResolveFlagObject(xObject.GetValue(StringResolver.Decode(-75573329))).SetHidden(false);
                xObject.MarkDirty();
            }
            if (xObject.ContainsKey2(StringResolver.Decode(-75501114)))
            {
                if (xObject.GetValue(StringResolver.Decode(-75501114)) is PdfName)
                {
                    string filter = (xObject.GetValue(StringResolver.Decode(-75501114)) as PdfName).GetName();
                    if (filter == StringResolver.Decode(-75573519) || filter == StringResolver.Decode(-75573535))
                    {
                        this.ReencodeStream(xObject, filter);
                        return;
                    }
                }
                if (xObject.GetValue(StringResolver.Decode(-75501114)) is ObjectArray2)
                    this.DecodeFilters(xObject.GetValue(StringResolver.Decode(-75501114)) as ObjectArray2, xObject);
                return;
            }
            // SetNew(true) is reached only by streams with no filter entry; filtered streams leave
            // through one of the returns above.
            xObject.SetNew(true);
            return;
        }

        if ((xObject.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75759573))
        {
            if (xObject.ContainsKey2(StringResolver.Decode(-75623279)))
            {
                xObject.Remove(StringResolver.Decode(-75623279));
                xObject.MarkDirty();
            }
            if (xObject.ContainsKey2(StringResolver.Decode(-75517609)))
            {
                PropertyBag3 formResources = this.ResolveDictionary(xObject.GetValue(StringResolver.Decode(-75517609)));
                if (formResources.ContainsKey2(StringResolver.Decode(-75759493)))
                {
                    formResources.Remove(StringResolver.Decode(-75759493));
                    formResources.MarkDirty();
                }
                if (formResources.ContainsKey2(StringResolver.Decode(-75567541)))
                {
                    formResources.Remove(StringResolver.Decode(-75567541));
                    formResources.MarkDirty();
                }
                if (formResources.ContainsKey2(StringResolver.Decode(-75596960)))
                {
                    PropertyBag3 formFonts = this.ResolveDictionary(formResources.GetValue(StringResolver.Decode(-75596960)));
                    // A form font whose name also appears in the page fonts is replaced by the
                    // page's entry for that name. The remaining form fonts are then substituted by
                    // ProcessFontMap with wrapped references.
                    foreach (PdfName fontKey in new List<PdfName>((IEnumerable<PdfName>)formFonts.GetKeys()))
                    {
                        if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                        {
                            PropertyBag3 pageFonts = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960)));
                            if (pageFonts.ContainsKey3(fontKey))
                            {
                                formFonts.Remove(fontKey);
                                formFonts.GetEntries().Add(fontKey, pageFonts[fontKey]);
                                formFonts.MarkDirty();
                            }
                        }
                    }
                    this.ProcessFontMap(null, formFonts, true);
                }
                if (formResources.ContainsKey2(StringResolver.Decode(-75517593)))
                {
                    PropertyBag3 xObjects = this.ResolveDictionary(formResources.GetValue(StringResolver.Decode(-75517593)));
                    foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)xObjects.GetKeys()))
                    {
                        if (xObjects[key] is ValueReference)
                            this.ProcessResourceReference(xObjects[key] as ValueReference, resources, name);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Creates a new MemoryStream and then copies whatever is left to read from source into it,
    /// in 32 KB blocks, returning it at position 0.
    /// </summary>
    public Stream CloneStream(MemoryStream source)
    {
        byte[] buffer = new byte[32768];
        Stream copy = new MemoryStream();
        int read;
        while ((read = source.Read(buffer, 0, buffer.Length)) > 0)
            copy.Write(buffer, 0, read);
        copy.Position = 0L;
        return copy;
    }

    /// <summary>
    /// Multiplies the three 0–255 channels by alpha unless alpha is the sentinel -1, then divides
    /// by 255. Example: (255, 100, 0) with alpha 0.5 gives about (0.5, 0.196, 0); with -1 it gives
    /// (1, 0.392, 0).
    /// </summary>
    private float[] ApplyAlpha(float red, float green, float blue, float alpha)
    {
        if (alpha != -1f)
        {
            red *= alpha;
            green *= alpha;
            blue *= alpha;
        }
        return new float[] { red / 255f, green / 255f, blue / 255f };
    }

    /// <summary>
    /// Proposes a parser for a colour-space operand. A name that ColorParser.IsSupported accepts
    /// gets CreateByName's parser, and for one name every pattern in the resources is stripped as
    /// well. Without a colour-space sub-dictionary, an earlier ColorMapper choice is repeated.
    /// Otherwise the first element of the referenced array picks the type; direct arrays and
    /// unknown families return null.
    /// </summary>
    private ColorParser CreateColorParser(string[] values, ImageResourceCache resources)
    {
        ColorParser parser = null;
        string name = values[0].Replace(StringResolver.Decode(-75671065), string.Empty);
        if (ColorParser.IsSupported(name))
        {
            parser = ColorParser.CreateByName(name);
            if (name == StringResolver.Decode(-75622437))
            {
                PropertyBag3 patterns = this.ResolveDictionary(resources.GetValue(name));
                if (patterns != null && patterns.GetValues().Count > 0)
                {
                    foreach (PdfObject2 pattern in patterns.GetValues())
                        this.StripPatternXObjectEntries(this.ResolveDictionary(pattern));
                }
            }
        }
        else if (this.colorParser is ColorMapper && !resources.ContainsKey2(StringResolver.Decode(-75522340)))
        {
            parser = new ColorMapper();
        }
        else if (this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75522340))).ContainsKey2(name))
        {
            PdfObject2 definition = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75522340))).GetValue(name);
            if (definition is ValueReference)
            {
                ObjectArray2 array = (definition as ValueReference).GetValue() as ObjectArray2;
                if (array.GetChildren()[0] is PdfName)
                {
                    string family = (array.GetChildren()[0] as PdfName).GetName();
                    if (family == StringResolver.Decode(-75501072))
                        parser = new ColorBrushProvider();
                    else if (family == StringResolver.Decode(-75501138))
                        parser = new PenBrushFactory();
                    else if (family == StringResolver.Decode(-75501238))
                        parser = new GradientFill();
                    else if (family == StringResolver.Decode(-75500659))
                        parser = new ColorScheme2();
                    else if (family == StringResolver.Decode(-75501439))
                        parser = new CalibratedColor();
                    else if (family == StringResolver.Decode(-75501989))
                        parser = new LabColorSpace();

                    if (family == StringResolver.Decode(-75501087))
                        parser = new ColorReference();
                    else if (family == StringResolver.Decode(-75501999))
                        parser = new ColorMapper();
                    else if (family == StringResolver.Decode(-75573631))
                        parser = new PenColorSource();
                    else if (family == StringResolver.Decode(-75622437))
                        parser = new PathPaintSource();
                    else if (family == StringResolver.Decode(-75501209))
                        parser = new IndexedColorSpace();
                }
            }
        }
        return parser;
    }

    /// <summary>
    /// Clears the per-page alpha, name and page flags. -1 matches the sentinel that ApplyAlpha
    /// treats as no scaling.
    /// </summary>
    private void ResetState()
    {
        this.isPdfPage = false;
        this.colorSpaceName = string.Empty;
        this.alternateColorSpaceName = string.Empty;
        this.strokeAlpha = -1f;
        this.fillAlpha = -1f;
        this.hasStrokeAlpha = false;
        this.hasFillAlpha = false;
    }

    /// <summary>
    /// Each output is (1 − colour) × (1 − black), in the same 0–1 range as the inputs. Example:
    /// (0.2, 0, 1, 0.5) gives (0.4, 0.5, 0).
    /// </summary>
    private float[] CmykToRgb(float cyan, float magenta, float yellow, float black)
    {
        float red = (1f - cyan) * (1f - black);
        float green = (1f - magenta) * (1f - black);
        float blue = (1f - yellow) * (1f - black);
        return new float[] { red, green, blue };
    }

    /// <summary>
    /// Unlike ResolveDictionary, follows only one level of reference; a deeper chain returns null.
    /// </summary>
    private PropertyBag3 AsDictionary(PdfObject2 obj)
    {
        if (obj is PropertyBag3)
            return obj as PropertyBag3;
        if (obj is ValueReference)
            return (obj as ValueReference).GetValue() as PropertyBag3;
        return null;
    }

    /// <summary>
    /// Makes three passes over the page resources. Colour-space arrays that start with one family
    /// and still contain the replaced name go through ReplaceCmykAlternate. Patterns whose integer
    /// value under one key is 2 have their referenced entry converted, and every entry of another
    /// sub-dictionary is converted by ConvertShading.
    /// </summary>
    private void ProcessColorSpaces(DocumentCanvas page)
    {
        ImageResourceCache resources = page.GetResources();
        if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75522340)))
        {
            PropertyBag3 colorSpaces = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75522340)));
            if (colorSpaces != null && colorSpaces.GetKeys().Count > 0)
            {
                foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)colorSpaces.GetKeys()))
                {
                    PdfObject2 definition = colorSpaces[key];
                    List<PdfObject2> parts = new List<PdfObject2>();
                    if (definition is ValueReference && (definition as ValueReference).GetValue() is ObjectArray2)
                        parts = ((definition as ValueReference).GetValue() as ObjectArray2).GetChildren();
                    else if (definition is ObjectArray2)
                        parts = (definition as ObjectArray2).GetChildren();

                    if (parts != null && parts.Count > 0 && (parts[0] as PdfName).GetName() == StringResolver.Decode(-75501999) && parts.Contains(new PdfName(StringResolver.Decode(-75501238))))
                        this.ReplaceCmykAlternate(parts, definition, resources, page);
                }
            }
        }

        if (resources.ContainsKey2(StringResolver.Decode(-75622437)))
        {
            PropertyBag3 patterns = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75622437)));
            foreach (PdfName key in patterns.GetKeys())
            {
                PropertyBag3 pattern = this.ResolveDictionary(patterns[key]);
                if (pattern.ContainsKey2(StringResolver.Decode(-75622443)) && (pattern.GetValue(StringResolver.Decode(-75622443)) as NumericValue).IntValue() == 2)
                    this.ConvertShading(pattern.GetValue(StringResolver.Decode(-75622490)));
            }
        }

        if (resources.ContainsKey2(StringResolver.Decode(-75622490)))
        {
            PropertyBag3 shadings = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75622490)));
            foreach (PdfName key in shadings.GetKeys())
                this.ConvertShading(shadings[key]);
        }
    }

    /// <summary>
    /// Converts only a dictionary whose name value under the colour key equals one family, whose
    /// type passes IsSupportedShadingType, and which has a function entry that passes
    /// HasSupportedFunction. The name object is renamed in place and a four-value array under
    /// another key becomes three 0–1 values. An integer of 0 under the type key selects
    /// ConvertSampledFunction, 3 selects ConvertFunctionArray, and 2 selects
    /// ConvertExponentialFunction.
    /// </summary>
    private void ConvertShading(PdfObject2 shadingObject)
    {
        PropertyBag3 shading = this.ResolveDictionary(shadingObject);
        if (shading == null)
            return;

        PdfName colorSpace = shading.GetValue(StringResolver.Decode(-75522340)) as PdfName;
        if (colorSpace == null || colorSpace.GetName() != StringResolver.Decode(-75501238) || !this.IsSupportedShadingType(shading)
            || !shading.ContainsKey2(StringResolver.Decode(-75622504)) || !this.HasSupportedFunction(shading))
            return;

        (shading.GetValue(StringResolver.Decode(-75522340)) as PdfName).SetName(StringResolver.Decode(-75501072));
        if (shading.ContainsKey2(StringResolver.Decode(-75622405)))
        {
            ObjectArray2 background = this.ResolveArray(shading.GetValue(StringResolver.Decode(-75622405)));
            float[] rgb = this.CmykArrayToRgb(background);
            for (int i = 0; i < rgb.Length; i++)
                rgb[i] = rgb[i] / 255f;
            shading[StringResolver.Decode(-75622405)] = new ObjectArray2(rgb);
        }

        PdfStream2 sampled = this.ResolveStream(shading.GetValue(StringResolver.Decode(-75622504)));
        if (sampled != null && (sampled.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 0)
        {
            this.ConvertSampledFunction(sampled);
            return;
        }

        PropertyBag3 function = this.ResolveDictionary(shading.GetValue(StringResolver.Decode(-75622504)));
        if (function != null && (function.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 3)
        {
            this.ConvertFunctionArray(this.ResolveArray(function.GetValue(StringResolver.Decode(-75622732))));
            return;
        }
        if (function != null && (function.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 2)
            this.ConvertExponentialFunction(function);
    }

    /// <summary>
    /// Applies the stream's filter chain first, then, only when the byte count is a multiple of 4,
    /// reads each group of four bytes as one sample and writes three bytes per group. Each is 255 ×
    /// (1 − s/255) × (1 − k/255), truncated by the byte cast, where k is the fourth byte. Example:
    /// (0, 255, 0, 0) becomes (255, 0, 255).
    /// </summary>
    private void ConvertSampledFunction(PdfStream2 function)
    {
        function.ApplyFilterChain();
        if (function.GetBytes().Length % 4 != 0)
            return;

        int[] samples = new int[function.GetBytes().Length];
        int index = 0;
        foreach (byte sample in function.GetBytes())
        {
            samples[index] = sample;
            index++;
            if (index == samples.Length)
                break;
        }

        byte[] rgb = new byte[samples.Length / 4 * 3];
        for (index = 0; index < samples.Length / 4; index++)
        {
            rgb[index * 3] = (byte)(255 * (1 - samples[index * 4] / 255f) * (1 - samples[index * 4 + 3] / 255f));
            rgb[index * 3 + 1] = (byte)(255 * (1 - samples[index * 4 + 1] / 255f) * (1 - samples[index * 4 + 3] / 255f));
            rgb[index * 3 + 2] = (byte)(255 * (1 - samples[index * 4 + 2] / 255f) * (1 - samples[index * 4 + 3] / 255f));
        }
        function.SetBytes(rgb);
        function.SetNew(true);
        function.MarkDirty();
        // An existing range array is replaced by 0 1 0 1 0 1 to match the three output channels.
        if (function.ContainsKey2(StringResolver.Decode(-75501205)))
            function[StringResolver.Decode(-75501205)] = new ObjectArray2(new int[] { 0, 1, 0, 1, 0, 1 });
    }

    /// <summary>
    /// Applies the same integer test as ConvertShading to each element, converting sampled streams
    /// directly and recursing into nested arrays for dictionaries of value 3.
    /// </summary>
    private void ConvertFunctionArray(ObjectArray2 functions)
    {
        foreach (PdfObject2 entry in functions)
        {
            PdfStream2 sampled = this.ResolveStream(entry);
            if (sampled != null && (sampled.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 0)
            {
                this.ConvertSampledFunction(sampled);
                continue;
            }

            PropertyBag3 function = this.ResolveDictionary(entry);
            if (function != null && (function.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 2)
                this.ConvertExponentialFunction(function);
            else if (function != null && (function.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 3)
                this.ConvertFunctionArray(this.ResolveArray(function.GetValue(StringResolver.Decode(-75622732))));
        }
    }

    /// <summary>
    /// Reads the first four numbers, leaving zeros when fewer are present, and returns 0–255
    /// values, unlike the 0–1 values CmykToRgb returns. Example: (0, 0, 0, 0.5) gives 127.5 for
    /// each channel.
    /// </summary>
    private float[] CmykArrayToRgb(ObjectArray2 cmyk)
    {
        float[] values = new float[4];
        int index = 0;
        foreach (NumericValue value in cmyk)
        {
            values[index] = value.FloatValue();
            index++;
            if (index == 4)
                break;
        }
        return new float[]
        {
            255f * (1f - values[0]) * (1f - values[3]),
            255f * (1f - values[1]) * (1f - values[3]),
            255f * (1f - values[2]) * (1f - values[3])
        };
    }

    /// <summary>
    /// Rejects a stream function whose integer value is 4, and a dictionary of value 3 whose first
    /// array element is such a stream; everything else counts as supported.
    /// </summary>
    private bool HasSupportedFunction(PropertyBag3 shading)
    {
        PdfStream2 function = this.ResolveStream(shading.GetValue(StringResolver.Decode(-75622504)));
        if (function != null && (function.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 4)
            return false;

        if (function == null)
        {
            PropertyBag3 dictionary = this.ResolveDictionary(shading.GetValue(StringResolver.Decode(-75622504)));
            if (dictionary != null && (dictionary.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 3)
            {
                PdfStream2 first = this.ResolveStream(this.ResolveArray(dictionary.GetValue(StringResolver.Decode(-75622732))).GetChildren()[0]);
                if (first != null && (first.GetValue(StringResolver.Decode(-75501956)) as NumericValue).IntValue() == 4)
                    return false;
            }
        }
        return true;
    }

    /// <summary>
    /// True when the integer value under the checked key is 1, 2 or 3.
    /// </summary>
    private bool IsSupportedShadingType(PropertyBag3 shading)
    {
        int type = (shading.GetValue(StringResolver.Decode(-75624947)) as NumericValue).IntValue();
        if (type == 1)
            return true;
        if ((shading.GetValue(StringResolver.Decode(-75624947)) as NumericValue).IntValue() == 2)
            return true;
        return (shading.GetValue(StringResolver.Decode(-75624947)) as NumericValue).IntValue() == 3;
    }

    /// <summary>
    /// Starts from Regular and copies the Bold, Italic, Underline and Strikeout flags one at a
    /// time, so combined styles carry over intact.
    /// </summary>
    private FontStyle ToDrawingStyle(FontStyle2 style)
    {
        FontStyle result = FontStyle.Regular;
        if ((style & FontStyle2.Bold) == FontStyle2.Bold)
            result |= FontStyle.Bold;
        if ((style & FontStyle2.Italic) == FontStyle2.Italic)
            result |= FontStyle.Italic;
        if ((style & FontStyle2.Underline) == FontStyle2.Underline)
            result |= FontStyle.Underline;
        if ((style & FontStyle2.Strikeout) == FontStyle2.Strikeout)
            result |= FontStyle.Strikeout;
        return result;
    }

    /// <summary>
    /// Compares the text after the first separator in the base font name against five exact
    /// suffixes, mapping them to Italic, Bold, or Bold | Italic. A name without the separator, or
    /// any other suffix, stays Regular.
    /// </summary>
    private FontStyle2 ParseFontStyle(string fontName)
    {
        int separator = fontName.IndexOf(StringResolver.Decode(-75688555));
        FontStyle2 style = FontStyle2.Regular;
        if (separator >= 0)
        {
            string suffix = fontName.Substring(separator + 1, fontName.Length - separator - 1);
            if (suffix == StringResolver.Decode(-75518066) || suffix == StringResolver.Decode(-75518053))
                style = FontStyle2.Italic;
            else if (suffix == StringResolver.Decode(-75517922))
                style = FontStyle2.Bold;
            else if (suffix == StringResolver.Decode(-75518042) || suffix == StringResolver.Decode(-75518025))
                style = FontStyle2.Bold | FontStyle2.Italic;
        }
        return style;
    }

    /// <summary>
    /// Fills the properties only when the font has a descriptor stored as a reference. lineHeight
    /// is the difference of two integer descriptor values. Example: 900 and -200 give 1100. An
    /// array under a third key, direct or referenced, becomes an IntSequence. Without a descriptor
    /// the defaults come back.
    /// </summary>
    private FontProperties2 CreateFontProperties(PropertyBag3 font, float fontSize, PdfName fontName)
    {
        FontProperties2 properties = new FontProperties2();
        if (font.ContainsKey2(StringResolver.Decode(-75518369)))
        {
            PropertyBag3 descriptor = (font.GetValue(StringResolver.Decode(-75518369)) as ValueReference).GetValue() as PropertyBag3;
            properties.leftSpacingUnits = (descriptor.GetValue(StringResolver.Decode(-75597742)) as NumericValue).IntValue();
            properties.rightSpacingUnits = (descriptor.GetValue(StringResolver.Decode(-75597713)) as NumericValue).IntValue();
            properties.fontSize = fontSize;
            properties.lineHeight = properties.leftSpacingUnits - properties.rightSpacingUnits;
            properties.fontStyleName = fontName.GetName();
            if (font.ContainsKey2(StringResolver.Decode(-75518509)))
            {
                ObjectArray2 widths = font.GetValue(StringResolver.Decode(-75518509)) as ObjectArray2;
                if (widths == null)
                    widths = (font.GetValue(StringResolver.Decode(-75518509)) as ValueReference).GetValue() as ObjectArray2;
                int[] values = new int[widths.GetCount()];
                for (int index = 0; index < widths.GetCount(); index++)
                    values[index] = (widths[index] as NumericValue).IntValue();
                properties.SetContainer(new IntSequence(values));
            }
            properties.fontName = fontName.GetName();
        }
        return properties;
    }

    /// <summary>
    /// Takes the text before the first separator as the family, maps one exact name to TimesRoman
    /// and otherwise parses it as a Standard14Font name ignoring case. On failure it falls back to
    /// Helvetica and clears standardFontResolved. Enum.Parse also accepts numeric text, mapping it
    /// to the member with that value.
    /// </summary>
    private Standard14Font GetStandardFont(string fontName)
    {
        int separator = fontName.IndexOf(StringResolver.Decode(-75688555));
        Standard14Font font = Standard14Font.Helvetica;
        string family = fontName;
        if (separator >= 0)
            family = fontName.Substring(0, separator);

        if (family == StringResolver.Decode(-75519248))
        {
            font = Standard14Font.TimesRoman;
        }
        else
        {
            try
            {
                font = (Standard14Font)Enum.Parse(typeof(Standard14Font), family, true);
            }
            catch (Exception)
            {
                this.standardFontResolved = false;
                font = Standard14Font.Helvetica;
            }
        }
        return font;
    }

    /// <summary>
    /// Page fonts go through ProcessFontMap with the page resources, so replacements are stored
    /// with StoreContentResource rather than wrapped in new references.
    /// </summary>
    internal void ProcessFieldsFonts(DocumentCanvas page, PdfDocument3 document)
    {
        ImageResourceCache resources = page.GetResources();
        PropertyBag3 fonts = this.ResolveDictionary(page.GetResources().GetValue(StringResolver.Decode(-75596960)));
        this.ProcessFontMap(resources, fonts, false);
    }

    /// <summary>
    /// Keys are copied before looping because ReplaceFont removes and re-adds entries. A null map
    /// does nothing. resources may be null only when wrapInReference is true, since the other path
    /// calls StoreContentResource on it.
    /// </summary>
    internal void ProcessFontMap(ImageResourceCache resources, PropertyBag3 fonts, bool wrapInReference)
    {
        if (fonts != null)
        {
            foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)fonts.GetKeys()))
                this.ReplaceFont(resources, fonts, wrapInReference, key);
        }
    }

    /// <summary>
    /// Decides per font entry whether a system font takes its place. Fonts of one subtype without
    /// embedded files are mapped through GetStandardFont to a family. Fonts of a second subtype
    /// without embedded files, or fonts whose standard mapping is not usable, get a family cleaned
    /// from the base name. A third subtype keeps its data but gets a glyph bit set and descriptor
    /// edits.
    /// </summary>
    private void ReplaceFont(ImageResourceCache resources, PropertyBag3 fonts, bool wrapInReference, PdfName key)
    {
        PropertyBag3 font = this.ResolveDictionary(fonts[key]);
        bool useStandardFont = true;
        // Entries without the checked key are left untouched.
        if (!font.ContainsKey2(StringResolver.Decode(-75527467)))
            return;

        PdfName subtype = font.GetValue(StringResolver.Decode(-75527467)) as PdfName;
        // Every substitute is built from a System.Drawing.Font of this fixed 12 point size,
        // whatever size the text uses.
        float fontSize = 12f;

        if (subtype.GetName() == StringResolver.Decode(-75528586))
        {
            PropertyBag3 fontDescriptor = null;
            PropertyBag3 descendantFont = null;
            this.ResolveFontReferences(font, out fontDescriptor, out descendantFont);
            if (fontDescriptor == null || !(fontDescriptor.ContainsKey2(StringResolver.Decode(-75518908)) || fontDescriptor.ContainsKey2(StringResolver.Decode(-75518368)) || fontDescriptor.ContainsKey2(StringResolver.Decode(-75518968))))
            {
                if (font.ContainsKey2(StringResolver.Decode(-75528016)))
                {
                    PdfName baseFont = font.GetValue(StringResolver.Decode(-75528016)) as PdfName;
                    FontStyle2 style = this.ParseFontStyle(baseFont.GetName());
                    Standard14Font standardFont = this.GetStandardFont(baseFont.GetName());
                    string familyName;
                    switch (standardFont)
                    {
                        case Standard14Font.Courier:
                            familyName = StringResolver.Decode(-75626585);
                            break;
                        case Standard14Font.TimesRoman:
                            familyName = StringResolver.Decode(-75753657);
                            break;
                        case Standard14Font.Symbol:
                            familyName = StringResolver.Decode(-75598736);
                            break;
                        case Standard14Font.ZapfDingbats:
                            familyName = StringResolver.Decode(-75518326);
                            break;
                        default:
                            familyName = StringResolver.Decode(-75598577);
                            break;
                    }

                    // The standard substitution is skipped only when the base name differs from
                    // the mapped family and some earlier GetStandardFont call failed; such fonts
                    // reach the name-based path below because useStandardFont is false.
                    if (baseFont.GetName() != familyName && !this.standardFontResolved)
                        useStandardFont = false;

                    if (useStandardFont)
                    {
                        // flags stays int.MinValue when the value is missing, which never equals 4
                        // or 32, so a missing value does not block registration.
                        int flags = int.MinValue;
                        if (fontDescriptor != null && fontDescriptor.ContainsKey2(StringResolver.Decode(-75605507)))
                            flags = (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue();

                        PdfFont2 replacement;
                        // Only a name in usedFontKeys, not replaced yet and flagged neither 4 nor
                        // 32, gets the three-flag constructor and an originalFonts entry;
                        // RewritePageContent re-encodes text only for names found in
                        // originalFonts.
                        if (this.GetUsedFontKeys().Contains(key.GetName()) && !this.GetReplacementFonts().ContainsKey(key.GetName()) && flags != 4 && flags != 32)
                        {
                            this.GetOriginalFonts().Add(key.GetName(), font);
                            replacement = new PdfFont2(new Font(familyName, fontSize, this.ToDrawingStyle(style), GraphicsUnit.Point), true, false, true);
                            this.GetReplacementFonts().Add(key.GetName(), replacement);
                        }
                        else
                        {
                            replacement = new PdfFont2(new Font(familyName, fontSize, this.ToDrawingStyle(style), GraphicsUnit.Point), true, true, true, fontSize, true);
                        }

                        // The old entry is removed first. Without wrapping, the replacement goes
                        // to StoreContentResource under the same key and, for used names, is
                        // stored or overwritten in replacementFonts; with wrapping, it is added
                        // back wrapped in a new ValueReference.
                        fonts.Remove(key);
                        if (!wrapInReference)
                        {
                            resources.StoreContentResource((MeasuredText)replacement, key);
                            if (this.GetUsedFontKeys().Contains(key.GetName()))
                            {
                                if (this.GetReplacementFonts().ContainsKey(key.GetName()))
                                    this.GetReplacementFonts()[key.GetName()] = replacement;
                                else
                                    this.GetReplacementFonts().Add(key.GetName(), replacement);
                            }
                        }
                        else
                        {
                            fonts.GetEntries().Add(key, new ValueReference((ISource)replacement));
                            fonts.MarkDirty();
                        }
                    }
                }
                else
                {
                    // For embedded fonts of the first subtype, the first file entry found in a
                    // fixed key order is checked, and a matching name under its first key is
                    // renamed.
                    PdfStream2 fontFile = null;
                    if (fontDescriptor.ContainsKey2(StringResolver.Decode(-75518368)))
                        fontFile = this.ResolveStream(fontDescriptor.GetValue(StringResolver.Decode(-75518368)));
                    else if (fontDescriptor.ContainsKey2(StringResolver.Decode(-75518968)))
                        fontFile = this.ResolveStream(fontDescriptor.GetValue(StringResolver.Decode(-75518968)));
                    else if (fontDescriptor.ContainsKey2(StringResolver.Decode(-75518908)))
                        fontFile = this.ResolveStream(fontDescriptor.GetValue(StringResolver.Decode(-75518908)));

                    if (fontFile != null && fontFile.ContainsKey2(StringResolver.Decode(-75527467)) && (fontFile.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75518889))
                    {
                        fontFile.SetValue(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75528598)));
                        fontFile.MarkDirty();
                    }
                }
            }
        }

        if (subtype.GetName() == StringResolver.Decode(-75528598) || !useStandardFont)
        {
            PropertyBag3 fontDescriptor = null;
            PropertyBag3 descendantFont = null;
            this.ResolveFontReferences(font, out fontDescriptor, out descendantFont);
            if (fontDescriptor != null && (fontDescriptor.ContainsKey2(StringResolver.Decode(-75518908)) || fontDescriptor.ContainsKey2(StringResolver.Decode(-75518368)) || fontDescriptor.ContainsKey2(StringResolver.Decode(-75518968))))
                return;

            // Text up to and including the first '+' is dropped; without a '+', IndexOf returns -1
            // and the whole name is kept. Example: ABCDEF+Family keeps Family.
            string familyName = (font.GetValue(StringResolver.Decode(-75528016)) as PdfName).GetName().Substring((font.GetValue(StringResolver.Decode(-75528016)) as PdfName).GetName().IndexOf('+') + 1);
            FontStyle style = FontStyle.Regular;
            bool keepFontFlags = false;
            // Style markers are checked in a fixed order, and only the first match is cut off
            // along with everything after it. One marker sets keepFontFlags instead, which later
            // keeps the font out of re-encoding.
            if (familyName.Contains(StringResolver.Decode(-75567551)))
            {
                familyName = familyName.Remove(familyName.IndexOf(StringResolver.Decode(-75567551)));
                keepFontFlags = true;
            }
            else if (familyName.Contains(StringResolver.Decode(-75518042)))
            {
                style = FontStyle.Bold | FontStyle.Italic;
                familyName = familyName.Remove(familyName.IndexOf(StringResolver.Decode(-75518042)));
            }
            else if (familyName.Contains(StringResolver.Decode(-75517922)))
            {
                style = FontStyle.Bold;
                familyName = familyName.Remove(familyName.IndexOf(StringResolver.Decode(-75517922)));
            }
            else if (familyName.Contains(StringResolver.Decode(-75518066)))
            {
                style = FontStyle.Italic;
                familyName = familyName.Remove(familyName.IndexOf(StringResolver.Decode(-75518066)));
            }

            if (familyName.Contains(StringResolver.Decode(-75574353)))
            {
                familyName = familyName.Remove(familyName.IndexOf(StringResolver.Decode(-75574353)));
                keepFontFlags = true;
            }
            if (familyName.Contains(StringResolver.Decode(-75688555)))
                familyName = familyName.Remove(familyName.IndexOf(StringResolver.Decode(-75688555)));
            if (familyName.Contains(StringResolver.Decode(-75670775)))
                familyName = familyName.Remove(familyName.IndexOf(StringResolver.Decode(-75670775)));
            if (familyName.Contains(StringResolver.Decode(-75526424)))
                familyName = familyName.Replace(StringResolver.Decode(-75526424), StringResolver.Decode(-75665965));

            // The first installed family whose name, with separators removed, occurs inside the
            // cleaned name replaces it, so the order of FontFamily.Families decides between
            // several candidates.
            foreach (FontFamily family in FontFamily.Families)
            {
                string text = family.Name.Replace(StringResolver.Decode(-75665965), string.Empty);
                if (text != string.Empty && familyName.Contains(text))
                {
                    familyName = family.Name;
                    break;
                }
            }

            int flags = int.MinValue;
            if (fontDescriptor != null && fontDescriptor.ContainsKey2(StringResolver.Decode(-75605507)))
                flags = (fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue();

            PdfFont2 replacement;
            // Registration needs the same conditions as the standard path plus keepFontFlags being
            // false.
            if (this.GetUsedFontKeys().Contains(key.GetName()) && !this.GetReplacementFonts().ContainsKey(key.GetName()) && flags != 4 && flags != 32 && !keepFontFlags)
            {
                this.GetOriginalFonts().Add(key.GetName(), font);
                replacement = new PdfFont2(new Font(familyName, fontSize, style, GraphicsUnit.Point), true, false, true);
                this.GetReplacementFonts().Add(key.GetName(), replacement);
            }
            else
            {
                replacement = new PdfFont2(new Font(familyName, fontSize, style, GraphicsUnit.Point), true, true, true, fontSize, true);
            }

            fonts.Remove(key);
            if (!wrapInReference)
            {
                resources.StoreContentResource((MeasuredText)replacement, key);
                if (this.GetUsedFontKeys().Contains(key.GetName()))
                {
                    if (this.GetReplacementFonts().ContainsKey(key.GetName()))
                        this.GetReplacementFonts()[key.GetName()] = replacement;
                    else
                        this.GetReplacementFonts().Add(key.GetName(), replacement);
                }
            }
            else
            {
                fonts.GetEntries().Add(key, new ValueReference((ISource)replacement));
                fonts.MarkDirty();
            }
        }
        else if (subtype.GetName() == StringResolver.Decode(-75528626))
        {
            PropertyBag3 fontDescriptor = null;
            PropertyBag3 descendantFont = null;
            if (font.ContainsKey2(StringResolver.Decode(-75518283)))
            {
                if (font.GetValue(StringResolver.Decode(-75518283)) is ObjectArray2)
                {
                    descendantFont = this.ResolveDictionary((font.GetValue(StringResolver.Decode(-75518283)) as ObjectArray2).GetChildren()[0]);
                    if (descendantFont.ContainsKey2(StringResolver.Decode(-75518369)))
                        fontDescriptor = this.ResolveDictionary(descendantFont.GetValue(StringResolver.Decode(-75518369)));
                }
                else if (font.GetValue(StringResolver.Decode(-75518283)) is ValueReference)
                {
                    ObjectArray2 descendants = this.ResolveArray(font.GetValue(StringResolver.Decode(-75518283)));
                    descendantFont = this.ResolveDictionary(descendants.GetChildren()[0]);
                    if (descendantFont.ContainsKey2(StringResolver.Decode(-75518369)))
                        fontDescriptor = this.ResolveDictionary(descendantFont.GetValue(StringResolver.Decode(-75518369)));
                }
            }

            // The descendant and its descriptor are found as in ResolveFontReferences; without a
            // descriptor nothing is changed.
            if (fontDescriptor == null)
                return;

            EmbeddedFont2 embeddedFont = new EmbeddedFont2((PdfObject2)font);
            // bits holds one mask per bit position, so code c sets bits[c % 8] in byte c / 8.
            // Example: code 10 sets bits[2] in byte 1, and the largest code, last after sorting,
            // sizes the array.
            byte[] bits = { 128, 64, 32, 16, 8, 4, 2, 1 };
            if (font.ContainsKey2(StringResolver.Decode(-75528085)))
            {
                embeddedFont.GetGlyphIndexMap();
                if (embeddedFont.GetCodeToNameMap() != null && embeddedFont.GetCodeToNameMap().Count != 0)
                {
                    Dictionary<double, string> codeToName = embeddedFont.GetCodeToNameMap();
                    byte[] cidSet = null;
                    // The set comes from the glyph index map when that map has at least as many
                    // entries as the code-to-name map, otherwise from the code-to-name keys cast
                    // to int. Without a code map, the shared character names are used instead.
                    if (embeddedFont.GetGlyphIndexMap() != null && embeddedFont.GetGlyphIndexMap().Count > 0 && embeddedFont.GetGlyphIndexMap().Count >= embeddedFont.GetCodeToNameMap().Count)
                    {
                        int[] glyphs = new int[embeddedFont.GetGlyphIndexMap().Count];
                        embeddedFont.GetGlyphIndexMap().Keys.CopyTo(glyphs, 0);
                        Array.Sort(glyphs);
                        cidSet = new byte[glyphs[glyphs.Length - 1] / 8 + 1];
                        for (int index = 0; index < glyphs.Length; index++)
                        {
                            int glyph = glyphs[index];
                            cidSet[glyph / 8] |= bits[glyph % 8];
                        }
                    }

                    if (cidSet == null)
                    {
                        double[] codes = new double[codeToName.Count];
                        codeToName.Keys.CopyTo(codes, 0);
                        Array.Sort(codes);
                        cidSet = new byte[(int)codes[codes.Length - 1] / 8 + 1];
                        for (int index = 0; index < codes.Length; index++)
                        {
                            int code = (int)codes[index];
                            cidSet[code / 8] |= bits[code % 8];
                        }
                    }

                    font.MarkDirty();
                    PdfStream2 cidSetStream = new PdfStream2();
                    cidSetStream.AppendBytes(cidSet);
                    // The set is stored in a new stream behind a new ValueReference, replacing any
                    // earlier value under that descriptor key.
                    fontDescriptor.SetValue(StringResolver.Decode(-75601329), new ValueReference((PdfObject2)cidSetStream));
                    fontDescriptor.MarkDirty();
                }
                else if (embeddedFont.GetSharedCharNames() != null && embeddedFont.GetSharedCharNames().Count > 0)
                {
                    Dictionary<int, string> charNames = embeddedFont.GetSharedCharNames();
                    int[] codes = new int[charNames.Count];
                    charNames.Keys.CopyTo(codes, 0);
                    Array.Sort(codes);
                    byte[] cidSet = new byte[codes[codes.Length - 1] / 8 + 1];
                    for (int index = 0; index < codes.Length; index++)
                    {
                        int code = codes[index];
                        cidSet[code / 8] |= bits[code % 8];
                    }

                    PdfStream2 cidSetStream = new PdfStream2();
                    cidSetStream.AppendBytes(cidSet);
                    fontDescriptor.SetValue(StringResolver.Decode(-75601329), new ValueReference((PdfObject2)cidSetStream));
                    fontDescriptor.MarkDirty();
                }
            }
            else
            {
                // Without the checked font key, only the glyph index map is used, and a descendant
                // lacking one entry gets a fixed name added.
                byte[] cidSet = null;
                if (embeddedFont.GetGlyphIndexMap() != null && embeddedFont.GetGlyphIndexMap().Count > 0)
                {
                    int[] glyphs = new int[embeddedFont.GetGlyphIndexMap().Count];
                    embeddedFont.GetGlyphIndexMap().Keys.CopyTo(glyphs, 0);
                    Array.Sort(glyphs);
                    cidSet = new byte[glyphs[glyphs.Length - 1] / 8 + 1];
                    for (int index = 0; index < glyphs.Length; index++)
                    {
                        int glyph = glyphs[index];
                        cidSet[glyph / 8] |= bits[glyph % 8];
                    }
                }
                if (descendantFont != null && !descendantFont.ContainsKey2(StringResolver.Decode(-75518821)))
                {
                    descendantFont.GetEntries().Add(new PdfName(StringResolver.Decode(-75518821)), new PdfName(StringResolver.Decode(-75517994)));
                    descendantFont.MarkDirty();
                }
                if (cidSet != null)
                {
                    PdfStream2 cidSetStream = new PdfStream2();
                    cidSetStream.AppendBytes(cidSet);
                    fontDescriptor.SetValue(StringResolver.Decode(-75601329), new ValueReference((PdfObject2)cidSetStream));
                    fontDescriptor.MarkDirty();
                }
            }

            // When bit 4 is set in the descriptor's integer value, the value becomes 34. Example:
            // 36 becomes 34, while 32 stays unchanged.
            if (fontDescriptor.ContainsKey2(StringResolver.Decode(-75605507)) && ((fontDescriptor.GetValue(StringResolver.Decode(-75605507)) as NumericValue).IntValue() & 4) != 0)
            {
                fontDescriptor.SetValue(StringResolver.Decode(-75605507), new NumericValue(34));
                font.MarkDirty();
            }
            // In the branch with the checked font key no descendant entry was added above, so
            // composite fonts get it here.
            if (embeddedFont.IsCompositeFont() && descendantFont != null && !descendantFont.ContainsKey2(StringResolver.Decode(-75518821)))
            {
                descendantFont.SetValue(StringResolver.Decode(-75518821), new PdfName(StringResolver.Decode(-75517994)));
                descendantFont.MarkDirty();
            }
        }
    }

    /// <summary>
    /// Without a form, the page XObjects are rewritten through ProcessPageFonts and nothing else is
    /// done. Otherwise one form entry is removed along with SetNeedAppearances(false), and default
    /// resource fonts are substituted. Each field then has its fonts substituted, the widget
    /// appearances of known field kinds rebuilt, and its dictionary edited by ProcessField.
    /// </summary>
    private void ProcessAcroForm(PdfDocument3 document)
    {
        if (document.GetAcroForm() == null)
        {
            this.ProcessPageFonts(document);
            return;
        }

        PropertyBag3 form = this.ResolveDictionary(document.GetAcroForm().GetDictionary());
        if (form.ContainsKey2(StringResolver.Decode(-75619328)))
        {
            form.Remove(StringResolver.Decode(-75619328));
            form.MarkDirty();
            document.GetAcroForm().SetNeedAppearances(false);
        }

        if (document.GetAcroForm().GetDefaultResources().ContainsKey2(StringResolver.Decode(-75596960)))
            this.ProcessFontMap(null, this.ResolveDictionary(document.GetAcroForm().GetDefaultResources().GetValue(StringResolver.Decode(-75596960))), true);

        // A form without fields also falls back to ProcessPageFonts, so page XObjects are
        // rewritten here only in that case.
        if (document.GetAcroForm().GetFields() == null || document.GetAcroForm().GetFields().GetCount() <= 0)
        {
            this.ProcessPageFonts(document);
            return;
        }

        foreach (DocumentNode2 field in document.GetAcroForm().GetFields())
        {
            PropertyBag3 properties = field.GetProperties();
            if (properties.ContainsKey2(StringResolver.Decode(-75577821)))
            {
                // ImageResourceCache is tested first; both branches send the field's font
                // sub-dictionary to ProcessFontMap with wrapped references.
                if (properties.GetValue(StringResolver.Decode(-75577821)) is ImageResourceCache)
                {
                    ImageResourceCache fieldResources = this.ResolveResources(properties.GetValue(StringResolver.Decode(-75577821)));
                    if (fieldResources.ContainsKey2(StringResolver.Decode(-75596960)))
                        this.ProcessFontMap(null, this.ResolveDictionary(fieldResources.GetValue(StringResolver.Decode(-75596960))), true);
                }
                else if (properties.GetValue(StringResolver.Decode(-75577821)) is PropertyBag3)
                {
                    PropertyBag3 fieldResources = this.ResolveDictionary(properties.GetValue(StringResolver.Decode(-75577821)));
                    if (fieldResources.ContainsKey2(StringResolver.Decode(-75596960)))
                        this.ProcessFontMap(null, this.ResolveDictionary(fieldResources.GetValue(StringResolver.Decode(-75596960))), true);
                }
            }

            // true is passed for GroupElement and ListBinding children, which makes
            // ProcessWidgetAppearance nest the appearance under a named state and set that state
            // on the widget; other kinds pass false.
            if (field.GetProperties().ContainsKey2(StringResolver.Decode(-75619268)))
            {
                if (field is ChoiceField)
                {
                    foreach (LocaleSelection option in (field as ChoiceField).GetOptions())
                        this.ProcessWidgetAppearance(option.GetSource(), false);
                }
                else if (field is GroupElement)
                {
                    foreach (ShallowCloneable child in (field as GroupElement).GetChildren())
                        this.ProcessWidgetAppearance(child.GetSource(), true);
                }
                else if (field is ListBinding)
                {
                    foreach (SettingsSnapshot cell in (field as ListBinding).Cells())
                        this.ProcessWidgetAppearance(cell.GetSource(), true);
                }
                else if (field is ContainerElement)
                {
                    foreach (CloneableNode2 child in (field as ContainerElement).Children())
                        this.ProcessWidgetAppearance(child.GetSource(), false);
                }
                else if (field is ChoiceControlBase)
                {
                    foreach (ColorStyleElement item in (field as ChoiceControlBase).Items())
                        this.ProcessWidgetAppearance(item.GetSource(), false);
                }
                else if (field is TextFieldWidget)
                {
                    foreach (CopyableElement widget in (field as TextFieldWidget).GetChildWidgets())
                        this.ProcessWidgetAppearance(widget.GetSource(), false);
                }
                else if (field is ContainerItem)
                {
                    foreach (CloneableBase child in (field as ContainerItem).Children())
                        this.ProcessWidgetAppearance(child.GetSource(), false);
                }
            }

            this.ProcessField(properties, field);
        }
    }

    /// <summary>
    /// Despite its name, this rewrites every entry of each page's XObject sub-dictionary through
    /// RewriteFormXObject; pages without resources are skipped.
    /// </summary>
    private void ProcessPageFonts(PdfDocument3 document)
    {
        foreach (object item in document.GetPages())
        {
            ImageResourceCache resources = ((DocumentCanvas)item).GetResources();
            if (resources == null)
                continue;

            if (resources.ContainsKey2(StringResolver.Decode(-75517593)))
            {
                PropertyBag3 xObjects = this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75517593)));
                if (xObjects == null)
                    continue;

                foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)xObjects.GetKeys()))
                    this.RewriteFormXObject(this.ResolveDictionary(xObjects[key]), key.GetName());
            }
        }
    }

    /// <summary>
    /// Removes two keys and normalises the appearance. With both entries present the second is
    /// dropped; a ParameterSlot first entry is replaced by CreateEmptyAppearance. With useOnState,
    /// a stream is wrapped under the state name and that state set on the widget. A widget without
    /// appearance gets an empty one.
    /// </summary>
    private void ProcessWidgetAppearance(PropertyBag3 widget, bool useOnState)
    {
        if (widget.ContainsKey2(StringResolver.Decode(-75519770)))
        {
            widget.Remove(StringResolver.Decode(-75519770));
            widget.MarkDirty();
        }
        if (widget.ContainsKey2(StringResolver.Decode(-75685348)))
        {
            widget.Remove(StringResolver.Decode(-75685348));
            widget.MarkDirty();
        }

        if (widget.ContainsKey2(StringResolver.Decode(-75574937)))
        {
            PropertyBag3 appearance = this.ResolveDictionary(widget.GetValue(StringResolver.Decode(-75574937)));
            if (appearance.ContainsKey2(StringResolver.Decode(-75684883)) && appearance.ContainsKey2(StringResolver.Decode(-75685673)))
            {
                if (appearance.GetValue(StringResolver.Decode(-75685673)) is ParameterSlot)
                {
                    if (useOnState)
                    {
                        widget.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(true));
                        widget.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                    }
                    else
                    {
                        widget.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(false));
                    }
                    widget.MarkDirty();
                }
                else if (useOnState)
                {
                    PropertyBag3 normal = this.ResolveDictionary(appearance.GetValue(StringResolver.Decode(-75685673)));
                    if (normal != null && normal is PdfStream2)
                    {
                        ValueReference reference = new ValueReference(appearance.GetValue(StringResolver.Decode(-75685673)));
                        appearance.SetValue(StringResolver.Decode(-75685673), new PropertyBag3());
                        (appearance.GetValue(StringResolver.Decode(-75685673)) as PropertyBag3).SetValue(StringResolver.Decode(-75576586), reference);
                        widget.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                        appearance.MarkDirty();
                        widget.MarkDirty();
                    }
                }
                appearance.Remove(StringResolver.Decode(-75684883));
                appearance.MarkDirty();
            }
            else if (appearance.ContainsKey2(StringResolver.Decode(-75685673)))
            {
                if (appearance.GetValue(StringResolver.Decode(-75685673)) is ParameterSlot)
                {
                    if (useOnState)
                    {
                        widget.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(true));
                        widget.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                    }
                    else
                    {
                        widget.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(false));
                    }
                }
                else if (useOnState)
                {
                    ValueReference reference = new ValueReference(appearance.GetValue(StringResolver.Decode(-75685673)));
                    appearance.SetValue(StringResolver.Decode(-75685673), new PropertyBag3());
                    (appearance.GetValue(StringResolver.Decode(-75685673)) as PropertyBag3).SetValue(StringResolver.Decode(-75576586), reference);
                    widget.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                    appearance.MarkDirty();
                    widget.MarkDirty();
                }
                widget.MarkDirty();
            }

            if (appearance.ContainsKey2(StringResolver.Decode(-75685673)))
            {
                // Only entries that resolve to a stream are rewritten, with no resources; a state
                // dictionary created above resolves to null and is skipped.
                foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)appearance.GetEntries().Keys))
                {
                    PdfStream2 stream = this.ResolveStream(appearance.GetEntries()[key]);
                    if (stream == null)
                        continue;
                    this.RewriteStream(stream, key.GetName(), null, true);
                }
            }
        }
        else
        {
            if (useOnState)
            {
                widget.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(true));
                widget.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
            }
            else
            {
                widget.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(false));
            }
            widget.MarkDirty();
        }
    }

    /// <summary>
    /// Removes two keys and replaces a third value with AnnotationItem(false). With both appearance
    /// entries, the second is dropped; with only the second, its state streams get their fonts
    /// substituted. The first entry's fonts are substituted and its streams rewritten, and group
    /// fields wrap it under the state name. A missing or ParameterSlot appearance is replaced by
    /// CreateEmptyAppearance.
    /// </summary>
    private void ProcessField(PdfObject2 fieldObject, DocumentNode2 field)
    {
        PropertyBag3 dictionary = this.ResolveDictionary(fieldObject);
        if (dictionary.ContainsKey2(StringResolver.Decode(-75519770)))
        {
            dictionary.Remove(StringResolver.Decode(-75519770));
            dictionary.MarkDirty();
        }
        if (dictionary.ContainsKey2(StringResolver.Decode(-75685348)))
        {
            dictionary.Remove(StringResolver.Decode(-75685348));
            dictionary.MarkDirty();
        }
        if (dictionary.ContainsKey2(StringResolver.Decode(-75619328)))
            dictionary.SetValue(StringResolver.Decode(-75619328), new AnnotationItem(false));

        bool isGroup = field is GroupElement;

        if (dictionary.ContainsKey2(StringResolver.Decode(-75574937)))
        {
            PropertyBag3 appearance = this.ResolveDictionary(dictionary.GetValue(StringResolver.Decode(-75574937)));
            if (appearance.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                if (appearance.ContainsKey2(StringResolver.Decode(-75685673)))
                {
                    appearance.Remove(StringResolver.Decode(-75684883));
                    appearance.MarkDirty();
                }
                else
                {
                    PropertyBag3 down = this.ResolveDictionary(appearance.GetValue(StringResolver.Decode(-75684883)));
                    if (down.ContainsKey3(new PdfName(StringResolver.Decode(-75683411))))
                    {
                        PdfStream2 stream = this.ResolveStream(down[new PdfName(StringResolver.Decode(-75683411))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                    if (down.ContainsKey3(new PdfName(StringResolver.Decode(-75576586))))
                    {
                        PdfStream2 stream = this.ResolveStream(down[new PdfName(StringResolver.Decode(-75576586))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                }
            }

            if (appearance.ContainsKey2(StringResolver.Decode(-75685673)))
            {
                PdfStream2 normalStream = this.ResolveStream(appearance.GetValue(StringResolver.Decode(-75685673)));
                if (normalStream != null)
                {
                    if (isGroup)
                    {
                        ValueReference reference = new ValueReference(appearance.GetValue(StringResolver.Decode(-75685673)));
                        appearance.SetValue(StringResolver.Decode(-75685673), new PropertyBag3());
                        (appearance.GetValue(StringResolver.Decode(-75685673)) as PropertyBag3).SetValue(StringResolver.Decode(-75576586), reference);
                        dictionary.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                        appearance.MarkDirty();
                    }
                    if (normalStream.ContainsKey2(StringResolver.Decode(-75517609)))
                    {
                        PropertyBag3 resources = this.ResolveDictionary(normalStream.GetValue(StringResolver.Decode(-75517609)));
                        if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75596960)))
                            this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                    }
                    this.RewriteStream(normalStream, string.Empty, null, true);
                }
                else
                {
                    PropertyBag3 normal = this.ResolveDictionary(appearance.GetValue(StringResolver.Decode(-75685673)));
                    if (normal != null)
                    {
                        if (isGroup)
                        {
                            ValueReference reference = new ValueReference(appearance.GetValue(StringResolver.Decode(-75685673)));
                            appearance.SetValue(StringResolver.Decode(-75685673), new PropertyBag3());
                            (appearance.GetValue(StringResolver.Decode(-75685673)) as PropertyBag3).SetValue(StringResolver.Decode(-75576586), reference);
                            dictionary.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                            appearance.MarkDirty();
                        }
                        else
                        {
                            foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)normal.GetKeys()))
                            {
                                PdfStream2 stateStream = this.ResolveStream(normal[key]);
                                if (stateStream != null)
                                {
                                    if (stateStream.ContainsKey2(StringResolver.Decode(-75517609)))
                                    {
                                        PropertyBag3 resources = this.ResolveDictionary(stateStream.GetValue(StringResolver.Decode(-75517609)));
                                        if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                            this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                                    }
                                }
                                else
                                {
                                    // A state entry that is not a stream replaces the field's
                                    // whole appearance with an empty one, while this loop
                                    // continues over the old state dictionary.
                                    dictionary.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(false));
                                    dictionary.MarkDirty();
                                }
                            }
                        }

                        if (normal.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(normal.GetValue(StringResolver.Decode(-75517609)));
                            if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }

                        foreach (PdfName key in new List<PdfName>((IEnumerable<PdfName>)normal.GetEntries().Keys))
                        {
                            PdfStream2 stateStream = this.ResolveStream(normal.GetEntries()[key]);
                            if (stateStream != null)
                                this.RewriteStream(stateStream, key.GetName(), null, true);
                        }
                    }
                    else if (appearance.GetValue(StringResolver.Decode(-75685673)) is ParameterSlot)
                    {
                        if (isGroup)
                        {
                            dictionary.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(true));
                            dictionary.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                        }
                        else
                        {
                            dictionary.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(false));
                        }
                        dictionary.MarkDirty();
                    }
                }
            }

            if (!appearance.ContainsKey2(StringResolver.Decode(-75685673)) && !appearance.ContainsKey2(StringResolver.Decode(-75684883)))
            {
                if (isGroup)
                {
                    dictionary.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(true));
                    dictionary.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
                }
                else
                {
                    dictionary.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(false));
                }
                dictionary.MarkDirty();
            }
        }
        else
        {
            if (isGroup)
            {
                dictionary.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(true));
                dictionary.SetValue(StringResolver.Decode(-75564402), new PdfName(StringResolver.Decode(-75576586)));
            }
            else
            {
                dictionary.SetValue(StringResolver.Decode(-75574937), this.CreateEmptyAppearance(false));
            }
            dictionary.MarkDirty();
        }

        // Streams under three state names in both sub-entries of another nested dictionary also
        // have their fonts substituted with wrapped references.
        if (dictionary.ContainsKey2(StringResolver.Decode(-75577383)))
        {
            PropertyBag3 characteristics = this.ResolveDictionary(dictionary.GetValue(StringResolver.Decode(-75577383)));
            if (characteristics != null && characteristics.GetEntries().Count > 0)
            {
                if (characteristics.ContainsKey2(StringResolver.Decode(-75684883)))
                {
                    PropertyBag3 down = this.ResolveDictionary(characteristics.GetValue(StringResolver.Decode(-75684883)));
                    if (down.ContainsKey3(new PdfName(StringResolver.Decode(-75683411))))
                    {
                        PdfStream2 stream = this.ResolveStream(down[new PdfName(StringResolver.Decode(-75683411))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                    if (down.ContainsKey3(new PdfName(StringResolver.Decode(-75576584))))
                    {
                        PdfStream2 stream = this.ResolveStream(down[new PdfName(StringResolver.Decode(-75576584))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                    if (down.ContainsKey3(new PdfName(StringResolver.Decode(-75576586))))
                    {
                        PdfStream2 stream = this.ResolveStream(down[new PdfName(StringResolver.Decode(-75576586))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                }
                if (characteristics.ContainsKey2(StringResolver.Decode(-75685673)))
                {
                    PropertyBag3 normal = this.ResolveDictionary(characteristics.GetValue(StringResolver.Decode(-75685673)));
                    if (normal.ContainsKey3(new PdfName(StringResolver.Decode(-75683411))))
                    {
                        PdfStream2 stream = this.ResolveStream(normal[new PdfName(StringResolver.Decode(-75683411))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                    if (normal.ContainsKey3(new PdfName(StringResolver.Decode(-75576584))))
                    {
                        PdfStream2 stream = this.ResolveStream(normal[new PdfName(StringResolver.Decode(-75576584))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                    if (normal.ContainsKey3(new PdfName(StringResolver.Decode(-75576586))))
                    {
                        PdfStream2 stream = this.ResolveStream(normal[new PdfName(StringResolver.Decode(-75576586))]);
                        if (stream.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 resources = this.ResolveDictionary(stream.GetValue(StringResolver.Decode(-75517609)));
                            if (resources.ContainsKey2(StringResolver.Decode(-75596960)))
                                this.ProcessFontMap(null, this.ResolveDictionary(resources.GetValue(StringResolver.Decode(-75596960))), true);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Builds a new appearance dictionary around a stream whose bytes are the operand separator in
    /// UTF-8, with fixed values 0, 0, 139.5, 13.1151 in boundingBox and resources pointing to a new
    /// ParameterSlot. withOnState puts the stream in a nested dictionary under the state name
    /// rather than directly under the first key.
    /// </summary>
    private PropertyBag3 CreateEmptyAppearance(bool withOnState)
    {
        PropertyBag3 appearance = new PropertyBag3();
        PdfStream2 stream = new PdfStream2(new PropertyBag3(), Encoding.UTF8.GetBytes(StringResolver.Decode(-75665965)));
        stream[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75517593));
        stream[StringResolver.Decode(-75517609)] = new ValueReference((PdfObject2)new ParameterSlot());
        stream[StringResolver.Decode(-75501114)] = new PdfName(StringResolver.Decode(-75501101));
        double[] boundingBox = { 0d, 0d, 139.5, 13.1151 };
        stream[StringResolver.Decode(-75622485)] = new ObjectArray2(boundingBox);
        stream[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75759573));
        if (!withOnState)
        {
            appearance[StringResolver.Decode(-75685673)] = new ValueReference((PdfObject2)stream);
        }
        else
        {
            PropertyBag3 states = new PropertyBag3();
            states[StringResolver.Decode(-75576586)] = new ValueReference((PdfObject2)stream);
            appearance[StringResolver.Decode(-75685673)] = states;
        }
        return appearance;
    }

    /// <summary>
    /// The old identifier entry is removed, and a referenced value under a second key is removed
    /// from the object table by index together with its trailer entry. The result of
    /// CreateIdentifiers, from a StandardSecurityHandler on fresh EncryptionSettings, is stored
    /// under the first key. Conformance is set through the static PdfDocument2 field, so it is not
    /// tied to this document.
    /// </summary>
    protected void ApplyPdfA1bSettings(PdfDocument3 document)
    {
        PropertyBag3 trailer = document.GetObjectTable().GetTrailer();
        if (trailer.ContainsKey2(StringResolver.Decode(-75526030)))
            trailer.GetEntries().Remove(new PdfName(StringResolver.Decode(-75526030)));

        if (trailer.ContainsKey2(StringResolver.Decode(-75619084)))
        {
            if (trailer.GetValue(StringResolver.Decode(-75619084)) is ValueReference encryptReference && (object)encryptReference.GetKey() != null)
            {
                int index = document.GetObjectTable().GetEntries().IndexOf(encryptReference.GetKey());
                if (index >= 0)
                    document.GetObjectTable().GetEntries().RemoveAt(index);
            }
            trailer.GetEntries().Remove(new PdfName(StringResolver.Decode(-75619084)));
        }

        EncryptionSettings encryption = document.CreateEncryptionSettings();
        encryption.SetDictionary(new StandardSecurityHandler());
        trailer[StringResolver.Decode(-75526030)] = encryption.GetDictionary().CreateIdentifiers();
        trailer.MarkDirty();
        PdfDocument2.conformance = PdfConformance.Pdf_A1B;
    }

    /// <summary>
    /// Conformance is switched off while the metadata is rebuilt; ApplyPdfA1bSettings sets it
    /// afterwards. The catalog's metadata entry and writer are dropped, isEnabled is turned on
    /// while properties are edited, and the rebuilt metadata is stored back under the same catalog
    /// key before isEnabled is turned off again.
    /// </summary>
    protected void SetupXmpMetadata(PdfDocument3 document)
    {
        document.SetConformance(PdfConformance.None);

        if (document.GetCatalog().ContainsKey2(StringResolver.Decode(-75624401)))
        {
            document.GetCatalog().Remove(StringResolver.Decode(-75624401));
            document.GetCatalog().SetMetadataWriter(null);
        }

        DocumentSettings2 settings = document.GetDocumentSettings();
        settings.isEnabled = true;

        if (settings.GetProperties() != null)
        {
            // An entry holding an empty TextValue is removed and the creation date set to now in
            // its place; another entry is removed unconditionally.
            if (settings.GetProperties().ContainsKey2(StringResolver.Decode(-75526475)) && (settings.GetProperties().GetValue(StringResolver.Decode(-75526475)) as TextValue).GetText() == string.Empty)
            {
                settings.GetProperties().Remove(StringResolver.Decode(-75526475));
                settings.SetCreationDate(DateTime.Now);
            }
            if (settings.GetProperties().ContainsKey2(StringResolver.Decode(-75526568)))
                settings.GetProperties().Remove(StringResolver.Decode(-75526568));
        }

        settings.SetModifiedDate(DateTime.Now);

        string author = document.GetDocumentSettings().GetAuthor();
        // Passing the author through ASCII bytes replaces every character outside ASCII with '?',
        // and decoding those bytes as UTF-8 leaves the remaining characters unchanged. Example: an
        // author name with an accented letter gets '?' in its place.
        byte[] authorBytes = Encoding.ASCII.GetBytes(author);
        document.GetDocumentSettings().SetAuthor(Encoding.UTF8.GetString(authorBytes));

        PdfaMetadataWriter metadata = settings.GetContent();
        metadata.GetNamespaceManager().AddNamespace(StringResolver.Decode(-75567188), StringResolver.Decode(-75567175));
        // A new description element carries three qualified attributes: an empty value for the
        // first, and fixed values for the other two in the namespace added just above. It is then
        // appended to both the RDF description and the root description.
        XmlElement description = metadata.CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
        XmlAttribute aboutAttribute = metadata.CreateQualifiedAttribute(StringResolver.Decode(-75567277), StringResolver.Decode(-75567315), StringResolver.Decode(-75567233), StringResolver.Decode(-75665965));
        XmlAttribute partAttribute = metadata.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567303), StringResolver.Decode(-75567175), StringResolver.Decode(-75684756));
        XmlAttribute conformanceAttribute = metadata.CreateQualifiedAttribute(StringResolver.Decode(-75567188), StringResolver.Decode(-75567308), StringResolver.Decode(-75567175), StringResolver.Decode(-75685317));

        description.Attributes.Append(aboutAttribute);
        description.Attributes.Append(partAttribute);
        description.Attributes.Append(conformanceAttribute);

        metadata.GetRdfDescription().AppendChild(description);
        metadata.GetRootDescription().AppendChild(description);

        document.GetCatalog()[StringResolver.Decode(-75624401)] = new ValueReference((ISource)metadata);
        document.GetCatalog().MarkDirty();
        settings.isEnabled = false;
        settings.GetProperties().MarkDirty();
    }
}
