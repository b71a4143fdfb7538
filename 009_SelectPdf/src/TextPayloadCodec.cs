/*
 * Walks the resource tables of a set of drawing elements and rewrites payloads found under entries
 * of one table. Any code-to-text mapping whose text holds a Unicode private-use code point is
 * given a fixed replacement text instead. Process starts from each element's margins table,
 * ProcessResources recurses into nested payloads of one kind, and ProcessEntry decodes, rewrites
 * and reloads a single payload. Rewrite treats the bytes as Latin-1 text and returns null when
 * nothing changed or parsing failed, so the payload keeps its bytes. Two identity-based visited
 * sets, shared across the whole walk, stop any object from being handled twice.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

internal static class TextPayloadCodec
{
    /// <summary>
    /// Compares by object identity and hashes with RuntimeHelpers.GetHashCode. Two distinct objects
    /// with equal content are therefore both processed, and no overridden Equals or GetHashCode can
    /// merge them.
    /// </summary>
    private sealed class ReferenceEqualityComparer<T> : IEqualityComparer<T> where T : class
    {
        public bool Equals(T x, T y)
        {
            return (object)x == (object)y;
        }

        public int GetHashCode(T obj)
        {
            return RuntimeHelpers.GetHashCode(obj);
        }
    }

    /// <summary>
    /// Null input is ignored and null elements are skipped. Both visited sets are created once
    /// here, so a payload or table shared by several elements is rewritten only once per call.
    /// </summary>
    public static void Process(IEnumerable<DrawingElement> documents)
    {
        if (documents == null)
        {
            return;
        }
        Dictionary<BufferedPayload, bool> dictionary = new Dictionary<BufferedPayload, bool>(new TextPayloadCodec.ReferenceEqualityComparer<BufferedPayload>());
        Dictionary<NamedObjectTable, bool> dictionary2 = new Dictionary<NamedObjectTable, bool>(new TextPayloadCodec.ReferenceEqualityComparer<NamedObjectTable>());
        foreach (DrawingElement document in documents)
        {
            if (document != null)
            {
                // The margins object is cast directly, so an object of another type throws
                // InvalidCastException instead of being skipped.
                NamedObjectTable resources = (NamedObjectTable)((ILayoutMetrics)document).GetMargins();
                TextPayloadCodec.ProcessResources(resources, document.asde(), dictionary, dictionary2);
            }
        }
    }

    /// <summary>
    /// Handles one resource table in two passes. Every table resolved under the first named item
    /// goes to ProcessEntry, then every payload under the second named item is checked for nested
    /// resources. Keys that are not ObjectUri values are skipped, and a missing item or one that
    /// resolves to another type ends that pass.
    /// </summary>
    private static void ProcessResources(NamedObjectTable resources, PdfWriter docV, Dictionary<BufferedPayload, bool> visitedPayloads, Dictionary<NamedObjectTable, bool> visitedTables)
    {
        if (resources == null)
        {
            return;
        }
        NamedObjectTable table = TextPayloadCodec.Resolve(resources.GetItem(StringResolver.Decode(-75596960)), docV) as NamedObjectTable;
        if (table != null)
        {
            foreach (object obj in table.GetKeys())
            {
                ObjectUri key = obj as ObjectUri;
                if (key != null)
                {
                    NamedObjectTable entry = TextPayloadCodec.Resolve(table[key], docV) as NamedObjectTable;
                    TextPayloadCodec.ProcessEntry(entry, docV, visitedTables);
                }
            }
        }
        NamedObjectTable table2 = TextPayloadCodec.Resolve(resources.GetItem(StringResolver.Decode(-75517593)), docV) as NamedObjectTable;
        if (table2 != null)
        {
            foreach (object obj2 in table2.GetKeys())
            {
                ObjectUri key2 = obj2 as ObjectUri;
                if (key2 != null)
                {
                    BufferedPayload payload = TextPayloadCodec.Resolve(table2[key2], docV) as BufferedPayload;
                    // Only payloads whose kind entry resolves to an ObjectUri with the expected
                    // path are marked and descended into. Marking before the recursive call stops
                    // a payload that refers back to itself, directly or through others, from
                    // looping.
                    if (payload != null && !visitedPayloads.ContainsKey(payload))
                    {
                        ObjectUri kind = TextPayloadCodec.Resolve(payload.GetItem(StringResolver.Decode(-75527467)), docV) as ObjectUri;
                        if (kind != null && !(kind.GetPath() != StringResolver.Decode(-75759573)))
                        {
                            visitedPayloads[payload] = true;
                            NamedObjectTable nested = TextPayloadCodec.Resolve(payload.GetItem(StringResolver.Decode(-75517609)), docV) as NamedObjectTable;
                            TextPayloadCodec.ProcessResources(nested, docV, visitedPayloads, visitedTables);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Marks the entry before any work, so reaching it again by another path skips it even if this
    /// attempt fails.
    /// </summary>
    private static void ProcessEntry(NamedObjectTable entry, PdfWriter docV, Dictionary<NamedObjectTable, bool> visitedTables)
    {
        if (entry == null || visitedTables.ContainsKey(entry))
        {
            return;
        }
        visitedTables[entry] = true;
        BufferedPayload payload = TextPayloadCodec.Resolve(entry.GetItem(StringResolver.Decode(-75528085)), docV) as BufferedPayload;
        if (payload == null)
        {
            return;
        }
        // If WriteValues throws, the payload is left untouched and the walk carries on.
        try
        {
            payload.WriteValues();
        }
        catch
        {
            return;
        }
        // LoadBytes runs only when Rewrite returned a new array; null means no change or content
        // that could not be parsed.
        byte[] array = TextPayloadCodec.Rewrite(payload.ToBytes());
        if (array != null)
        {
            payload.LoadBytes(array);
        }
    }

    /// <summary>
    /// Returns null for null input. Without a writer it uses the static PdfWriter.ResolveIndirect;
    /// otherwise the writer's WriteObject supplies the resolved object.
    /// </summary>
    private static PdfObject Resolve(PdfObject part, PdfWriter docV)
    {
        if (part == null)
        {
            return null;
        }
        if (docV == null)
        {
            return PdfWriter.ResolveIndirect(part);
        }
        return docV.WriteObject(part);
    }

    /// <summary>
    /// Every exception from parsing, such as an unclosed angle bracket or an out-of-range span,
    /// becomes null, the same value as no change, so a partly rewritten result is never returned.
    /// </summary>
    public static byte[] Rewrite(byte[] contentBytes)
    {
        if (contentBytes == null || contentBytes.Length == 0)
        {
            return null;
        }
        byte[] result;
        try
        {
            result = TextPayloadCodec.RewriteCore(contentBytes);
        }
        catch
        {
            result = null;
        }
        return result;
    }

    /// <summary>
    /// Each pass from i finds the earlier of the two block start markers, then its matching end
    /// marker. It copies everything before the block, then either copies the block unchanged or
    /// writes regenerated mappings, and resumes just past the end marker.
    /// </summary>
    private static byte[] RewriteCore(byte[] contentBytes)
    {
        string text = TextPayloadCodec.ToLatin1String(contentBytes);
        StringBuilder stringBuilder = new StringBuilder(text.Length + 64);
        bool changed = false;
        int next;
        for (int i = 0; i < text.Length; i = next)
        {
            int singleIndex = text.IndexOf(StringResolver.Decode(-75528702), i, StringComparison.Ordinal);
            int rangeIndex = text.IndexOf(StringResolver.Decode(-75528254), i, StringComparison.Ordinal);
            if (singleIndex < 0 && rangeIndex < 0)
            {
                stringBuilder.Append(text, i, text.Length - i);
                break;
            }
            int num2;
            bool flag;
            // When both markers occur, the lower index wins; the range form is chosen only when
            // the single form is absent or appears later.
            if (rangeIndex < 0 || (singleIndex >= 0 && singleIndex < rangeIndex))
            {
                num2 = singleIndex;
                flag = false;
            }
            else
            {
                num2 = rangeIndex;
                flag = true;
            }
            string value = flag ? StringResolver.Decode(-75528239) : StringResolver.Decode(-75528688);
            string text2 = flag ? StringResolver.Decode(-75528254) : StringResolver.Decode(-75528702);
            int num3 = text.IndexOf(value, num2, StringComparison.Ordinal);
            // A start marker with no end marker after it stops the scan, and the rest is copied as
            // it stands.
            if (num3 < 0)
            {
                stringBuilder.Append(text, i, text.Length - i);
                break;
            }
            // Steps back over whitespace and then decimal digits so the count written before the
            // marker belongs to the block. With "12 " before it, num4 lands on the '1'; with no
            // digits, num4 stays at the marker. The walk never goes below i, so text already
            // copied is not revisited.
            int num4 = num2;
            int num5 = num2 - 1;
            while (num5 >= i && TextPayloadCodec.IsWhitespace(text[num5]))
            {
                num5--;
            }
            int num6 = num5;
            while (num5 >= i && text[num5] >= '0' && text[num5] <= '9')
            {
                num5--;
            }
            if (num5 < num6)
            {
                num4 = num5 + 1;
            }
            // num7 is where the block body starts, num8 is where the end marker begins, and next
            // is just past that marker.
            int num7 = num2 + text2.Length;
            int num8 = num3;
            next = num3 + value.Length;
            stringBuilder.Append(text, i, num4 - i);
            List<string[]> list = flag ? TextPayloadCodec.ParseRangeMappings(text, num7, num8) : TextPayloadCodec.ParseSingleMappings(text, num7, num8);
            // A block is regenerated only if some row was flagged as replaced; otherwise its
            // bytes, count included, are copied so unaffected blocks keep their exact layout.
            bool flag2 = false;
            foreach (string[] array in list)
            {
                if (array[1] == StringResolver.Decode(-75898322) && array[2] == StringResolver.Decode(-75684756))
                {
                    flag2 = true;
                    break;
                }
            }
            if (!flag2)
            {
                stringBuilder.Append(text, num4, next - num4);
            }
            else
            {
                // Every row of the block is written, replaced ones carrying the replacement text,
                // and the new counts stand in for the count captured above.
                changed = true;
                TextPayloadCodec.AppendMappings(stringBuilder, list);
            }
        }
        // Null tells Rewrite and ProcessEntry that no block needed changing.
        if (!changed)
        {
            return null;
        }
        return TextPayloadCodec.FromLatin1String(stringBuilder.ToString());
    }

    /// <summary>
    /// Takes the angle-bracket tokens between the markers in pairs, code then text, and drops an
    /// odd trailing token. Each row holds code, text and a flag string; text containing a
    /// private-use code point is swapped for the replacement text and flagged as replaced.
    /// </summary>
    private static List<string[]> ParseSingleMappings(string content, int start, int end)
    {
        List<string[]> list = new List<string[]>();
        List<string> list2 = TextPayloadCodec.ReadHexTokens(content, start, end);
        for (int i = 0; i + 1 < list2.Count; i += 2)
        {
            string a = list2[i];
            string text = list2[i + 1];
            bool flag = TextPayloadCodec.ContainsPrivateUse(text);
            list.Add(new string[]
            {
                a,
                flag ? StringResolver.Decode(-75898322) : text,
                flag ? StringResolver.Decode(-75684756) : StringResolver.Decode(-75684773)
            });
        }
        return list;
    }

    /// <summary>
    /// A range is a start code, an end code, then either one destination token or a bracketed list.
    /// Stray bracket tokens are skipped, and parsing stops when fewer than three tokens remain at a
    /// range start. Every output code is formatted to the width of the start token.
    /// </summary>
    private static List<string[]> ParseRangeMappings(string content, int start, int end)
    {
        List<string[]> list = new List<string[]>();
        List<string> list2 = TextPayloadCodec.ReadHexAndBracketTokens(content, start, end);
        int i = 0;
        while (i < list2.Count)
        {
            if (list2[i] == StringResolver.Decode(-75684667) || list2[i] == StringResolver.Decode(-75684651))
            {
                i++;
            }
            else
            {
                if (i + 2 >= list2.Count)
                {
                    break;
                }
                string text = list2[i];
                string str = list2[i + 1];
                int num = text.Length;
                long num2 = TextPayloadCodec.ParseHex(text);
                // Range length is end minus start plus one, so <0010> <0012> gives 3. A length
                // below 1 or above 70000 throws, which Rewrite turns into no change for the whole
                // payload.
                long num3 = TextPayloadCodec.ParseHex(str) - num2 + 1L;
                if (num3 < 1L || num3 > 70000L)
                {
                    throw new Exception(StringResolver.Decode(-75898331));
                }
                i += 2;
                // In the list form each element is paired with the next code counting up from the
                // range start. The number of elements, not the range length, sets how many rows
                // come out.
                if (i < list2.Count && list2[i] == StringResolver.Decode(-75684667))
                {
                    i++;
                    long num4 = num2;
                    while (i < list2.Count && list2[i] != StringResolver.Decode(-75684651))
                    {
                        string text2 = list2[i];
                        bool flag = TextPayloadCodec.ContainsPrivateUse(text2);
                        list.Add(new string[]
                        {
                            TextPayloadCodec.FormatHex(num4, num),
                            flag ? StringResolver.Decode(-75898322) : text2,
                            flag ? StringResolver.Decode(-75684756) : StringResolver.Decode(-75684773)
                        });
                        num4 += 1L;
                        i++;
                    }
                    if (i < list2.Count && list2[i] == StringResolver.Decode(-75684651))
                    {
                        i++;
                    }
                }
                else if (i < list2.Count)
                {
                    string text3 = list2[i];
                    i++;
                    int num5 = TextPayloadCodec.ReadFirstCodePoint(text3);
                    bool flag2 = text3.Length > 4 && TextPayloadCodec.EncodeCodePoint(num5).Length != text3.Length;
                    string prefix = flag2 ? text3.Substring(0, text3.Length - 4) : null;
                    long lastUnit = flag2 ? TextPayloadCodec.ParseHex(text3.Substring(text3.Length - 4)) : 0L;
                    for (long num6 = 0L; num6 < num3; num6++)
                    {
                        bool flag3;
                        string text4;
                        if (flag2)
                        {
                            string text5 = prefix + TextPayloadCodec.FormatHex(lastUnit + num6, 4);
                            flag3 = TextPayloadCodec.ContainsPrivateUse(text5);
                            text4 = (flag3 ? StringResolver.Decode(-75898322) : text5);
                        }
                        else
                        {
                            int num7 = num5 + (int)num6;
                            flag3 = TextPayloadCodec.IsPrivateUse(num7);
                            text4 = (flag3 ? StringResolver.Decode(-75898322) : TextPayloadCodec.EncodeCodePoint(num7));
                        }
                        list.Add(new string[]
                        {
                            TextPayloadCodec.FormatHex(num2 + num6, num),
                            text4,
                            flag3 ? StringResolver.Decode(-75684756) : StringResolver.Decode(-75684773)
                        });
                    }
                }
            }
        }
        return list;
    }

    /// <summary>
    /// Writes the rows in groups of at most 100, each prefixed by its size, so 250 rows give groups
    /// of 100, 100 and 50. Each row is written as an angle-bracketed code followed by its text with
    /// fixed separators, so a range block comes out as separate code/text pairs.
    /// </summary>
    private static void AppendMappings(StringBuilder sb, List<string[]> items)
    {
        int count = items.Count;
        int i = 0;
        while (i < count)
        {
            int num = Math.Min(100, count - i);
            sb.Append(num).Append(StringResolver.Decode(-75897905));
            for (int j = 0; j < num; j++)
            {
                string[] array = items[i + j];
                sb.Append('<').Append(array[0]).Append(StringResolver.Decode(-75897901)).Append(array[1]).Append(StringResolver.Decode(-75600639));
            }
            sb.Append(StringResolver.Decode(-75897879));
            i += num;
        }
    }

    /// <summary>
    /// Collects the trimmed contents of each &lt;...&gt; between start and end and ignores all
    /// other text. A '&gt;' that is missing or lies past end throws, which Rewrite reports as no
    /// change.
    /// </summary>
    private static List<string> ReadHexTokens(string content, int start, int end)
    {
        List<string> list = new List<string>();
        int num = start;
        while (num < end)
        {
            if (content[num] == '<')
            {
                int num2 = content.IndexOf('>', num + 1);
                if (0 <= num2 && num2 <= end)
                {
                    list.Add(content.Substring(num + 1, num2 - num - 1).Trim());
                    num = num2 + 1;
                }
                else
                {
                    throw new Exception(StringResolver.Decode(-75897858));
                }
            }
            else
            {
                num++;
            }
        }
        return list;
    }

    /// <summary>
    /// Like ReadHexTokens, but a '[' or ']' outside angle brackets is also emitted as a marker
    /// token, so ParseRangeMappings can see where a list starts and stops.
    /// </summary>
    private static List<string> ReadHexAndBracketTokens(string content, int start, int end)
    {
        List<string> list = new List<string>();
        int num = start;
        while (num < end)
        {
            char c = content[num];
            if (c == '<')
            {
                int num2 = content.IndexOf('>', num + 1);
                if (0 <= num2 && num2 <= end)
                {
                    list.Add(content.Substring(num + 1, num2 - num - 1).Trim());
                    num = num2 + 1;
                    continue;
                }
                throw new Exception(StringResolver.Decode(-75897858));
            }
            else if (c == '[')
            {
                list.Add(StringResolver.Decode(-75684667));
            }
            else if (c == ']')
            {
                list.Add(StringResolver.Decode(-75684651));
            }
            num++;
        }
        return list;
    }

    /// <summary>
    /// Reads the text four hex digits at a time as UTF-16 units. A high surrogate (55296–56319)
    /// followed by a low one (56320–57343) forms one code point, and both units are consumed. For
    /// example, "DB80DC00" gives 65536 + (896 &lt;&lt; 10) + 0 = 983040, which is private use. A
    /// trailing group shorter than four digits is not examined.
    /// </summary>
    private static bool ContainsPrivateUse(string code)
    {
        for (int i = 0; i + 4 <= code.Length; i += 4)
        {
            int num = (int)TextPayloadCodec.ParseHex(code.Substring(i, 4));
            int num2 = num;
            if (num >= 55296 && num <= 56319 && i + 8 <= code.Length)
            {
                int num3 = (int)TextPayloadCodec.ParseHex(code.Substring(i + 4, 4));
                if (num3 >= 56320 && num3 <= 57343)
                {
                    num2 = 65536 + (num - 55296 << 10) + (num3 - 56320);
                    i += 4;
                }
            }
            if (TextPayloadCodec.IsPrivateUse(num2))
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Uses the same surrogate pairing rule on the first unit only. Input shorter than four digits
    /// gives 0, and an unpaired high surrogate is returned as it is.
    /// </summary>
    private static int ReadFirstCodePoint(string decoded)
    {
        if (decoded.Length < 4)
        {
            return 0;
        }
        int num = (int)TextPayloadCodec.ParseHex(decoded.Substring(0, 4));
        if (num >= 55296 && num <= 56319 && decoded.Length >= 8)
        {
            int num2 = (int)TextPayloadCodec.ParseHex(decoded.Substring(4, 4));
            if (num2 >= 56320 && num2 <= 57343)
            {
                return 65536 + (num - 55296 << 10) + (num2 - 56320);
            }
        }
        return num;
    }

    /// <summary>
    /// The three Unicode private-use areas: 57344–63743 (U+E000–U+F8FF), 983040–1048573
    /// (U+F0000–U+FFFFD) and 1048576–1114109 (U+100000–U+10FFFD).
    /// </summary>
    private static bool IsPrivateUse(int code)
    {
        return (code >= 57344 && code <= 63743)
            || (code >= 983040 && code <= 1048573)
            || (code >= 1048576 && code <= 1114109);
    }

    /// <summary>
    /// Values up to 65535 become one four-digit unit, and higher ones a surrogate pair. For 128512
    /// the offset is 62976, giving units 55296 + 61 = 55357 and 56320 + 512 = 56832, each formatted
    /// to width 4.
    /// </summary>
    private static string EncodeCodePoint(int code)
    {
        string result;
        if (code <= 65535)
        {
            result = TextPayloadCodec.FormatHex((long)code, 4);
        }
        else
        {
            int num = code - 65536;
            int num2 = 55296 + (num >> 10);
            int num3 = 56320 + (num & 1023);
            result = (TextPayloadCodec.FormatHex((long)num2, 4) + TextPayloadCodec.FormatHex((long)num3, 4));
        }
        return result;
    }

    /// <summary>
    /// Accepts either letter case and skips every other character. More than 16 digits shift the
    /// earliest ones out of the long.
    /// </summary>
    private static long ParseHex(string hex)
    {
        long num = 0L;
        for (int i = 0; i < hex.Length; i++)
        {
            char c = hex[i];
            int num2;
            if (c >= '0' && c <= '9')
            {
                num2 = (int)(c - '0');
            }
            else
            {
                if (c >= 'A' && c <= 'F')
                {
                    num2 = (int)(c - 'A') + 10;
                }
                else
                {
                    if (c < 'a' || c > 'f')
                    {
                        continue;
                    }
                    num2 = (int)(c - 'a') + 10;
                }
            }
            num = ((num << 4) | (long)((ulong)num2));
        }
        return num;
    }

    /// <summary>
    /// Builds a numeric format string from a fixed prefix followed by the width and applies it to
    /// value.
    /// </summary>
    private static string FormatHex(long value, int hexWidth)
    {
        return value.ToString(StringResolver.Decode(-75685407) + hexWidth.ToString());
    }

    /// <summary>
    /// Used only by the count walk-back in RewriteCore.
    /// </summary>
    private static bool IsWhitespace(char c)
    {
        return c == ' ' || c == '\t' || c == '\r' || c == '\n' || c == '\f' || c == '\0';
    }

    /// <summary>
    /// Maps each byte to the char of the same value (0–255), so FromLatin1String can restore
    /// unchanged regions byte for byte.
    /// </summary>
    private static string ToLatin1String(byte[] data)
    {
        char[] array = new char[data.Length];
        for (int i = 0; i < data.Length; i++)
        {
            array[i] = (char)data[i];
        }
        return new string(array);
    }

    /// <summary>
    /// Keeps the low 8 bits of each char, the inverse of ToLatin1String for chars up to 255.
    /// </summary>
    private static byte[] FromLatin1String(string s)
    {
        byte[] array = new byte[s.Length];
        for (int i = 0; i < s.Length; i++)
        {
            array[i] = (byte)s[i];
        }
        return array;
    }
}
