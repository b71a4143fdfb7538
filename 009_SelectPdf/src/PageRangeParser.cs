/*
 * Handles comma-separated page-range text against a page count. FormatPageRanges rewrites the text
 * clamped to 1..pageCount, and ParsePageList expands it to a sorted list of distinct pages. Both
 * split on commas, skip blank parts and read each part through TryParseRange, which accepts "n",
 * "a-b", "-b" (from 1) and "a-" (to pageCount). TryParsePageNumber rejects anything that is not a
 * positive invariant-culture integer.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

internal static class PageRangeParser
{
    public static string FormatPageRanges(string pageRanges, int pageCount)
    {
        // A count below 1 is treated as 1, so empty input yields "1-1".
        if (pageCount < 1)
        {
            pageCount = 1;
        }
        string str = "1-" + pageCount.ToString();
        if (string.IsNullOrEmpty(pageRanges) || pageRanges.Trim().Length == 0)
        {
            return str;
        }
        List<string> list = new List<string>();
        string[] array = pageRanges.Split(new char[]
        {
            ','
        });
        for (int i = 0; i < array.Length; i++)
        {
            string text = array[i].Trim();
            if (text.Length != 0)
            {
                int num;
                int num2;
                if (!TryParseRange(text, pageCount, out num, out num2))
                {
                    // One malformed part returns the whole input unchanged, not partly rewritten.
                    return pageRanges;
                }
                if (num < 1)
                {
                    num = 1;
                }
                if (num2 > pageCount)
                {
                    num2 = pageCount;
                }
                // Ranges that end up reversed after clamping are dropped. With 5 pages, "7-9"
                // clamps to 7-5 and disappears, while "3-9" becomes "3-5".
                if (num <= num2)
                {
                    list.Add((num == num2) ? num.ToString() : (num.ToString() + "-" + num2.ToString()));
                }
            }
        }
        // When every part was dropped, the original text comes back.
        if (list.Count == 0)
        {
            return pageRanges;
        }
        StringBuilder stringBuilder = new StringBuilder();
        for (int j = 0; j < list.Count; j++)
        {
            if (j > 0)
            {
                stringBuilder.Append(',');
            }
            stringBuilder.Append(list[j]);
        }
        return stringBuilder.ToString();
    }

    public static List<int> ParsePageList(string pageRanges, int pageCount)
    {
        List<int> list = new List<int>();
        if (string.IsNullOrEmpty(pageRanges))
        {
            return list;
        }
        string[] array = pageRanges.Split(new char[]
        {
            ','
        });
        for (int i = 0; i < array.Length; i++)
        {
            string text = array[i].Trim();
            if (text.Length != 0)
            {
                int num;
                int num2;
                if (TryParseRange(text, pageCount, out num, out num2))
                {
                    // Pages are clamped to 1..pageCount here, and malformed parts are skipped
                    // rather than failing the whole call, unlike FormatPageRanges.
                    for (int j = Math.Max(1, num); j <= Math.Min(num2, pageCount); j++)
                    {
                        // Keeps each page once across overlapping parts, e.g. "1-3,2-4" gives
                        // 1,2,3,4.
                        if (!list.Contains(j))
                        {
                            list.Add(j);
                        }
                    }
                }
            }
        }
        list.Sort();
        return list;
    }

    private static bool TryParseRange(string range, int pageCount, out int start, out int end)
    {
        start = 0;
        end = 0;
        // Only the first hyphen splits, so "1-2-3" leaves the end text "2-3", which fails to
        // parse.
        int num = range.IndexOf('-');
        if (num < 0)
        {
            if (!TryParsePageNumber(range, out start))
            {
                return false;
            }
            end = start;
            return true;
        }
        else
        {
            string startText = range.Substring(0, num).Trim();
            string endText = range.Substring(num + 1).Trim();
            if (startText.Length == 0)
            {
                start = 1;
            }
            else if (!TryParsePageNumber(startText, out start))
            {
                return false;
            }
            if (endText.Length == 0)
            {
                end = pageCount;
            }
            else if (!TryParsePageNumber(endText, out end))
            {
                return false;
            }
            return true;
        }
    }

    private static bool TryParsePageNumber(string text, out int page)
    {
        page = 0;
        int num;
        // NumberStyles.Integer permits surrounding whitespace and a sign, but zero and negative
        // numbers are rejected here.
        if (!int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out num) || num < 1)
        {
            return false;
        }
        page = num;
        return true;
    }
}
