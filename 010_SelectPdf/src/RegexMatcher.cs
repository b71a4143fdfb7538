using System;

internal sealed class RegexMatcher
{
    private static readonly System.Text.RegularExpressions.Regex Pattern;

    static RegexMatcher()
    {
        Pattern = StringUtil.vcz(StringTable.qdu(-1702907900));
    }

    public static bool IsMatch(String text)
    {
        return ft.foy(Pattern, text).fpb();
    }
}
