/*
 * Turns parts of a PDF document into a byte sequence and hashes a patched saved file. Serialize
 * appends, in fixed order, catalog entries, trailer entries, a segment from a buffer closed with
 * no content and, for a PdfDocument2, page data and form-field data; SerializeResources builds the
 * annotation part for one page. Every value goes through the object overload of
 * ComputeEncryptionKey, which writes a one-byte marker from encDictionary followed by
 * byte-reversed lengths, counts and payloads, and recurses into arrays, dictionaries and streams.
 * VisitedObjects is shared by all calls on an instance and holds the containers on the current
 * recursion path. ComputeFileHash stands apart: it patches two labels, joins the bytes around a
 * gap and returns their SHA-1.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Security.Cryptography;

/// <summary>
/// One instance should not serialize two documents at the same time, because every pass adds to and
/// removes from the same VisitedObjects list.
/// </summary>
internal sealed class PageSerializer
{
    /// <summary>
    /// Containers currently being written; each branch adds an item before descending and removes
    /// it afterwards, so the list is empty again after each top-level call that completes normally.
    /// </summary>
    private List<object> VisitedObjects;
    /// <summary>
    /// Left at its default value; its methods supply the one-byte type markers and the four aeoc
    /// bytes written for a revisited container.
    /// </summary>
    private ConstantBytes encDictionary;

    internal PageSerializer()
    {
        VisitedObjects = new List<object>();
        encDictionary = default(ConstantBytes);
    }

    /// <summary>
    /// Throws ArgumentNullException for a null document. The result is a concatenation of
    /// separately built segments, so reordering the blocks below changes the output for the same
    /// document.
    /// </summary>
    public byte[] Serialize(Document3 document)
    {
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75924013));
        }
        
        byte[] rawDataSource;
        int rawDataLength;
        PropertyBag3 trailerDictionary;
        AnnotationObject catalogDictionary;
        PdfDocument2 acroFormDictionary;
        ByteBuffer3 bytesBuilder1 = default(ByteBuffer3);
        ByteBuffer3 bytesBuilder2 = default(ByteBuffer3);
        BufferWriter.sob(ref bytesBuilder1);
        BufferWriter.sob(ref bytesBuilder2);
        catalogDictionary = document.apoe();
        // Catalog entries are written by value only, without their key names, so their position in
        // the sequence identifies them; a missing entry writes nothing.
        ComputeEncryptionKey((PropertyBag3)catalogDictionary, StringResolver.Decode(-75519770), ref bytesBuilder2, VisitedObjects, false, false);
        ComputeEncryptionKey((PropertyBag3)catalogDictionary, StringResolver.Decode(-75923986), ref bytesBuilder2, VisitedObjects, false, false);
        ComputeEncryptionKey((PropertyBag3)catalogDictionary, StringResolver.Decode(-75619217), ref bytesBuilder2, VisitedObjects, false, false);
        // As with every buffer in this file, soc is called before alzi is read, and those bytes
        // are then appended to the outer buffer as one segment.
        BufferWriter.soc(ref bytesBuilder2);
        rawDataSource = bytesBuilder2.alzi;
        rawDataLength = rawDataSource.Length;
        BufferWriter.sob(ref bytesBuilder1, rawDataSource, rawDataLength);

        bytesBuilder2 = default(ByteBuffer3);
        BufferWriter.sob(ref bytesBuilder2);
        trailerDictionary = document.__neba900ea5939c97cf8478f0a().hig();
        // Four trailer entries follow, again value-only and in fixed order.
        ComputeEncryptionKey(trailerDictionary, StringResolver.Decode(-75526413), ref bytesBuilder2, VisitedObjects, false, false);
        ComputeEncryptionKey(trailerDictionary, StringResolver.Decode(-75526426), ref bytesBuilder2, VisitedObjects, false, false);
        ComputeEncryptionKey(trailerDictionary, StringResolver.Decode(-75526485), ref bytesBuilder2, VisitedObjects, false, false);
        ComputeEncryptionKey(trailerDictionary, StringResolver.Decode(-75526513), ref bytesBuilder2, VisitedObjects, false, false);
        BufferWriter.soc(ref bytesBuilder2);
        rawDataSource = bytesBuilder2.alzi;
        rawDataLength = rawDataSource.Length;
        BufferWriter.sob(ref bytesBuilder1, rawDataSource, rawDataLength);

        // This buffer gets nothing before soc; its bytes stay in rawDataSource, so the same bytes
        // are appended here and again after each of the two later passes.
        bytesBuilder2 = default(ByteBuffer3);
        BufferWriter.sob(ref bytesBuilder2);
        BufferWriter.soc(ref bytesBuilder2);
        rawDataSource = bytesBuilder2.alzi;
        rawDataLength = rawDataSource.Length;
        BufferWriter.sob(ref bytesBuilder1, rawDataSource, rawDataLength);

        // Page and field data are added only when the document is a PdfDocument2; for any other
        // Document3 the result ends after the three segments above.
        acroFormDictionary = (document as PdfDocument2);
        if(acroFormDictionary != null)
        {
            // Both passes read the collection returned by GetPdfaContext and write straight into
            // the outer buffer rather than into a segment buffer of their own.
            ComputeEncryptionKey(acroFormDictionary.GetPdfaContext(), ref bytesBuilder1, VisitedObjects);
            BufferWriter.sob(ref bytesBuilder1, rawDataSource, rawDataLength);
            CompleteFieldAppearances(acroFormDictionary.GetPdfaContext(), ref bytesBuilder1, VisitedObjects);
            BufferWriter.sob(ref bytesBuilder1, rawDataSource, rawDataLength);
        }
        BufferWriter.soc(ref bytesBuilder1);
        return bytesBuilder1.alzi;
    }

    /// <summary>
    /// Patches two labels into the written file and hashes it with the bytes from L + 1 up to
    /// oldEncKeyDataEnd left out. Example: L = 99, oldEncKeyDataEnd = 200 and a 500-byte file give
    /// partOne of 100 bytes (positions 0 to 99) and partTwo of 300 bytes (200 to 499), joined into
    /// 400 bytes; the 100 bytes between them are excluded. The joined bytes are also written to a
    /// file path from StringResolver.
    /// </summary>
    public byte[] ComputeFileHash(BufferedWriter2 writer, int L, int oldEncKeyDataEnd)
    {
        // The labels are written before anything is read, so the bytes read back already contain
        // them; the writer's stream must support seeking and reading.
        writer.SetPosition(L);
        writer.SetLabel(StringResolver.Decode(-75684075));
        writer.SetPosition(oldEncKeyDataEnd);
        writer.SetLabel(StringResolver.Decode(-75684059));
        // L + 1 so that the byte at position L is kept.
        byte[] partOne = new byte[L + 1];
        writer.SetPosition(0L);
        writer.GetUnderlyingStream().Read(partOne, 0, partOne.Length);
        // Requires oldEncKeyDataEnd to be no larger than GetSize(); otherwise the array size is
        // negative and the allocation throws.
        byte[] partTwo = new byte[writer.GetSize() - oldEncKeyDataEnd];
        writer.SetPosition(oldEncKeyDataEnd);
        writer.GetUnderlyingStream().Read(partTwo, 0, partTwo.Length);

        byte[] newEncKeyDataArray = new byte[partOne.Length + partTwo.Length];
        Array.Copy(partOne, newEncKeyDataArray, partOne.Length);
        Array.Copy(partTwo, 0, newEncKeyDataArray, partOne.Length, partTwo.Length);
        File.WriteAllBytes(StringResolver.Decode(-75923974), newEncKeyDataArray);
        // The hash covers exactly the bytes that were written to the file.
        return SHA1.Create().ComputeHash(newEncKeyDataArray, 0, newEncKeyDataArray.Length);
    }

    /// <summary>
    /// Serializes the targets of one page's SignatureHandler annotations into a single segment,
    /// like the annotation pass inside Serialize but wrapped twice. A null page, or a page whose
    /// aesf result is null, returns the new 16-byte array below unchanged. Annotations of other
    /// types are skipped, so a page with none of this kind still yields the bytes of an empty
    /// buffer.
    /// </summary>
    public byte[] SerializeResources(PdfPage4 page)
    {
        ObjectArray2 annots;
        object value;
        SignatureHandler annot;
        int count;
        byte[] b = new byte[16];
        if (page != null)
        {
            annots = page.EnsureAnnotations().aesf();
            if (annots != null)
            {
                int count2;
                byte[] rawDataSource;
                ByteBuffer3 bytesBuilder;
                ByteBuffer3 tempAnnots;
                bytesBuilder = default(ByteBuffer3);
                BufferWriter.sob(ref bytesBuilder);
                count2 = annots.GetCount();
                tempAnnots = default(ByteBuffer3);
                BufferWriter.sob(ref tempAnnots);
                for (count = 0; count < count2; count++)
                {
                    value = annots[count];
                    // Indirect entries are resolved first so that the type test sees the
                    // annotation object itself.
                    if (value is ValueReference)
                    {
                        value = (value as ValueReference).GetValue();
                    }
                    if (value is SignatureHandler)
                    {
                        annot = value as SignatureHandler;
                        // The target is written with the overload chosen by GetSessionTarget's
                        // return type, into tempAnnots, which is then nested inside bytesBuilder.
                        ComputeEncryptionKey(annot.GetSessionTarget(), ref tempAnnots, VisitedObjects);
                    }
                }
                BufferWriter.soc(ref tempAnnots);
                rawDataSource = tempAnnots.alzi;
                count = rawDataSource.Length;
                BufferWriter.sob(ref bytesBuilder, rawDataSource, count);
                BufferWriter.soc(ref bytesBuilder);
                b = bytesBuilder.alzi;
            }
        }
        return b;
    }

    #region Private methods

    /// <summary>
    /// Writes one named entry: a SingleFourBytes marker, the name's length as four byte-reversed
    /// bytes, the name's aclb bytes, then the value. Returns 1 when the entry exists and 0 when it
    /// does not, with nothing written in that case, so callers can add the results up to an entry
    /// count.
    /// </summary>
    private int ComputeEncryptionKey(PropertyBag3 dictionary, string entry, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        object value = dictionary.GetValue(entry);
        if (value != null)
        {
            if (value is ValueReference)
            {
                value = (value as ValueReference).GetValue();
            }
            BufferWriter.sob(ref builder, encDictionary.SingleFourBytes(), 1);
            int length = entry.Length;
            // BitConverter gives the machine's byte order and RevertByteOrder flips it; a length
            // of 3 on a little-endian machine becomes {00,00,00,03}.
            BufferWriter.sob(ref builder, RevertByteOrder(BitConverter.GetBytes(length)), 4);
            byte[] entryBytes = TextValue.aclb(entry);
            BufferWriter.sob(ref builder, entryBytes, length);
            ComputeEncryptionKey(value, ref builder, visitedObjects);
            return 1;
        }
        return 0;
    }

    /// <summary>
    /// Writes only the value of an entry, without its name, and returns whether a value was
    /// written. With parent true, a missing entry makes the loop read the entry named by the
    /// decoded key in the else branch, continuing while that resolves to a PropertyBag3 and
    /// stopping otherwise. With nullSignatureIfNotSet true, a miss writes one BlankBytes byte, so
    /// the absent entry still takes up its slot in the positional sequence.
    /// </summary>
    private bool ComputeEncryptionKey(PropertyBag3 dictionary, string entry, ref ByteBuffer3 builder, List<object> visitedObjects, bool parent, bool nullSignatureIfNotSet)
    {
        bool result = false;
        object value = dictionary.GetValue(entry);
        if (dictionary != null)
        {
            do
            {
                if (value != null)
                {
                    if (value is ValueReference)
                    {
                        value = (value as ValueReference).GetValue();
                    }
                    // The first value found is written, and then the loop exits.
                    result = true;
                    ComputeEncryptionKey(value, ref builder, visitedObjects);
                    break;
                }
                else if (parent)
                {
                    value = dictionary.GetValue(StringResolver.Decode(-75609455));
                    if (value is ValueReference)
                    {
                        value = (value as ValueReference).GetValue();
                    }
                    if (value is PropertyBag3)
                    {
                        dictionary = value as PropertyBag3;
                    }
                    else
                    {
                        dictionary = null;
                    }
                }
                else
                {
                    break;
                }
            } while (dictionary != null);
        }
        if (!result && nullSignatureIfNotSet)
        {
            BufferWriter.sob(ref builder, encDictionary.BlankBytes(), 1);
        }
        return result;
    }

    /// <summary>
    /// Resolves a ValueReference, then writes the value according to its runtime type, and the
    /// first matching branch returns. Values matching no branch, null included, write nothing at
    /// all; ParameterSlot differs by writing one BlankBytes byte, which is why callers substitute
    /// it for missing entries that must still occupy a slot.
    /// </summary>
    private void ComputeEncryptionKey(object value, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        if (value is ValueReference)
        {
            value = (value as ValueReference).GetValue();
        }
        if (value is ParameterSlot)
        {
            BufferWriter.sob(ref builder, encDictionary.BlankBytes(), 1);
            return;
        }
        // Pages go to the page overload, which tracks them in visitedObjects itself.
        if (value is PdfPage4)
        {
            ComputeEncryptionKey(value as PdfPage4, ref builder, visitedObjects);
            return;
        }

        if (value is NumericValue)
        {
            NumericValue intValue = value as NumericValue;
            byte[] holder;
            // Integers get a SingleOneBytes marker and four byte-reversed bytes; 258 becomes
            // {00,00,01,02} after the marker.
            if (intValue.IsIntValue())
            {
                BufferWriter.sob(ref builder, encDictionary.SingleOneBytes(), 1);
                holder = BitConverter.GetBytes(intValue.IntValue());
                holder = RevertByteOrder(holder);
                BufferWriter.sob(ref builder, holder, 4);
                return;
            }
            else if (intValue.IsLongValue())
            {
                BufferWriter.sob(ref builder, encDictionary.SingleOneBytes(), 1);
                holder = BitConverter.GetBytes((int)intValue.LongValue());
                holder = RevertByteOrder(holder);
                BufferWriter.sob(ref builder, holder, 4);
                return;
            }

            // Other numbers get a SingleTwoBytes marker and are truncated toward zero by the int
            // cast: 2.9 is written as 2 and -2.9 as -2.
            BufferWriter.sob(ref builder, encDictionary.SingleTwoBytes(), 1);
            byte[] intBytes = BitConverter.GetBytes((int)intValue.FloatValue());
            intBytes = RevertByteOrder(intBytes);
            BufferWriter.sob(ref builder, intBytes, 4);
            return;
        }

        // AnnotationItem writes a SingleThreeBytes marker and then one byte chosen only by
        // IsHidden.
        if (value is AnnotationItem)
        {
            BufferWriter.sob(ref builder, encDictionary.SingleThreeBytes(), 1);
            if ((value as AnnotationItem).IsHidden())
            {
                BufferWriter.sob(ref builder, encDictionary.SingleOneAltBytes(), 1);
                return;
            }
            BufferWriter.sob(ref builder, encDictionary.EmptyByteArray(), 1);
            return;
        }

        // Names and text strings share the layout of marker, length and bytes; they differ in the
        // marker method and in how the string is read (GetName or acky).
        if (value is PdfName)
        {
            BufferWriter.sob(ref builder, encDictionary.SingleFourBytes(), 1);
            string value2 = (value as PdfName).GetName();
            // The length written is the string's character count, while the bytes that follow are
            // all of aclb's output.
            byte[] lengthBytes = BitConverter.GetBytes(value2.Length);
            lengthBytes = RevertByteOrder(lengthBytes);
            BufferWriter.sob(ref builder, lengthBytes, 4);
            lengthBytes = TextValue.aclb(value2);
            BufferWriter.sob(ref builder, lengthBytes, lengthBytes.Length);
            return;
        }

        if (value is TextValue)
        {
            BufferWriter.sob(ref builder, encDictionary.SingleFiveBytes(), 1);
            string value2 = (value as TextValue).acky();
            byte[] lengthBytes = BitConverter.GetBytes(value2.Length);
            lengthBytes = RevertByteOrder(lengthBytes);
            BufferWriter.sob(ref builder, lengthBytes, 4);
            lengthBytes = TextValue.aclb(value2);
            BufferWriter.sob(ref builder, lengthBytes, lengthBytes.Length);
            return;
        }

        // Arrays are assembled in builder2 so that marker, count and elements reach builder as one
        // block. The array is added to visitedObjects before its elements are written and removed
        // afterwards, so only an array reached again inside its own elements takes the else
        // branch; an array appearing twice side by side is written in full both times.
        if (value is ObjectArray2)
        {
            ByteBuffer3 builder2 = default(ByteBuffer3);
            BufferWriter.sob(ref builder2, encDictionary.SingleSevenBytes(), 1);
            if (!visitedObjects.Contains(value))
            {
                ByteBuffer3 innerBuilder = default(ByteBuffer3);
                BufferWriter.sob(ref innerBuilder);
                ObjectArray2 array = value as ObjectArray2;
                // The count goes into builder2 ahead of the elements, which are gathered in
                // innerBuilder and appended after it.
                int count = array.GetCount();
                byte[] countBytes = BitConverter.GetBytes(count);
                countBytes = RevertByteOrder(countBytes);
                BufferWriter.sob(ref builder2, countBytes, 4);
                visitedObjects.Add(value);
                for (int i = 0; i < count; i++)
                {
                    ComputeEncryptionKey(array[i], ref innerBuilder, visitedObjects);
                }
                BufferWriter.soc(ref innerBuilder);
                byte[] rawDataSource = innerBuilder.alzi;
                count = rawDataSource.Length;
                BufferWriter.sob(ref builder2, rawDataSource, count);
                visitedObjects.Remove(value);
            }
            else
            {
                // For a revisited array, the four aeoc bytes take the place of the count and the
                // elements.
                BufferWriter.sob(ref builder2, encDictionary.aeoc(), 4);
            }
            BufferWriter.soc(ref builder2);
            byte[] rawDataSource2 = builder2.alzi;
            int count2 = rawDataSource2.Length;
            BufferWriter.sob(ref builder, rawDataSource2, count2);
            return;
        }

        // Dictionaries follow the array layout: a SingleSixBytes marker, the entry count, then the
        // entries, or the aeoc bytes when the dictionary is already on the recursion path.
        if (value is PropertyBag3 && !(value is PdfStream2))
        {
            ByteBuffer3 builder2 = default(ByteBuffer3);
            BufferWriter.sob(ref builder2);
            BufferWriter.sob(ref builder2, encDictionary.SingleSixBytes(), 1);
            if (!visitedObjects.Contains(value))
            {
                ByteBuffer3 innerBuilder = default(ByteBuffer3);
                BufferWriter.sob(ref innerBuilder);
                visitedObjects.Add(value);
                PropertyBag3 dictionary = value as PropertyBag3;
                int count = dictionary.CountEntries();
                byte[] countBytes = BitConverter.GetBytes(count);
                countBytes = RevertByteOrder(countBytes);
                BufferWriter.sob(ref builder2, countBytes, 4);
                // Keys are taken in GetKeys order; nothing is sorted here. The loop runs to
                // CountEntries, so it relies on that count matching the number of keys.
                ArrayList sortedKeys = new ArrayList();
                sortedKeys.AddRange((ICollection)dictionary.GetKeys());
                for (int i = 0; i < count; i++)
                {
                    // Each key is written like a name (marker, length, bytes) before its value, so
                    // full dictionaries keep their key names, unlike the value-only entry writer.
                    BufferWriter.sob(ref innerBuilder, encDictionary.SingleFourBytes(), 1);
                    PdfName key = sortedKeys[i] as PdfName;
                    string keyValue = key.GetName();
                    countBytes = BitConverter.GetBytes(keyValue.Length);
                    countBytes = RevertByteOrder(countBytes);
                    BufferWriter.sob(ref innerBuilder, countBytes, 4);
                    countBytes = TextValue.aclb(keyValue);
                    BufferWriter.sob(ref innerBuilder, countBytes, countBytes.Length);
                    ComputeEncryptionKey(dictionary[key], ref innerBuilder, visitedObjects);
                }
                BufferWriter.soc(ref innerBuilder);
                byte[] rawDataSource = innerBuilder.alzi;
                int rawDataLength = rawDataSource.Length;
                BufferWriter.sob(ref builder2, rawDataSource, rawDataLength);
                visitedObjects.Remove(value);
            }
            else
            {
                BufferWriter.sob(ref builder2, encDictionary.aeoc(), 4);
            }
            BufferWriter.soc(ref builder2);
            byte[] rawDataSource2 = builder2.alzi;
            int rawDataLength2 = rawDataSource2.Length;
            BufferWriter.sob(ref builder, rawDataSource2, rawDataLength2);
            return;
        }

        // Streams are written as a SingleEightBytes marker, up to four named dictionary entries
        // followed by how many were present, the data length, and the raw bytes from GetBytes.
        // Example: two entries present and 10 data bytes give those two entries, {00,00,00,02},
        // {00,00,00,0A} and the ten bytes. One more entry is then written value-only after the
        // block.
        if (value is PdfStream2)
        {
            PropertyBag3 dicitonary = value as PropertyBag3;
            PdfStream2 stream = value as PdfStream2;
            ByteBuffer3 builder2 = default(ByteBuffer3);
            BufferWriter.sob(ref builder2, encDictionary.SingleEightBytes(), 1);
            if (!visitedObjects.Contains(value))
            {
                ByteBuffer3 innerBuilder = default(ByteBuffer3);
                BufferWriter.sob(ref innerBuilder);
                visitedObjects.Add(value);
                // Each call adds 1 or 0, so count ends between 0 and 4 and is written after the
                // entries, not before them.
                int count = ComputeEncryptionKey(dicitonary, StringResolver.Decode(-75684969), ref innerBuilder, visitedObjects);
                count += ComputeEncryptionKey(dicitonary, StringResolver.Decode(-75501114), ref innerBuilder, visitedObjects);
                count += ComputeEncryptionKey(dicitonary, StringResolver.Decode(-75624396), ref innerBuilder, visitedObjects);
                count += ComputeEncryptionKey(dicitonary, StringResolver.Decode(-75923977), ref innerBuilder, visitedObjects);
                byte[] countBytes = BitConverter.GetBytes(count);
                countBytes = RevertByteOrder(countBytes);
                BufferWriter.sob(ref innerBuilder, countBytes, 4);
                BufferWriter.soc(ref innerBuilder);
                byte[] rawDataSource = innerBuilder.alzi;
                int rawDataLength = rawDataSource.Length;
                BufferWriter.sob(ref builder2, rawDataSource, rawDataLength);
                visitedObjects.Remove(value);
                byte[] streamData = stream.GetBytes();
                byte[] countBytes2 = BitConverter.GetBytes(stream.GetBytes().Length);
                countBytes2 = RevertByteOrder(countBytes2);
                BufferWriter.sob(ref builder2, countBytes2, countBytes2.Length);
                BufferWriter.sob(ref builder2, streamData, streamData.Length);
                BufferWriter.soc(ref builder2);
                byte[] rawDataSource2 = builder2.alzi;
                int rawDataLength2 = rawDataSource2.Length;
                BufferWriter.sob(ref builder, rawDataSource2, rawDataLength2);
                // This entry goes straight into builder after the block, not inside it.
                ComputeEncryptionKey(dicitonary, StringResolver.Decode(-75517609), ref builder, visitedObjects, false, false);
                return;
            }
            // For a revisited stream, only the four aeoc bytes reach builder; the marker already
            // placed in builder2 is discarded.
            BufferWriter.sob(ref builder, encDictionary.aeoc(), 4);
        }
    }


    /// <summary>
    /// Serializes a page's document node as six value-only entries in fixed order, most with parent
    /// lookup enabled, while the page sits in visitedObjects. If the second entry is missing, the
    /// first entry is written once more in its place, so such a page gets that value twice. The
    /// entries written with nullSignatureIfNotSet true add a BlankBytes byte when absent.
    /// </summary>
    private void ComputeEncryptionKey(PdfPage4 annot, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        visitedObjects.Add(annot);
        ByteBuffer3 innerBuilder = default(ByteBuffer3);
        BufferWriter.sob(ref innerBuilder);
        ComputeEncryptionKey(annot.GetDocumentNode(), StringResolver.Decode(-75623370), ref innerBuilder, visitedObjects, true, false);
        if (!ComputeEncryptionKey(annot.GetDocumentNode(), StringResolver.Decode(-75623388), ref innerBuilder, visitedObjects, true, false))
        {
            ComputeEncryptionKey(annot.GetDocumentNode(), StringResolver.Decode(-75623370), ref innerBuilder, visitedObjects, true, false);
        }
        ComputeEncryptionKey(annot.GetDocumentNode(), StringResolver.Decode(-75517609), ref innerBuilder, visitedObjects, true, true);
        ComputeEncryptionKey(annot.GetDocumentNode(), StringResolver.Decode(-75671123), ref innerBuilder, visitedObjects, false, true);
        ComputeEncryptionKey(annot.GetDocumentNode(), StringResolver.Decode(-75609468), ref innerBuilder, visitedObjects, true, true);
        ComputeEncryptionKey(annot.GetDocumentNode(), StringResolver.Decode(-75519770), ref innerBuilder, visitedObjects, false, false);
        BufferWriter.soc(ref innerBuilder);
        byte[] rawDataSource = innerBuilder.alzi;
        int rawDataLength = rawDataSource.Length;
        BufferWriter.sob(ref builder, rawDataSource, rawDataLength);
        visitedObjects.Remove(annot);
    }

    /// <summary>
    /// For each item in turn, its page data is followed directly by its annotation data, so the two
    /// kinds interleave page by page instead of being grouped.
    /// </summary>
    private void ComputeEncryptionKey(ItemCollection14 form, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        int count = 0;
        int c = form.Count();
        while(count < c)
        {
            ComputeEncryptionKey(form[count], ref builder, visitedObjects);
            CompleteFieldAppearances(form[count], ref builder, visitedObjects);
            ++count;
        }
    }

    /// <summary>
    /// Writes a widget's dictionary as a fixed sequence into its own buffer, which is appended to
    /// builder as one block; a null widget writes nothing. Missing entries are handled in three
    /// ways: the first two write nothing, some are replaced by a ParameterSlot (one BlankBytes
    /// byte), and the two numeric entries are replaced by zero.
    /// </summary>
    private void ComputeEncryptionKey(PropertyNode widget, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        if (widget != null)
        {
            object value;
            int flags;
            int flags2;
            ByteBuffer3 innerBuilder;
            innerBuilder = default(ByteBuffer3);
            BufferWriter.sob(ref innerBuilder);
            PropertyBag3 widgetDictionary;
            widgetDictionary = widget.GetProperties();
            ComputeEncryptionKey(widgetDictionary.GetValue(StringResolver.Decode(-75685771)), ref innerBuilder, visitedObjects);
            ComputeEncryptionKey(widgetDictionary.GetValue(StringResolver.Decode(-75618882)), ref innerBuilder, visitedObjects);
            value = widgetDictionary.GetValue(StringResolver.Decode(-75564225));
            if (value == null)
            {
                value = new ParameterSlot();
            }
            ComputeEncryptionKey(value, ref innerBuilder, visitedObjects);
            // When this entry is absent, one of two alternative entries, or a placeholder, is
            // written here; when present, it is written as a whole dictionary near the end of this
            // method instead.
            if (widgetDictionary.GetValue(StringResolver.Decode(-75924095)) == null)
            {
                value = widgetDictionary.GetValue(StringResolver.Decode(-75685825));
                if (value == null)
                {
                    value = widgetDictionary.GetValue(StringResolver.Decode(-75564402));
                    if(value == null)
                    {
                        value = new ParameterSlot();
                    }
                }
                ComputeEncryptionKey(value, ref innerBuilder, visitedObjects);
            }
            value = widgetDictionary.GetValue(StringResolver.Decode(-75685348));
            if (value is ValueReference)
            {
                value = (value as ValueReference).GetValue();
            }
            if (value is PropertyBag3)
            {
                // Typed as PropertyBag3, this call picks the overload that writes sixteen fixed
                // entries by value, not the generic dictionary layout.
                ComputeEncryptionKey(value as PropertyBag3, ref innerBuilder, visitedObjects);
            }
            value = widgetDictionary.GetValue(StringResolver.Decode(-75576905));
            if (value is ValueReference)
            {
                value = (value as ValueReference).GetValue();
            }
            // A missing or non-numeric entry is written as a new NumericValue(0).
            if (!(value is NumericValue))
            {
                value = new NumericValue(0);
            }
            else
            {
                flags = (int)(value as NumericValue).FloatValue();
                // The lowest bit is cleared, so 5 becomes 4 and 6 stays 6; the result is written
                // as a new NumericValue.
                flags = flags & -2;
                value = new NumericValue(flags);
            }
            ComputeEncryptionKey(value, ref innerBuilder, visitedObjects);
            value = widgetDictionary.GetValue(StringResolver.Decode(-75684969));
            if (value is ValueReference)
            {
                value = (value as ValueReference).GetValue();
            }
            if (!(value is NumericValue))
            {
                value = new NumericValue(0);
            }
            else
            {
                flags2 = (int)(value as NumericValue).FloatValue();
                // Only the low seven bits are kept: 200 (binary 11001000) becomes 72, and anything
                // up to 127 is unchanged.
                flags2 = flags2 & 127;
                value = new NumericValue(flags2);
            }
            ComputeEncryptionKey(value, ref innerBuilder, visitedObjects);

            value = widgetDictionary.GetValue(StringResolver.Decode(-75924095));
            if (value is ValueReference)
            {
                value = (value as ValueReference).GetValue();
            }
            if (value is PropertyBag3)
            {
                // Here value is typed as object, so the generic dispatcher writes the whole
                // dictionary with key names and an entry count.
                ComputeEncryptionKey(value, ref innerBuilder, visitedObjects);
            }

            BufferWriter.soc(ref innerBuilder);
            byte[] rawDataSource = innerBuilder.alzi;
            int rawDataLength = rawDataSource.Length;
            BufferWriter.sob(ref builder, rawDataSource, rawDataLength);
        }
    }

    /// <summary>
    /// Writes sixteen entries of a dictionary by value only and in fixed order, into a segment that
    /// is appended to builder as one block. Missing entries leave no trace.
    /// </summary>
    private void ComputeEncryptionKey(PropertyBag3 dictionary, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        ByteBuffer3 innerBuilder = default(ByteBuffer3);
        BufferWriter.sob(ref innerBuilder);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75685778), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75684883), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75684969), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75924068), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75685646), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75685735), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75685317), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75924052), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75576315), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75924037), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75573006), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75685771), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75685031), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75685673), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75577480), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(dictionary, StringResolver.Decode(-75563713), ref innerBuilder, visitedObjects, false, false);
        BufferWriter.soc(ref innerBuilder);
        byte[] rawDataSource = innerBuilder.alzi;
        int rawDataLength = rawDataSource.Length;
        BufferWriter.sob(ref builder, rawDataSource, rawDataLength);
    }


    /// <summary>
    /// Walks a page's annotations and writes the target of every SignatureHandler straight into
    /// builder, with no enclosing segment. Other annotation types are skipped, and a null
    /// annotations array writes nothing.
    /// </summary>
    private void CompleteFieldAppearances(PdfPage4 annot, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        ObjectArray2 annots = annot.EnsureAnnotations().aesf();
        object value;
        if (annots != null)
        {
            for (int i = 0; i < annots.GetCount(); i++)
            {
                value = annots[i];
                if (value is ValueReference)
                {
                    value = (value as ValueReference).GetValue();
                }
                if (value is SignatureHandler)
                {
                    SignatureHandler annot2 = value as SignatureHandler;
                    ComputeEncryptionKey(annot2.GetSessionTarget(), ref builder, visitedObjects);
                }
            }
        }
    }

    /// <summary>
    /// Writes a field dictionary as a fixed sequence. While this runs the field stays in
    /// visitedObjects, so a value that leads back to it through the generic dispatcher gets the
    /// aeoc bytes instead of recursing.
    /// </summary>
    private void CompleteFieldAppearances(PropertyBag3 field, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        visitedObjects.Add(field);
        ByteBuffer3 innerBuilder = default(ByteBuffer3);
        BufferWriter.sob(ref innerBuilder);
        object holder;

        ComputeEncryptionKey(field, StringResolver.Decode(-75685771), ref innerBuilder, visitedObjects, false, false);
        // If this entry is missing, five literal bytes (a 1 followed by four zero bytes) take its
        // place, so the entries after it keep their positions.
        if (!ComputeEncryptionKey(field, StringResolver.Decode(-75684969), ref innerBuilder, visitedObjects, false, false))
        {
            byte[] ff_bits = { 1, 0, 0, 0, 0 };
            BufferWriter.sob(ref innerBuilder, ff_bits, 5);
        }
        holder = field.GetValue(StringResolver.Decode(-75685348));
        if (holder is ValueReference)
        {
            holder = (holder as ValueReference).GetValue();
        }
        // Sub-dictionaries go through the sixteen-entry overload; values of any other type write
        // nothing.
        if (holder is PropertyBag3)
        {
            ComputeEncryptionKey(holder as PropertyBag3, ref innerBuilder, visitedObjects);
        }
        holder = field.GetValue(StringResolver.Decode(-75519770));
        if (holder is ValueReference)
        {
            holder = (holder as ValueReference).GetValue();
        }
        if (holder is PropertyBag3)
        {
            ComputeEncryptionKey(holder as PropertyBag3, ref innerBuilder, visitedObjects);
        }
        ComputeEncryptionKey(field, StringResolver.Decode(-75576531), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(field, StringResolver.Decode(-75563757), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(field, StringResolver.Decode(-75924047), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(field, StringResolver.Decode(-75528125), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(field, StringResolver.Decode(-75576724), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(field, StringResolver.Decode(-75576315), ref innerBuilder, visitedObjects, false, false);
        ComputeEncryptionKey(field, StringResolver.Decode(-75574937), ref innerBuilder, visitedObjects, false, false);
        BufferWriter.soc(ref innerBuilder);
        byte[] rawDataSource = innerBuilder.alzi;
        int rawDataLength = rawDataSource.Length;
        BufferWriter.sob(ref builder, rawDataSource, rawDataLength);
        visitedObjects.Remove(field);
    }


    /// <summary>
    /// For every item, collects one nested value reached through two lookups: an entry of the
    /// page's document node that must resolve to a PropertyBag3, then an entry of that dictionary.
    /// Items where either step fails add nothing. All results go into one buffer that is appended
    /// to builder once.
    /// </summary>
    private void CompleteFieldAppearances(ItemCollection14 form, ref ByteBuffer3 builder, List<object> visitedObjects)
    {
        object field;
        int count;
        int c;
        ByteBuffer3 innerBuilder;
        innerBuilder = default(ByteBuffer3);
        BufferWriter.sob(ref innerBuilder);
        for (c = form.Count(), count = 0; count < c; count++)
        {
            field = form[count].GetDocumentNode().GetValue(StringResolver.Decode(-75576731));
            if (field != null)
            {
                if (field is ValueReference)
                {
                    field = (field as ValueReference).GetValue();
                }
                if (field is PropertyBag3)
                {
                    field = (field as PropertyBag3).GetValue(StringResolver.Decode(-75576719));
                    if (field != null)
                    {
                        visitedObjects.Add(form[count]);
                        ComputeEncryptionKey(field, ref innerBuilder, visitedObjects);
                        visitedObjects.Remove(form[count]);
                    }
                }
            }
        }
        BufferWriter.soc(ref innerBuilder);
        byte[] rawDataSource = innerBuilder.alzi;
        int rawDataLength = rawDataSource.Length;
        BufferWriter.sob(ref builder, rawDataSource, rawDataLength);
    }

    /// <summary>
    /// Returns a reversed copy, leaving the input unchanged, and returns null for null.
    /// {01,02,03,04} gives {04,03,02,01}; applied to BitConverter output on a little-endian
    /// machine, this puts the most significant byte first.
    /// </summary>
    private byte[] RevertByteOrder(byte[] data)
    {
        if (data != null)
        {
            int dataLength = data.Length;
            byte[] tmp = new byte[dataLength];
            for (int i = dataLength - 1, j = 0; i >= 0; --i, j++)
            {
                tmp[j] = data[i];
            }
            data = tmp;
        }
        return data;
    }

    #endregion
}
