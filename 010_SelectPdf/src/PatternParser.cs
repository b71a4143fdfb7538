/*
 * Parses comma-separated style values, keeping guid entries as written and reducing url entries to
 * the text inside the parentheses.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

internal sealed class PatternParser
{
    private static readonly System.Text.RegularExpressions.Regex GuidPattern = StringUtil.vcz("^\\s*(?:guid)?\\s*\\(([^)]+)\\)\\s*$");
    private static readonly System.Text.RegularExpressions.Regex UrlPattern = StringUtil.vcz("^\\s*url\\s*\\(.*\\)\\s*$");
    private static readonly System.Text.RegularExpressions.Regex UrlValuePattern = StringUtil.vcz("^\\s*url\\s*\\(\\s*['\"]?([^'\"]*?)['\"\\s]*\\)\\s*$");

    public static IList<string> SplitLines(string text)
    {
        IList<string> result = default(IList<string>);
        // Null input gives null, while any other text, even empty, gives a list.
        if (text == null) {
            return null;
        }
        string[] parts = StringUtil.vcz(text, "\\s*,\\s*");
        List<string> list = new List<string>(parts.Length);
        result = list;
        // Example: "url('a.png'), guid(x), foo" yields "a.png" and "guid(x)"; parts fitting
        // neither pattern, such as "foo", are dropped.
        foreach (string part in parts) {
            if (ft.foy(GuidPattern, part).fpb()) {
                result.Add(part.Trim());
            }
            else if (ft.foy(UrlPattern, part).fpb()) {
                ft match = ft.foy(UrlValuePattern, part);
                if (match.fpc()) {
                    result.Add(match.fpa());
                }
            }
        }
        return result;
    }

    public static string ExtractFirst(string text)
    {
        // Returns null unless the whole text is a single url(...) value.
        ft match = ft.foy(UrlValuePattern, text);
        if (match.fpc()) {
            return match.fpa();
        }
        return null;
    }
}
