/*
 * Keeps the files attached to a PDF document in two forms: the item list from the base collection,
 * and a flat array `names` that alternates a name string with a reference to a file specification.
 * The internal constructor finds that array in a dictionary read from the file, either directly or
 * under one level of child dictionaries. LoadEntries then turns each specification into a
 * DataCompressor item. Adding an entry rebuilds `names` in ordinal order from `nameMap`. Insert
 * and remove edit item i together with the array slots 2*i and 2*i+1. Removing or clearing entries
 * also drops their objects from the document's object list.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

public sealed class EmbeddedFileCollection:ObjectCollection2,ISource
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<string>sortedNames;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int counter;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal DocumentWriter2 Document;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectList3 objects;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyBag3 removedSpec;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectArray2 names = new ObjectArray2();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyBag3 dictionary = new PropertyBag3();
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Dictionary<string,ValueReference>nameMap = new Dictionary<string,ValueReference>();
    /// <summary>
    /// A new, empty collection registers its empty `names` array in its own dictionary, so entries
    /// added later are part of that dictionary.
    /// </summary>
    public EmbeddedFileCollection()
    {
        dictionary.SetEntry(StringResolver.Decode(-75576731),(PdfObject2)names);
    }
    /// <summary>
    /// The value under the tree key may be an inline dictionary or a reference, so both forms are
    /// resolved before reading. A missing or unresolvable value leaves the collection empty.
    /// </summary>
    internal EmbeddedFileCollection(PropertyBag3 source,DocumentWriter2 writer)
    {
        dictionary = source;
        Document = writer;
        PropertyBag3 tree = dictionary.GetValue(StringResolver.Decode(-75576719))as PropertyBag3;
        if(dictionary.GetValue(StringResolver.Decode(-75576719))is ValueReference)
        {
            if(tree == null)
            {
                tree = (dictionary.GetValue(StringResolver.Decode(-75576719))as ValueReference).GetValue()as PropertyBag3;
            }
        }
        if(tree != null)
        {
            // The flat array on the tree dictionary itself is used first. Only when it is absent
            // are the children tried, and only one level deep.
            names = tree.GetValue(StringResolver.Decode(-75576731))as ObjectArray2;
            if(names == null && tree.GetValue(StringResolver.Decode(-75619268))is ObjectArray2)
            {
                ObjectArray2 kids = tree.GetValue(StringResolver.Decode(-75619268))as ObjectArray2;
                if(kids != null && kids.GetCount() != 0)
                {
                    // Each child's array is loaded in turn, so `names` ends up holding the array
                    // of the last child visited (null if that child has none).
                    for(int k = 0; k < kids.GetCount(); k++)
                    {
                        if(kids[k]is ValueReference || kids[k]is PropertyBag3)
                        {
                            tree = kids[k]as PropertyBag3;
                            if(kids[k]is ValueReference && tree == null)
                            {
                                tree = (kids[k]as ValueReference).GetValue()as PropertyBag3;
                            }
                            if(tree != null)
                            {
                                names = tree.GetValue(StringResolver.Decode(-75576731))as ObjectArray2;
                                if(names != null)
                                {
                                    LoadEntries(names);
                                }
                            }
                        }
                    }
                    return;
                }
            }
            else if(names != null)
            {
                LoadEntries(names);
            }
            else
            {
                names = new ObjectArray2();
                tree.SetEntry(StringResolver.Decode(-75576731),(PdfObject2)names);
            }
        }
    }
    /// <summary>
    /// Reads the array in pairs and looks only at the odd slots, where the specifications sit. For
    /// 6 elements, pair runs 0..2 and index runs 1, 3, 5. An odd trailing element is dropped by the
    /// integer division, since 7/2 is 3. Items are appended in file order, and each name comes from
    /// the specification, not from the even slots.
    /// </summary>
    private void LoadEntries(ObjectArray2 entries)
    {
        PropertyBag3 spec = default(PropertyBag3);
        ValueReference fileReference = default(ValueReference);
        if(entries.GetCount() != 0)
        {
            DataCompressor file;
            int index = 1;
            {
                PdfStream2 stream;
                PropertyBag3 parameters,
                streamDictionary,
                related;
                int pair = 0;
                for(; pair < entries.GetCount() / 2; pair++)
                {
                    if(entries[index]is ValueReference || entries[index]is PropertyBag3)
                    {
                        spec = entries[index]as PropertyBag3;
                        if(entries[index]is ValueReference && spec == null)
                        {
                            spec = (entries[index]as ValueReference).GetValue()as PropertyBag3;
                        }
                        if(spec != null)
                        {
                            stream = new PdfStream2();
                            PropertyBag3 embedded = null;
                            // The embedded-file dictionary may be inline or referenced. Its stream
                            // is fetched through the reference so the object's key id is
                            // available. When the document's encryptor is enabled, the stream
                            // receives it and that id before its filters are applied.
                            if(spec.ContainsKey2(StringResolver.Decode(-75520332)))
                            {
                                if(spec.GetValue(StringResolver.Decode(-75520332))is PropertyBag3)
                                {
                                    embedded = spec.GetValue(StringResolver.Decode(-75520332))as PropertyBag3;
                                }
                                else if(spec.GetValue(StringResolver.Decode(-75520332))is ValueReference)
                                {
                                    embedded = (spec.GetValue(StringResolver.Decode(-75520332))as ValueReference).GetValue()as PropertyBag3;
                                }
                                fileReference = embedded.GetValue(StringResolver.Decode(-75684969))as ValueReference;
                                if(fileReference != (ValueReference)null)
                                {
                                    IKey key = fileReference.GetKey();
                                    stream = fileReference.GetValue()as PdfStream2;
                                    IFlagSource flagSource = stream;
                                    if(flagSource != null)
                                    {
                                        if(Document.GetEncryptor() != null && Document.GetEncryptor().IsEnabled() && key != (IKey)null)
                                        {
                                            flagSource.Write2(Document.GetEncryptor(),key.Id);
                                        }
                                    }
                                }
                            }
                            // `stream` starts as an empty PdfStream2, so it is null only when the
                            // file reference resolved to something that is not a stream. In that
                            // case the item is created without content.
                            if(stream != null)
                            {
                                // The filter chain is applied before GetBytes, so the item holds
                                // the decoded bytes rather than the stored ones.
                                stream.ApplyFilterChain();
                                if(spec.ContainsKey2(StringResolver.Decode(-75684969)))
                                {
                                    file = new DataCompressor((spec.GetValue(StringResolver.Decode(-75684969))as TextValue).GetText(),stream.GetBytes());
                                    streamDictionary = stream;
                                    if(streamDictionary != null)
                                    {
                                        PdfName subtype = DocumentWriter2.UnwrapIndirect(streamDictionary.GetValue(StringResolver.Decode(-75527467)))as PdfName;
                                        if(subtype != (PdfName)null)
                                        {
                                            // The stream's subtype name goes through three string
                                            // substitutions before it becomes the title.
                                            file.SetTitle(subtype.GetName().Replace(StringResolver.Decode(-75576827),StringResolver.Decode(-75684154)).Replace(StringResolver.Decode(-75526424),StringResolver.Decode(-75665965)).Replace(StringResolver.Decode(-75601263),StringResolver.Decode(-75671065)));
                                        }
                                    }
                                    if(streamDictionary.ContainsKey2(StringResolver.Decode(-75527551)))
                                    {
                                        // The creation and modification dates are each set only
                                        // when present, and both are parsed with ParseDate.
                                        parameters = DocumentWriter2.UnwrapIndirect(streamDictionary.GetValue(StringResolver.Decode(-75527551)))as PropertyBag3;
                                        if(parameters != null)
                                        {
                                            TextValue created = DocumentWriter2.UnwrapIndirect(parameters.GetValue(StringResolver.Decode(-75526475)))as TextValue;
                                            TextValue modified = DocumentWriter2.UnwrapIndirect(parameters.GetValue(StringResolver.Decode(-75526568)))as TextValue;
                                            if(created != null)
                                            {
                                                file.SetCreated(parameters.ParseDate(created));
                                            }
                                            if(modified != null)
                                            {
                                                file.SetModified(parameters.ParseDate(modified));
                                            }
                                        }
                                    }
                                    if(spec.ContainsKey2(StringResolver.Decode(-75576813)))
                                    {
                                        PdfName relationship = DocumentWriter2.UnwrapIndirect(spec.GetValue(StringResolver.Decode(-75576813)))as PdfName;
                                        if(relationship != (PdfName)null)
                                        {
                                            // ParseRelationship maps any name it does not know to
                                            // Unspecified.
                                            file.SetKind(ParseRelationship(relationship.GetName()));
                                        }
                                    }
                                    if(spec.ContainsKey2(StringResolver.Decode(-75576796)))
                                    {
                                        file.SetDescription((spec.GetValue(StringResolver.Decode(-75576796))as TextValue).GetText());
                                    }
                                    if(spec.ContainsKey2(StringResolver.Decode(-75576781)))
                                    {
                                        related = null;
                                        if(spec.GetValue(StringResolver.Decode(-75576781))is PropertyBag3)
                                        {
                                            related = spec.GetValue(StringResolver.Decode(-75576781))as PropertyBag3;
                                        }
                                        else if(spec.GetValue(StringResolver.Decode(-75576781))is ValueReference)
                                        {
                                            related = (spec.GetValue(StringResolver.Decode(-75576781))as ValueReference).GetValue()as PropertyBag3;
                                        }
                                        if(related != null)
                                        {
                                            // The related dictionary, whether inline or
                                            // referenced, is wrapped in a SettingsProvider and set
                                            // as the item's owner.
                                            SettingsProvider settings = new SettingsProvider(related);
                                            file.SetOwner(settings);
                                        }
                                    }
                                }
                                else
                                {
                                    // A specification without the file-name key takes its name
                                    // from the entry that also supplies the description.
                                    file = new DataCompressor((spec.GetValue(StringResolver.Decode(-75576796))as TextValue).GetText(),stream.GetBytes());
                                }
                            }
                            else if(spec.ContainsKey2(StringResolver.Decode(-75576796)))
                            {
                                file = new DataCompressor((spec.GetValue(StringResolver.Decode(-75576796))as TextValue).GetText());
                            }
                            else
                            {
                                file = new DataCompressor((spec.GetValue(StringResolver.Decode(-75684969))as TextValue).GetText());
                            }
                            GetItems().Add(file);
                        }
                    }
                    // Advances by two whether or not the slot held a usable specification, so a
                    // skipped entry does not shift the pairs after it.
                    index += 2;
                }
            }
        }
    }
    [System.Runtime.CompilerServices.IndexerName("Item")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public DataCompressor this [int index]
    {
        get
        {
            // An index outside the item list throws from the underlying List.
            return(DataCompressor)GetItems()[index];
        }
    }
    /// <summary>
    /// Null input and the five archival conformance levels in the static PdfDocument2.conformance
    /// throw before any state changes. On success the root dictionary is marked dirty and the
    /// item's position in the item list is returned.
    /// </summary>
    public int AddEntry(DataCompressor file)
    {
        if(file == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576376));
        }
        if(PdfDocument2.conformance == PdfConformance.Pdf_A1B || PdfDocument2.conformance == PdfConformance.Pdf_A1A || PdfDocument2.conformance == PdfConformance.Pdf_A2B || PdfDocument2.conformance == PdfConformance.Pdf_A2A || PdfDocument2.conformance == PdfConformance.Pdf_A2U)
        {
            throw new ConformanceException(StringResolver.Decode(-75576377) + PdfDocument2.conformance.ToString() + StringResolver.Decode(-75576325));
        }
        int index = AddInternal(file);
        dictionary.MarkDirty();
        return index;
    }
    /// <summary>
    /// Places the pair at slots 2*index and 2*index+1 and the item at index. The raw path is used
    /// as the name, and `nameMap` is emptied.
    /// </summary>
    public void InsertEntry(int index,DataCompressor file)
    {
        if(file == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576433));
        }
        InsertInternal(index,file);
    }
    public void RemoveEntry(DataCompressor file)
    {
        if(file == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576422));
        }
        RemoveInternal(file);
    }
    public void RemoveEntryAt(int index)
    {
        RemoveAtInternal(index);
    }
    public int IndexOfEntry(DataCompressor file)
    {
        if(file == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576431));
        }
        System.Collections.Generic.List<object> items = GetItems();
        // Uses the list's default equality, so only an item that Equals the argument is found;
        // otherwise the result is -1.
        int index = items.IndexOf(file);
        return index;
    }
    public bool ContainsEntry(DataCompressor file)
    {
        if(file == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576404));
        }
        System.Collections.Generic.List<object> items = GetItems();
        bool contains = items.Contains(file);
        return contains;
    }
    public void ClearEntries()
    {
        ClearInternal();
    }
    /// <summary>
    /// A path containing Unicode characters is converted to ASCII with Encoding.Convert, which
    /// replaces characters it cannot map with '?'. For example, "файл.pdf" becomes "????.pdf". The
    /// item is placed at the position of its name, so the item list follows the order of `names`,
    /// which is kept sorted by name.
    /// </summary>
    private int AddInternal(DataCompressor file)
    {
        int position;
        string name;
        string path = file.Path();
        name = string.Empty;
        System.StringComparer comparer;
        if(TextValue.IsUnicode(path))
        {
            byte[] unicodeBytes = System.Text.Encoding.Unicode.GetBytes(path);
            byte[] asciiBytes = System.Text.Encoding.Convert(System.Text.Encoding.Unicode,System.Text.Encoding.ASCII,unicodeBytes);
            name = System.Text.Encoding.ASCII.GetString(asciiBytes);
        }
        else
        {
            name = path;
        }
        comparer = System.StringComparer.Ordinal;
        // Seeding happens only when the map is empty and the array already has entries, which
        // means the first add after loading from a file or after an insert or removal.
        if(nameMap.Count == 0 && names.GetCount() > 0)
        {
            for(position = 0; position < names.GetCount(); position += 2)
            {
                // Names that repeat in the loaded array get a random suffix, so every loaded entry
                // survives the rebuild.
                if (!nameMap.ContainsKey((names[position] as TextValue).GetText()))
                {
                    nameMap.Add((names[position] as TextValue).GetText(), names[position + 1] as ValueReference);
                }
                else
                {
                    string uniqueExisting = (names[position] as TextValue).GetText() + CreateUniqueSuffix();
                    nameMap.Add(uniqueExisting, names[position + 1] as ValueReference);
                }
            }
        }
        if(!nameMap.ContainsKey(name))
        {
            nameMap.Add(name,new ValueReference((ISource)file));
        }
        else
        {
            string uniqueName = name + CreateUniqueSuffix();
            nameMap.Add(uniqueName,new ValueReference((ISource)file));
            name = uniqueName;
        }
        // An ordinal sort compares UTF-16 code units, so "B.txt" comes before "a.txt".
        sortedNames = new List<string>(nameMap.Keys);
        sortedNames.Sort(comparer);
        // Rebuilt from scratch on every add, so `names` is always sorted by key, with each name
        // followed by its reference.
        names.Clear();
        foreach(string key in sortedNames)
        {
            names.Add(new TextValue(key));
            names.Add(nameMap[key]);
        }
        position = sortedNames.IndexOf(name);
        GetItems().Insert(position,file);
        return position;
    }
    /// <summary>
    /// Each digit of the new Guid's text is shifted to a letter, from '0' to 'g' up to '9' to 'p';
    /// other characters are kept. For example, "3f0" becomes "jfg". The suffix is random and is not
    /// checked against existing keys.
    /// </summary>
    private string CreateUniqueSuffix()
    {
        char character;
        int position;
        string guid = System.Guid.NewGuid().ToString(StringResolver.Decode(-75685673));
        System.Text.StringBuilder builder = new System.Text.StringBuilder();
        for(position = 0; position < guid.Length; position++)
        {
            character = guid[position];
            if(character >= '0' && character <= '9')
            {
                character =(char)( 'g' + character - '0');
            }
            builder.Append(character);
        }
        return builder.ToString();
    }
    /// <summary>
    /// The array and the item list change here. The map is emptied so the next add reseeds it from
    /// the array.
    /// </summary>
    private void InsertInternal(int index,DataCompressor file)
    {
        names.Insert(2 * index,new TextValue(file.Path()));
        names.Insert(2 * index + 1,new ValueReference((ISource)file));
        GetItems().Insert(index,file);
        nameMap.Clear();
    }
    /// <summary>
    /// After the name at 2*index is removed, the reference shifts into the same slot, so it is read
    /// there and then removed by the second RemoveAt. For index 1, the name at slot 2 is removed,
    /// the reference moves from 3 to 2, and slot 2 is removed again. A file that is not in the
    /// collection gives index -1, and RemoveAt throws.
    /// </summary>
    private void RemoveInternal(DataCompressor file)
    {
        int index = GetItems().IndexOf(file);
        names.RemoveAt(2 * index);
        PropertyBag3 spec = DocumentWriter2.UnwrapIndirect(names[2 * index])as PropertyBag3;
        removedSpec = spec;
        if(removedSpec != null)
        {
            RemoveObjects(removedSpec);
            removedSpec = null;
        }
        names.RemoveAt(2 * index);
        nameMap.Clear();
        GetItems().Remove(file);
    }
    /// <summary>
    /// Uses the same two-step removal at 2*index as RemoveInternal, but addresses the entry by
    /// position instead of looking it up.
    /// </summary>
    private void RemoveAtInternal(int index)
    {
        names.RemoveAt(2 * index);
        PropertyBag3 spec = DocumentWriter2.UnwrapIndirect(names[2 * index])as PropertyBag3;
        removedSpec = spec;
        if(removedSpec != null)
        {
            RemoveObjects(removedSpec);
            removedSpec = null;
        }
        names.RemoveAt(2 * index);
        nameMap.Clear();
        GetItems().RemoveAt(index);
    }
    /// <summary>
    /// Document objects are removed only when the collection is bound to a document that has an
    /// object list. Odd slots that do not resolve to a dictionary are skipped. The array and the
    /// map are both emptied, so the next add starts fresh.
    /// </summary>
    private void ClearInternal()
    {
        PropertyBag3 spec = default(PropertyBag3);
        GetItems().Clear();
        if(Document != null && Document.GetDocument().GetObjects() != null)
        {
            for(int position = 1; position < names.GetCount(); position += 2)
            {
                PropertyBag3 resolved = (names[position]as ValueReference).GetValue()as PropertyBag3;
                if(resolved == null)
                {
                    continue;
                }
                else
                {
                    spec = resolved;
                }
                RemoveObjects(spec);
            }
        }
        names.Clear();
        nameMap.Clear();
    }
    /// <summary>
    /// Removes the embedded stream first and then the specification itself, each only if the object
    /// list contains it. Values that do not resolve are ignored.
    /// </summary>
    private void RemoveObjects(PropertyBag3 spec)
    {
        if(Document != null)
        {
            objects = Document.GetDocument().GetObjects();
        }
        if(objects != null && spec != null)
        {
            if(spec.ContainsKey2(StringResolver.Decode(-75520332)))
            {
                PropertyBag3 embedded = DocumentWriter2.UnwrapIndirect(spec.GetValue(StringResolver.Decode(-75520332)))as PropertyBag3;
                if(embedded != null && embedded.ContainsKey2(StringResolver.Decode(-75684969)))
                {
                    PdfStream2 stream = DocumentWriter2.UnwrapIndirect(embedded.GetValue(StringResolver.Decode(-75684969)))as PdfStream2;
                    if(stream != null && objects.Contains((PdfObject2)stream))
                    {
                        objects.RemoveAt(objects.IndexOf((PdfObject2)stream));
                    }
                }
            }
            if(objects.Contains((PdfObject2)spec))
            {
                objects.RemoveAt(objects.IndexOf((PdfObject2)spec));
            }
        }
    }
    /// <summary>
    /// Makes an exact, case-sensitive comparison against five names. Any other name gives
    /// Unspecified.
    /// </summary>
    private AfRelationship ParseRelationship(string name)
    {
        AfRelationship relationship = AfRelationship.Unspecified;
        if(name == StringResolver.Decode(-75576389))
        {
            relationship = AfRelationship.Alternative;
        }
        else if(name == StringResolver.Decode(-75576503))
        {
            relationship = AfRelationship.Data;
        }
        else if(name == StringResolver.Decode(-75576508))
        {
            relationship = AfRelationship.Source;
        }
        else if(name == StringResolver.Decode(-75518411))
        {
            relationship = AfRelationship.Supplement;
        }
        else if(name == StringResolver.Decode(-75576495))
        {
            relationship = AfRelationship.Unspecified;
        }
        return relationship;
    }
    /// <summary>
    /// Returns the root dictionary, so the collection can be written through a ValueReference like
    /// any other source.
    /// </summary>
    PdfObject2 ISource.Provide()
    {
        return dictionary;
    }
}
