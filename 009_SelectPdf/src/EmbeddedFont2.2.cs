/*
 * Turns a font dictionary into a GDI+ Font and loads whatever font program the document embeds for
 * it. CreateFont picks a loader from the base font name. Each loader walks from the font
 * dictionary to a descendant font and then to its descriptor, and reads one of three embedded file
 * kinds from there. Embedded streams pass through ReadEmbeddedStream and DecodeFilters, and parsed
 * programs are cached in aric by object number, so a font file shared by several fonts is usually
 * parsed once. The loaders share state through many instance flags and fields, and BuildGlyphMaps
 * later turns the widths array into code-to-width maps.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

internal sealed partial class EmbeddedFont2
{
    public Font CreateFont(float fontSize)
    {
        fontLoadFailed = true;
        string fontName = GetFontName();
        Font cairoFont = null;
        // When GetFontStyle() reports Regular, the overload that takes the font name is asked
        // instead, so the name can still supply a style.
        FontStyle style =
            (GetFontStyle() == FontStyle.Regular)
            ? GetFontStyle(GetFontName())
            : GetFontStyle();

        // LoadSimpleFont sets arht when its descriptor names no embedded file. Later calls then
        // build the font straight from the unstripped name and skip every loader.
        if (arht)
        {
            // The Font constructor rejects sizes at or below zero, so a negative size is made
            // positive. A size of exactly zero builds no font and returns null.
            if (fontSize < 0)
                cairoFont = new Font(fontName, -fontSize, style, GraphicsUnit.Point);
            else if (fontSize > 0)
                cairoFont = new Font(fontName, fontSize, style, GraphicsUnit.Point);

            return cairoFont;
        }

        // The name goes through StripStyleWords only on this path. The style computed above still
        // applies to the font.
        fontName = StripStyleWords(fontName);
        if (fontSize < 0)
        {
            cairoFont = new Font(fontName, -fontSize, style, GraphicsUnit.Point);
        }
        else if (fontSize > 0)
        {
            cairoFont = new Font(fontName, fontSize, style, GraphicsUnit.Point);
        }

        // Each constant selects one loader, an empty name goes to LoadSimpleFont, and any other
        // name returns the plain font. The loaders mostly return null, so callers of CreateFont
        // can receive null.
        if (GetBaseFontName() == StringResolver.Decode(-75528296))
        {
            return LoadCidFont(cairoFont);
        }
        if (GetBaseFontName() == StringResolver.Decode(-75517404)
            || GetBaseFontName() == string.Empty
            || GetBaseFontName() == StringResolver.Decode(-75518952)
            || GetBaseFontName() == StringResolver.Decode(-75517411))
        {
            return LoadSimpleFont(cairoFont);
        }
        if (GetBaseFontName() == StringResolver.Decode(-75528045))
        {
            return LoadEncodedFont(cairoFont);
        }
        return cairoFont;
    }

    /// <summary>
    /// Any failure ends in the catch and returns null. This includes a missing key, or a cast that
    /// yields null and is then dereferenced.
    /// </summary>
    private Font LoadCidFont(Font font)
    {
        try
        {
            // descriptor starts as the font dictionary and is moved along: to the first descendant
            // and then its descriptor, or straight to the descriptor key when there are no
            // descendants.
            PropertyBag3 descriptor = dictionary;
            if (descriptor.ContainsKey2(StringResolver.Decode(-75518283)))
            {
                ObjectArray2 descendants = GetDescendantFonts(descriptor);
                // The first descendant may be stored directly or through a reference, so both
                // forms are tried.
                descriptor = descendants[0] as PropertyBag3;
                if (null == descriptor)
                    descriptor = (descendants[0] as ValueReference).GetValue() as PropertyBag3;

                // arje keeps this sub-dictionary for the three-entry check below. It stays
                // unchanged when the value is missing or is not a dictionary.
                if (descriptor.GetValue(StringResolver.Decode(-75518457)) is PropertyBag3)
                {
                    arje = descriptor.GetValue(StringResolver.Decode(-75518457)) as PropertyBag3;
                }

                if (descriptor.ContainsKey2(StringResolver.Decode(-75518821))
                    && descriptor.GetValue(StringResolver.Decode(-75518821)) is ValueReference)
                {
                    // The referenced object is read twice: as a dictionary for its filter key and
                    // as a stream for its bytes. Filters are decoded only when that key is
                    // present, and run-length decoding is not allowed.
                    ValueReference mapReference = descriptor.GetValue(StringResolver.Decode(-75518821)) as ValueReference;
                    PropertyBag3 mapDictionary = mapReference.GetValue() as PropertyBag3;
                    MemoryStream mapStream = (mapReference.GetValue() as PdfStream2).GetStream();
                    if (mapDictionary.ContainsKey2(StringResolver.Decode(-75501114)))
                    {
                        mapStream = DecodeFilters(mapStream, ReadNameList(mapDictionary), false);
                    }
                    // The position is rewound before the buffer goes to ReadCharMap, whose result
                    // is kept in arhe.
                    mapStream.Position = 0L;
                    arhe = ReadCharMap(mapStream.ToArray());
                }

                descriptor = ResolveFontDescriptor(descriptor);

                // HasMetrics is set only when all three entries exist, the first two are text, the
                // third is numeric, and they equal the two constants and a supplement of 6. Any
                // mismatch leaves HasMetrics untouched.
                if (arje != null
                    && arje.ContainsKey2(StringResolver.Decode(-75518421))
                    && arje.ContainsKey2(StringResolver.Decode(-75518406))
                    && arje.ContainsKey2(StringResolver.Decode(-75518411)))
                {
                    TextValue registry = arje.GetValue(StringResolver.Decode(-75518421)) as TextValue;
                    if (registry != null)
                    {
                        string registryText = registry.GetText();
                        TextValue ordering = arje.GetValue(StringResolver.Decode(-75518406)) as TextValue;
                        if (ordering != null)
                        {
                            string orderingText = ordering.GetText();
                            NumericValue supplement = arje.GetValue(StringResolver.Decode(-75518411)) as NumericValue;
                            if (supplement != null)
                            {
                                int supplementValue = supplement.IntValue();
                                if (registryText == StringResolver.Decode(-75517990)
                                    && orderingText == StringResolver.Decode(-75518901)
                                    && supplementValue == 6)
                                {
                                    HasMetrics = true;
                                }
                            }
                        }
                    }
                }
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518369)))
            {
                descriptor = (descriptor.GetValue(StringResolver.Decode(-75518369)) as ValueReference).GetValue() as PropertyBag3;
            }

            if (descriptor.ContainsKey2(StringResolver.Decode(-75518908)))
            {
                LoadType1FontFile(descriptor.GetValue(StringResolver.Decode(-75518908)) as ValueReference);
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518368)))
            {
                // arii and arik are set even when ariw skips the read. ariw is tested again before
                // arig is built, and BuildCidWidths runs only after that.
                arii = true;
                arik = true;
                if (!ariw)
                {
                    MemoryStream stream = ReadEmbeddedStream(descriptor.GetValue(StringResolver.Decode(-75518368)) as ValueReference, true);
                    if (!ariw)
                    {
                        arig = new OpenTypeFontReader(stream.ToArray());
                    }
                    new BinaryTableWriter();
                    BuildCidWidths();
                }
                // This is the one path of LoadCidFont that returns the passed font. The Type1 and
                // compact branches load their program and then fall through to return null.
                return font;
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518968)))
            {
                LoadCompactFontFile(descriptor.GetValue(StringResolver.Decode(-75518968)) as ValueReference);
            }
        }
        catch (Exception)
        {
            return null;
        }
        return null;
    }

    private Font LoadSimpleFont(Font font)
    {
        try
        {
            PropertyBag3 descriptor = dictionary;
            // Unlike LoadCidFont, the first descendant is only read through a reference. A direct
            // dictionary leads to a null dereference, which the catch turns into null.
            if (descriptor.ContainsKey2(StringResolver.Decode(-75518283)))
            {
                ObjectArray2 descendants = GetDescendantFonts(descriptor);
                descriptor = ResolveFontDescriptor((descendants[0] as ValueReference).GetValue() as PropertyBag3);
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518369)))
            {
                descriptor = (descriptor.GetValue(StringResolver.Decode(-75518369)) as ValueReference).GetValue() as PropertyBag3;
            }

            if (descriptor.ContainsKey2(StringResolver.Decode(-75518908)))
            {
                LoadType1FontFile(descriptor.GetValue(StringResolver.Decode(-75518908)) as ValueReference);
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518368)))
            {
                arii = true;
                arik = true;
                // Run-length decoding is allowed here. The reader gets a copy of the bytes through
                // ToArray, so the stream can be disposed after BuildCidWidths.
                MemoryStream stream = ReadEmbeddedStream(descriptor.GetValue(StringResolver.Decode(-75518368)) as ValueReference, true);
                if (!ariw)
                {
                    arig = new OpenTypeFontReader(stream.ToArray());
                }
                BuildCidWidths();
                stream.Dispose();
                return font;
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518968)))
            {
                LoadCompactFontFile(descriptor.GetValue(StringResolver.Decode(-75518968)) as ValueReference);
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518934)))
            {
                // When the descriptor holds none of the file keys but has a text entry under this
                // key, a new Font is built from that text with GetFontSize and GetFontStyle. The
                // passed font is not used in this case.
                return new Font((descriptor.GetValue(StringResolver.Decode(-75518934)) as TextValue).GetText(), GetFontSize(), GetFontStyle());
            }
            else
            {
                // No embedded file and no named font were found. Setting arht makes later
                // CreateFont calls skip the loaders.
                arht = true;
            }
        }
        catch (Exception)
        {
            return null;
        }
        return null;
    }

    private Font LoadEncodedFont(Font font)
    {
        try
        {
            PropertyBag3 descriptor = dictionary;
            // Differences are applied only when the encoding entry is a reference; a direct
            // encoding dictionary is skipped.
            if (descriptor.ContainsKey2(StringResolver.Decode(-75528045))
                && descriptor.GetValue(StringResolver.Decode(-75528045)) is ValueReference)
            {
                PropertyBag3 encoding = (descriptor.GetValue(StringResolver.Decode(-75528045)) as ValueReference).GetValue() as PropertyBag3;
                if (encoding.ContainsKey2(StringResolver.Decode(-75528030)))
                {
                    ObjectArray2 differences = encoding.GetValue(StringResolver.Decode(-75528030)) as ObjectArray2;
                    if (null == differences)
                        differences = (encoding.GetValue(StringResolver.Decode(-75528030)) as ValueReference).GetValue() as ObjectArray2;

                    // A number sets the current code, and each name takes the current code before
                    // the code advances. For example, [32 /a /b 40 /c] gives 32→a, 33→b and 40→c.
                    // Names before any number start at 0, existing aria entries are never
                    // overwritten, and an item of any other type throws.
                    int code = 0;
                    for (int index = 0; index < differences.GetCount(); index++)
                    {
                        PdfObject2 item = differences[index];
                        if (item is NumericValue)
                        {
                            code = (item as NumericValue).IntValue();
                        }
                        else
                        {
                            string glyphName = (item as PdfName).GetName();
                            if (!aria.ContainsKey(code))
                            {
                                aria.Add(code, glyphName);
                            }
                            code++;
                        }
                    }
                }
            }

            if (descriptor.ContainsKey2(StringResolver.Decode(-75518283)))
            {
                ObjectArray2 descendants = GetDescendantFonts(descriptor);
                descriptor = ResolveFontDescriptor((descendants[0] as ValueReference).GetValue() as PropertyBag3);
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518369)) && !IsIdentityEncoding())
            {
                descriptor = (descriptor.GetValue(StringResolver.Decode(-75518369)) as ValueReference).GetValue() as PropertyBag3;
            }

            if (descriptor.ContainsKey2(StringResolver.Decode(-75518908)))
            {
                LoadType1FontFile(descriptor.GetValue(StringResolver.Decode(-75518908)) as ValueReference);
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518368)))
            {
                arii = true;
                arik = true;
                // Run-length decoding is off here. GetBuffer hands over the stream's own buffer
                // without copying, and ReadEmbeddedStream trimmed its Capacity to Length first.
                MemoryStream stream = ReadEmbeddedStream(descriptor.GetValue(StringResolver.Decode(-75518368)) as ValueReference, false);
                byte[] data = stream.GetBuffer();
                if (!ariw)
                {
                    arig = new OpenTypeFontReader(data);
                }
                new BinaryTableWriter();
                BuildCidWidths();
                return font;
            }
            else if (descriptor.ContainsKey2(StringResolver.Decode(-75518968)))
            {
                LoadCompactFontFile(descriptor.GetValue(StringResolver.Decode(-75518968)) as ValueReference);
            }
        }
        catch (Exception)
        {
            return null;
        }
        return null;
    }

    /// <summary>
    /// Returns the descendants array whether it is stored directly or through a reference. It
    /// returns null when the key is missing or holds anything else, and callers index the result
    /// without checking, so that case ends in their catch.
    /// </summary>
    private ObjectArray2 GetDescendantFonts(PropertyBag3 font)
    {
        string key = StringResolver.Decode(-75518283);
        ObjectArray2 descendants = null;
        if (font.GetValue(key) is ObjectArray2)
        {
            descendants = font.GetValue(key) as ObjectArray2;
        }
        if (font.GetValue(key) is ValueReference)
        {
            descendants = (font.GetValue(key) as ValueReference).GetValue() as ObjectArray2;
        }
        return descendants;
    }

    /// <summary>
    /// Follows a reference to the descriptor when needed. It falls back to the given dictionary, so
    /// callers can always continue the lookup on the result.
    /// </summary>
    private PropertyBag3 ResolveFontDescriptor(PropertyBag3 font)
    {
        string key = StringResolver.Decode(-75518369);
        if (font.GetValue(key) is ValueReference)
        {
            return (font.GetValue(key) as ValueReference).GetValue() as PropertyBag3;
        }
        if (font.GetValue(key) is PropertyBag3)
        {
            return font.GetValue(key) as PropertyBag3;
        }
        return font;
    }

    private void LoadType1FontFile(ValueReference reference)
    {
        arih = true;
        UseSymbolEncoding = true;
        arik = true;
        // Parsed programs are cached in aric by the file's object number. A hit only restores ariz
        // and returns, leaving arja, fontFileName and the program reader as they were.
        long objectNumber = reference.GetKey().ObjectNumber;
        if (aric.ContainsKey(objectNumber))
        {
            ariz = aric[objectNumber];
            return;
        }

        MemoryStream stream = ReadEmbeddedStream(reference, false);
        byte[] data = stream.ToArray();
        SetFontProgram(new Type1FontReader());
        // The decoded stream stays in arja, while parsing works on the copied bytes in data.
        arja = stream;
        ReadFontFileName(reference.GetValue() as PropertyBag3);
        // When the file's name equals this constant, IsBold is set and the program is neither
        // parsed nor cached. The same file is therefore read again on every call.
        if (fontFileName == StringResolver.Decode(-75518889))
        {
            IsBold = true;
            return;
        }
        IsBold = false;
        ariz = GetFontProgram().Parse(data);
        aric.Add(objectNumber, ariz);
    }

    private void LoadCompactFontFile(ValueReference reference)
    {
        UseSymbolEncoding = true;
        arhy = true;
        arik = true;
        long objectNumber = reference.GetKey().ObjectNumber;
        if (aric.ContainsKey(objectNumber))
        {
            ariz = aric[objectNumber];
            return;
        }

        MemoryStream stream = ReadEmbeddedStream(reference, false);
        byte[] data = stream.ToArray();
        // A new parser replaces ario only on a cache miss; a hit keeps the earlier parser.
        ario = new FontFileParser();
        arij = true;
        arja = stream;
        ReadFontFileName(reference.GetValue() as PropertyBag3);
        if (fontFileName == StringResolver.Decode(-75518889))
        {
            IsBold = true;
            return;
        }
        IsBold = false;
        ariz = ario.ParseBuffer(data);
        aric.Add(objectNumber, ariz);
        // SetCompositeFont runs only after a fresh parse, using the parser's hasPredefinedNames.
        // It is skipped on a cache hit and in the early-return name case.
        SetCompositeFont(ario.hasPredefinedNames);
    }

    private void ReadFontFileName(PropertyBag3 fontFile)
    {
        // The font file's own dictionary wins over the font dictionary. When neither has the key,
        // fontFileName keeps its previous value, and that is what the callers compare. A value
        // that is not a name throws inside the callers' try.
        string key = StringResolver.Decode(-75527467);
        if (fontFile.ContainsKey2(key))
        {
            fontFileName = (fontFile.GetValue(key) as PdfName).GetName();
        }
        else if (dictionary.ContainsKey2(key))
        {
            fontFileName = (dictionary.GetValue(key) as PdfName).GetName();
        }
    }

    private MemoryStream ReadEmbeddedStream(ValueReference reference, bool allowRunLength)
    {
        PropertyBag3 fontFile = reference.GetValue() as PropertyBag3;
        MemoryStream stream = DecodeFilters((reference.GetValue() as PdfStream2).GetStream(), ReadNameList(fontFile), allowRunLength);
        // Trimming Capacity to Length lets a later GetBuffer call see exactly the decoded bytes
        // with no spare tail.
        stream.Capacity = (int)stream.Length;
        return stream;
    }

    private MemoryStream DecodeFilters(MemoryStream stream, string[] filters, bool allowRunLength)
    {
        // A null filter list returns the stream unchanged. Otherwise filters apply in listed
        // order, each taking the previous output. Unknown names are skipped, two names both lead
        // to DecryptStream, and run-length decoding runs only when allowRunLength is true.
        if (filters == null)
            return stream;

        foreach (string filter in filters)
        {
            if (filter == StringResolver.Decode(-75518807) || filter == StringResolver.Decode(-75518809))
            {
                stream = DecryptStream(stream);
            }
            else if (filter == StringResolver.Decode(-75501101))
            {
                stream = InflateStream(stream);
            }
            else if (allowRunLength && filter == StringResolver.Decode(-75518874))
            {
                stream = DecodeRunLength(stream);
            }
        }
        return stream;
    }

    /// <summary>
    /// A header of 0 to 127 copies the next header+1 bytes, a header of 129 to 255 repeats the next
    /// byte 257−header times, and 128 stops decoding. For example, 02 41 42 43 FE 5A 80 gives 41 42
    /// 43 5A 5A 5A. The result array is rebuilt by copying after every run.
    /// </summary>
    private static MemoryStream DecodeRunLength(MemoryStream stream)
    {
        stream.Position = 0L;
        byte[] source = stream.ToArray();
        int position = 0;
        byte[] result = new byte[0];
        // The loop needs at least one byte after a header, so a final lone byte is never read as a
        // header.
        while (position < source.Length - 1)
        {
            byte[] previous = result;
            int header = source[position];
            byte[] chunk;
            if (header <= 127)
            {
                position++;
                chunk = new byte[header + 1];
                Array.Copy(source, position, chunk, 0, chunk.Length);
                result = new byte[previous.Length + chunk.Length];
                Array.Copy(previous, 0, result, 0, previous.Length);
                Array.Copy(chunk, 0, result, previous.Length, chunk.Length);
                position += header + 1;
            }
            else if (header >= 129)
            {
                position++;
                byte value = source[position];
                int count = 257 - header;
                chunk = new byte[count];
                for (int index = 0; index < count; index++)
                {
                    chunk[index] = value;
                }
                result = new byte[previous.Length + chunk.Length];
                Array.Copy(previous, 0, result, 0, previous.Length);
                Array.Copy(chunk, 0, result, previous.Length, chunk.Length);
                position++;
            }
            else
            {
                break;
            }
        }

        MemoryStream decoded = new MemoryStream(result);
        decoded.Position = 0L;
        return decoded;
    }

    private void BuildGlyphMaps()
    {
        // ScaleFactor keeps its previous value when its key is absent, and firstChar defaults to
        // 0.
        PropertyBag3 font = dictionary;
        int firstChar = 0;
        if (font.ContainsKey2(StringResolver.Decode(-75518917)))
        {
            ScaleFactor = (font.GetValue(StringResolver.Decode(-75518917)) as NumericValue).FloatValue();
        }
        if (font.ContainsKey2(StringResolver.Decode(-75518928)))
        {
            firstChar = (font.GetValue(StringResolver.Decode(-75518928)) as NumericValue).IntValue();
        }
        if (font.ContainsKey2(StringResolver.Decode(-75518528)))
        {
            (font.GetValue(StringResolver.Decode(-75518528)) as NumericValue).IntValue();
        }

        // Both maps are recreated on every call, which replaces earlier results.
        cidMap = new Dictionary<int, int>();
        charToGlyph = new Dictionary<int, int>();
        ObjectArray2 widths = null;
        if (font.GetValue(StringResolver.Decode(-75518509)) is ObjectArray2)
        {
            widths = font.GetValue(StringResolver.Decode(-75518509)) as ObjectArray2;
        }
        if (font.GetValue(StringResolver.Decode(-75518509)) is ValueReference)
        {
            widths = (font.GetValue(StringResolver.Decode(-75518509)) as ValueReference).GetValue() as ObjectArray2;
        }

        if (widths != null)
        {
            try
            {
                for (int index = 0; index < widths.GetCount(); index++)
                {
                    // Each width belongs to code firstChar + index. For example, firstChar 32 puts
                    // widths[0] at code 32 and widths[1] at code 33.
                    int code = firstChar + index;
                    // The key in charToGlyph is chosen in order: the first character of the name
                    // from the code-to-name map (keyed by double), else the single character of a
                    // one-character string-map entry, else the code itself. The first width stored
                    // for a key wins. For example, code 65 named "A" gives key 65.
                    if (GetCodeToNameMap().ContainsKey((double)code))
                    {
                        int character = GetCodeToNameMap()[(double)code].ToCharArray()[0];
                        if (!charToGlyph.ContainsKey(character))
                        {
                            charToGlyph.Add(character, (widths[index] as NumericValue).IntValue());
                        }
                    }
                    else if (GetStringMap().ContainsKey(code.ToString()))
                    {
                        string text = GetStringMap()[code.ToString()];
                        int character = code;
                        if (text.Length == 1)
                        {
                            character = text.ToCharArray()[0];
                        }
                        if (!charToGlyph.ContainsKey(character))
                        {
                            charToGlyph.Add(character, (widths[index] as NumericValue).IntValue());
                        }
                    }
                    else if (!charToGlyph.ContainsKey(code))
                    {
                        charToGlyph.Add(code, (widths[index] as NumericValue).IntValue());
                    }
                    // cidMap is always keyed by the plain code, whichever key charToGlyph used.
                    cidMap.Add(code, (widths[index] as NumericValue).IntValue());
                }
            }
            catch
            {
                // Any failure, such as a width that is not numeric or an empty name, sets cidMap
                // to null. charToGlyph keeps the entries added before the failure.
                cidMap = null;
            }
        }
    }
}
