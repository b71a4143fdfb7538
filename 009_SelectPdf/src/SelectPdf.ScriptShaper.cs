/*
 * Shapes a glyph run for one complex script by picking a font table entry from a per-script list
 * of preferred font names and running that entry's rule lists over the run. TryShape is the entry
 * point. Thai only gets three ligature passes over the whole run. The Indic scripts and Khmer are
 * normalized, substituted, split into regex-matched clusters, shaped cluster by cluster through a
 * fixed sequence of feature passes, and then stitched back into the run. Rule lists are gathered
 * into one dictionary keyed by feature tag, and GetLength is used throughout as an exclusive end
 * index rather than as a count.
 */
using System;
using System.Collections.Generic;
using System.Text;

// CLASS: ScriptShaper
internal sealed class ScriptShaper
{
    /// <summary>
    /// Maps each script to candidate font names in preference order; TryShape uses the first name
    /// the font's glyph table can find. Filled once in the constructor and never changed
    /// afterwards.
    /// </summary>
    private Dictionary<ScriptKind, string[]> fontnames = new Dictionary<ScriptKind, string[]>();

    // CONSTRUCTORS
    internal ScriptShaper()
    {
        // TryShape tries each array front to back, so earlier names take priority over later ones.
        fontnames.Add(ScriptKind.Arabic, new string[] { "Arial Unicode MS" });

        fontnames.Add(ScriptKind.Bengali, new string[] { "FreeSerif", "Vrinda" });

        fontnames.Add(ScriptKind.Devanagari, new string[] { "FreeSerif", "Arial Unicode MS" });

        fontnames.Add(ScriptKind.Gurmukhi, new string[] { "FreeSerif", "Raavi" });

        fontnames.Add(ScriptKind.Gujarati, new string[] { "Shruti", "Gujarati Sangam MN" });

        fontnames.Add(ScriptKind.Kannada, new string[] { "Tunga", "Kannada Sangam MN" });

        fontnames.Add(ScriptKind.Khmer, new string[] { "Khmer" });

        fontnames.Add(ScriptKind.Latin, new string[] { "Arial Unicode MS" });

        fontnames.Add(ScriptKind.Malayalam, new string[] { "FreeSerif", "Kartika" });

        fontnames.Add(ScriptKind.Oriya, new string[] { "FreeSerif", "Oriya Sangam MN" });

        fontnames.Add(ScriptKind.Tamil, new string[] { "Latha", "Tamil Sangam MN" });

        fontnames.Add(ScriptKind.Telugu, new string[] { "Gautami", "Telugu Sangam MN" });

        fontnames.Add(ScriptKind.Thai, new string[] { "Arial Unicode MS" });
    }

    // METHODS
    private IList<GlyphRunList> GetPairs(GlyphRun run)
    {
        // Splits the run into clusters: the run's text, built by CodeTable3, is matched against
        // the pattern it supplies, and each match becomes a GlyphRunList over the matching glyph
        // indices.
        string content = null;

        CodeTable3 utils = new CodeTable3();
        content = utils.BuildText(run);

        System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(utils.GetPattern());
        // Matching runs over the text with a three-character prefix; each match index is then
        // turned into a glyph index by adding the run offset and subtracting three.
        System.Text.RegularExpressions.Match match = regex.Match("XXX" + content);

        System.Text.StringBuilder sb;
        IList<GlyphRunList> pairs = new List<GlyphRunList>();
        int k;
        Glyph chr;
        while (match.Success)
        {
            sb = new System.Text.StringBuilder();
            // Collects the cluster's text from its glyphs' code points. A glyph with a negative
            // code point sets sb to null, which also ends this loop, so that cluster gets null
            // text.
            for (k = run.GetOffset() + match.Index - 3; k < run.GetOffset() + (match.Index + match.Length) - 3
                                                              && sb != null; k++)
            {
                chr = run.GetGlyphs()[k];
                if (chr.GetCodePoint() > -1)
                {
                    sb.Append(Char.ConvertFromUtf32(chr.GetCodePoint()));
                }
                else
                {
                    sb = null;
                }
            }

            // Start and end are glyph indices with an exclusive end. No matches yield an empty
            // list, which ApplyComplexScript treats as nothing to shape.
            pairs.Add(new GlyphRunList(run, run.GetOffset() + match.Index - 3,
                                       run.GetOffset() + (match.Index + match.Length) - 3, sb != null ? sb.ToString() : null));
            match = match.NextMatch();
        }

        return pairs;
    }

    internal bool TryShape(PdfFontEmbedder embedder, GlyphRun run, ScriptKind type)
    {
        // Returns false without touching the run when the script has no name list or the font has
        // no glyph table.
        GlyphTable table = embedder.GetFontReader().GetGlyphTable();

        string[] fnames = null;
        fontnames.TryGetValue(type, out fnames);

        if (fnames == null || table == null)
        {
            return false;
        }

        // Find the first table entry matching one of the font names.
        Column column = null;

        string fname = null;
        int k;
        // Stops at the first name that has a column; fname keeps that name for the later rule
        // lookup and suffix check.
        for (k = 0; k < fnames.Length; k++)
        {
            column = table.FindByName(fnames[k]);
            if (column != null)
            {
                fname = fnames[k];
                break;
            }
        }

        if (column != null)
        {
            bool success = false;
            // Scripts with a name list but no case here, Arabic and Latin, leave success false.
            switch (type)
            {
                case ScriptKind.Bengali:
                case ScriptKind.Devanagari:
                case ScriptKind.Gujarati:
                case ScriptKind.Gurmukhi:
                case ScriptKind.Khmer:
                case ScriptKind.Kannada:
                case ScriptKind.Malayalam:
                case ScriptKind.Oriya:
                case ScriptKind.Tamil:
                case ScriptKind.Telugu:
                    success = ApplyComplexScript(embedder, run, type, table, fname, column);
                    break;
                case ScriptKind.Thai:
                    success = ApplyLutTable(embedder, run, table, fname, column);
                    break;
            }

            return success;
        }
        return false;
    }

    private bool ApplyLutTable(PdfFontEmbedder embedder, GlyphRun run, GlyphTable table, string fname, Column column)
    {
        // Marks are skipped only while these three passes run, so the rules can match across them;
        // the flag is cleared before returning.
        run.SetSkippingMarks(true);

        bool changed = false;

        IDictionary<string, IList<ContextRule>> dictReplacers = GetReplacers(embedder, table, fname, column);

        IList<ContextRule> replacers;

        // The tags run in fixed order (rlig, then liga, then clig), each over the whole run. A
        // missing tag gives null, which ApplyReplacers treats as no rules.
        replacers = GetReplacers(dictReplacers, "rlig");
        if (ApplyReplacers(replacers, run))
        {
            changed = true;
        }

        replacers = GetReplacers(dictReplacers, "liga");
        if (ApplyReplacers(replacers, run))
        {
            changed = true;
        }

        replacers = GetReplacers(dictReplacers, "clig");
        if (ApplyReplacers(replacers, run))
        {
            changed = true;
        }

        run.SetSkippingMarks(false);

        return changed;
    }

    /// <summary>
    /// Returns null when the tag is absent; both ApplyReplacers overloads that take a rule list
    /// check for null, so callers pass the result on unchecked.
    /// </summary>
    private IList<ContextRule> GetReplacers(IDictionary<string, IList<ContextRule>> dict, string tag)
    {
        IList<ContextRule> replacers;
        dict.TryGetValue(tag, out replacers);
        return replacers;
    }

    /// <summary>
    /// Returns the features for one stage: 1 for the basic pass, 2 for the presentation candidates
    /// tried by SelectBestRange, and 3 for the final positioning pass; any other value gives an
    /// empty array. Each mask is a distinct power of two, tested against a glyph's Extra() bits
    /// when the feature is disabled; for example, half uses 32768.
    /// </summary>
    private FeatureSpec[] GetLigatures(int type)
    {
        List<FeatureSpec> SList = new List<FeatureSpec>();
        switch (type)
        {
            case 1:
                SList.Add(new FeatureSpec("locl", true, 1));
                SList.Add(new FeatureSpec("jp78", true, 2));
                SList.Add(new FeatureSpec("jp90", false, 4));
                SList.Add(new FeatureSpec("ccmp", true, 8));
                SList.Add(new FeatureSpec("nlck", false, 16));
                SList.Add(new FeatureSpec("vert", false, 32));
                SList.Add(new FeatureSpec("vrt2", false, 64));
                SList.Add(new FeatureSpec("trad", false, 128));
                SList.Add(new FeatureSpec("smpl", false, 256));
                SList.Add(new FeatureSpec("jp04", true, 512));
                SList.Add(new FeatureSpec("init", true, 1024));
                SList.Add(new FeatureSpec("fin2", false, 2048));
                break;
            case 2:
                SList.Add(new FeatureSpec("nukt", false, 4096));
                SList.Add(new FeatureSpec("blwf", true, 8192));
                SList.Add(new FeatureSpec("abvf", true, 16384));
                SList.Add(new FeatureSpec("half", true, 32768));
                SList.Add(new FeatureSpec("pref", true, 65536));
                SList.Add(new FeatureSpec("marks", true, 131072));
                break;
            case 3:
                SList.Add(new FeatureSpec("mark", true, 262144));
                SList.Add(new FeatureSpec("mkmk", true, 524288));
                SList.Add(new FeatureSpec("blws", true, 1048576));
                break;
        }
        return SList.ToArray();
    }

    private bool ApplyComplexScript(PdfFontEmbedder embedder, GlyphRun run, ScriptKind type, GlyphTable table, string fname, Column column)
    {
        // Normalization and the substituter change the run in place first, even when no cluster is
        // found and the method then returns false.
        Normalize(embedder, run);

        GlyphSubstituter substituter = new GlyphSubstituter();
        substituter.ApplySubstitutions(embedder, run);

        IList<GlyphRunList> pairs = GetPairs(run);
        // Rules come from both the glyph table and the font's record factory, and are collected
        // before the empty check.
        IDictionary<string, IList<ContextRule>> dictReplacers = GetReplacers(embedder, table, fname, column);

        if (pairs == null || pairs.Count == 0)
        {
            return false;
        }

        FeatureSpec[] basicFeatures = GetLigatures(1);
        FeatureSpec[] presentationFeatures = GetLigatures(2);
        FeatureSpec[] positioningFeatures = GetLigatures(3);
        ScriptMetrics metrics = GetScriptMetrics(type);
        // Every script that reaches here sets tCheck, so only the font name ending with a
        // particular resolved suffix turns reordering off.
        bool reorder = metrics.tCheck && !fname.EndsWith(StringResolver.Decode(-75684751));

        IList<ContextRule> leadingRules = GetReplacers(dictReplacers, StringResolver.Decode(-75599686));
        IList<ContextRule> requiredRules = GetReplacers(dictReplacers, "rlig");
        IList<ContextRule> firstRules = GetReplacers(dictReplacers, "vert");
        IList<ContextRule> secondRules = GetReplacers(dictReplacers, "smpl");
        IList<ContextRule> sharedRules = GetReplacers(dictReplacers, "nlck");
        IList<ContextRule> sequenceRules = GetReplacers(dictReplacers, "jp90");

        // Each cluster goes through the same order: leading and required rules, the substituter's
        // glyph and sequence passes, basic features, mark reordering, best presentation range, two
        // more resolved tags, then positioning features. Each pass sees the output of the ones
        // before it.
        for (int i = 0; i < pairs.Count; i++)
        {
            GlyphRunList pair = pairs[i];
            ApplyReplacers(leadingRules, pair);
            ApplyReplacers(requiredRules, pair);
            substituter.ApplyToGlyphRun(embedder, pair, metrics, firstRules, secondRules, sharedRules);
            substituter.SubstituteSequence(pair, metrics, sequenceRules, sharedRules, reorder, type);
            ApplyReplacers(basicFeatures, pair, dictReplacers);
            substituter.ReorderMarks(pair, metrics, type);

            // SelectBestRange may return a different GlyphRunList object, so it is written back
            // into pairs; the rebuild below reads pairs, not this local.
            pair = SelectBestRange(pair, presentationFeatures, dictReplacers);
            pairs[i] = pair;

            ApplyReplacers(GetReplacers(dictReplacers, StringResolver.Decode(-75599695)), pair);
            ApplyReplacers(GetReplacers(dictReplacers, StringResolver.Decode(-75599796)), pair);
            ApplyReplacers(positioningFeatures, pair, dictReplacers);
        }

        // rebuild the run from the untouched glyphs and the shaped ranges
        GlyphRun result = new GlyphRun();
        // The order is: glyphs before the offset, then for each cluster the gap before it and its
        // shaped glyphs with text attached, then the rest up to GetLength, then anything past
        // GetLength.
        CopyGlyphs(run, 0, run.GetOffset(), result);

        int last = run.GetOffset();
        foreach (GlyphRunList pair in pairs)
        {
            // Clusters are in match order, so last only grows; a gap is copied only when the next
            // cluster starts after the previous one's end.
            if (pair.StartIndex() > last)
            {
                CopyGlyphs(run, last, pair.StartIndex(), result);
            }

            // begin is taken before copying so the text range covers exactly the cluster's glyphs,
            // whose count may differ from the original span after ligatures.
            int begin = result.GetGlyphs().Count;
            CopyGlyphs(pair, 0, pair.GetGlyphs().Count, result);
            result.SetTextRange(begin, result.GetGlyphs().Count, pair.GetText());
            last = pair.EndIndex();
        }

        CopyGlyphs(run, last, run.GetLength(), result);
        CopyGlyphs(run, run.GetLength(), run.GetGlyphs().Count, result);

        // The new length counts every copied glyph, including those copied from past the old
        // GetLength.
        result.SetLength(result.GetGlyphs().Count);
        run.CopyFrom(result);

        return true;
    }

    /// <summary>
    /// Appends glyphs from the half-open range [from, to) and a null text entry for each, keeping
    /// the target's glyph and text lists the same length; SetTextRange later fills text for the
    /// cluster ranges.
    /// </summary>
    private void CopyGlyphs(GlyphRun source, int from, int to, GlyphRun target)
    {
        for (int k = from; k < to; k++)
        {
            target.GetGlyphs().Add(source.GetGlyphs()[k]);
            target.GetTexts().Add(null);
        }
    }

    /// <summary>
    /// Looks up each feature's rule list by its tag and applies it to the cluster in array order; a
    /// feature with no rules gets null and is skipped.
    /// </summary>
    private void ApplyReplacers(FeatureSpec[] supports, GlyphRunList pair, IDictionary<string, IList<ContextRule>> allreplacers)
    {
        for (int i = 0; i < supports.Length; i++)
        {
            IList<ContextRule> replacers = GetReplacers(allreplacers, supports[i].Name());
            ApplyReplacers(replacers, supports[i], pair);
        }
    }

    /// <summary>
    /// Builds the tag-to-rules map, first from each entry the glyph table column refers to, then
    /// from the record factory's column of the same font name. An entry with a tag already present
    /// replaces the earlier list rather than adding to it, so record factory rules override glyph
    /// table ones.
    /// </summary>
    private IDictionary<string, IList<ContextRule>> GetReplacers(PdfFontEmbedder embedder, GlyphTable table, string fname, Column column)
    {
        IDictionary<string, IList<ContextRule>> dict = new Dictionary<string, IList<ContextRule>>();
        foreach (int code in column.GetValues())
        {
            FontPayload sub = table.GetEncodingTable().GetEntries()[code];
            IList<ContextRule> replacers = table.CollectEntries(new FontPayload[] { sub });

            if (dict.ContainsKey(sub.FontName()))
            {
                dict[sub.FontName()] = replacers;
            }
            else
            {
                dict.Add(sub.FontName(), replacers);
            }
        }
        // The record factory is optional; without it, or without a column for fname, only the
        // glyph table rules are returned.
        RecordFactory fontInfoEntry = embedder.GetFontReader().GetRecordFactory();
        if (fontInfoEntry != null)
        {
            Column cmapAlter = fontInfoEntry.FindByName(fname);
            if (cmapAlter != null)
            {
                foreach (int code in cmapAlter.GetValues())
                {
                    FontPayload sub = fontInfoEntry.GetEncodingTable().GetEntries()[code];
                    IList<ContextRule> replacers = fontInfoEntry.CollectEntries(new FontPayload[] { sub });

                    if (dict.ContainsKey(sub.FontName()))
                    {
                        dict[sub.FontName()] = replacers;
                    }
                    else
                    {
                        dict.Add(sub.FontName(), replacers);
                    }
                }
            }
        }

        return dict;
    }

    private void Normalize(PdfFontEmbedder embedder, GlyphRun run)
    {
        // Walks glyphs from the offset to GetLength; the bound is read again on each step.
        for (int i = run.GetOffset(); i < run.GetLength(); i++)
        {
            string text = null;
            Glyph chr = run.GetGlyphs()[i];

            // A glyph's text comes from its code point when set, otherwise from its character
            // array; a glyph with neither is left as it is.
            if (chr.GetCodePoint() > -1)
            {
                text = Char.ConvertFromUtf32(chr.GetCodePoint());
            }
            else if (chr.GetChars() != null)
            {
                text = new string(chr.GetChars());
            }

            if (text != null)
            {
                // Canonical decomposition (FormD) splits precomposed characters into a base and
                // combining marks; text that is already decomposed compares equal and is left
                // alone.
                string normalized = text.Normalize(NormalizationForm.FormD);
                if (!text.Equals(normalized))
                {
                    run.SetIndex(i);

                    int j = 0;
                    List<int> unicodes = new List<int>();
                    // Splits the decomposed string into code points, taking a surrogate pair as
                    // one value. For example, a base letter plus one combining mark gives two
                    // values, while a supplementary-plane character gives one value from two
                    // chars.
                    while (j < normalized.Length)
                    {
                        if (Char.IsSurrogatePair(normalized, j))
                        {
                            unicodes.Add(Char.ConvertToUtf32(normalized, j));
                            j += 2;
                        }
                        else
                        {
                            unicodes.Add(normalized[j]);
                            j += 1;
                        }
                    }

                    int[] uniArray = unicodes.ToArray();
                    int[] idxs = new int[uniArray.Length];
                    for (int f = 0; f < uniArray.Length; f++)
                    {
                        // Each decomposed code point is mapped to a glyph id through the font
                        // reader, and the position set by SetIndex is then replaced by that id
                        // sequence.
                        GlyphCell gEOT = embedder.GetFontReader().GetGlyphCell(uniArray[f], false);
                        idxs[f] = gEOT.GlyphId;
                    }

                    run.ReplaceWithSequence(embedder.GetFontReader().GetGlyphTable(), idxs);
                }
            }
        }
    }

    // returns true if at least one rule has been applied
    private bool ApplyReplacers(IList<ContextRule> replacers, GlyphRun run)
    {
        // Every non-null rule is tried in list order, even after one applies, each on the run as
        // the previous rule left it; null entries are skipped.
        bool applied = false;

        if (replacers != null)
        {
            foreach (ContextRule replacer in replacers)
            {
                if (replacer == null)
                {
                    continue;
                }
                if (replacer.Apply(run))
                {
                    applied = true;
                }
            }
        }
        return applied;
    }

    // returns true if at least one rule has been applied
    private bool ApplyReplacers(IList<ContextRule> replacers, FeatureSpec feature, GlyphRunList pair)
    {
        // An enabled feature applies each rule to the whole cluster. A disabled feature applies it
        // only to maximal stretches of glyphs whose Extra() bits include the feature's mask.
        bool result = false;
        if (replacers != null)
        {
            foreach (ContextRule rep in replacers)
            {
                if (rep == null)
                {
                    continue;
                }
                if (feature.Enabled())
                {
                    if (!rep.Apply(pair))
                        continue;
                    result = true;
                    continue;
                }

                // only remember the position of the first character here. If the rule applies at this 
                // position, we will move to the next character and try out again
                int stop = pair.GetLength();
                int iAt;
                // iAt2 keeps the cluster's original offset so the bounds can be restored after
                // each narrowed application.
                int iAt2 = iAt = pair.GetOffset();
                while (iAt < stop)
                {
                    while (iAt < stop && (pair[iAt].Extra() & feature.Count()) == 0)
                    {
                        iAt++;
                    }

                    if (iAt < stop)
                    {
                        // find next character not matching the requested feature
                        int iNext = iAt + 1;
                        while (iNext < stop && (pair[iNext].Extra() & feature.Count()) != 0)
                        {
                            iNext++;
                        }

                        // Narrows the cluster to [iAt, iNext) so the rule sees only the marked
                        // stretch.
                        pair.SetOffset(iAt);
                        pair.SetLength(iNext);

                        if (rep.Apply(pair))
                        {
                            result = true;
                        }
                        // A rule may change the glyph count, so stop shifts by the change in end
                        // index and scanning resumes at the new end. Example: for stretch [1, 3),
                        // a ligature that merges two glyphs makes the end 2, so stop drops by 1
                        // and iAt becomes 2.
                        stop += pair.GetLength() - iNext;
                        iAt = pair.GetLength();

                        // Restores the full cluster bounds before the next stretch or rule.
                        pair.SetOffset(iAt2);
                        pair.SetLength(stop);
                    }
                }
            }
        }
        return result;
    }

    private GlyphRunList SelectBestRange(GlyphRunList pair, FeatureSpec[] supports, IDictionary<string, IList<ContextRule>> allreplacers)
    {
        // Searches breadth-first: each presentation feature that applies to a state produces a new
        // state with one more applied step, queued behind the others.
        IndexRange best = null;
        List<IndexRange> pending = new List<IndexRange>();
        List<IndexRange> visited = new List<IndexRange>();
        pending.Add(new IndexRange(pair, 0));

        while (pending.Count > 0)
        {
            IndexRange current = pending[0];
            pending.RemoveAt(0);
            GlyphRunList owner = current.GetOwner();
            bool applied = false;

            for (int i = 0; i < supports.Length; i++)
            {
                FeatureSpec support = supports[i];
                // Each feature is tried on a sub-range created from the current state's offset and
                // length.
                object subRange = owner.CreateSubRange(owner.GetOffset(), owner.GetLength());
                GlyphRunList candidate = (GlyphRunList)subRange;
                IList<ContextRule> replacers = null;
                allreplacers.TryGetValue(support.Name(), out replacers);

                if (ApplyReplacers(replacers, support, candidate))
                {
                    applied = true;
                    IndexRange next = new IndexRange(candidate, current.GetCount() + 1);
                    // Repeats are filtered through IndexRange equality against both visited and
                    // pending states.
                    if (!visited.Contains(next))
                    {
                        visited.Add(next);
                        if (!pending.Contains(next))
                        {
                            pending.Add(next);
                        }
                    }
                }
            }

            // Only states where no feature applied compete. The one with the most applied steps
            // wins, and on a tie the one with the smaller ComputeSpan wins. Example: end states
            // with counts 2 and 3 pick 3; two with count 3 and spans 5 and 4 pick the one with
            // span 4.
            if (!applied)
            {
                if (best == null || best.GetCount() < current.GetCount()
                    || best.GetCount() == current.GetCount() && best.ComputeSpan() > current.ComputeSpan())
                {
                    best = current;
                }
            }
        }

        // If no state qualified, the cluster passed in is returned unchanged.
        if (best != null)
        {
            return best.GetOwner();
        }
        return pair;
    }

    /// <summary>
    /// Per-script constants passed to the substituter. The nine Indic scripts share tBase 2 and
    /// differ in tScript, tLim and the tType/tLang flags, while Khmer has its own set. Any other
    /// script throws, and only ApplyComplexScript calls this.
    /// </summary>
    private ScriptMetrics GetScriptMetrics(ScriptKind charset)
    {
        ScriptMetrics set;
        set = default(ScriptMetrics);
        switch (charset)
        {
            case ScriptKind.Devanagari:
                set.tCheck = true;
                set.tScript = 2381;
                set.tBase = 2;
                set.tLim = 10;
                set.tType = 0;
                set.tLang = 0;
                set.tTag = 2;
                break;
            case ScriptKind.Bengali:
                set.tCheck = true;
                set.tScript = 2509;
                set.tBase = 2;
                set.tLim = 9;
                set.tType = 0;
                set.tLang = 0;
                set.tTag = 2;
                break;
            case ScriptKind.Gurmukhi:
                set.tCheck = true;
                set.tScript = 2637;
                set.tBase = 2;
                set.tLim = 7;
                set.tType = 0;
                set.tLang = 0;
                set.tTag = 2;
                break;
            case ScriptKind.Gujarati:
                set.tCheck = true;
                set.tScript = 2765;
                set.tBase = 2;
                set.tLim = 10;
                set.tType = 0;
                set.tLang = 0;
                set.tTag = 2;
                break;
            case ScriptKind.Oriya:
                set.tCheck = true;
                set.tScript = 2893;
                set.tBase = 2;
                set.tLim = 5;
                set.tType = 0;
                set.tLang = 0;
                set.tTag = 2;
                break;
            case ScriptKind.Tamil:
                set.tCheck = true;
                set.tScript = 3021;
                set.tBase = 2;
                set.tLim = 12;
                set.tType = 0;
                set.tLang = 0;
                set.tTag = 2;
                break;
            case ScriptKind.Telugu:
                set.tCheck = true;
                set.tScript = 3149;
                set.tBase = 2;
                set.tLim = 12;
                set.tType = 1;
                set.tLang = 1;
                set.tTag = 2;
                break;
            case ScriptKind.Kannada:
                set.tCheck = true;
                set.tScript = 3277;
                set.tBase = 2;
                set.tLim = 12;
                set.tType = 0;
                set.tLang = 1;
                set.tTag = 2;
                break;
            case ScriptKind.Malayalam:
                set.tCheck = true;
                set.tScript = 3405;
                set.tBase = 2;
                set.tLim = 5;
                set.tType = 3;
                set.tLang = 0;
                set.tTag = 2;
                break;
            case ScriptKind.Khmer:
                set.tCheck = true;
                set.tScript = 6098;
                set.tBase = 0;
                set.tLim = 1;
                set.tType = 2;
                set.tLang = 0;
                set.tTag = 2;
                break;
            default:
                throw new Exception("support complex indian scripts only");
        }
        return set;
    }
}
