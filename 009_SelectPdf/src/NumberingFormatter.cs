/*
 * Formats a page number for a page label in the style given by a FontData value: decimal, Roman
 * numerals or spreadsheet-style letters, lowercased for the lower variants. Roman numerals come
 * from greedy subtraction in MultRoman. Letters come from Dump, which splits the number into
 * base-26 digits from 1 to 26, and from AppendChar, which maps each digit to A to Z.
 */
using System;
using System.Text;

internal sealed class NumberingFormatter
{
    public static string FormatNumber(int pageIndex, FontData numStyle)
    {
        FontData pageLabelNumberingStyle = numStyle;
        switch (pageLabelNumberingStyle)
        {
            case FontData.None:
                return string.Empty;
            case FontData.Numeric:
                return pageIndex.ToString();
            case FontData.LowerLatin:
                return NumberingFormatter.FromNumber(pageIndex).ToLower();
            case FontData.LowerRoman:
                return NumberingFormatter.FromNumberRoman(pageIndex).ToLower();
            case FontData.UpperLatin:
                return NumberingFormatter.FromNumber(pageIndex);
            case FontData.UpperRoman:
                return NumberingFormatter.FromNumberRoman(pageIndex);
        }
        // Any style value not listed also yields an empty label.
        return string.Empty;
    }

    /// <summary>
    /// Each value is subtracted as often as it fits, largest first, e.g. 1994 gives M, CM, XC, IV =
    /// "MCMXCIV"; zero or negative input yields an empty string.
    /// </summary>
    private static string FromNumberRoman(int number)
    {
        StringBuilder stringBuilder = new StringBuilder();
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 1000, "M"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 900, "CM"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 500, "D"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 400, "CD"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 100, "C"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 90, "XC"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 50, "L"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 40, "XL"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 10, "X"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 9, "IX"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 5, "V"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 4, "IV"));
        stringBuilder.Append(NumberingFormatter.MultRoman(ref number, 1, "I"));
        return stringBuilder.ToString();
    }

    private static string FromNumber(int number)
    {
        // Dump pushes the least significant digit first, so popping the stack emits the letters
        // from the most significant end.
        System.Collections.Generic.Stack<int> stack = NumberingFormatter.Dump((float)number);
        StringBuilder stringBuilder = new StringBuilder();
        while (stack.Count > 0)
        {
            int num = stack.Pop();
            NumberingFormatter.AppendChar(stringBuilder, num);
        }
        return stringBuilder.ToString();
    }

    private static string MultRoman(ref int number, int value, string symbol)
    {
        StringBuilder stringBuilder = new StringBuilder();
        while (number >= value)
        {
            number -= value;
            stringBuilder.Append(symbol);
        }
        return stringBuilder.ToString();
    }

    private static System.Collections.Generic.Stack<int> Dump(float number)
    {
        // Letter labels have no form for zero, so page 0 or a negative number throws here.
        if (number <= 0f)
        {
            throw new ArgumentOutOfRangeException("number", "Argument 'number' must be greater than zero.");
        }
        System.Collections.Generic.Stack<int> stack = new System.Collections.Generic.Stack<int>();
        // The loop runs only above 26, so 1 to 26 stay a single digit and 26 becomes "Z" rather
        // than two letters.
        while ((int)number > 26)
        {
            float num = number % 26f;
            // A remainder of 0 stands for digit 26 and borrows one from the higher place: 52 gives
            // 52 % 26 = 0, push 26, number = 1, then push 1, read back as "AZ"; 28 pushes 2 then
            // 1, giving "AB".
            if (num == 0f)
            {
                number = number / 26f - 1f;
                num = 26f;
            }
            else
            {
                number = (float)Math.Floor(number / 26f);
            }
            stack.Push((int)num);
        }
        if (number > 0f)
        {
            stack.Push((int)number);
        }
        return stack;
    }

    private static void AppendChar(StringBuilder sb, int value)
    {
        if (sb == null)
        {
            throw new ArgumentNullException("sb");
        }
        if (value <= 0 || value > 26)
        {
            throw new ArgumentOutOfRangeException("value", "Argument 'value' must be between 1 and 26.");
        }
        // 64 + value maps 1 to 'A' and 26 to 'Z'.
        char value2 = (char)(64 + value);
        sb.Append(value2);
    }
}
