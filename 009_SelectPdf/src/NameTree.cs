/*
 * Keeps a name tree inside a dictionary, with a root node reached through one entry. Each node
 * holds either an array of child dictionaries or a flat array of alternating keys and values.
 * Lookup walks down from a given node, picking the child whose two-element range covers the key,
 * until it reaches a flat array, which Find binary-searches. Rebuild copies another tree into this
 * one: GetAttributeTable flattens all of that tree's flat arrays depth-first, and Serialize
 * appends the pairs to this tree's root leaf or to a new last leaf, renaming duplicate keys and
 * sorting them.
 */
using System;
using System.Collections.Generic;

/// <summary>
/// A name tree stored in a dictionary.
/// </summary>
public sealed class NameTree : ISource
{
    /// <summary>
    /// Root node last passed to SetRoot; only SetRoot assigns it, and Release clears its entries.
    /// </summary>
    EmbeddedFileCollection root;
    /// <summary>
    /// Dictionary that holds the tree and that Provide returns; SetRoot stores the root in it by
    /// reference under the same key that Serialize and GetAttributeTable read back.
    /// </summary>
    internal PropertyBag3 treeDictionary = new PropertyBag3();

    /// <summary>
    /// Class constructor.
    /// </summary>
    public NameTree()
    {
    }

    /// <summary>
    /// Class constructor.
    /// </summary>
    /// <param name="controller">
    /// The tree dictionary.
    /// </param>
    public NameTree(PropertyBag3 controller)
    {
        if (controller == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592421));
        }

        // The given dictionary is used as is, so a root already in it is seen by GetAttributeTable
        // and Serialize.
        treeDictionary = controller;
    }

    /// <summary>
    /// Gets table node.
    /// </summary>
    public EmbeddedFileCollection GetRoot()
    {
        return root;
    }

    /// <summary>
    /// Sets table node.
    /// </summary>
    public void SetRoot(EmbeddedFileCollection tableNode)
    {
        if (tableNode == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576719));
        }

        // The entry is rewritten only when a different node is passed; passing the current root
        // again leaves the dictionary untouched.
        if (root != tableNode)
        {
            root = tableNode;
            treeDictionary.SetEntry(StringResolver.Decode(-75576719), new ValueReference(root));
        }
    }

    internal PropertyBag3 GetNameDictionary()
    {
        // Returns null when the entry is absent or does not resolve to a dictionary.
        return DocumentWriter2.UnwrapIndirect(treeDictionary.GetValue(StringResolver.Decode(-75564449))) as PropertyBag3;
    }

    /// <summary>
    /// Starts at the given node, and each pass either descends one level through FindChild or
    /// searches a flat key-value array and stops. Returns null when a level has no child whose
    /// range covers the tag, or when the tag is not in the leaf.
    /// </summary>
    internal PdfObject2 Lookup(PropertyBag3 controller, TextValue tag)
    {
        bool ok = false;
        PropertyBag3 c = controller;
        PdfObject2 ret = null;

        while (!ok
                && c != null
                && c.GetEntries().Count > 0)
        {
            // The child-array key is checked before the leaf key, so a node carrying both is
            // treated as an inner node.
            if (c.ContainsKey2(StringResolver.Decode(-75619268)))
            {
                // children
                c = FindChild(c, tag);
            }
            else if (c.ContainsKey2(StringResolver.Decode(-75576731)))
            {
                // attributes
                ret = Find(c, tag);
                ok = true;
            }
            else
            {
                break;
            }
        }

        return ret;
    }

    PdfObject2 Find(PropertyBag3 controller, TextValue tag)
    {
        // The leaf array alternates keys and values, so pair k has its key at element 2k and its
        // value at 2k+1.
        ObjectArray2 l = DocumentWriter2.UnwrapIndirect(controller.GetValue(StringResolver.Decode(-75576731))) as ObjectArray2;
        // The search runs over pair indexes. An array of 6 elements gives 3 pairs, lb 0 and ub 2,
        // and the first probe reads the key at element 2. An empty array gives ub -1, and the loop
        // exits at once.
        int lb = 0, ub = l.GetCount() / 2 - 1;

        int mid = 0;
        bool ok = false;
        while (!ok)
        {
            mid = (lb + ub) / 2;

            // Checked after mid is computed, so an exhausted range ends the search before the
            // array is read.
            if (lb > ub)
            {
                break;
            }

            TextValue h = DocumentWriter2.UnwrapIndirect(l[mid * 2]) as TextValue;
            // Only the sign is used: a positive result means the tag sorts after the probed key,
            // so the search moves right.
            int comp = TextValue.ackz(tag, h);

            if (comp > 0)
            {
                // first index is greater
                lb = mid + 1;
            }
            else if (comp < 0)
            {
                // first index is less than
                ub = mid - 1;
            }
            else
            {
                ok = true;
                break;
            }
        }

        PdfObject2 ret = null;
        if (ok)
        {
            // mid still holds the matching pair index here, so the value sits right after the key.
            ret = DocumentWriter2.UnwrapIndirect(l[mid * 2 + 1]);
        }
        return ret;
    }

    PropertyBag3 FindChild(PropertyBag3 controller, TextValue tag)
    {
        // Scans children in order and returns the first whose range covers the tag. Returns null
        // when none does or the list is empty.
        ObjectArray2 children = DocumentWriter2.UnwrapIndirect(controller.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
        PropertyBag3 ret = null;

        foreach (PdfObject2 o in children)
        {
            PropertyBag3 cont = DocumentWriter2.UnwrapIndirect(o) as PropertyBag3;

            if (IsTag(cont, tag))
            {
                ret = cont;
                break;
            }
            ret = null;
        }
        return ret;
    }

    bool IsTag(PropertyBag3 controller, TextValue tag)
    {
        // A child covers the tag when either end of its two-element range equals the tag, or when
        // the tag lies strictly between the ends. Example: range (b, f) covers b, d and f but not
        // a or g. A node without such an array, or with fewer than two entries, never matches.
        ObjectArray2 c = controller.GetValue(StringResolver.Decode(-75564119)) as ObjectArray2;
        bool ret = false;

        if (c != null)
        {
            if (c.GetCount() >= 2)
            {
                TextValue t1 = c[0] as TextValue;
                TextValue t2 = c[1] as TextValue;
                int cmp1 = TextValue.ackz(t1, tag);
                int cmp2 = TextValue.ackz(t2, tag);

                if (cmp1 == 0 || cmp2 == 0)
                {
                    ret = true;
                }
                else if (cmp1 < 0 && cmp2 > 0)
                {
                    ret = true;
                }
            }
        }
        return ret;
    }

    public PdfObject2 Provide()
    {
        return treeDictionary;
    }

    /// <summary>
    /// Copies every key-value entry of manager's tree into this tree. When options is given, each
    /// copied object is converted with it before being added (see Serialize).
    /// </summary>
    internal void Rebuild(NameTree manager, DocumentWriter2 options)
    {
        // get attribute table
        List<PdfObject2> attr = manager.GetAttributeTable();
        Serialize(attr, options);
    }

    void Serialize(List<PdfObject2> attr, DocumentWriter2 options)
    {
        // Nothing changes when the source tree has no root or no entries.
        if (attr != null && attr.Count > 0)
        {
            PropertyBag3 c = DocumentWriter2.UnwrapIndirect(treeDictionary.GetValue(StringResolver.Decode(-75576719))) as PropertyBag3;

            // A tree without a root gets a new root that is itself a leaf with an empty array.
            if (c == null)
            {
                c = new PropertyBag3();
                c[StringResolver.Decode(-75576731)] = new ObjectArray2();
                treeDictionary[StringResolver.Decode(-75576719)] = new ValueReference(c);
            }

            // compute name
            string name = string.Empty;

            // last child is the name node
            PropertyBag3 lf = null;
            // A leaf root takes the new entries directly, and no range is written for it
            // afterwards.
            if (c.ContainsKey2(StringResolver.Decode(-75576731)))
            {
                lf = c;
                name = GetName(lf);
            }
            else if (c.ContainsKey2(StringResolver.Decode(-75619268)))
            {
                ObjectArray2 ch = DocumentWriter2.UnwrapIndirect(c.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
                // With an inner root, the name comes from the last existing child. A fresh empty
                // leaf is then appended after that child to hold all the new entries.
                lf = DocumentWriter2.UnwrapIndirect(ch[ch.GetCount() - 1]) as PropertyBag3;
                name = GetName(lf);
                lf = new PropertyBag3();
                lf[StringResolver.Decode(-75576731)] = new ObjectArray2();
                ch.Add(new ValueReference(lf));
            }

            // hadNameNode is true only when a new leaf was created, so only such a leaf gets a
            // range array.
            Serialize(name, lf, attr, lf != c, options);
        }
    }

    /// <summary>
    /// Prefers the upper bound of the node's range and otherwise falls back to the last key in its
    /// leaf array. Example: a leaf without a range holding [a, 1, b, 2] yields b. A node with
    /// neither a range nor a usable array yields the empty string.
    /// </summary>
    string GetName(PropertyBag3 controller)
    {
        ObjectArray2 nd = DocumentWriter2.UnwrapIndirect(controller.GetValue(StringResolver.Decode(-75564119))) as ObjectArray2;
        TextValue nameNode = null;

        if (nd != null)
        {
            nameNode = DocumentWriter2.UnwrapIndirect(nd[1]) as TextValue;
        }
        string name = string.Empty;

        if (nameNode != null)
        {
            name = nameNode.acky();
        }
        else if (controller.ContainsKey2(StringResolver.Decode(-75576731)))
        {
            ObjectArray2 l = DocumentWriter2.UnwrapIndirect(controller.GetValue(StringResolver.Decode(-75576731))) as ObjectArray2;

            if (l.GetCount() > 1)
            {
                nameNode = DocumentWriter2.UnwrapIndirect(l[l.GetCount() - 2]) as TextValue;
                name = nameNode.acky();
            }
        }

        return name;
    }

    void Serialize(string name, PropertyBag3 controller, List<PdfObject2> attr,
        bool hadNameNode, DocumentWriter2 options)
    {
        ObjectArray2 l = DocumentWriter2.UnwrapIndirect(controller.GetValue(StringResolver.Decode(-75576731))) as ObjectArray2;

        int c = attr.Count;
        for (int i = 0; i < c; i++)
        {
            if (options == null)
            {
                l.Add(attr[i]);
            }
            else
            {
                // With options, each object is converted through it before being stored; without
                // options, the objects from the list are added as they are.
                l.Add(attr[i].__n4a4bbe736eb102be06612eda(options));
            }
        }

        // write to base controller
        Write(l, controller);

        if (hadNameNode)
        {
            string nameAppend = StringResolver.Decode(-75685407);
            // The range is the name followed by 0 and by the count of appended items, both
            // formatted with the same format string. c counts keys and values together, so 3 pairs
            // put 6 into the upper bound.
            TextValue tagEnd = new TextValue(name + (c).ToString(nameAppend));
            TextValue tagBegin = new TextValue(name + (0).ToString(nameAppend));

            ObjectArray2 nc = new ObjectArray2();
            controller[StringResolver.Decode(-75564119)] = nc;

            nc.Add(tagBegin);
            nc.Add(tagEnd);
        }
    }

    /// <summary>
    /// Rebuilds the leaf array from attributes. Text or name keys go into a dictionary, and entries
    /// with an empty or unreadable key or a null value are dropped. Repeated keys are renamed by
    /// GetAppend, and the result is stored sorted by ordinal key. With no attributes, the
    /// controller's array is left as it was.
    /// </summary>
    void Write(ObjectArray2 attributes, PropertyBag3 controller)
    {
        ObjectArray2 write = new ObjectArray2();

        if (attributes != null && attributes.GetCount() > 0)
        {
            // get a dictionary with unique entries
            Dictionary<string, PdfObject2> d
                = new Dictionary<string, PdfObject2>();

            int i;
            int ac = attributes.GetCount();

            // fix duplicate keys
            for (i = 0; i < ac; i += 2)
            {
                string n1 = null;
                TextValue t = attributes[i] as TextValue;

                if (t != null)
                {
                    n1 = t.acky();
                }
                else
                {
                    PdfName ta = attributes[i] as PdfName;

                    if (ta != null)
                    {
                        n1 = ta.GetName();
                    }
                }

                if (!string.IsNullOrEmpty(n1))
                {
                    if (!d.ContainsKey(n1))
                    {
                        PdfObject2 v = attributes[i + 1];

                        if (v != null)
                        {
                            d[n1] = v;
                        }
                    }
                    else
                    {
                        // Example: a second key x is stored as x0 and a third as x1, so a
                        // duplicate does not overwrite an earlier value.
                        string n2 = GetAppend(n1, d);

                        PdfObject2 v = attributes[i + 1];

                        if (v != null)
                        {
                            d[n2] = v;
                        }
                    }
                }
            }

            // create an ordinal sort
            StringComparer sc = StringComparer.Ordinal;
            List<string> lst = new List<string>(d.Keys);
            // Ordinal order compares character codes, so uppercase keys sort before lowercase
            // ones. Keys that arrived as names are written back as text.
            lst.Sort(sc);

            // dump all attributes to write array
            foreach (string s in lst)
            {
                write.Add(new TextValue(s));
                write.Add(d[s]);
            }

            // add write array into controller
            controller.SetEntry(StringResolver.Decode(-75576731), write);

            // clear auxiliary data
            d.Clear();
            lst.Clear();
        }
    }

    /// <summary>
    /// Returns name plus the smallest non-negative number not yet used as a key, for example x0,
    /// then x1.
    /// </summary>
    string GetAppend(string name, Dictionary<string, PdfObject2> d)
    {
        int i = 0;
        string nn = name + i.ToString();

        while (d.ContainsKey(nn))
        {
            i++;
            nn = name + i.ToString();
        }

        return nn;
    }

    /// <summary>
    /// Flattens all leaf arrays into one list of alternating keys and values, visiting children
    /// depth-first in array order. Returns null when there is no root.
    /// </summary>
    List<PdfObject2> GetAttributeTable()
    {
        PropertyBag3 c = DocumentWriter2.UnwrapIndirect(treeDictionary.GetValue(StringResolver.Decode(-75576719))) as PropertyBag3;
        List<PdfObject2> ret = null;

        if (c != null
            && treeDictionary.ContainsKey2(StringResolver.Decode(-75576719)))
        {
            ret = new List<PdfObject2>();

            Stack<NodeCursor> s = new Stack<NodeCursor>();
            PropertyBag3 cont = c;
            // A cursor with one slot and no child array stands for the root itself, so the loop
            // treats the root like any child.
            NodeCursor stc = new NodeCursor(0, 1);

            do
            {
                if (stc.Index < stc.Count)
                {
                    // For the root cursor Kids is null, and cont keeps pointing at the root.
                    if (stc.Kids != null)
                    {
                        cont = DocumentWriter2.UnwrapIndirect(stc.Kids[stc.Index]) as PropertyBag3;
                    }

                    if (cont.ContainsKey2(StringResolver.Decode(-75619268)))
                    {
                        // The parent cursor is saved and the new one starts at index 0. continue
                        // skips the increment below, so the first child is not skipped.
                        s.Push(stc);
                        stc = new NodeCursor(cont);
                        continue;
                    }

                    if (cont.ContainsKey2(StringResolver.Decode(-75576731)))
                    {
                        WriteAttributes(cont, ret);
                    }
                }
                else
                {
                    // Back in the parent, the increment below moves past the child just finished.
                    stc = s.Pop();
                }

                stc.Index++;
            } while (s.Count > 0 || stc.Index < stc.Count);
        }
        return ret;
    }

    /// <summary>
    /// Appends every element of the leaf array in order, keys and values alike, without resolving
    /// them.
    /// </summary>
    void WriteAttributes(PropertyBag3 controller, List<PdfObject2> attr)
    {
        ObjectArray2 c = DocumentWriter2.UnwrapIndirect(controller.GetValue(StringResolver.Decode(-75576731))) as ObjectArray2;
        int i = 0;
        int l = c.GetCount();

        while (i < l)
        {
            attr.Add(c[i]);
            i++;
        }
    }

    /// <summary>
    /// Empties both the root node and the tree dictionary, so the tree holds no entries afterwards.
    /// </summary>
    internal void Release()
    {
        if (root != null)
        {
            root.ClearEntries();
        }

        if (treeDictionary != null)
        {
            treeDictionary.Clear5();
        }
    }

    /// <summary>
    /// Position within one node's child array during GetAttributeTable's traversal.
    /// </summary>
    private sealed class NodeCursor
    {
        public PropertyBag3 Node;
        public int Index;
        public int Count;

        public ObjectArray2 Kids;

        public NodeCursor(PropertyBag3 node)
        {
            if (node == null)
            {
                throw new ArgumentNullException(StringResolver.Decode(-75592436));
            }

            Node = node;

            PdfObject2 ch = node.GetValue(StringResolver.Decode(-75619268));
            Kids = DocumentWriter2.UnwrapIndirect(ch) as ObjectArray2;

            // Count is the number of children, so the cursor is exhausted once Index reaches it.
            Count = Kids.GetCount();
        }

        public NodeCursor(int index, int count)
        {
            Index = index;
            Count = count;
        }
    }
}   // class
