public abstract partial class DocumentCanvas : ISource {
        /// <summary>
        /// Rewrites one dictionary in place so that several known entries each point at a freshly
        /// created ValueReference to the object they resolve to. Each block below tests for its own
        /// key, so any subset of them may run, and entries that are absent are left alone. Nothing
        /// is returned; the only result is the changed entry.
        /// </summary>
        internal void ResolveEntryRefs(PdfStream2 entry)
        {
            // These locals are shared by the independent branches below and are assigned only
            // inside the branch that uses them.
            ObjectArray2 actions = null;
            PropertyBag3 additional = null;
            PropertyBag3 annotations;
            PdfObject2 actionValue;
            PropertyBag3 resolved;
            PdfStream2 stream;
            if (entry.ContainsKey2(StringResolver.Decode(-75575330)))
            {
                // MergeFormResources supplies the replacement dictionary. It is always stored as
                // an indirect reference, even if the original value was direct.
                PropertyBag3 merged = MergeFormResources(entry);
                entry.GetEntries()[(PdfName)StringResolver.Decode(-75575330)] = new ValueReference(merged);
            }
            if (entry.ContainsKey2(StringResolver.Decode(-75601721)))
            {
                // UnwrapIndirect is applied whether or not the value is a reference. Whatever it
                // yields, cast to PropertyBag3, is stored behind a new reference.
                additional = DocumentWriter2.UnwrapIndirect(entry.GetValue(StringResolver.Decode(-75601721))) as PropertyBag3;
                entry.GetEntries()[(PdfName)StringResolver.Decode(-75601721)] = new ValueReference(additional);
            }
            if (entry.ContainsKey2(StringResolver.Decode(-75522340)))
            {
                // The raw value is read through GetEntries, so a reference is seen as a reference
                // before it is unwrapped.
                actionValue = entry.GetEntries()[(PdfName)StringResolver.Decode(-75522340)];
                if (actionValue as ValueReference != null)
                    actionValue = DocumentWriter2.UnwrapIndirect(actionValue) as ObjectArray2;
                // Only arrays are handled; a value that resolves to anything else leaves the key
                // as it was. After flattening, the original form is kept: an indirect value gets a
                // new reference to the same array, and a direct value stays direct.
                if (actionValue is ObjectArray2)
                {
                    actions = actionValue as ObjectArray2;
                    FlattenArrayRefs(actions);
                    if (entry.GetValue(StringResolver.Decode(-75522340)) as ValueReference != null)
                        entry.SetValue(StringResolver.Decode(-75522340), new ValueReference(actions));
                    else
                        entry.SetValue(StringResolver.Decode(-75522340), actions);
                }
            }
            if (entry.GetEntries().ContainsKey((PdfName)StringResolver.Decode(-75624401)))
            {
                // The stream under this key is always stored back as a new reference, whether it
                // was read as a direct value or as a reference.
                PdfStream2 file = DocumentWriter2.UnwrapIndirect(entry.GetValue(StringResolver.Decode(-75624401))) as PdfStream2;
                entry.SetValue(StringResolver.Decode(-75624401), new ValueReference(file));
            }
            // Only an indirect value is rewrapped here. A direct value under this key is kept
            // untouched, and the unwrapped object is stored whatever its type.
            if (entry.ContainsKey2(StringResolver.Decode(-75501114)) && entry.GetValue(StringResolver.Decode(-75501114)) as ValueReference != null)
                entry.SetValue(StringResolver.Decode(-75501114), new ValueReference(DocumentWriter2.UnwrapIndirect(entry.GetValue(StringResolver.Decode(-75501114)))));
            if (entry.ContainsKey2(StringResolver.Decode(-75600998)))
            {
                // Only a direct PropertyBag3 passes this cast. For any other value, annotations is
                // null and the branch below changes nothing.
                annotations = entry.GetValue(StringResolver.Decode(-75600998)) as PropertyBag3;
                resolved = new PropertyBag3();
                if (annotations != null)
                {
                    // The first pass collects new references for every indirect member that
                    // resolves to a stream. Direct members and references to other types are
                    // skipped and keep their old value.
                    foreach (PdfName key in annotations.GetKeys())
                    {
                        if (annotations[key] as ValueReference != null)
                        {
                            stream = DocumentWriter2.UnwrapIndirect(annotations[key]) as PdfStream2;
                            if (stream != null)
                                resolved.GetEntries().Add(key, new ValueReference(stream));
                        }
                    }
                    // The collected references are written back in a second pass, so the bag being
                    // enumerated is not changed inside its own loop.
                    foreach (PdfName key in resolved.GetKeys())
                    {
                        if (annotations.ContainsKey3(key))
                            annotations[key] = resolved[key];
                    }
                }
                // The bag was already edited in place, so this stores the same object back under
                // the same key.
                if (annotations != null)
                    entry.SetValue(StringResolver.Decode(-75600998), annotations);
            }
        }

        /// <summary>
        /// Resolves the root dictionary held in pageDictionary, rebuilds several of its sub-entries
        /// and returns it. The returned root is the same object found in pageDictionary and is
        /// changed in place. Unless noted, each block stores its value back in the direct or
        /// indirect form it was read in.
        /// </summary>
        internal PropertyBag3 BuildResolvedRoot()
        {
            PropertyBag3 root;
            PdfObject2 rootValue = pageDictionary.GetValue(StringResolver.Decode(-75517609));
            root = null;
            // The root may be stored directly or behind a reference, and both forms are accepted.
            if (rootValue as ValueReference != null)
                root = DocumentWriter2.UnwrapIndirect(rootValue) as PropertyBag3;
            else
                root = rootValue as PropertyBag3;
            if (root.ContainsKey2(StringResolver.Decode(-75596960)))
            {
                PropertyBag3 form = null;
                if (root.GetValue(StringResolver.Decode(-75596960)) as ValueReference != null)
                    form = DocumentWriter2.UnwrapIndirect(root.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
                else
                    form = root.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
                // A fresh bag receives only the indirect members that resolve to dictionaries.
                // Each of those first goes through ResolveNodeRefs, so its own references are
                // rewrapped before the new reference to it is made.
                PropertyBag3 resolvedForm = new PropertyBag3();
                foreach (PdfName key in form.GetKeys())
                {
                    if (form[key] as ValueReference != null)
                    {
                        PropertyBag3 field = DocumentWriter2.UnwrapIndirect(form[key]) as PropertyBag3;
                        if (field != null)
                        {
                            ResolveNodeRefs(field);
                            resolvedForm.GetEntries().Add(key, new ValueReference(field));
                        }
                    }
                }
                // The new bag replaces the old one. Members that were direct values, or that
                // resolved to something other than a dictionary, are therefore not in the stored
                // result.
                if (root.GetValue(StringResolver.Decode(-75596960)) as ValueReference != null)
                    root.SetValue(StringResolver.Decode(-75596960), new ValueReference(resolvedForm));
                else
                    root.SetValue(StringResolver.Decode(-75596960), resolvedForm);
            }
            if (root.ContainsKey2(StringResolver.Decode(-75517593)))
            {
                PropertyBag3 requirements = null;
                if (root.GetValue(StringResolver.Decode(-75517593)) as ValueReference != null)
                    requirements = DocumentWriter2.UnwrapIndirect(root.GetValue(StringResolver.Decode(-75517593))) as PropertyBag3;
                else
                    requirements = root.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
                // FilterPageResources returns a replacement bag, which is stored in the same form
                // as the value it replaces.
                PropertyBag3 filtered = FilterPageResources(requirements);
                if (root.GetValue(StringResolver.Decode(-75517593)) as ValueReference != null)
                    root.SetValue(StringResolver.Decode(-75517593), new ValueReference(filtered));
                else
                    root.SetValue(StringResolver.Decode(-75517593), filtered);
            }
            if (root.ContainsKey2(StringResolver.Decode(-75622437)))
            {
                root.GetValue(StringResolver.Decode(-75622437));
                // ResolveFolderRefs edits the resolved bag in place, so no SetValue follows for
                // this key.
                PropertyBag3 folders = DocumentWriter2.UnwrapIndirect(root.GetValue(StringResolver.Decode(-75622437))) as PropertyBag3;
                if (folders != null)
                {
                    ResolveFolderRefs(folders);
                }
            }
            if (root.ContainsKey2(StringResolver.Decode(-75522340)))
            {
                PropertyBag3 map = null;
                if (root.GetValue(StringResolver.Decode(-75522340)) as ValueReference != null)
                    map = DocumentWriter2.UnwrapIndirect(root.GetValue(StringResolver.Decode(-75522340))) as PropertyBag3;
                else
                    map = root.GetValue(StringResolver.Decode(-75522340)) as PropertyBag3;
                // FlattenMapRefs edits map in place. The key is then always set to the direct map,
                // even if it was stored as a reference before.
                FlattenMapRefs(map);
                root.SetValue(StringResolver.Decode(-75522340), map);
            }
            if (root.ContainsKey2(StringResolver.Decode(-75622588)))
            {
                PropertyBag3 properties = null;
                if (root.GetValue(StringResolver.Decode(-75622588)) as ValueReference != null)
                    properties = DocumentWriter2.UnwrapIndirect(root.GetValue(StringResolver.Decode(-75622588))) as PropertyBag3;
                else
                    properties = root.GetValue(StringResolver.Decode(-75622588)) as PropertyBag3;
                // CloneProperties yields a separate bag, which is stored directly under the key.
                PropertyBag3 copy = CloneProperties(properties);
                root.SetValue(StringResolver.Decode(-75622588), copy);
            }
            if (root.ContainsKey2(StringResolver.Decode(-75622490)))
            {
                PropertyBag3 objects = null;
                if (root.GetValue(StringResolver.Decode(-75622490)) as ValueReference != null)
                    objects = DocumentWriter2.UnwrapIndirect(root.GetValue(StringResolver.Decode(-75622490))) as PropertyBag3;
                else
                    objects = root.GetValue(StringResolver.Decode(-75622490)) as PropertyBag3;
                // FlattenObjectRefs changes objects in place, and then the value's original direct
                // or indirect form is restored.
                FlattenObjectRefs(objects);
                if (root.GetValue(StringResolver.Decode(-75622490)) as ValueReference != null)
                    root.SetValue(StringResolver.Decode(-75622490), new ValueReference(objects));
                else
                    root.SetValue(StringResolver.Decode(-75622490), objects);
            }
            return root;
        }

        /// <summary>
        /// Rewrites each indirect member of map, which is expected to resolve to a dictionary, by
        /// giving up to two of its entries new references. Updates are built in a side bag first
        /// and merged afterward, so map is not changed while its keys are walked.
        /// </summary>
        internal void FlattenObjectRefs(PropertyBag3 map)
        {
            PropertyBag3 collected = new PropertyBag3();
            foreach (PdfName key in map.GetKeys())
            {
                // Every key gets an entries bag, so the merge loop below visits all keys. Direct
                // members get an empty bag and so receive no updates.
                PropertyBag3 entries = new PropertyBag3();
                if (map[key] as ValueReference != null)
                {
                    PropertyBag3 item = DocumentWriter2.UnwrapIndirect(map[key]) as PropertyBag3;
                    if (item.ContainsKey2(StringResolver.Decode(-75622504)))
                    {
                        // This entry is read as a reference, and its target is rewrapped only when
                        // it is a dictionary.
                        PropertyBag3 target = (item.GetValue(StringResolver.Decode(-75622504)) as ValueReference).GetValue() as PropertyBag3;
                        if (target != null)
                            entries.GetEntries().Add((PdfName)StringResolver.Decode(-75622504), new ValueReference(target));
                    }
                    // For the second entry, the resolved value's type picks the branch: a name, a
                    // stream, or an array (which is flattened first). Any other type adds nothing,
                    // and the entry keeps its old value.
                    if (item.ContainsKey2(StringResolver.Decode(-75522340)) && item.GetValue(StringResolver.Decode(-75522340)) as ValueReference != null)
                    {
                        if (DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75522340))) as PdfName != null)
                            entries.GetEntries().Add((PdfName)StringResolver.Decode(-75522340), new ValueReference(DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75522340))) as PdfName));
                        else if (DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75522340))) is PdfStream2)
                            entries.GetEntries().Add((PdfName)StringResolver.Decode(-75522340), new ValueReference(DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75522340))) as PdfStream2));
                        else if (DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75522340))) is ObjectArray2)
                        {
                            FlattenArrayRefs(DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75522340))) as ObjectArray2);
                            entries.GetEntries().Add((PdfName)StringResolver.Decode(-75522340), new ValueReference(DocumentWriter2.UnwrapIndirect(item.GetValue(StringResolver.Decode(-75522340))) as ObjectArray2));
                        }
                    }
                }
                collected.GetEntries().Add(key, entries);
            }
            foreach (PdfName key in collected.GetKeys())
            {
                // The update bag and the member it came from are resolved under the same key, so
                // each set of updates lands on the dictionary the first loop read.
                PropertyBag3 updates = DocumentWriter2.UnwrapIndirect(collected[key]) as PropertyBag3;
                PropertyBag3 target = DocumentWriter2.UnwrapIndirect(map[key]) as PropertyBag3;
                if (target == null)
                    continue;
                // Each update overwrites the matching entry of the target dictionary. The member
                // is then re-stored in its original form, with an indirect member getting a fresh
                // reference.
                foreach (PdfName name in updates.GetKeys())
                    target[name] = updates[name];
                if (map[key] as ValueReference != null)
                    map[key] = new ValueReference(target);
                else
                    map[key] = target;
            }
        }

        /// <summary>
        /// Walks the page array held in pageDictionary and builds a replacement array in which
        /// several entries of each page dictionary are rewrapped. The template is expanded first
        /// through ExpandTemplateNodes; passing null skips that step.
        /// </summary>
        internal void ResolveItemList(PropertyBag3 template)
        {
            if (template != null)
                ExpandTemplateNodes(template);
            PdfObject2 pagesValue = pageDictionary.GetValue(StringResolver.Decode(-75575491));
            ObjectArray2 pages = null;
            if (pagesValue as ValueReference != null)
                pages = DocumentWriter2.UnwrapIndirect(pagesValue) as ObjectArray2;
            else
                pages = pagesValue as ObjectArray2;
            ObjectArray2 resolvedPages = new ObjectArray2();
            // The array may be direct or indirect, and each page may be a direct dictionary or a
            // reference. The output keeps each page's original form.
            for (int i = 0; i < pages.GetCount(); i++)
            {
                PropertyBag3 page = null;
                if (pages[i] as ValueReference != null)
                    page = DocumentWriter2.UnwrapIndirect(pages[i]) as PropertyBag3;
                else
                    page = pages[i] as PropertyBag3;
                if (page.ContainsKey2(StringResolver.Decode(-75574937)))
                {
                    // The dictionary under this key, direct or indirect, is passed on. ResolveLinkedObjects
                    // edits it in place, so nothing is stored back here.
                    PropertyBag3 linked = DocumentWriter2.UnwrapIndirect(page.GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
                    ResolveLinkedObjects(linked);
                }
                if (page.ContainsKey2(StringResolver.Decode(-75685735)))
                {
                    // The entry is read as a reference, and the page slot then holds a new
                    // reference to the same dictionary.
                    PropertyBag3 box = (page.GetValue(StringResolver.Decode(-75685735)) as ValueReference).GetValue() as PropertyBag3;
                    page[StringResolver.Decode(-75685735)] = new ValueReference(box);
                }
                // When an indirect sub-dictionary has its own entry under the key that the next
                // block treats as resources, that inner entry is rewrapped. The outer entry itself
                // is not replaced.
                if (page.ContainsKey2(StringResolver.Decode(-75575358)) && page.GetValue(StringResolver.Decode(-75575358)) as ValueReference != null)
                {
                    PropertyBag3 nested = DocumentWriter2.UnwrapIndirect(page.GetValue(StringResolver.Decode(-75575358))) as PropertyBag3;
                    if (nested.ContainsKey2(StringResolver.Decode(-75609455)) && nested.GetValue(StringResolver.Decode(-75609455)) as ValueReference != null)
                        nested[StringResolver.Decode(-75609455)] = new ValueReference(DocumentWriter2.UnwrapIndirect(nested.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3);
                }
                if (page.ContainsKey2(StringResolver.Decode(-75609455)))
                {
                    PropertyBag3 resources = DocumentWriter2.UnwrapIndirect(page.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
                    if (resources.ContainsKey2(StringResolver.Decode(-75619268)))
                    {
                        // The array read into fonts is rebuilt with its indirect members only,
                        // each as a new reference to its dictionary. Direct members are not copied
                        // into resolvedFonts.
                        ObjectArray2 fonts = resources.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
                        ObjectArray2 resolvedFonts = new ObjectArray2();
                        for (int j = 0; j < fonts.GetCount(); j++)
                        {
                            if (fonts[j] as ValueReference != null)
                                resolvedFonts.Add(new ValueReference(DocumentWriter2.UnwrapIndirect(fonts[j]) as PropertyBag3));
                        }
                        resources[StringResolver.Decode(-75619268)] = resolvedFonts;
                    }
                    // The resources dictionary is stored back in the same form it was read in,
                    // with an indirect one getting a new reference.
                    if (page.GetValue(StringResolver.Decode(-75609455)) as ValueReference != null)
                        page[StringResolver.Decode(-75609455)] = new ValueReference(resources);
                    else
                        page[StringResolver.Decode(-75609455)] = resources;
                }
                if (page.ContainsKey2(StringResolver.Decode(-75575025)))
                {
                    // Here the value is tested rather than assumed to be a reference, so a direct
                    // dictionary under this key is left alone.
                    ValueReference reference = page.GetValue(StringResolver.Decode(-75575025)) as ValueReference;
                    if (reference != null)
                    {
                        PropertyBag3 info = reference.GetValue() as PropertyBag3;
                        page[StringResolver.Decode(-75575025)] = new ValueReference(info);
                    }
                }
                if (page.ContainsKey2(StringResolver.Decode(-75685348)) && page.GetValue(StringResolver.Decode(-75685348)) as ValueReference != null)
                    page[StringResolver.Decode(-75685348)] = new ValueReference(DocumentWriter2.UnwrapIndirect(page.GetValue(StringResolver.Decode(-75685348))) as PropertyBag3);
                // An indirect page becomes a new reference to the edited dictionary, and a direct
                // page is added as it is.
                if (pages.GetChildren()[i] as ValueReference != null)
                    resolvedPages.GetChildren().Add(new ValueReference(page));
                else
                    resolvedPages.GetChildren().Add(page);
            }
            // The rebuilt array replaces the old one in the same form it had; the original array
            // object is not changed by this step.
            if (pageDictionary.GetValue(StringResolver.Decode(-75575491)) as ValueReference != null)
                pageDictionary[StringResolver.Decode(-75575491)] = new ValueReference(resolvedPages);
            else
                pageDictionary[StringResolver.Decode(-75575491)] = resolvedPages;
        }

        /// <summary>
        /// Rewraps the members of map that are streams or groups of streams. For each stream that
        /// has the nested key BuildResolvedRoot also reads from pageDictionary, that nested
        /// dictionary is passed to NormalizeNode.
        /// </summary>
        internal void ResolveLinkedObjects(PropertyBag3 map)
        {
            PropertyBag3 resolved = new PropertyBag3();
            foreach (PdfName key in map.GetKeys())
            {
                PdfStream2 stream = null;
                PropertyBag3 group = null;
                // An indirect member that resolves to a stream sets stream, and one that resolves
                // to a dictionary sets group instead. A direct dictionary is taken as a group.
                // Other direct values set neither and are left unchanged.
                if (map[key] as ValueReference != null)
                {
                    stream = DocumentWriter2.UnwrapIndirect(map[key]) as PdfStream2;
                    if (stream == null)
                        group = DocumentWriter2.UnwrapIndirect(map[key]) as PropertyBag3;
                }
                else if (map[key] is PropertyBag3)
                    group = map[key] as PropertyBag3;
                // A stream without the nested key is not added to resolved, so its map entry keeps
                // the old reference.
                if (stream != null && stream.ContainsKey2(StringResolver.Decode(-75517609)))
                {
                    PropertyBag3 parent = stream.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
                    NormalizeNode(parent);
                    resolved.GetEntries().Add(key, new ValueReference(stream));
                }
                if (group != null)
                {
                    PropertyBag3 items = new PropertyBag3();
                    // Every group member gets a new reference. NormalizeNode runs only for members
                    // that are streams carrying the nested key.
                    foreach (PdfName itemKey in group.GetKeys())
                    {
                        PdfStream2 item = DocumentWriter2.UnwrapIndirect(group[itemKey]) as PdfStream2;
                        if (item != null && item.ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            PropertyBag3 itemParent = item.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
                            NormalizeNode(itemParent);
                        }
                        items.GetEntries().Add(itemKey, new ValueReference(item));
                    }
                    // The group is stored as a new direct bag. The write-back below wraps it in a
                    // reference only if the member was indirect in map.
                    resolved.GetEntries().Add(key, items);
                }
            }
            // The write-back happens after the loop, so map is unchanged while its keys are
            // enumerated.
            foreach (PdfName key in resolved.GetKeys())
            {
                if (map[key] as ValueReference != null)
                    map[key] = new ValueReference(resolved[key]);
                else
                    map[key] = resolved[key];
            }
        }

        /// <summary>
        /// Expands the node passed as template in place. The fields and resources of its nested
        /// form dictionary are rewrapped, a child array is rebuilt, and the references in a stream
        /// array are replaced slot by slot.
        /// </summary>
        internal void ExpandTemplateNodes(PropertyBag3 node)
        {
            if (node.ContainsKey2(StringResolver.Decode(-75577821)))
            {
                PropertyBag3 form = null;
                if (node.GetValue(StringResolver.Decode(-75577821)) as ValueReference != null)
                    form = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75577821))) as PropertyBag3;
                else
                    form = node.GetValue(StringResolver.Decode(-75577821)) as PropertyBag3;
                if (form.ContainsKey2(StringResolver.Decode(-75596960)))
                {
                    // The field bag is read as a direct value. Each member is resolved, run
                    // through ResolveNodeRefs so its own references are rewrapped, and collected
                    // before the results are written back.
                    PropertyBag3 fields = form.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
                    PropertyBag3 resolvedFields = new PropertyBag3();
                    foreach (PdfName key in fields.GetKeys())
                    {
                        PropertyBag3 field = DocumentWriter2.UnwrapIndirect(fields[key]) as PropertyBag3;
                        if (field == null)
                            continue;
                        ResolveNodeRefs(field);
                        resolvedFields.GetEntries().Add(key, new ValueReference(field));
                    }
                    foreach (PdfName key in resolvedFields.GetKeys())
                        fields[key] = resolvedFields[key];
                }
                if (form.ContainsKey2(StringResolver.Decode(-75528045)))
                {
                    PropertyBag3 resources = null;
                    if (form.GetValue(StringResolver.Decode(-75528045)) as ValueReference != null)
                        resources = DocumentWriter2.UnwrapIndirect(form.GetValue(StringResolver.Decode(-75528045))) as PropertyBag3;
                    else
                        resources = form.GetValue(StringResolver.Decode(-75528045)) as PropertyBag3;
                    // Only indirect resource members are rewrapped, as new references to
                    // dictionaries; direct members keep their value.
                    PropertyBag3 resolvedResources = new PropertyBag3();
                    foreach (PdfName key in resources.GetKeys())
                    {
                        if (resources[key] as ValueReference != null)
                            resolvedResources.GetEntries().Add(key, new ValueReference(DocumentWriter2.UnwrapIndirect(resources[key]) as PropertyBag3));
                    }
                    foreach (PdfName key in resolvedResources.GetKeys())
                        resources[key] = resolvedResources[key];
                }
            }
            if (node.ContainsKey2(StringResolver.Decode(-75577849)))
            {
                ObjectArray2 kids = null;
                if (node.GetValue(StringResolver.Decode(-75577849)) as ValueReference != null)
                    kids = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75577849))) as ObjectArray2;
                else
                    kids = node.GetValue(StringResolver.Decode(-75577849)) as ObjectArray2;
                // The rebuilt child array keeps only indirect members, each as a new reference to
                // its dictionary. It is stored in the original form of the array.
                ObjectArray2 resolvedKids = new ObjectArray2();
                for (int i = 0; i < kids.GetCount(); i++)
                {
                    if (kids[i] as ValueReference != null)
                        resolvedKids.Add(new ValueReference(DocumentWriter2.UnwrapIndirect(kids[i]) as PropertyBag3));
                }
                if (node.GetValue(StringResolver.Decode(-75577849)) as ValueReference != null)
                    node.SetValue(StringResolver.Decode(-75577849), new ValueReference(resolvedKids));
                else
                    node.SetValue(StringResolver.Decode(-75577849), resolvedKids);
            }
            if (node.ContainsKey2(StringResolver.Decode(-75569468)))
            {
                ObjectArray2 streams = node.GetValue(StringResolver.Decode(-75569468)) as ObjectArray2;
                // Each indirect slot that resolves to a stream is swapped for a new reference at
                // the same index. RemoveAt followed by Insert keeps the count and order, so j
                // stays aligned with the array.
                for (int j = 0; j < streams.GetCount(); j++)
                {
                    if (streams[j] as ValueReference != null)
                    {
                        PdfStream2 stream = (streams[j] as ValueReference).GetValue() as PdfStream2;
                        if (stream != null)
                        {
                            streams.RemoveAt(j);
                            streams.GetChildren().Insert(j, new ValueReference(stream));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Resolves the labels object held in pageDictionary, read as a stream whether direct or
        /// indirect. It flattens the array under one key and stores the object back in its original
        /// form.
        /// </summary>
        internal void ResolveRootNode()
        {
            PdfStream2 labels = null;
            if (pageDictionary.GetValue(StringResolver.Decode(-75567425)) as ValueReference != null)
                labels = DocumentWriter2.UnwrapIndirect(pageDictionary.GetValue(StringResolver.Decode(-75567425))) as PdfStream2;
            else
                labels = pageDictionary.GetValue(StringResolver.Decode(-75567425)) as PdfStream2;
            // The array under this key is flattened in place by FlattenArrayRefs and then set back
            // in its direct or indirect form.
            if (labels.ContainsKey2(StringResolver.Decode(-75522340)))
            {
                ObjectArray2 numbers = null;
                if (labels.GetValue(StringResolver.Decode(-75522340)) as ValueReference != null)
                    numbers = DocumentWriter2.UnwrapIndirect(labels.GetValue(StringResolver.Decode(-75522340))) as ObjectArray2;
                else
                    numbers = labels.GetValue(StringResolver.Decode(-75522340)) as ObjectArray2;
                FlattenArrayRefs(numbers);
                if (labels.GetValue(StringResolver.Decode(-75522340)) as ValueReference != null)
                    ((PropertyBag3)labels)[StringResolver.Decode(-75522340)] = new ValueReference(numbers);
                else
                    ((PropertyBag3)labels)[StringResolver.Decode(-75522340)] = numbers;
            }
            if (pageDictionary.GetValue(StringResolver.Decode(-75567425)) as ValueReference != null)
                pageDictionary[StringResolver.Decode(-75567425)] = new ValueReference(labels);
            else
                pageDictionary[StringResolver.Decode(-75567425)] = labels;
        }

        /// <summary>
        /// Replaces every indirect slot of array with a new reference, first recursing into slots
        /// that point at arrays, so nested arrays are flattened bottom-up. For example, with
        /// [ref→[ref→s]], the inner slot becomes a new reference to s, and then the outer slot
        /// becomes a new reference to that inner array.
        /// </summary>
        internal void FlattenArrayRefs(ObjectArray2 array)
        {
            for (int i = 0; i < array.GetCount(); i++)
            {
                if (array[i] as ValueReference != null)
                {
                    ValueReference reference = array[i] as ValueReference;
                    if (reference.GetValue() is ObjectArray2)
                    {
                        FlattenArrayRefs(reference.GetValue() as ObjectArray2);
                        array.RemoveAt(i);
                        array.GetChildren().Insert(i, new ValueReference(reference.GetValue()));
                    }
                    else
                    {
                        // A non-array target gets a new reference only when it is a stream. Any
                        // other reference is removed and reinserted unchanged at the same index.
                        // Because Insert at i follows RemoveAt(i), the length stays the same and
                        // the loop index stays aligned.
                        PdfStream2 stream = reference.GetValue() as PdfStream2;
                        if (stream != null)
                            reference = new ValueReference(stream);
                        array.RemoveAt(i);
                        array.GetChildren().Insert(i, reference);
                    }
                }
            }
        }

        /// <summary>
        /// Treats each member of map as an array, direct or indirect, and skips members that
        /// resolve to anything else. Each array is flattened in place and then stored back in its
        /// original form in a second pass.
        /// </summary>
        internal void FlattenMapRefs(PropertyBag3 map)
        {
            PropertyBag3 resolved = new PropertyBag3();
            foreach (PdfName key in map.GetKeys())
            {
                ObjectArray2 items = DocumentWriter2.UnwrapIndirect(map[key]) as ObjectArray2;
                if (items == null)
                    continue;
                FlattenArrayRefs(items);
                if (map[key] as ValueReference != null)
                    resolved[key] = new ValueReference(items);
                else
                    resolved[key] = items;
            }
            foreach (PdfName key in resolved.GetKeys())
                map[key] = resolved[key];
        }

        /// <summary>
        /// Expects every member of folders to be a reference to a dictionary. Each member is
        /// rewrapped and stored back as a new reference, whatever form it had.
        /// </summary>
        internal void ResolveFolderRefs(PropertyBag3 folders)
        {
            PropertyBag3 resolved = new PropertyBag3();
            foreach (PdfName key in folders.GetKeys())
            {
                PropertyBag3 folder = (folders[key] as ValueReference).GetValue() as PropertyBag3;
                if (folder.ContainsKey2(StringResolver.Decode(-75622490)))
                {
                    // The inner dictionary under this key is read as a reference and is always
                    // stored back as a new one.
                    PropertyBag3 objects = (folder.GetValue(StringResolver.Decode(-75622490)) as ValueReference).GetValue() as PropertyBag3;
                    if (objects.ContainsKey2(StringResolver.Decode(-75622504)))
                    {
                        // The nested entry becomes a new reference only when its target is a
                        // stream or a dictionary; other targets keep the old reference.
                        ValueReference reference = objects.GetValue(StringResolver.Decode(-75622504)) as ValueReference;
                        PdfStream2 stream = reference.GetValue() as PdfStream2;
                        if (stream != null)
                            objects.SetValue(StringResolver.Decode(-75622504), new ValueReference(stream));
                        else if (reference.GetValue() is PropertyBag3)
                            objects.SetValue(StringResolver.Decode(-75622504), new ValueReference(reference.GetValue() as PropertyBag3));
                    }
                    folder.SetValue(StringResolver.Decode(-75622490), new ValueReference(objects));
                }
                if (folder.ContainsKey2(StringResolver.Decode(-75517609)))
                {
                    PropertyBag3 parent = null;
                    if (folder.GetValue(StringResolver.Decode(-75517609)) as ValueReference != null)
                        parent = DocumentWriter2.UnwrapIndirect(folder.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
                    else
                        parent = folder.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
                    // The dictionary under this key is normalized and then stored back in its
                    // original form.
                    NormalizeNode(parent);
                    if (folder.GetValue(StringResolver.Decode(-75517609)) as ValueReference != null)
                        folder.SetValue(StringResolver.Decode(-75517609), new ValueReference(parent));
                    else
                        folder.SetValue(StringResolver.Decode(-75517609), parent);
                }
                resolved[key] = new ValueReference(folder);
            }
            // Folders are written back only after the loop, so the bag is not changed while its
            // keys are enumerated.
            foreach (PdfName key in resolved.GetKeys())
                folders[key] = resolved[key];
        }

        /// <summary>
        /// Rewraps the references inside one node dictionary: a child array, a linked dictionary,
        /// an array entry, a stream entry and a resource dictionary. BuildResolvedRoot and
        /// ExpandTemplateNodes call it once for each field they resolve.
        /// </summary>
        internal void ResolveNodeRefs(PropertyBag3 node)
        {
            if (node.ContainsKey2(StringResolver.Decode(-75518283)))
            {
                ObjectArray2 kids = null;
                if (node.GetValue(StringResolver.Decode(-75518283)) as ValueReference != null)
                    kids = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75518283))) as ObjectArray2;
                else
                    kids = node[(PdfName)StringResolver.Decode(-75518283)] as ObjectArray2;
                // Each child is resolved, and CloneNodeSubset's new references are merged into it
                // before a new reference to the child is added. The rebuilt array is always stored
                // as a direct value.
                ObjectArray2 resolvedKids = new ObjectArray2();
                for (int i = 0; i < kids.GetCount(); i++)
                {
                    PropertyBag3 kid = DocumentWriter2.UnwrapIndirect(kids[i]) as PropertyBag3;
                    PropertyBag3 subset = CloneNodeSubset(kid);
                    foreach (PdfName key in subset.GetKeys())
                    {
                        if (kid.ContainsKey3(key))
                            kid[key] = subset[key];
                    }
                    resolvedKids.GetChildren().Add(new ValueReference(kid));
                }
                node.SetValue(StringResolver.Decode(-75518283), resolvedKids);
            }
            if (node.ContainsKey2(StringResolver.Decode(-75518369)))
            {
                PropertyBag3 parent = null;
                if (node.GetValue(StringResolver.Decode(-75518369)) as ValueReference != null)
                    parent = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75518369))) as PropertyBag3;
                else
                    parent = node.GetValue(StringResolver.Decode(-75518369)) as PropertyBag3;
                // The linked dictionary gets the same subset merge and is then stored as a new
                // reference.
                PropertyBag3 subset = CloneNodeSubset(parent);
                foreach (PdfName key in subset.GetKeys())
                {
                    if (parent.ContainsKey3(key))
                        parent[key] = subset[key];
                }
                node.SetValue(StringResolver.Decode(-75518369), new ValueReference(parent));
            }
            // The array and stream entries are rewrapped only when they are already indirect and
            // resolve to the expected type.
            if (node.ContainsKey2(StringResolver.Decode(-75518509)) && node.GetValue(StringResolver.Decode(-75518509)) as ValueReference != null)
            {
                ObjectArray2 array = (node.GetValue(StringResolver.Decode(-75518509)) as ValueReference).GetValue() as ObjectArray2;
                if (array != null)
                    node.SetValue(StringResolver.Decode(-75518509), new ValueReference(array));
            }
            if (node.ContainsKey2(StringResolver.Decode(-75528085)) && node.GetValue(StringResolver.Decode(-75528085)) as ValueReference != null)
            {
                PdfStream2 stream = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75528085))) as PdfStream2;
                if (stream != null)
                    node.SetValue(StringResolver.Decode(-75528085), new ValueReference(stream));
            }
            if (node.ContainsKey2(StringResolver.Decode(-75528045)) && node.GetValue(StringResolver.Decode(-75528045)) as ValueReference != null)
            {
                PropertyBag3 resources = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75528045))) as PropertyBag3;
                // Inside the resource dictionary, one entry is rewrapped when it resolves to a
                // dictionary or an array. The resource dictionary itself is always stored back as
                // a new reference.
                if (resources.ContainsKey2(StringResolver.Decode(-75528030)) && resources.GetValue(StringResolver.Decode(-75528030)) as ValueReference != null)
                {
                    PropertyBag3 entry = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75528030))) as PropertyBag3;
                    if (entry != null)
                        resources.SetValue(StringResolver.Decode(-75528030), new ValueReference(entry));
                    else if (DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75528030))) is ObjectArray2)
                        resources.SetValue(StringResolver.Decode(-75528030), new ValueReference(DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75528030)))));
                }
                node.SetValue(StringResolver.Decode(-75528045), new ValueReference(resources));
            }
        }

        /// <summary>
        /// Builds a bag of new references for the indirect members of source that resolve to
        /// dictionaries, after first rewrapping those dictionaries' own numeric and stream
        /// references in place. One key whose target is an array is also copied as a new reference.
        /// Direct members are never included, so the caller's merge leaves them as they were.
        /// </summary>
        internal PropertyBag3 CloneNodeSubset(PropertyBag3 source)
        {
            PropertyBag3 result = new PropertyBag3();
            foreach (PdfName key in source.GetKeys())
            {
                if (!(source[key] as ValueReference != null))
                    continue;
                PropertyBag3 node = DocumentWriter2.UnwrapIndirect(source[key]) as PropertyBag3;
                PropertyBag3 copies = new PropertyBag3();
                if (node != null)
                {
                    foreach (PdfName name in node.GetKeys())
                    {
                        if (node[name] as ValueReference != null)
                        {
                            ValueReference reference = node[name] as ValueReference;
                            // Numeric values and streams behind references get new references.
                            // References to anything else keep their old value in node.
                            if (reference.GetValue() is NumericValue)
                            {
                                copies[name] = new ValueReference(reference.GetValue() as NumericValue);
                            }
                            else
                            {
                                PdfStream2 stream = reference.GetValue() as PdfStream2;
                                if (stream != null)
                                    copies[name] = new ValueReference(stream);
                            }
                        }
                    }
                    // The copies are applied after the inner loop, so node is not changed while
                    // its keys are enumerated.
                    foreach (PdfName name in copies.GetKeys())
                    {
                        if (node.ContainsKey3(name))
                            node[name] = copies[name];
                    }
                    result[key] = new ValueReference(node);
                }
                else if (key.GetName() == StringResolver.Decode(-75685414))
                {
                    // This point is reached only when the indirect member does not resolve to a
                    // dictionary and its key matches one fixed name. The array it resolves to is
                    // then copied behind a new reference.
                    ObjectArray2 values = (source[key] as ValueReference).GetValue() as ObjectArray2;
                    if (values != null)
                        result[key] = new ValueReference(values);
                }
            }
            return result;
        }
}
