/*
 * Converts the children of a list node in a ProjectRoot tree to one separated text and back.
 * JoinList quotes each child with QuoteItem and joins the results, while ParseInto splits text by
 * the classes GetCharType assigns, unquotes it and adds only items not already present.
 * RemoveNodes and MergeTrees delete or copy nodes between trees, with MergeNode and NodesMatch
 * walking nested nodes by their FlagSet2 flags. ContentWriter merges runs of numbers or text into
 * one value, and OrderRecord writes and reads a record as one space-separated line. The
 * formatter's methods are static and share no state, but ContentWriter keeps its pending value
 * between calls.
 */
using System;
using System.Collections;
using System.Text;

/// <summary>
/// Every character decision goes through GetCharType, so QuoteItem and ParseInto agree on which
/// characters are separators (1), type-2 literals, end marks (3), quotes (4) and control characters
/// (5).
/// </summary>
internal sealed class TextListFormatter : TextFormatterBase {
    /// <summary>
    /// Finds the node at the path built from pageFilters and delimiter without creating it, and
    /// returns its children's mcz() values, each passed through QuoteItem and joined by the whole
    /// options string. A missing node gives an empty string. A node lacking Flag512 or having
    /// Flag2048 throws with code 4, as does any child with a layout flag. Example: children a and b
    /// with options S give aSb.
    /// </summary>
    public static string JoinList(IDataStore getText, string pageFilters, string delimiter, string options, string quotationCharacters, bool normalizeProblematicLiterals) {
        dfc.aads(pageFilters);
        dfc.aadq(delimiter);
        dfc.aadq(getText);
        // Defaults are filled in before any checks, so ValidateSeparators and GetClosingQuote also
        // check the table values.
        if (options == null || options.Length == 0) {
            options = StringTable.qdu(-1702938416);
        }
        if (quotationCharacters == null || quotationCharacters.Length == 0) {
            quotationCharacters = StringTable.qdu(-1703392167);
        }

        ProjectRoot doc = (ProjectRoot) getText;
        ModuleSource rootPageInfo = null;


        PathBuilder nameObjNum = PathParser.Parse(pageFilters, delimiter);
        rootPageInfo = ItemFilter.ppm(doc.wru(), nameObjNum, false /* no new */, null);

        if (rootPageInfo == null)
            return string.Empty;
        if (!rootPageInfo.mda().Flag512() || rootPageInfo.mda().Flag2048())
            throw new RecordException(StringTable.qdu(-1702888813), 4);


        // check the separators
        ValidateSeparators(options);


        // separators are okay, let's begin
        char qChar1 = quotationCharacters[0];
        char qChar2 = GetClosingQuote(quotationCharacters, qChar1);

        StringBuilder text = new StringBuilder();
        IEnumerator children = rootPageInfo.mct();
        bool first = true;
        // Separators go only between pieces, so n children produce n-1 copies of options and a
        // single child gets none.
        while (children.MoveNext()) {
            ModuleSource current = (ModuleSource) children.Current;
            // This check runs inside the loop, so the text already joined is dropped when a later
            // child fails.
            if (current.mda().HasAnyLayoutFlag()) {
                throw new RecordException(StringTable.qdu(-1702888894), 4);
            }

            string piece = QuoteItem(current.mcz(), qChar1, qChar2, normalizeProblematicLiterals);
            if (!first) {
                text.Append(options);
            }
            text.Append(piece);
            first = false;
        }

        return text.ToString();
    } // JoinList


    /// <summary>
    /// Splits options into items and adds each one as a child with a fixed name to the node from
    /// GetOrCreateNode. An item whose text equals an existing child's mcz() is skipped. A null
    /// options throws with code 4, while an empty one adds nothing but still creates the node.
    /// </summary>
    public static void ParseInto(IDataStore setText, string pageFilters, string resPath, string options, FlagSet2 type, bool searchInNonLeafNodes) {
        dfc.aads(pageFilters);
        dfc.aadq(resPath);
        if (options == null)
            throw new RecordException(StringTable.qdu(-1702899697), 4);
        dfc.aadq(setText);
        ProjectRoot doc = (ProjectRoot) setText;

        ModuleSource listNode = GetOrCreateNode(pageFilters, resPath, type, doc);

        char qChar1 = '\0';
        int qType = 0;
        int nextType = 0;
        int i = 0;
        int j = 0;

        int len = options.Length;

        while (i < len) {
            // skip the separators before the next item
            for (j = i; j < len; j++) {
                qChar1 = options[j];
                qType = GetCharType(qChar1);
                if (qType == 0 || qType == 4)
                    break;
            }
            // Only skippable characters remain, so the text is done.
            if (j >= len)
                break;

            string item;
            if (qType != 4) {
                // find the end of the item
                for (i = j; i < len; i++) {
                    qChar1 = options[i];
                    qType = GetCharType(qChar1);
                    if (qType == 0 || qType == 4) {
                        continue;
                    }

                    if (qType == 2 && searchInNonLeafNodes)
                        continue;

                    // A single separator stays inside the item only when the character after it
                    // would continue the item. For a separator character s, the text asb stays one
                    // item, while assb gives a and b, and a trailing s is dropped.
                    if (qType != 1 || i + 1 >= len)
                        break;

                    nextType = GetCharType(options[i + 1]);
                    if (nextType == 0 || nextType == 4) {
                        continue;
                    }

                    if (nextType == 2 && searchInNonLeafNodes) {
                        continue;
                    }
                    break;
                } // for

                // i indexes the character that ended the item, and the next pass of the outer loop
                // starts skipping from there.
                item = Extensions.Slice(options, j, i);
            } // if
            else { // the item is quoted

                // GetMatchingQuote gives '\0' for an opener it has no pair for, and then only
                // IsClosingQuote's fixed cases can end the item.
                char origQChar = qChar1;
                char altQChar = GetMatchingQuote(origQChar);

                // Skips the opening quote. An item whose quote is never closed runs to the end of
                // the text.
                j++;
                item = string.Empty;
                for (i = j; i < len; i++) {
                    qChar1 = options[i];
                    qType = GetCharType(qChar1);
                    if (qType != 4 || !IsQuoteChar(qChar1, origQChar, altQChar)) {
                        item += qChar1.ToString();
                    } else {
                        // A quote equal to the next character is a doubled mark. Example with " as
                        // the quote: the text "a""b" gives the item a"b, and the final mark closes
                        // it.
                        char m = i + 1 < len ? options[i + 1] : ';';

                        if (qChar1 == m) {
                            // a doubled quotation mark stands for itself
                            item += qChar1.ToString();
                            i++;
                        } else if (!IsClosingQuote(qChar1, origQChar, altQChar)) {
                            item += qChar1.ToString();
                        } else {
                            // Steps past the closing quote so the outer loop resumes after it.
                            i++;
                            break;
                        }
                    }
                } // for
            }

            // add the item unless it is already there
            int objIndex = -1;
            // Children are indexed from 1 to mcp(), and the comparison is an exact ordinal match.
            // Parsing the same text twice therefore adds nothing the second time.
            for (int k = 1; k <= listNode.mcp(); k++) {
                if (item.Equals(listNode.mcl(k).mcz())) {
                    objIndex = k;
                    break;
                }
            }

            ModuleSource itemNode = null;
            if (objIndex < 0) {
                // New items get a fixed table name and the item text as value, and are appended in
                // text order.
                itemNode = new ModuleSource(StringTable.qdu(-1703401266), item, null);
                listNode.mcl(itemNode);
            }
        }
    } // ParseInto


    /// <summary>
    /// Passes type through ItemFilter.ppm and requires OnlyLowFlags, else throws code 103. An
    /// existing node must have Flag512 and not Flag2048, and it is also rejected with code 102 when
    /// its flags are SameFlagsAs the requested type. A missing node is created with the requested
    /// type plus Flag512, and a failed creation also throws code 102.
    /// </summary>
    private static ModuleSource GetOrCreateNode(string pageFilters, string resPath, FlagSet2 type, ProjectRoot doc) {
        type = ItemFilter.ppm(type, null);
        if (!type.OnlyLowFlags())
            throw new RecordException(StringTable.qdu(-1702888863), 103);

        PathBuilder nameObjNum = PathParser.Parse(pageFilters, resPath);
        ModuleSource node = ItemFilter.ppm(doc.wru(), nameObjNum, false /* no new */, null);
        if (node != null) {
            FlagSet2 nodeType = node.mda();
            if (!nodeType.Flag512() || nodeType.Flag2048()) {
                throw new RecordException(StringTable.qdu(-1702888813), 102);
            }
            if (type.SameFlagsAs(nodeType)) {
                throw new RecordException(StringTable.qdu(-1702888929), 102);
            }
        } else {
            node = ItemFilter.ppm(doc.wru(), nameObjNum, true /* new */, type.Flag512(true));
            if (node == null)
                throw new RecordException(StringTable.qdu(-1702889021), 102);
        }
        return node;
    }

    /// <summary>
    /// The mode depends on which arguments are given. A full path (pageFilters plus delimiter)
    /// detaches one node. pageFilters alone clears that top-level node's children, drops the node
    /// once it is empty, and with goThrough also detaches linked nodes from the default
    /// SharedProvider. With neither, the children of every top-level node are cleared.
    /// importToNewNodes lets through nodes that XmlNameHelper.IsBooleanAttribute matches.
    /// </summary>
    public static void RemoveNodes(IDataStore importText, string pageFilters, string delimiter, bool importToNewNodes, bool goThrough) {
        dfc.aadq(importText);
        ProjectRoot doc = (ProjectRoot) importText;

        if (delimiter != null && delimiter.Length > 0) {
            // A delimiter without pageFilters cannot form a path, so it throws code 4 rather than
            // falling into the clear-all mode.
            if (pageFilters == null || pageFilters.Length == 0)
                throw new RecordException(StringTable.qdu(-1702888992), 4);

            PathBuilder nameObjNum = PathParser.Parse(pageFilters, delimiter);
            ModuleSource node = ItemFilter.ppm(doc.wru(), nameObjNum, false /* exists */, null);
            // The names of the first two path segments are tested with IsBooleanAttribute, and a
            // matching node stays unless importToNewNodes is set.
            if (node != null && (importToNewNodes || !XmlNameHelper.IsBooleanAttribute(nameObjNum.syk(0).wme(), nameObjNum.syk(1).wme()))) {
                ModuleSource parent = node.mcm();
                parent.mcn(node); // it will detach node itself
                // A sign-bit parent for which mcs() is now false is detached from its own parent
                // as well. MergeTrees creates top-level nodes with this flag.
                if (parent.mda().FlagSignBit())
                    if (!parent.mcs()) {
                        parent.mcm().mcn(parent);
                    }
            }
        } else if (pageFilters != null && pageFilters.Length > 0) {
            ModuleSource req = ItemFilter.ppm(doc.wru(), pageFilters, false);
            if (req != null)
                if (RemoveChildren(req, importToNewNodes))
                    doc.wru().mcn(req);
            // goThrough removes each node at the path from an entry's wgx() and wgz(), whether or
            // not req was found.
            if (goThrough) {
                foreach (IConfigEntry entry in SharedProvider.GetDefaultProvider().sxc(pageFilters)) {
                    PathBuilder po = PathParser.Parse(entry.wgx(), entry.wgz());
                    ModuleSource linked = ItemFilter.ppm(doc.wru(), po, false /* no new */, null);
                    if (linked != null) {
                        linked.mcm().mcn(linked);
                    }
                }
            }
        } else {
            // Nodes are gathered first and removed after the walk, so nothing is removed while
            // mct() is being enumerated.
            ArrayList toBeRemoved = new ArrayList();
            IEnumerator children = doc.wru().mct();
            while (children.MoveNext()) {
                ModuleSource child = (ModuleSource) children.Current;
                if (child != null) {
                    if (RemoveChildren(child, importToNewNodes))
                        toBeRemoved.Add(child);
                }
            }
            foreach (ModuleSource child in toBeRemoved) {
                doc.wru().mdi().Remove(child);
            }
            toBeRemoved.Clear();
        }
    } // RemoveNodes


    /// <summary>
    /// For each top-level node of pageDoc, finds the node with the same name in textDoc's root or
    /// creates one with the same name, the same value and the sign-bit flag. Each grandchild is
    /// then merged into it through MergeNode. Grandchildren that IsBooleanAttribute matches are
    /// skipped unless importToNewNodes is set, and throughNewNodes is passed on as lookForNew.
    /// </summary>
    public static void MergeTrees(IDataStore pageDoc, IDataStore textDoc, bool importToNewNodes, bool throughNewNodes, bool goThrough) {
        dfc.aadq(pageDoc);
        dfc.aadq(textDoc);

        ProjectRoot cdoc = (ProjectRoot) pageDoc;
        ProjectRoot tdoc = (ProjectRoot) textDoc;

        IEnumerator children = cdoc.wru().mct();
        while (children.MoveNext()) {
            ModuleSource child = (ModuleSource) children.Current;
            ModuleSource rNode = ItemFilter.ppm(tdoc.wru(), child.mcy(), false);
            bool rNodeCreated = false;
            if (rNode == null) {
                rNode = new ModuleSource(child.mcy(), child.mcz(), new FlagSet2().FlagSignBit(true));
                tdoc.wru().mcl(rNode);
                rNodeCreated = true;
            }
            IEnumerator nodes = child.mct();
            while (nodes.MoveNext()) {
                ModuleSource node = (ModuleSource) nodes.Current;
                if (importToNewNodes || !XmlNameHelper.IsBooleanAttribute(child.mcy(), node.mcy()))
                    MergeNode(tdoc, node, rNode, throughNewNodes, goThrough);
            }
            // A target whose mcs() is false is removed when this call created it, or whenever
            // goThrough is set. The non-short-circuit | evaluates both flags, with the same
            // result.
            if (!rNode.mcs() && (rNodeCreated | goThrough)) {
                tdoc.wru().mcn(rNode);
            }
        }
    } // MergeTrees


    /// <summary>
    /// Removes root's children, keeping those IsBooleanAttribute matches unless importOrigNewNodes
    /// is set, and skips null entries. It returns true when root.mcs() is false afterwards, which
    /// both callers treat as the signal to remove root itself.
    /// </summary>
    private static bool RemoveChildren(ModuleSource root, bool importOrigNewNodes) {
        ArrayList toBeRemoved = new ArrayList();
        IEnumerator children = root.mct();
        while (children.MoveNext()) {
            ModuleSource node = (ModuleSource) children.Current;
            if (node != null) {
                if (importOrigNewNodes || !XmlNameHelper.IsBooleanAttribute(root.mcy(), node.mcy()))
                    toBeRemoved.Add(node);
            }
        }

        foreach (ModuleSource node in toBeRemoved) {
            root.mdi().Remove(node);
        }
        toBeRemoved.Clear();

        return !root.mcs();
    }


    /// <summary>
    /// Merges tNode into the child of lastNewNode with the same mcy() name, and each early return
    /// ends the merge. Under goThrough an empty source deletes the target, and a missing target
    /// gets tNode.mcw() appended. With lookForNew the target is replaced. Otherwise nodes with
    /// different FlagSet2 objects are left alone, and matching ones merge by kind: Flag256
    /// recursively by name, Flag4096 by keyed first child, and Flag512 by adding children that
    /// NodesMatch finds nowhere.
    /// </summary>
    private static void MergeNode(ProjectRoot trgDoc, ModuleSource tNode, ModuleSource lastNewNode, bool lookForNew, bool goThrough) {
        // Does the node exist in the target tree?
        ModuleSource rNode = ItemFilter.ppn(lastNewNode, tNode.mcy(), false);
        // Emptiness is only computed under goThrough. A node without layout flags is empty when
        // its value is null or empty, and any other node when mcs() is false.
        bool nodeIsEmpty = goThrough && (tNode.mda().HasNoLayoutFlag() ? tNode.mcz() == null || tNode.mcz().Length == 0 : !tNode.mcs());

        if (goThrough && nodeIsEmpty) {
            if (rNode != null) {
                lastNewNode.mcn(rNode);
            }
            return;
        }

        // No, it does not
        if (rNode == null) {
            lastNewNode.mcl((ModuleSource) tNode.mcw());
            return;
        }

        // Yes it does
        if (lookForNew) {
            // Updates the document through wru with tNode's value and type, then detaches the old
            // target and appends tNode.mcw(). The replaced node therefore ends up last among
            // lastNewNode's children.
            trgDoc.wru(rNode, (object) tNode.mcz(), tNode.mda(), true);
            lastNewNode.mcn(rNode);

            // and now, we have to "move" tNode to the end of lastNewNode
            rNode = (ModuleSource) tNode.mcw();
            lastNewNode.mcl(rNode);

            return;
        }


        // both nodes must share the same type object
        FlagSet2 targetType = tNode.mda();
        FlagSet2 orgType = rNode.mda();

        // The flags are compared by reference rather than with Equals, so two separate FlagSet2
        // instances never merge.
        if (!ReferenceEquals(targetType, orgType))
            return;

        // The types are the same
        if (targetType.Flag256()) {
            IEnumerator children = tNode.mct();
            while (children.MoveNext()) {
                ModuleSource node = (ModuleSource) children.Current;
                MergeNode(trgDoc, node, rNode, lookForNew, goThrough);
                if (goThrough) {
                    // Under goThrough, an emptied target is detached after each recursive merge.
                    if (!rNode.mcs()) {
                        lastNewNode.mcn(rNode);
                    }
                }
            }
        } else if (targetType.Flag4096()) {
            IEnumerator children = tNode.mct();
            while (children.MoveNext()) {
                ModuleSource node = (ModuleSource) children.Current;
                // Only children whose mcu() is true and whose first child has the fixed table name
                // take part. ki is the index ItemFilter.ppm finds in rNode for that first child's
                // value, or -1 when there is none.
                if (node.mcu() && StringTable.qdu(-1702896960).Equals(node.mcn(1).mcy())) {
                    int ki = ItemFilter.ppm(rNode, node.mcn(1).mcz());
                    if (goThrough) {
                        // Under goThrough an empty value means delete: the entry at ki is removed
                        // with mco, and rNode is detached once mcs() turns false.
                        if (node.mcz() == null || node.mcz().Length == 0) {
                            if (ki == -1)
                                continue;
                            rNode.mco(ki);
                            // is it empty now? ...
                            if (rNode.mcs())
                                continue;
                            lastNewNode.mcn(rNode);
                            continue;
                        }
                    }

                    // Keys already present are left as they are, and only new keys are added.
                    if (ki == -1)
                        if (!StringTable.qdu(-1702938196).Equals(node.mcn(1).mcz()) || !rNode.mcs()) {
                            node.mcx(rNode);
                        } else {
                            ModuleSource newPg = new ModuleSource(node.mcy(), node.mcz(), node.mda());
                            node.mcx(newPg);
                            rNode.mcl(1, newPg);
                        }
                } // if
            } // while
        } else if (targetType.Flag512()) {
            IEnumerator children = tNode.mct();
            while (children.MoveNext()) {
                ModuleSource node = (ModuleSource) children.Current;
                // exists is set by a full scan of rNode's children with NodesMatch. A source child
                // with no match is appended as its mcw() result.
                bool exists = false;
                IEnumerator existing = rNode.mct();
                while (existing.MoveNext()) {
                    ModuleSource anode = (ModuleSource) existing.Current;
                    if (NodesMatch(node, anode))
                        exists = true;
                } // while
                if (!exists) {
                    rNode = (ModuleSource) node.mcw();
                    lastNewNode.mcl(rNode);
                } // if
            } // while
        } // else if
    } // MergeNode


    /// <summary>
    /// Compares two nodes by the kind of rType. Plain nodes (GetValue() 0) need equal mcz() values
    /// and equal Flag64, and with Flag64 also equal first-child values. Flag256 nodes need the same
    /// child count and a matching child of the same name for every child. Other nodes need each
    /// child of the first to match some child of the second in any order, so the second may have
    /// extra children.
    /// </summary>
    private static bool NodesMatch(ModuleSource origNodeNode, ModuleSource targetNode) {
        FlagSet2 rType = origNodeNode.mda();
        FlagSet2 qType = targetNode.mda();

        if (!rType.Equals(qType))
            return false;


        if (rType.GetValue() == 0) {
            if (!origNodeNode.mcz().Equals(targetNode.mcz()))
                return false;
            if (origNodeNode.mda().Flag64() != targetNode.mda().Flag64())
                return false;
            if (origNodeNode.mda().Flag64() && !origNodeNode.mcn(1).mcz().Equals(targetNode.mcn(1).mcz()))
                return false;
        } else if (rType.Flag256()) {
            if (origNodeNode.mcp() != targetNode.mcp())
                return false;
            IEnumerator children = origNodeNode.mct();
            while (children.MoveNext()) {
                ModuleSource child = (ModuleSource) children.Current;
                ModuleSource sChild = ItemFilter.ppn(targetNode, child.mcy(), false);
                if (sChild == null || !NodesMatch(child, sChild))
                    return false;
            }
        } else {
            IEnumerator children = origNodeNode.mct();
            while (children.MoveNext()) {
                ModuleSource child = (ModuleSource) children.Current;
                bool exists = false;
                IEnumerator others = targetNode.mct();
                while (others.MoveNext()) {
                    ModuleSource sChild = (ModuleSource) others.Current;
                    if (NodesMatch(child, sChild)) {
                        exists = true;
                        break;
                    }
                }
                if (!exists) {
                    return false;
                }
            }
        }
        return true;
    }


    // checks that the separator string holds separator characters and exactly one end mark
    private static void ValidateSeparators(string options) {
        // Any character whose type is neither 1 nor 3 fails at once, and a second end mark also
        // fails. An empty string, or one with no end mark, fails after the loop. All of these
        // throw code 4.
        bool straight = false;

        for (int i = 0; i < options.Length; i++) {
            int c_Type = GetCharType(options[i]);
            if (c_Type == 3) {
                if (straight)
                    throw new RecordException(StringTable.qdu(-1702889070), 4);
                else
                    straight = true;
            }
            else if (c_Type != 1)
                throw new RecordException(StringTable.qdu(-1702889138), 4);
        }
        if (!straight)
            throw new RecordException(StringTable.qdu(-1702889097), 4);
    } // ValidateSeparators


    /// <summary>
    /// The opener must be type 4. With one character the closer is the opener itself; otherwise it
    /// is the second character, which must also be type 4. Either way the closer must equal
    /// GetMatchingQuote(opener): " alone passes because it pairs with itself, “ alone fails because
    /// its pair is ”, and «» passes. Characters after the second are ignored.
    /// </summary>
    private static char GetClosingQuote(string options, char source) {
        // source must be a quotation mark
        if (GetCharType(source) != 4)
            throw new RecordException(StringTable.qdu(-1702889169), 4);

        char target;
        if (options.Length == 1)
            target = source;
        else {
            target = options[1];
            if (GetCharType(target) != 4)
                throw new RecordException(StringTable.qdu(-1702889169), 4);
        }


        if (target != GetMatchingQuote(source))
            throw new RecordException(StringTable.qdu(-1702889265), 4);

        return target;
    } // GetClosingQuote


    /// <summary>
    /// Classes are tested in a fixed order and the first hit wins. Type 1 covers a table set plus
    /// U+2000 to U+200B, type 4 a table set plus U+3008 to U+300F and U+2018 to U+201F, and type 5
    /// everything below a space plus a table set. Every other character is type 0.
    /// </summary>
    private static int GetCharType(char c) {
        if (StringTable.qdu(-1702889237).IndexOf(c) >= 0 || '\u2000' <= c && c <= '\u200b') {
            return 1;
        }

        if (StringTable.qdu(-1702889242).IndexOf(c) >= 0)
            return 2;
        if (StringTable.qdu(-1702889329).IndexOf(c) >= 0)
            return 3;
        if (StringTable.qdu(-1702889314).IndexOf(c) >= 0 || '\u3008' <= c && c <= '\u300f' || '\u2018' <= c && c <= '\u201f')
            return 4; // quotation mark
        if (c < ' ' || StringTable.qdu(-1702889307).IndexOf(c) >= 0)
            return 5;
        return 0;
    } // GetCharType


    /// <summary>
    /// ‹ and › map to each other, as do « and », so either guillemet can open a quoted item. " and
    /// ― map to themselves. Every other character, including closers such as ’ or 」, gives '\0'.
    /// </summary>
    private static char GetMatchingQuote(char c) {
        switch (c)
        {
            case '‘': return '’';
            case '‚': return '‛';
            case '“': return '”';
            case '„': return '‟';

            case '‹': return '›';
            case '›': return '‹';

            case '〈': return '〉';
            case '《': return '》';
            case '「': return '」';
            case '『': return '』';

            case '〝': return '〟';

            case '»': return '«';
            case '«': return '»';

            case '"': return '"';

            case '―': return '―';
        }

        return '\0';
    } // GetMatchingQuote


    /// <summary>
    /// Returns prefix unchanged unless the scan hits a trigger. Triggers are a quote as the first
    /// character, two separators in a row, an end mark, a control character, or a type-2 character
    /// unless normalizeProblematicLiterals is set. A triggered item is wrapped in quotBegin and
    /// quotEnd, with the matching inner quotes doubled. A null prefix becomes empty.
    /// </summary>
    private static string QuoteItem(string prefix, char quotBegin, char quotEnd, bool normalizeProblematicLiterals) {
        if (prefix == null)
            prefix = string.Empty;

        int i = 0;
        int j = 0;
        StringBuilder prefBuilder;
        int cType = 0;
        bool previousWasSeparator = false;

        // find out whether the item needs quoting
        for (i = 0; i < prefix.Length; i++) {
            cType = GetCharType(prefix[i]);
            if (i == 0 && cType == 4)
                break; // leading quotation mark

            if (cType == 1) { // it's a separator
                if (previousWasSeparator) { // two separators in a row
                    break;
                }
                previousWasSeparator = true;
            } else {
                previousWasSeparator = false;

                if (cType == 3 || cType == 5)
                    break;

                if (cType == 2 && !normalizeProblematicLiterals) {
                    break;
                }
            }
        } // for

        if (i < prefix.Length) {
            // The text before the first quote within 0..i holds no quote and is copied as is. From
            // that quote on, every character is copied and IsQuoteChar matches are doubled.
            // Example with " as both marks: "x becomes """x", which ParseInto reads back as "x.
            prefBuilder = new StringBuilder(prefix.Length + 2);
            for (j = 0; j <= i; j++) {
                if (GetCharType(prefix[j]) == 4)
                    break;
            } // for

            prefBuilder.Append(quotBegin).Append(Extensions.Slice(prefix, 0, j));

            for (i = j; i < prefix.Length; i++) {
                // double the quotation marks
                prefBuilder.Append(prefix[i]);
                if (GetCharType(prefix[i]) == 4 && IsQuoteChar(prefix[i], quotBegin, quotEnd))
                    prefBuilder.Append(prefix[i]);
            } // for

            prefBuilder.Append(quotEnd);

            prefix = prefBuilder.ToString();
        } // if

        return prefix;
    } // QuoteItem


    /// <summary>
    /// True for the opener c2 or for any closer IsClosingQuote accepts. QuoteItem uses it to pick
    /// quotes to double, and ParseInto uses it for quotes that end an item or are doubled.
    /// </summary>
    private static bool IsQuoteChar(char c1, char c2, char c3) {
        return c1 == c2 ? true : IsClosingQuote(c1, c2, c3);
    } // IsQuoteChar


    /// <summary>
    /// True when c1 is the closer c3. After the opener 〝, the character 〞 also closes.
    /// </summary>
    private static bool IsClosingQuote(char c1, char c2, char c3) {
        return c1 == c3 ? true : c2 == '〝' && c1 == '〞' || c1 == '〟';
    } // IsClosingQuote
} // class TextListFormatter


/// <summary>
/// Collapses runs of written values. Consecutive numbers are summed into the last element, and
/// consecutive texts are concatenated into it, with wld on index wlb() - 1 replacing that element.
/// Each Add call clears the other pending value, so a text after a number starts a new element.
/// </summary>
internal sealed class ContentWriter : NodeList {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Text.StringBuilder pendingText;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float pendingNumber = float.NaN;

    public ContentWriter() { }

    /// <summary>
    /// Numbers are recognised by adqq() and text by its type, and any other Value is dropped.
    /// Written values pass through AddNumber or AddText, so they merge with what came before.
    /// </summary>
    public override void Write(Value v) {
        if (v.adqq()) {
            AddNumber((v as NumberValue).ida());
        } else if (v is TextValue) {
            AddText((v as TextValue).lrx());
        }
    } // Write


    /// <summary>
    /// A null list writes nothing. Otherwise its wla collection is written item by item.
    /// </summary>
    public override void WriteChildren(NodeList o) {
        if (o != null)
            WriteAll((System.Collections.Generic.ICollection<Value>) o.wla);
    } // WriteChildren


    public override void WriteAll(System.Collections.Generic.ICollection<Value> coll) {
        foreach (Value o in coll)
            Write(o);
    } // WriteAll


    /// <summary>
    /// Zero adds nothing and returns false. Example: AddNumber(2) then AddNumber(3) leaves one
    /// element, 5. AddNumber(2) then AddNumber(-2) reaches 0, and the one-argument wld is called on
    /// the last index instead of storing 0.
    /// </summary>
    public bool AddNumber(float val) {
        if (val != 0) {
            if (!float.IsNaN(pendingNumber)) {
                pendingNumber += val;
                if (pendingNumber != 0)
                    wld(wlb() - 1, new NumberValue(pendingNumber));
                else
                    wld(wlb() - 1);
            } else {
                pendingNumber = val;
                base.Write(new NumberValue(pendingNumber));
            }
            pendingText = null;
            return true;
        }

        return false;
    } // AddNumber


    /// <summary>
    /// The number pdfC.gsi returns for the string is added like any other, so a zero result adds
    /// nothing.
    /// </summary>
    public bool AddKeyedText(string val, FontCache pdfC) {
        return AddNumber(pdfC.gsi(val));
    } // AddKeyedText


    /// <summary>
    /// The bytes become text through TextValue.lru and then merge as in AddText.
    /// </summary>
    public bool AddBytes(byte[] val) {
        return AddText(new TextValue(val).lru());
    } // AddBytes


    /// <summary>
    /// Empty text is ignored and returns false, and a null string throws when Length is read.
    /// Example: AddText("ab") then AddText("cd") leaves a single element, abcd.
    /// </summary>
    protected internal bool AddText(string val) {
        if (val.Length > 0) {
            if (pendingText != null) {
                pendingText.Append(val);
                wld(wlb() - 1, new TextValue(pendingText.ToString()));
            } else {
                pendingText = new StringBuilder(val);
                base.Write(new TextValue(pendingText.ToString()));
            }
            pendingNumber = float.NaN;
            return true;
        }
        return false;
    } // AddText
} // class ContentWriter


/// <summary>
/// Turns a record into one space-separated line and back: a fixed prefix, a kind code, number,
/// branch, clerk and issue time. Reference and status are not written, and ParseRecord derives
/// status from the issue date.
/// </summary>
internal sealed class OrderRecord {
    private LicenseCategory kind;
    private LicenseDuration status;
    private string branch;
    private string number;
    private string reference;
    private string clerk;
    /// <summary>
    /// DateTime.MaxValue marks an issue time that was never set, and ParseRecord maps that calendar
    /// day to Complete.
    /// </summary>
    private System.DateTime issued = System.DateTime.MaxValue;

    public OrderRecord() { }

    public LicenseCategory Kind() { return kind; }
    public void SetKind(LicenseCategory value) { kind = value; }

    public LicenseDuration Status() { return status; }
    public void SetStatus(LicenseDuration value) { status = value; }


    public string Number() { return number; }
    public void SetNumber(string value) { number = value; }

    public string Branch() { return branch; }
    public void SetBranch(string value) { branch = value; }

    public string Reference() { return reference; }
    public void SetReference(string value) { reference = value; }

    public string Clerk() { return clerk; }
    public void SetClerk(string value) { clerk = value; }

    public System.DateTime Issued() { return issued; }
    public void SetIssued(System.DateTime value) { issued = value; }


    /// <summary>
    /// Any kind other than Day or Customer gets the third code, which ParseRecord reads as Year.
    /// Fields are not escaped, so a value containing a space splits into extra pieces on parsing.
    /// </summary>
    public override string ToString() {
        System.Text.StringBuilder t = new System.Text.StringBuilder(StringTable.qdu(-1702982097));
        t.Append(kind == LicenseCategory.Day ? StringTable.qdu(-1703250206) : kind == LicenseCategory.Customer ? StringTable.qdu(-1703263431) : StringTable.qdu(-1703263511))
            .Append(' ').Append(number)
            .Append(' ').Append(branch)
            .Append(' ').Append(clerk)
            .Append(' ').Append(issued.ToString(StringTable.qdu(-1702904214)));
        return t.ToString();
    } // ToString


    /// <summary>
    /// Requires the fixed prefix, then drops only the first character and splits the rest on
    /// spaces. Fewer than five pieces throws IndexOutOfRangeException, and a time in another format
    /// makes ParseExact throw FormatException. Status is Complete when the date has the year, month
    /// and day of DateTime.MaxValue, and Incomplete otherwise.
    /// </summary>
    public static OrderRecord ParseRecord(string text) {
        if (!text.StartsWith(StringTable.qdu(-1702982097)))
            throw new brj(StringTable.qdu(-1703360592));
        text = text.Substring(1);
        OrderRecord tx = new OrderRecord();
        string[] piec = text.Split(' ');
        tx.SetKind(piec[0] == StringTable.qdu(-1703250206) ? LicenseCategory.Day : piec[0] == StringTable.qdu(-1703263431) ? LicenseCategory.Customer : LicenseCategory.Year);
        tx.SetNumber(piec[1]);
        tx.SetBranch(piec[2]);
        tx.SetClerk(piec[3]);
        tx.SetIssued(System.DateTime.ParseExact(piec[4], StringTable.qdu(-1702904214), System.Globalization.CultureInfo.InvariantCulture));
        tx.SetStatus(tx.Issued().Year == System.DateTime.MaxValue.Year && tx.Issued().Month == System.DateTime.MaxValue.Month && tx.Issued().Day == System.DateTime.MaxValue.Day ? LicenseDuration.Complete : LicenseDuration.Incomplete);
        return tx;
    } // ParseRecord
} // class OrderRecord


internal abstract partial class ElementBase : ObjectFactory {
    /// <summary>
    /// Adds nothing to the base Finish.
    /// </summary>
    public override void Finish() {
        base.Finish();
    }

    /// <summary>
    /// Always reports complete, whatever the element holds.
    /// </summary>
    protected internal override bool IsComplete() {
        return true;
    }

    public class ChildElement : ElementBase {
        protected internal int level;

        public ChildElement(NodeList x) : base(x) {
            // level is taken once, as wlb() of the object x.wlb(1) returns.
            level = x.wlb(1).wlb();
        }
    } // class ChildElement
} // class ElementBase


/// <summary>
/// The name set is created on the first Register, so a registry that is never used allocates
/// nothing for it.
/// </summary>
internal sealed class KeyRegistry {
    private System.Collections.Generic.IDictionary<string, aif> entries = new System.Collections.Generic.Dictionary<string, aif>();
    private System.Collections.Generic.ICollection<string> names;

    public KeyRegistry() { }

    // Collects names in a set.
    public void Register(string name) {
        if (names == null)
            names = new System.Collections.Generic.HashSet<string>();

        // A HashSet ignores a repeated name, so registering it twice has no further effect.
        names.Add(name);
    } // Register

    // Checks, whether the name has been registered.
    public bool IsRegistered(string name) {
        if (names != null)
            return names.Contains(name);
        // Before any Register the set is null, and every name reads as unregistered.
        return false;
    } // IsRegistered

    /// <summary>
    /// Returns str unchanged when suffix is null or equals a fixed table value, and otherwise
    /// appends a fixed separator and then suffix. A null str with a suffix yields just the
    /// separator and suffix, because concatenation treats null as empty.
    /// </summary>
    public static string JoinKey(string str, string suffix) {
        string result = str;
        if (suffix != null) {
            if (!suffix.Equals(StringTable.qdu(-1703179238)))
                result = result + StringTable.qdu(-1702930335) + suffix;
        }
        return result;
    }
} // class KeyRegistry


/// <summary>
/// closed and dirty can be set but never cleared, owner and isRoot are fixed at construction, and
/// label can change at any time.
/// </summary>
internal sealed class ElementState {
    private ph owner;
    private bool closed;
    private bool dirty;
    private string label;
    private bool isRoot;

    internal ElementState(ph owner, bool isRoot) {
        this.owner = owner;
        this.isRoot = isRoot;
    }

    public ph Owner() {
        return owner;
    }

    internal bool IsDirty() {
        return dirty;
    }

    internal void MarkDirty() {
        dirty = true;
    }

    internal bool IsClosed() {
        return closed;
    }

    internal void Close() {
        closed = true;
    }

    internal string Label() {
        return label;
    }

    internal void SetLabel(string value) {
        label = value;
    }

    internal bool IsRoot() {
        return isRoot;
    }
} // class ElementState
