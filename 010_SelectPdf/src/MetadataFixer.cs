/*
 * Normalizes a project's metadata tree in one fixed pass. ApplyAssembly dispatches each root
 * section by name, merges flagged entries into containers chosen by configuration, moves a GUID
 * name into its own entry, and finally drops root children that have no children. The static
 * flagsByName table maps child names to one of three shared FlagSet2 values and drives ApplyFlags.
 * PrepareSection marks a section and strips its layout or empty children. Conflicts found while
 * merging raise RecordException with code 203, while the timestamp and value-append steps swallow
 * RecordException.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed class MetadataFixer
{
    /// <summary>
    /// Non-generic Hashtable from child name to FlagSet2. A missing name reads as null, which
    /// ApplyFlags uses to skip the child, and the same FlagSet2 instance is stored under several
    /// names.
    /// </summary>
    private static IDictionary flagsByName;

    static MetadataFixer()
    {
        // Runs once before the first use of the class, so the table is filled before ApplyAssembly
        // can read it.
        InitializeFlags();
    }

    #region Methods
    #region public

    /**
      Processes the sections of the project, merges the entries, normalizes the root name,
      prunes the root's children and returns the project.
    */
    internal static IDataStore ApplyAssembly(ProjectRoot project, rx options)
    {
        // The root is fetched once and passed to the later steps. The order matters, since
        // PruneChildren runs last and so also sees children emptied by the earlier steps.
        ModuleSource root = project.wru();
        ProcessSections(project);
        MergeEntries(root, options);
        NormalizeGuidName(root);
        PruneChildren(root);
        return project;
    }

    #endregion

    #region packageprivate

    /**
      Moves a name that holds a GUID to its own entry.
    */
    private static void NormalizeGuidName(ModuleSource module)
    {
        // Only names of at least 36 characters are considered. The name is lowercased and, when it
        // starts with the table prefix, its first five characters are dropped before IsGuid checks
        // the rest. For example, a 36-character name without the prefix goes straight to IsGuid.
        if (module.mcy() != null && module.mcy().Length >= 36)
        {
            string name = module.mcy().ToLower();
            if (name.StartsWith(StringTable.qdu(-1702900778)))
                name = name.Substring(5);

            if (XmlNameHelper.IsGuid(name))
            {
                PathBuilder path = PathParser.Parse(StringTable.qdu(-1702903050), StringTable.qdu(-1702900766));
                ModuleSource target = ItemFilter.ppm(module, path, true, (FlagSet2)null);
                // When a target is found, it receives the prefixed lowercase name as its value,
                // and the module's name is cleared through the string mco overload. A null target
                // throws RecordException with code 9 instead.
                if (target != null)
                {
                    target.mcl((FlagSet2)null);
                    target.mcr(StringTable.qdu(-1702900778) + name);
                    target.mco();
                    target.mcr();
                    module.mco((string)null);
                    return;
                }
                throw new RecordException(StringTable.qdu(-1702900751), 9);
            }
        }
    }

    /**
      Handles each top-level section of the project by its name.
    */
    private static void ProcessSections(ProjectRoot project)
    {
        // The returned section is not used here; the call runs before the root's enumerator is
        // taken.
        ItemFilter.ppm(project.wru(), StringTable.qdu(-1702935917), true);

        IEnumerator sections = project.wru().mct();
        while (sections.MoveNext())
        {
            ModuleSource section = (ModuleSource)sections.Current;
            // The table value is the receiver of Equals, so a null section name matches nothing.
            // Sections with other names are left alone.
            if (StringTable.qdu(-1702935917).Equals(section.mcy()))
                ApplyFlags(section);
            else if (StringTable.qdu(-1702896590).Equals(section.mcy()))
            {
                // FixTimestamp runs before PrepareSection on the named child.
                FixTimestamp(section);
                ModuleSource child = ItemFilter.ppn(section, StringTable.qdu(-1702902826), false);
                if (child != null)
                    PrepareSection(child);
            }
            else if (StringTable.qdu(-1702900823).Equals(section.mcy()))
            {
                // The named child's value is appended to the list value kept under the first
                // section, and AppendEntryValue then removes the child from this section.
                ModuleSource child = ItemFilter.ppn(section, StringTable.qdu(-1702900903), false);
                if (child != null)
                    AppendEntryValue(project, child);
            }
            else if (StringTable.qdu(-1702900893).Equals(section.mcy()))
            {
                ModuleSource child = ItemFilter.ppn(section, StringTable.qdu(-1702900967), false);
                if (child != null)
                    PrepareSection(child);
            }
        }
    }

    /**
      Applies the flags registered for the names of the section's children.
    */
    private static void ApplyFlags(ModuleSource section)
    {
        // Children are read with 1-based indices up to mcp() inclusive.
        for (int index = 1; index <= section.mcp(); index++)
        {
            ModuleSource child = section.mcl(index);

            FlagSet2 flags = (FlagSet2)flagsByName[child.mcy()];

            if (flags != null)
            {
                // A child whose flags report HasNoLayoutFlag is wrapped. A new node takes the
                // child's name and the table flags, the child is renamed to the fixed inner name
                // and moved under it, and the wrapper takes the child's index. When Flag4096 is
                // set and the child lacks Flag64, the child also gets an action entry.
                if (child.mda().HasNoLayoutFlag)
                {
                    ModuleSource wrapper = new ModuleSource(child.mcy(), flags);
                    child.mco(StringTable.qdu(-1703401266));
                    wrapper.mcl(child);
                    section.mcn(index, wrapper);
                    if (flags.Flag4096 && !child.mda().Flag64)
                    {
                        ModuleSource action = new ModuleSource(StringTable.qdu(-1702896960), StringTable.qdu(-1702938196), (FlagSet2)null);
                        child.mco(action);
                    }
                }
                else
                {
                    // 7680 is 512 + 1024 + 2048 + 4096, so this clears exactly the four bits the
                    // table can set before the table's flags are merged in. Only Flag4096 entries
                    // go on to PrepareSection, which needs Flag512; every table entry has Flag512.
                    child.mda().SetFlag(7680, false);
                    child.mda().MergeFlags(flags);
                    if (flags.Flag4096)
                        PrepareSection(child);
                }
            }
        }
    }

    /**
     * Marks the section and drops its layout and empty children.
     */
    private static void PrepareSection(ModuleSource section)
    {
        // Nothing happens for null or for a section without Flag512; otherwise Flag1024, Flag2048
        // and Flag4096 are set as well.
        if (section != null && section.mda().Flag512)
        {
            section.mda().Flag1024 = true;
            section.mda().Flag2048 = true;
            section.mda().Flag4096 = true;
            ModuleSource item;
            // Removals are collected and applied after enumeration, so the collection is not
            // changed while it is being enumerated.
            ArrayList removed = new ArrayList();
            IEnumerator items = section.mct();
            while (items.MoveNext())
            {
                item = (ModuleSource)items.Current;
                if (item != null)
                {
                    // Children with any layout flag are dropped. Children without Flag64 are
                    // dropped when their value is null or empty, and otherwise get an action
                    // entry. Flag64 children are kept unchanged.
                    if (item.mda().HasAnyLayoutFlag)
                    {
                        removed.Add(item);
                    }
                    else if (!item.mda().Flag64)
                    {
                        if (object.ReferenceEquals(item.mcz(), null) || item.mcz().Equals(string.Empty))
                        {
                            removed.Add(item);
                        }
                        else
                        {
                            ModuleSource action = new ModuleSource(StringTable.qdu(-1702896960), StringTable.qdu(-1702900954), (FlagSet2)null);
                            item.mco(action);
                        }
                    }
                }
            }
            foreach (object entry in removed)
            {
                section.mdi().Remove(entry);
            }
        }
    }

    /**
      Moves the changed entries of each group to the containers named by their configuration.
    */
    private static void MergeEntries(ModuleSource module, rx options)
    {
        // Runs only when mdc() is true on the module, and resets it with mco(false). Each group is
        // then handled the same way, and groups with mdc() false are skipped.
        if (!module.mdc())
            return;

        module.mco(false);
        // Read once. When true, an entry that meets an existing target is checked with
        // VerifyEntries, which throws on a mismatch.
        bool refresh = options.ihf();
        for (IEnumerator groups = module.mdj().GetEnumerator(); groups.MoveNext();)
        {
            ModuleSource group = (ModuleSource)groups.Current;
            if (group != null)
            {
                if (!group.mdc())
                    continue;

                List<ModuleSource> merged = new List<ModuleSource>();
                for (IEnumerator entries = group.mct(); entries.MoveNext();)
                {
                    ModuleSource entry = (ModuleSource)entries.Current;
                    if (entry != null)
                    {
                        // Only entries with mdd() true are merged. Each is reset with mcr(false)
                        // even when no configuration is found, and in that case it stays in the
                        // group.
                        if (!entry.mdd())
                            continue;

                        entry.mcr(false);

                        IConfigEntry config = SharedProvider.GetDefaultProvider().sxd(entry.mcy());
                        if (config != null)
                        {
                            // The container path comes from wgx(), and the target name is wgy()
                            // followed by wgz().
                            ModuleSource container = ItemFilter.ppm(module, config.wgx(), (string)null, true);
                            container.mcn(false);
                            ModuleSource existing = ItemFilter.ppn(container, config.wgy() + config.wgz(), false);
                            if (existing == null)
                            {
                                // There is no target yet. With lvf(), the entry itself is renamed
                                // and becomes the target; otherwise a new target with lvk() flags
                                // is created and the entry is attached under it.
                                if (config.wha().lvf())
                                {
                                    String name = config.wgy() + config.wgz();
                                    entry.mco(name);
                                    container.mcl(entry);
                                }
                                else
                                {
                                    existing = new ModuleSource(config.wgy() + config.wgz(), config.wha().lvk());
                                    container.mcl(existing);
                                    AttachEntry(entry, existing);
                                }
                                merged.Add(entry);
                            }
                            else if (config.wha().lvf())
                            {
                                // The target exists and lvf() holds: the entry is verified only
                                // when refresh is on, and it is then detached like the others.
                                if (refresh)
                                {
                                    VerifyEntries(entry, existing, true);
                                }
                                merged.Add(entry);
                            }
                            else
                            {
                                ModuleSource selected = null;
                                // With lvj(), the child found by the table name is compared;
                                // otherwise the first child is used when the target has any. With
                                // no such child, the entry is attached under the target.
                                if (config.wha().lvj())
                                {
                                    int index = ItemFilter.ppm(existing, StringTable.qdu(-1702938196));
                                    if (index != -1)
                                        selected = existing.mcl(index);
                                }
                                else if (existing.mcs())
                                {
                                    selected = existing.mcl(1);
                                }

                                if (selected == null)
                                    AttachEntry(entry, existing);
                                else if (refresh)
                                    VerifyEntries(entry, selected, true);

                                merged.Add(entry);
                            }
                        }
                    }
                }
                // Handled entries leave the group only after its enumeration ends, using mcn for
                // each removal.
                foreach (ModuleSource field in merged)
                {
                    group.mcn(field);
                }
                merged.Clear();

                // The group is reset with mco(false) after its entries, as the module was before
                // the loop.
                group.mco(false);
            }
        }
    }

    private static void AttachEntry(ModuleSource entry, ModuleSource target)
    {
        // A target with Flag4096 refuses entries that have Flag64, throwing RecordException 203;
        // otherwise it gives the entry an action child. The entry is then renamed to the same
        // fixed inner name ApplyFlags uses and added under the target.
        if (target.mda().Flag4096)
        {
            if (entry.mda().Flag64)
            {
                throw new RecordException(StringTable.qdu(-1702900937), 203);
            }

            ModuleSource action = new ModuleSource(StringTable.qdu(-1702896960), StringTable.qdu(-1702938196), (FlagSet2)null);
            entry.mco(action);
        }

        entry.mco(StringTable.qdu(-1703401266));
        target.mcl(entry);
    }

    /**
      Gives a timestamp that holds no date the date of a related entry.
    */
    private static void FixTimestamp(ModuleSource section)
    {
        ModuleSource stamp = ItemFilter.ppn(section, StringTable.qdu(-1702900995), false);
        // Returns without change when the section has no stamp child.
        if (stamp == null)
            return;

        // A RecordException from parsing or formatting is swallowed and leaves the stamp as it
        // was.
        try
        {
            IDateValue time = bdp.pyx(stamp.mcz());
            // Any nonzero year, month or day means the stamp already holds a date, so it is kept.
            if (time.Year != 0 || time.Month != 0 || time.Day != 0)
                return;

            // The date comes from the first named child, or from the second when the first is
            // missing.
            ModuleSource source = ItemFilter.ppn(section, StringTable.qdu(-1702901115), false) ?? ItemFilter.ppn(section, StringTable.qdu(-1702901087), false);
            IDateValue date = bdp.pyx(source.mcz());
            ZonedDateTime zoned = time.Kind;
            // Combines the source's year, month and day with the stamp's hour, minute, second and
            // millisecond. A stamp with an all-zero date and time 14:30:05.250 keeps that time on
            // the source's date.
            DateTime value = new DateTime(date.Year, date.Month, date.Day, zoned.GetDateTime().Hour, zoned.GetDateTime().Minute, zoned.GetDateTime().Second, zoned.GetDateTime().Millisecond);
            zoned.SetDateTime(value);
            time = new Timestamp(zoned);
            stamp.mcr(bdp.pyt(time));
        }
        catch (RecordException) { }
    }

    /** 
    * Removes the children that hold no children of their own.
    */
    private static void PruneChildren(ModuleSource module)
    {
        ModuleSource child;
        List<ModuleSource> removed = new List<ModuleSource>();
        // Children whose mcs() is false are collected and then removed after the loop, so the
        // collection is not changed while it is enumerated.
        foreach (ModuleSource item in module.mdi())
        {
            child = item;
            if (child.mcs())
                continue;
            removed.Add(child);
        }

        foreach (ModuleSource item in removed)
        {
            module.mdi().Remove(item);
        }
    }

    /**
     * Checks that both entries match, then checks their children pairwise.
     */
    private static void VerifyEntries(ModuleSource source, ModuleSource target, bool isRefreshProperty)
    {
        // Value and mcp() must always match. Name, flags and mcq() are compared only below the top
        // level, because MergeEntries passes true at the top. Any mismatch throws RecordException
        // 203.
        if (!source.mcz().Equals(target.mcz()) || source.mcp() != target.mcp())
        {
            throw new RecordException(StringTable.qdu(-1702901172), 203);
        }

        if (!isRefreshProperty)
        {
            if (!source.mcy().Equals(target.mcy()) || !source.mda().Equals(target.mda()) || source.mcq() != target.mcq())
            {
                throw new RecordException(StringTable.qdu(-1702901172), 203);
            }
        }

        IEnumerator sourceItems = source.mct();
        IEnumerator targetItems = target.mct();
        // Children are paired in order, first from mct() and then from mcv(). Pairing stops when
        // either side runs out, and each pair gets the full comparison.
        while (sourceItems.MoveNext() && targetItems.MoveNext())
        {
            ModuleSource sourceItem = (ModuleSource)sourceItems.Current;
            ModuleSource targetItem = (ModuleSource)targetItems.Current;
            VerifyEntries(sourceItem, targetItem, false);
        }

        IEnumerator sourceKids = source.mcv();
        IEnumerator targetKids = target.mcv();
        while (sourceKids.MoveNext() && targetKids.MoveNext())
        {
            ModuleSource sourceKid = (ModuleSource)sourceKids.Current;
            ModuleSource targetKid = (ModuleSource)targetKids.Current;
            VerifyEntries(sourceKid, targetKid, false);
        }
    }

    /**
     * Appends the entry's value to the matching list value of the store, then moves the entry.
     */
    private static void AppendEntryValue(IDataStore store, ModuleSource entry)
    {
        try
        {
            ModuleSource form = ItemFilter.ppm(((ProjectRoot)store).wru(), StringTable.qdu(-1702935917), true);
            String value = entry.mcz();
            String separator = StringTable.qdu(-1702901128);
            ModuleSource list = ItemFilter.ppn(form, StringTable.qdu(-1702901129), false);
            // When the list child under the first section is missing or has no children, a new
            // item holding the separator followed by the value is appended to the store.
            if (list == null || !list.mcs())
            {
                value = separator + value;
                store.Append(StringTable.qdu(-1702935917), StringTable.qdu(-1702901241), string.Empty, StringTable.qdu(-1702938196), value, null);
            }
            else
            {
                String current;
                int index = ItemFilter.ppm(list, StringTable.qdu(-1702938196));
                // When no item has the table name, the first item's value is appended under that
                // name and the index is looked up again.
                if (index < 0)
                {
                    current = list.mcl(1).mcz();
                    store.Append(StringTable.qdu(-1702935917), StringTable.qdu(-1702901241), string.Empty, StringTable.qdu(-1702938196), current, null);
                    index = ItemFilter.ppm(list, StringTable.qdu(-1702938196));
                }

                ModuleSource item = list.mcl(index);
                current = item.mcz();

                // Without the separator, the separator and value are added unless the text already
                // equals the value. With it, everything after the first position + 2 characters is
                // replaced unless it already equals the value, so text, separator, old becomes
                // text, separator, new.
                int position = current.IndexOf(separator);
                if (position < 0)
                {
                    if (!value.Equals(current))
                    {
                        item.mcr(current + separator + value);
                    }
                }
                else
                {
                    if (!current.Substring(position + 2).Equals(value))
                    {
                        item.mcr(current.Substring(0, position + 2) + value);
                    }
                }
            }

            // If a RecordException was thrown earlier, this removal is skipped and the exception
            // is swallowed.
            entry.mcm().mcn(entry);
        }
        catch (RecordException)
        {
        }
    }

    private static void InitializeFlags()
    {
        // Builds three shared FlagSet2 levels: 512 alone, 512 with 1024, and all of 512, 1024,
        // 2048 and 4096. The list name AppendEntryValue reads is one of the full-level names.
        flagsByName = new Hashtable();
        FlagSet2 fieldValue = new FlagSet2();
        fieldValue.Flag512 = true;
        flagsByName[StringTable.qdu(-1702901230)] = fieldValue;
        flagsByName[StringTable.qdu(-1702896281)] = fieldValue;
        flagsByName[StringTable.qdu(-1702901211)] = fieldValue;
        flagsByName[StringTable.qdu(-1702901302)] = fieldValue;
        flagsByName[StringTable.qdu(-1702901288)] = fieldValue;
        flagsByName[StringTable.qdu(-1702901265)] = fieldValue;
        FlagSet2 fieldValue1 = new FlagSet2();
        fieldValue1.Flag512 = true;
        fieldValue1.Flag1024 = true;
        flagsByName[StringTable.qdu(-1702901255)] = fieldValue1;
        flagsByName[StringTable.qdu(-1702901368)] = fieldValue1;
        FlagSet2 fieldValue2 = new FlagSet2();
        fieldValue2.Flag512 = true;
        fieldValue2.Flag1024 = true;
        fieldValue2.Flag2048 = true;
        fieldValue2.Flag4096 = true;
        flagsByName[StringTable.qdu(-1702901350)] = fieldValue2;
        flagsByName[StringTable.qdu(-1702901129)] = fieldValue2;
        flagsByName[StringTable.qdu(-1702901331)] = fieldValue2;
    }

    #endregion
    #endregion
}
