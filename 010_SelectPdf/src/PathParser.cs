/*
 * Parses a property path under a schema namespace into PathToken steps collected in a PathBuilder,
 * validating the path as it goes. Parse first lets ParseRootNode read and check the root name,
 * expanding it through an alias entry when the provider has one, then walks the rest of the path
 * one segment at a time. A shared CharSpan carries the cursor between helpers: hso holds the path,
 * hsr and hss bound the current segment, and hsp and hsq bound the name that VerifyQualifiedName
 * checks. Bad input ends the parse with a RecordException; namespace and prefix lookups use code
 * 101 and path syntax uses 102.
 */
using System;

internal sealed class PathParser
{
    public static PathBuilder Parse(string schemaNamespace, string path)
    {
        if (schemaNamespace == null || path == null) { throw new RecordException(StringTable.qdu(-1702899697), 4); }
        PathBuilder result = new PathBuilder();
        CharSpan span = new CharSpan();
        span.hso = path;
        ParseRootNode(schemaNamespace, span, result);
        while (span.hss < path.Length)
        {
            // Each pass starts where the previous segment ended, lets SkipDelimiter move hsr past
            // a leading '/' or '*', and then resets hss to that point before scanning.
            span.hsr = span.hss;
            SkipDelimiter(path, span);
            span.hss = span.hsr;
            PathToken step;
            if (path[span.hsr] != '[')
            {
                step = ParseStructSegment(span);
            }
            else
            {
                step = ParseIndexSegment(span);
            }
            // Kind 1 tokens come from ParseStructSegment. A leading '@' rewrites the text with a
            // string-table prefix and accepts only one fixed name. A leading '?' moves hsp past
            // the mark and switches the kind to 2 before the name is checked as prefix:local.
            if (step.wmd() == 1)
            {
                if (step.wme()[0] == '@')
                {
                    step.wmd(string.Concat(StringTable.qdu(-1702903299), step.wme().Substring(1)));
                    if (!StringTable.qdu(-1702889294).Equals(step.wme())) { throw new RecordException(StringTable.qdu(-1702889406), 102); }
                }
                if (step.wme()[0] == '?')
                {
                    span.hsp++;
                    step.wmd(2);
                }
                VerifyQualifiedName(Extensions.Slice(span.hso, span.hsp, span.hsq));
            }
            else if (step.wmd() == 6)
            {
                if (step.wme()[1] == '@')
                {
                    step.wmd(string.Concat(StringTable.qdu(-1702889371), step.wme().Substring(2)));
                    if (!step.wme().StartsWith(StringTable.qdu(-1702889348))) { throw new RecordException(StringTable.qdu(-1702889406), 102); }
                }
                if (step.wme()[1] == '?')
                {
                    span.hsp++;
                    step.wmd(5);
                    VerifyQualifiedName(Extensions.Slice(span.hso, span.hsp, span.hsq));
                }
            }
            result.syk(step);
        }
        return result;
    }

    private static void SkipDelimiter(string path, CharSpan span)
    {
        // A slash must be followed by more path, and a '*' must be followed directly by '['; a
        // trailing '/' or '*' is rejected.
        if (path[span.hsr] == '/')
        {
            span.hsr++;
            if (span.hsr >= path.Length) { throw new RecordException(StringTable.qdu(-1702889470), 102); }
        }
        if (path[span.hsr] == '*')
        {
            span.hsr++;
            if (span.hsr >= path.Length || path[span.hsr] != '[') { throw new RecordException(StringTable.qdu(-1702889426), 102); }
        }
    }

    private static PathToken ParseStructSegment(CharSpan span)
    {
        // hsp and hsq mark the same span as the token, for the qualified-name check in Parse.
        // Scanning stops at the first string-table stop character or at the end of the path, and
        // an empty span is rejected.
        span.hsp = span.hsr;
        while (span.hss < span.hso.Length && StringTable.qdu(-1702887478).IndexOf(span.hso[span.hss]) < 0) { span.hss++; }
        span.hsq = span.hss;
        if (span.hss == span.hsr) { throw new RecordException(StringTable.qdu(-1702889470), 102); }
        return new PathToken(Extensions.Slice(span.hso, span.hsr, span.hss), 1);
    }

    private static PathToken ParseIndexSegment(CharSpan span)
    {
        // Steps past the '['. A leading digit makes a kind 3 index; otherwise the bracket holds
        // either a bare word ending at ']' or a name='value' selector.
        span.hss++;
        PathToken step;
        if (span.hss < span.hso.Length && '0' <= span.hso[span.hss] && span.hso[span.hss] <= '9')
        {
            while (span.hss < span.hso.Length && ('0' <= span.hso[span.hss] && span.hso[span.hss] <= '9')) { span.hss++; }
            step = new PathToken(null, 3);
        }
        else
        {
            while (span.hss < span.hso.Length && (span.hso[span.hss] != ']' && span.hso[span.hss] != '='))
            {
                span.hss++;
            }
            if (span.hss >= span.hso.Length) { throw new RecordException(StringTable.qdu(-1702887488), 102); }
            if (span.hso[span.hss] == ']')
            {
                // The text from '[' up to ']' must equal one fixed string-table entry, and the
                // result is a kind 4 token.
                if (!StringTable.qdu(-1702887425).Equals(Extensions.Slice(span.hso, span.hsr, span.hss)))
                {
                    throw new RecordException(StringTable.qdu(-1702887543), 102);
                }
                step = new PathToken(null, 4);
            }
            else
            {
                // hsp and hsq now bound the selector name, and the value must open with a single
                // or double quote.
                span.hsp = span.hsr + 1;
                span.hsq = span.hss;
                span.hss++;
                char delimiter = span.hss < span.hso.Length ? span.hso[span.hss] : '\0';
                if (delimiter != '\'')
                {
                    if (delimiter != '"')
                    {
                        throw new RecordException(StringTable.qdu(-1702887517), 102);
                    }
                }
                span.hss++;
                // A doubled quote inside the value counts as an escape and is skipped as a pair.
                // For [n='it''s'], the pair after 'it' is consumed and the scan stops at the quote
                // before ']'.
                while (span.hss < span.hso.Length)
                {
                    if (span.hso[span.hss] == delimiter)
                    {
                        if (span.hss + 1 >= span.hso.Length || span.hso[span.hss + 1] != delimiter)
                        {
                            break;
                        }
                        span.hss++;
                    }
                    span.hss++;
                }
                // Reaching the end here means the quote was never closed.
                if (span.hss >= span.hso.Length) { throw new RecordException(StringTable.qdu(-1702887611), 102); }
                span.hss++;
                step = new PathToken(null, 6);
            }
        }
        // Every bracket form must close with ']'; the whole bracket text, both brackets included,
        // is then handed to wmd.
        if (span.hss >= span.hso.Length || span.hso[span.hss] != ']')
        {
            throw new RecordException(StringTable.qdu(-1702887561), 102);
        }
        span.hss++;
        step.wmd(Extensions.Slice(span.hso, span.hsr, span.hss));
        return step;
    }

    private static void ParseRootNode(string schemaNamespace, CharSpan span, PathBuilder result)
    {
        while (span.hss < span.hso.Length && StringTable.qdu(-1702887478).IndexOf(span.hso[span.hss]) < 0)
        {
            span.hss++;
        }
        if (span.hss == span.hsr)
        {
            throw new RecordException(StringTable.qdu(-1702887659), 102);
        }
        string rootName = VerifyRoot(schemaNamespace, Extensions.Slice(span.hso, span.hsr, span.hss));
        // The alias lookup uses the prefixed name from VerifyRoot. Without an alias, the path
        // begins with the caller's namespace as an int.MinValue token, followed by the root as
        // kind 1.
        IConfigEntry alias = SharedProvider.GetDefaultProvider().sxd(rootName);
        if (alias == null)
        {
            result.syk(new PathToken(schemaNamespace, int.MinValue));
            PathToken nameStep = new PathToken(rootName, 1);
            result.syk(nameStep);
            return;
        }
        // With an alias, the alias's namespace and its re-verified root replace the caller's, and
        // both steps are flagged and given tmo(). At most one extra step follows: a kind 5
        // qualifier when lvj() holds, otherwise a kind 3 index when lvg() does.
        result.syk(new PathToken(alias.wgx(), int.MinValue));
        PathToken rootStep = new PathToken(VerifyRoot(alias.wgx(), alias.wgz()), 1);
        rootStep.wmd(true);
        rootStep.wmg(alias.wha().tmo());
        result.syk(rootStep);
        if (alias.wha().lvj())
        {
            PathToken qualifierStep = new PathToken(StringTable.qdu(-1702887628), 5);
            qualifierStep.wmd(true);
            qualifierStep.wmg(alias.wha().tmo());
            result.syk(qualifierStep);
            return;
        }
        if (alias.wha().lvg())
        {
            PathToken indexStep = new PathToken(StringTable.qdu(-1702887722), 3);
            indexStep.wmd(true);
            indexStep.wmg(alias.wha().tmo());
            result.syk(indexStep);
        }
    }

    private static void VerifyQualifiedName(string qualifiedName)
    {
        // The colon must follow at least one character, and the prefix must be an NCName
        // registered with the provider. A missing or leading colon and a malformed prefix share
        // one error; an unregistered prefix gets another.
        int colon = qualifiedName.IndexOf(':');
        if (colon > 0)
        {
            string prefix = Extensions.Slice(qualifiedName, 0, colon);
            if (XmlNameHelper.IsNcName(prefix))
            {
                if (SharedProvider.GetDefaultProvider().sxa(prefix) != null)
                {
                    return;
                }
                throw new RecordException(StringTable.qdu(-1702887700), 102);
            }
        }
        throw new RecordException(StringTable.qdu(-1702887790), 102);
    }

    private static void VerifySimpleXmlName(string name)
    {
        if (!XmlNameHelper.IsXmlName(name))
        {
            throw new RecordException(StringTable.qdu(-1702887758), 102);
        }
    }

    private static string VerifyRoot(string schemaNamespace, string rootName)
    {
        // Empty namespaces, and roots that start with '?' or '@' or contain '/' or '[', are
        // rejected before any provider lookup.
        if (schemaNamespace == null || schemaNamespace.Length == 0)
        {
            throw new RecordException(StringTable.qdu(-1702903307), 101);
        }
        if (rootName[0] == '?' || rootName[0] == '@')
        {
            throw new RecordException(StringTable.qdu(-1702887865), 102);
        }
        if (rootName.IndexOf('/') >= 0 || rootName.IndexOf('[') >= 0)
        {
            throw new RecordException(StringTable.qdu(-1702887822), 102);
        }
        string prefix = SharedProvider.GetDefaultProvider().swz(schemaNamespace);
        if (prefix == null)
        {
            throw new RecordException(StringTable.qdu(-1702902269), 101);
        }
        // An unprefixed root gets the namespace's registered prefix; a prefixed root must carry
        // exactly that prefix, colon included. With a registered 'ns:', 'Title' becomes
        // 'ns:Title', 'ns:Title' is returned unchanged, and 'xx:Title' fails.
        int colon = rootName.IndexOf(':');
        if (colon < 0)
        {
            VerifySimpleXmlName(rootName);
            return prefix + rootName;
        }
        VerifySimpleXmlName(Extensions.Slice(rootName, 0, colon));
        VerifySimpleXmlName(rootName.Substring(colon));
        prefix = Extensions.Slice(rootName, 0, colon + 1);
        string registeredPrefix = SharedProvider.GetDefaultProvider().swz(schemaNamespace);
        if (registeredPrefix == null)
        {
            throw new RecordException(StringTable.qdu(-1702887914), 101);
        }
        if (!prefix.Equals(registeredPrefix))
        {
            throw new RecordException(StringTable.qdu(-1702887992), 101);
        }
        return rootName;
    }
}
