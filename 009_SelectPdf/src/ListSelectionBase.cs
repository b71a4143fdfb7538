/// <summary>
/// Keeps the selection of a choice-style form field in two entries of its property dictionary: a
/// sorted array of option indices under one key and the selected text values under another.
/// GetItems rebuilds the options from the stored options array on every call, so indices always
/// refer to the current option list. Setting indices turns them into display names and passes those
/// to ApplySelectedValues, which rewrites both entries and marks the field dirty. When the parent
/// form uses its settings data, ApplySelectedValues also copies the values into the matching
/// settings entry. Reading values falls back to the indices when no value entry exists.
/// </summary>
internal class ListSelectionBase : PdfAnnotation {
    public ChildList GetItems() {
        return BuildItemsFromState();
    }
    public int[] GetSelectedIndices() {
        return LoadSelectedIndices();
    }
    public void SetSelectedIndices(int[] indices) {
        ApplySelectedIndices(indices);
    }
    public string[] GetSelectedValues() {
        return LoadSelectedValues();
    }
    public void SetSelectedValues(string[] values) {
        ApplySelectedValues(values);
    }
    /// <summary>
    /// Skips the -1 placeholder that LoadSelectedIndices returns for an empty selection, so no
    /// selection gives an empty list. GetItems rebuilds the whole option list on each iteration.
    /// </summary>
    public ChildList BuildSelectedItems() {
        ChildList selected = new ChildList(this);
        foreach (int index in GetSelectedIndices()) {
            if (index > -1) {
                NamedItem item = GetItems()[index];
                selected.AppendItem(item);
            }
        }
        return selected;
    }
    public DeviceColor GetSelectedNode() {
        return InteriorColor();
    }
    /// <summary>
    /// The dirty and expanded flags are set only when the parent's GetShouldRefresh returns false.
    /// </summary>
    public void SetSelectedNode(DeviceColor color) {
        WriteBorderPath(color);
        if (!Parent().GetShouldRefresh()) {
            SetDirty2(true);
            SetExpanded(true);
        }
    }
    public DeviceColor GetDefaultNode() {
        return Contents();
    }
    public void ApplyNode(DeviceColor color) {
        ApplyColor(color);
        if (!Parent().GetShouldRefresh()) {
            SetDirty2(true);
            SetExpanded(true);
        }
    }
    /// <summary>
    /// The index entry may be an array of numbers or a single number. An empty array and a missing
    /// entry both end as the one-element result {-1}, so callers must treat -1 as "nothing
    /// selected". Example: a stored array [2 0] returns {2, 0} in stored order, with no sorting
    /// here.
    /// </summary>
    protected int[] LoadSelectedIndices() {
        System.Collections.Generic.List<int> indices = new System.Collections.Generic.List<int>();
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75685020))) {
            ObjectArray2 array = Resolver().aqnn(GetProperties().GetValue(StringResolver.Decode(-75685020))) as ObjectArray2;
            if (array != null) {
                if (array.GetCount() > 0) {
                    for (int k = 0; k < array.GetCount(); k++) {
                        NumericValue number = Resolver().aqnn(array[k]) as NumericValue;
                        indices.Add(number.IntValue());
                    }
                }
            } else {
                NumericValue single = Resolver().aqnn(GetProperties().GetValue(StringResolver.Decode(-75685020))) as NumericValue;
                if (single != null) {
                    indices.Add(single.IntValue());
                }
            }
        }
        if (indices.Count == 0) {
            indices.Add(-1);
        }
        return indices.ToArray();
    }
    /// <summary>
    /// Rejects an empty array, more indices than there are options, or any index outside
    /// 0..count-1, before anything is written. On a read-only field the checks still run and throw,
    /// but nothing is stored.
    /// </summary>
    protected void ApplySelectedIndices(int[] indices) {
        if (indices.Length == 0 || indices.Length > GetItems().GetCount()) {
            throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75578251));
        }
        foreach (int index in indices) {
            if (index < 0 || index >= GetItems().GetCount()) {
                throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75578251));
            }
        }
        if (!IsReadOnly()) {
            // Array.Sort works in place, so the caller's own array is reordered too; for example
            // {3, 1} becomes {1, 3}.
            System.Array.Sort<int>(indices);
            GetProperties().SetEntry(StringResolver.Decode(-75685020), (PdfObject2)new ObjectArray2(indices));
            System.Collections.Generic.List<string> values = new System.Collections.Generic.List<string>();
            foreach (int index in indices) {
                values.Add(GetItems()[index].GetDisplayName());
            }
            // ApplySelectedValues derives the index entry again from these names and overwrites
            // the entry stored just above, so the requested indices are stored again afterwards.
            ApplySelectedValues(values.ToArray());
            GetProperties().SetEntry(StringResolver.Decode(-75685020), (PdfObject2)new ObjectArray2(this is ContainerItem && (this as ContainerItem).MultiSelect() ? indices : new int[1] { indices[0] }));
            SetDirty2(true);
        }
    }
    /// <summary>
    /// The value entry may be a single text or an array of texts. Only when the entry is absent are
    /// values built from the selected indices, and the -1 placeholder is skipped there.
    /// </summary>
    protected string[] LoadSelectedValues() {
        System.Collections.Generic.List<string> values = new System.Collections.Generic.List<string>();
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75685825))) {
            PdfObject2 value = Resolver().aqnn(GetProperties().GetValue(StringResolver.Decode(-75685825)));
            if (value is TextValue) {
                values.Add((value as TextValue).acky());
            } else {
                ObjectArray2 array = value as ObjectArray2;
                for (int k = 0; k < array.GetCount(); k++) {
                    TextValue text = array[k] as TextValue;
                    values.Add(text.acky());
                }
            }
        } else {
            foreach (int index in GetSelectedIndices()) {
                if (index > -1) {
                    values.Add(GetItems()[index].GetDisplayName());
                }
            }
        }
        return values.ToArray();
    }
    /// <summary>
    /// Each requested value selects every option whose display name is equal to it, so duplicate
    /// names add several indices. A value with no match throws unless the field has the edit flag;
    /// in that case it matches no index but is still written to the value entry below. The
    /// value-writing block after the read-only check runs even on read-only fields.
    /// </summary>
    protected void ApplySelectedValues(string[] values) {
        System.Collections.Generic.List<int> indices = new System.Collections.Generic.List<int>();
        ChildList items = GetItems();
        if (!IsReadOnly()) {
            foreach (string value in values) {
                bool found = false;
                for (int k = 0; k < items.GetCount(); k++) {
                    if (items[k].GetDisplayName() == value) {
                        found = true;
                        indices.Add(k);
                    }
                }
                if (!found && !(this as ContainerElement).HasEditFlag()) {
                    throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75564224));
                }
            }
            // Without multi-select, only the first matched index is kept and values is replaced by
            // that option's display name. Example: values {"B", "A"} with "B" at index 1 and "A"
            // at index 0 leave indices {1} and values {"B"}.
            if (values.Length > 1 && !(this is ContainerItem && (this as ContainerItem).MultiSelect())) {
                if (indices.Count > 0) {
                    indices.RemoveRange(1, indices.Count - 1);
                    values = new string[1] {
                        items[indices[0]].GetDisplayName()
                    };
                } else {
                    values = new string[1] { values[0] };
                }
            }
            // When nothing matched, the index entry is removed instead of being stored as an empty
            // array.
            if (indices.Count != 0) {
                indices.Sort();
                GetProperties().SetEntry(StringResolver.Decode(-75685020), (PdfObject2)new ObjectArray2(indices.ToArray()));
            } else {
                GetProperties().Remove(StringResolver.Decode(-75685020));
            }
        }
        {
            // An existing entry that is null or a single text is replaced. A ContainerItem gets an
            // array of all the values, and any other field gets only the first value as text. An
            // existing array is cleared and refilled in place, so the same array object stays in
            // the dictionary.
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75685825))) {
                PdfObject2 current = Resolver().aqnn(GetProperties().GetValue(StringResolver.Decode(-75685825)));
                if (current == null || current is TextValue) {
                    if (this is ContainerItem) {
                        ObjectArray2 list = new ObjectArray2();
                        foreach (string value in values) {
                            list.Add((PdfObject2)new TextValue(value));
                        }
                        GetProperties().SetEntry(StringResolver.Decode(-75685825), (PdfObject2)list);
                    } else {
                        GetProperties().SetText(StringResolver.Decode(-75685825), values[0]);
                    }
                } else {
                    ObjectArray2 existing = current as ObjectArray2;
                    existing.Clear();
                    foreach (string value in values) {
                        existing.Add((PdfObject2)new TextValue(value));
                    }
                    GetProperties().SetEntry(StringResolver.Decode(-75685825), (PdfObject2)existing);
                }
            } else if (this is ContainerElement) {
                GetProperties().SetText(StringResolver.Decode(-75685825), values[0]);
            } else {
                ObjectArray2 created = new ObjectArray2();
                foreach (string value in values) {
                    created.Add((PdfObject2)new TextValue(value));
                }
                GetProperties().SetEntry(StringResolver.Decode(-75685825), (PdfObject2)created);
            }
            SetDirty2(true);
            // Copies the selection to the parent form's settings entry, found by the field name
            // with one marker string removed. A list entry takes all the values only if there are
            // at least as many options as values. A choice entry takes the first value if it is
            // among its options, and otherwise if it is among its labels.
            if (Parent().isEnabled && (Parent() as FormDataManager).GetUseSettings() && values.Length != 0) {
                string name = GetName().Replace(StringResolver.Decode(-75673235), string.Empty);
                ItemNode2 entry = (Parent() as FormDataManager).FindSettingsEntry(name);
                if (entry != null) {
                    if (entry is ChoiceField2) {
                        ChoiceField2 listField = entry as ChoiceField2;
                        if (listField != null && items.GetCount() >= values.Length) {
                            listField.SetSelectedValues(values);
                            return;
                        }
                    } else if (entry is ChoiceField3) {
                        ChoiceField3 choice = entry as ChoiceField3;
                        if (choice != null && choice.GetOptions() != null && choice.GetOptions().Contains(values[0])) {
                            choice.SetSelectedValue(values[0]);
                            return;
                        }
                        if (choice != null && choice.GetLabels() != null && choice.GetLabels().Contains(values[0])) {
                            choice.SetSelectedValue(values[0]);
                        }
                    }
                }
            }
        }
    }
    /// <summary>
    /// Each option is either a plain text or a two-element array. Plain text builds an item with a
    /// null second argument. A pair passes element 1 as the first argument and element 0 (held as
    /// exportValue) as the second. A missing options entry gives an empty list.
    /// </summary>
    internal ChildList BuildItemsFromState() {
        ChildList items = new ChildList(this);
        ObjectArray2 options = DocumentNode2.FindAttributeOrFallback(GetProperties(), Resolver(), StringResolver.Decode(-75578241), true) as ObjectArray2;
        if (options != null) {
            for (int k = 0, count = options.GetCount(); k < count; k++) {
                PdfObject2 option = Resolver().aqnn(options[k]);
                NamedItem item = null;
                if (option is TextValue) {
                    item = new NamedItem((option as TextValue).acky(), null, this, Resolver());
                } else {
                    ObjectArray2 pair = option as ObjectArray2;
                    TextValue exportValue = Resolver().aqnn(pair[0]) as TextValue;
                    item = new NamedItem((Resolver().aqnn(pair[1]) as TextValue).acky(), exportValue.acky(), this, Resolver());
                }
                items.AppendItem(item);
            }
        }
        return items;
    }
}
