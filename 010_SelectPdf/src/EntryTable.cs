/*
 * Keeps a table of stored objects keyed by the number each one reports through pgl().zwk(),
 * alongside a key list that fixes the order in which WriteTo serializes them. Lookups either hit
 * the map directly by key or scan every entry, asking each for a part by id through pgl(id).
 * WithEntry and WithoutEntry leave the given table alone and return a new table built over the map
 * and list that ListFactory.gjp returns.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.IO;
using System.Collections;

internal sealed class EntryTable
{
    private readonly IDictionary entries;
    private readonly IList keys;
    /// <summary>
    /// Uses the map and key list as given, so callers must keep both in step, with every key in the
    /// list present in the map.
    /// </summary>
    private EntryTable(IDictionary objsMap, IList objsKeys)
    {
        this.entries = objsMap;
        this.keys = objsKeys;
    }

    public EntryTable(IEnumerable objs)
    {
        this.entries = ListFactory.gjs();
        this.keys = ListFactory.gjr();
        // Every element must be an azr; the first one that is not stops construction with a
        // PipelineException.
        foreach (object obj in objs)
        {
            azr plainObj = obj as azr;
            if (plainObj == null)
            {
                throw new PipelineException(ListFactory.gjp(obj) + StringTable.qdu(-1703236088));
            }
            long key = plainObj.pgl().zwk();
            // The key list keeps input order, and WriteTo later follows it.
            this.entries.Add(key, plainObj);
            this.keys.Add(key);
        }
    }

    public int Count()
    {
        return this.keys.Count;
    }

    public int Size()
    {
        return this.keys.Count;
    }

    public IEnumerable Entries()
    {
        return new ReadOnlyEnumerable(this.entries.Values);
    }

    public IEnumerable FindByTag(string type)
    {
        return FindByTagOptions(type, false, false);
    }

    public IEnumerable FindByTagPartial(string type, bool subtypesAllowed)
    {
        return FindByTagOptions(type, subtypesAllowed, false);
    }

    /// <summary>
    /// Scans every key of every entry, and an entry is added once per matching key, so an entry
    /// with two matching keys appears twice. With subtypesAllowed, a key matches when gjq(key,
    /// type) is above -1; otherwise it must equal type exactly. When caseSensitive is true, both
    /// type and each key pass through gjs before they are compared.
    /// </summary>
    public IEnumerable FindByTagOptions(string type, bool subtypesAllowed, bool caseSensitive)
    {
        var list = ListFactory.gjr();

        if (caseSensitive)
        {
            type = ListFactory.gjs(type);
        }

        foreach (azr pdfObj in this.Entries())
        {
            foreach (string objKey in pdfObj.pgl().zwr())
            {
                string key = objKey;
                if (caseSensitive)
                {
                    key = ListFactory.gjs(key);
                }

                if (subtypesAllowed)
                {
                    if (ListFactory.gjq(key, type) > -1)
                    {
                        list.Add(pdfObj);
                    }
                }
                else
                {
                    if (key.Equals(type))
                    {
                        list.Add(pdfObj);
                    }
                }
            }
        }

        return new ReadOnlyEnumerable(list);
    }

    public ddo GetPartById(long id)
    {
        var obj = default(ddo);
        foreach (object pdfObject in this.Entries())
        {
            ddo iobj = ((azr)pdfObject).pgl(id);
            if (iobj != null)
            {
                obj = iobj;
                break;
            }
        }

        return obj;
    }

    /// <summary>
    /// Tries the table key first; only on a miss does it scan entries for one holding a part with
    /// that id, and it returns null if none does.
    /// </summary>
    public azr GetEntryById(long id)
    {
        var result = default(azr);
        if (this.entries.Contains(id))
        {
            return (azr)this.entries[id];
        }
        foreach (azr obj in this.Entries())
        {
            if (obj.pgl(id) != null)
            {
                result = obj;
                break;
            }
        }

        return result;
    }

    /// <summary>
    /// Goes through GetPartById, so it answers whether some entry holds a part with this id, not
    /// whether id is a table key.
    /// </summary>
    public bool ContainsId(long id)
    {
        return this.GetPartById(id) != null;
    }

    public byte[] ToBytes()
    {
        var stream = new MemoryStream();
        this.WriteTo(stream);
        return stream.ToArray();
    }

    public void WriteTo(Stream stream)
    {
        // Entries are written in key-list order, which is the order set by the constructor and
        // extended by WithEntry.
        var objsWriter = ByteWriter2.hdv(stream);
        foreach (long objno in this.keys)
        {
            ((azr)this.entries[objno]).pgl(objsWriter);
        }
    }

    /// <summary>
    /// Throws ArgumentException when the id is already a key; otherwise the new entry is mapped and
    /// appended to the key list, so WriteTo emits it last.
    /// </summary>
    public static EntryTable WithEntry(EntryTable objs, azr obj)
    {
        long id = obj.pgl().zwk();
        if (objs.entries.Contains(id))
        {
            throw new ArgumentException(StringTable.qdu(-1703236037));
        }
        
        IDictionary objectsMap = ListFactory.gjp(objs.entries);
        IList objectsKeys = ListFactory.gjp(objs.keys);

        objectsMap[id] = obj;
        objectsKeys.Add(id);

        return new EntryTable(objectsMap, objectsKeys);
    }

    /// <summary>
    /// Throws ArgumentException when the id is not a key; otherwise the id is dropped from both the
    /// map and the key list of the returned table.
    /// </summary>
    public static EntryTable WithoutEntry(EntryTable objs, azr obj)
    {
        long id = obj.pgl().zwk();
        if (!objs.entries.Contains(id))
        {
            throw new ArgumentException(StringTable.qdu(-1703236110));
        }

        IDictionary objectsMap = ListFactory.gjp(objs.entries);
        IList objectsKeys = ListFactory.gjp(objs.keys);

        objectsMap.Remove(id);
        objectsKeys.Remove(id);

        return new EntryTable(objectsMap, objectsKeys);
    }
}
