/*
 * Walks a string with a single cursor. It reads or peeks at lines, space- or tab-separated words,
 * single characters, counted runs, or text up to a delimiter. Every read advances the shared
 * position and every peek puts it back. Static helpers count characters, measure leading or
 * trailing spaces and tabs, and test text for a closing html tag. Close drops the text, so any
 * later call that touches it throws NullReferenceException.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;

internal sealed class TextScanner
{
    private string _text;
    /// <summary>
    /// Cursor into _text; reads keep it between 0 and the text length, but SetPosition stores any
    /// value as given.
    /// </summary>
    private int mindex;

    public TextScanner(string text)
    {
        if (text == null) throw new ArgumentNullException("text");
        this._text = text;
    }

    public static readonly char[] WhitespaceChars = new char[] { ' ', '\t' };
    /// <summary>
    /// Matches a case-insensitive "&lt;", optional whitespace and "/html" only when the lookahead
    /// finds whitespace, "&gt;", or "boundary" later in the text after it.
    /// </summary>
    private static Regex bodyTerminatorRegex = new Regex(@"<\s*/html(?=(.*boundary|\s>|>|\s.*))", RegexOptions.IgnoreCase | RegexOptions.Compiled);

    public bool IsEnd()
    {
        // This is an equality test, so it is true only when the position is exactly the text
        // length.
        return this.mindex == this._text.Length;
    }

    public int GetLength()
    {
        return this._text.Length;
    }

    public int GetPosition()
    {
        return this.mindex;
    }

    public void SetPosition(int index)
    {
        this.mindex = index;
    }

    public static int CountChar(string text, char value)
    {
        if (text == null) throw new ArgumentNullException(StringResolver.Decode(-75627488));
        int count = 0;
        int index = 0;
        do
        {
            // Each hit restarts the search one past the match. Example: "a,b,c" with ',' finds
            // index 1, then 3, then -1, giving 2. Empty text returns 0.
            index = text.IndexOf(value, index);
            if (index == -1)
                break;
            count++;
            index++;
        }
        while (index != text.Length);
        return count;
    }

    public static int CountChars(string text, char[] values)
    {
        if (text == null) throw new ArgumentNullException(StringResolver.Decode(-75627472));
        if (values == null) throw new ArgumentNullException(StringResolver.Decode(-75627057));
        int count = 0;
        for (int i = 0, length = text.Length; i < length; i++)
        {
            if (ContainsChar(values, text[i]))
                count++;
        }
        return count;
    }

    public string ReadLine()
    {
        int i;
        for (i = this.mindex; i < this.GetLength(); i++)
        {
            char c = this._text[i];
            if (c == '\n' || c == '\r')
            {
                // The line excludes its terminator; a lone "\n", a lone "\r" or the pair "\r\n"
                // each count as one break. Example: "ab\r\ncd" yields "ab" with the position at 4,
                // then "cd", then null.
                string line = this._text.Substring(this.mindex, i - this.mindex);
                this.mindex = i + 1;
                if (c == '\r')
                {
                    if (this.mindex < this.GetLength() && this._text[this.mindex] == '\n')
                        this.mindex++;
                }
                return line;
            }
        }
        // Text left after the last break is returned as the final line; null only means nothing is
        // left, while an empty line still comes back as "".
        if (i > this.mindex)
        {
            string line = this._text.Substring(this.mindex, i - this.mindex);
            this.mindex = i;
            return line;
        }
        return null;
    }

    public string PeekLine()
    {
        int initialPosition = this.mindex;
        string line = this.ReadLine();
        // Restoring the saved position makes this a lookahead that consumes nothing.
        this.mindex = initialPosition;
        return line;
    }

    public string ReadWord()
    {
        int i;
        for (i = this.mindex; i < this.GetLength(); i++)
        {
            char c = this._text[i];
            if (c == '\n' || c == '\r')
            {
                // A line break ends the word just as in ReadLine and is consumed with it.
                string line = this._text.Substring(this.mindex, i - this.mindex);
                this.mindex = i + 1;
                if (c == '\r')
                {
                    if (this.mindex < this.GetLength() && this._text[this.mindex] == '\n')
                        this.mindex++;
                }
                return line;
            }
            if (c == ' ' || c == '\t')
            {
                // When the cursor sits on a space or tab, that single character is returned as the
                // word, so the loop always makes progress. Example: "ab cd" yields "ab", then " ",
                // then "cd", then null.
                if (i == this.mindex)
                    i++;
                string word = this._text.Substring(this.mindex, i - this.mindex);
                this.mindex = i;
                return word;
            }
        }
        if (i > this.mindex)
        {
            string word = this._text.Substring(this.mindex, i - this.mindex);
            this.mindex = i;
            return word;
        }
        return null;
    }

    public string PeekWord()
    {
        int initialPosition = this.mindex;
        string word = this.ReadWord();
        this.mindex = initialPosition;
        return word;
    }

    public char ReadChar()
    {
        // At the end '\0' is returned and the position stays put, so a real NUL in the text looks
        // the same as the end.
        char c = '\0';
        if (!this.IsEnd())
        {
            c = this._text[this.mindex];
            this.mindex++;
        }
        return c;
    }

    public string ReadChars(int count)
    {
        StringBuilder sb = new StringBuilder();
        // Stops early at the end, so the result may be shorter than count.
        for (int i = 0; !this.IsEnd() && i < count; i++)
        {
            sb.Append(this.ReadChar());
        }
        return sb.ToString();
    }

    public string ReadUntil(char value, bool inclusive)
    {
        StringBuilder sb = new StringBuilder();
        while (!this.IsEnd())
        {
            char c = this.PeekChar();
            if (c == value)
            {
                // Inclusive reads consume the delimiter and append it; otherwise the cursor is
                // left on it. Example: "key=val" with '=' and false returns "key" at position 3.
                // With no delimiter, everything to the end is returned.
                if (inclusive)
                {
                    this.ReadChar();
                    sb.Append(c);
                }
                break;
            }
            sb.Append(c);
            this.ReadChar();
        }
        return sb.ToString();
    }

    public char PeekChar()
    {
        char c = '\0';
        if (!this.IsEnd())
        {
            c = this._text[this.mindex];
        }
        return c;
    }

    public void Close()
    {
        this._text = null;
    }

    public string ReadRemaining()
    {
        string s;
        // At position 0 the whole original string is returned without building a substring; either
        // way the cursor moves to the end.
        if (this.mindex == 0)
            s = _text;
        else
            s = this._text.Substring(this.mindex, this.GetLength() - this.mindex);
        this.mindex = this.GetLength();
        return s;
    }

    internal static bool MatchesPattern(string text)
    {
        if (text == null)
            return false;
        try
        {
            return bodyTerminatorRegex.Match(text).Success;
        }
        catch
        {
            // Any failure while matching is reported as no match instead of being passed on.
            return false;
        }
    }

    internal static bool IsSpace(char c)
    {
        return c == ' ';
    }

    internal static bool IsTab(char c)
    {
        return c == '\t';
    }

    internal static int CountEdgeWhitespace(string text, bool fromStart)
    {
        if (text == null) throw new ArgumentNullException(StringResolver.Decode(-75627046));
        int count = 0;
        if (text.Length > 0)
        {
            // Scans inward from the chosen edge and stops at the first character that is neither
            // space nor tab. Example: "\t a " gives 2 from the start and 1 from the end; a string
            // of only spaces and tabs counts its full length.
            int i = fromStart ? 0 : text.Length - 1;
            while (i >= 0 && i < text.Length)
            {
                char c = text[i];
                if (!IsSpace(c) && !IsTab(c))
                    break;
                count++;
                i = fromStart ? i + 1 : i - 1;
            }
        }
        return count;
    }

    private static bool ContainsChar(char[] values, char value)
    {
        if (values == null) throw new ArgumentNullException(StringResolver.Decode(-75627055));
        bool found = false;
        // Linear search that stops at the first equal element.
        for (int i = 0; i < values.Length; i++)
        {
            if (values[i] == value)
            {
                found = true;
                break;
            }
        }
        return found;
    }
}
