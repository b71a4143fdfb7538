using System;
using System.Linq;
using System.Text;

internal sealed class Type1Lexer
{
    /// <summary>
    /// NextToken sets this for every recognised token, including Eof; a None result leaves the
    /// earlier value in place.
    /// </summary>
    private TokenType lastToken;

    /// <summary>
    /// Starts as '\0', which SkipWhitespace treats as blank, so the first two Advance calls fill
    /// current and next from the data.
    /// </summary>
    private char current;

    /// <summary>
    /// While true, ReadHexOrDictionary treats '&gt;' as an ordinary character; AppendAndAdvance
    /// turns it on and off.
    /// </summary>
    private bool ignoreBrackets;

    /// <summary>
    /// Set from outside before a bracketed read; it enables the marker check in AppendAndAdvance
    /// and lets a 'B' end a dictionary, and ReadHexOrDictionary resets it so it covers one token.
    /// </summary>
    internal bool eexecSection;

    private char next;

    private System.Text.StringBuilder buffer = new System.Text.StringBuilder();

    private byte[] data;

    /// <summary>
    /// Index of the next byte to load into next.
    /// </summary>
    private int position;

    /// <summary>
    /// Once AppendAndAdvance has ended an ignore span, this stops a new one from starting until
    /// ReadHexOrDictionary clears it.
    /// </summary>
    private bool ignoreDone;

    public Type1Lexer(byte[] data)
    {
        this.data = data;
    }

    internal TokenType LastToken()
    {
        return lastToken;
    }

    /// <summary>
    /// Returns the live buffer, not a copy; the next NextToken call clears it, so text needed later
    /// must be copied first.
    /// </summary>
    internal System.Text.StringBuilder TokenText()
    {
        return buffer;
    }

    public TokenType NextToken()
    {
        TokenType token;
        // Clearing here also covers ReadNumber, which appends without clearing.
        ClearBuffer();
        char ch = SkipWhitespace();
        switch (ch)
        {
            case '%':
                {
                    lastToken = token = ReadComment();
                    return token;
                }

            case '/':
                {
                    lastToken = token = ReadName();
                    return token;
                }

            case '+':
            case '-':
                {
                    lastToken = token = ReadNumber();
                    return token;
                }

            case '(':
            case '[':
                {
                    lastToken = token = ReadString();
                    return token;
                }

            case '.':
                {
                    lastToken = token = ReadNumber();
                    return token;
                }

            case '"':
            case '\'':
                {
                    lastToken = token = ReadOperator();
                    return token;
                }

            case '<':
                {
                    lastToken = token = ReadHexOrDictionary();
                    return token;
                }

            default:
                {
                    if (char.IsDigit(ch))
                    {
                        lastToken = token = ReadNumber();
                        return token;
                    }

                    if (char.IsLetter(ch))
                    {
                        lastToken = token = ReadOperator();
                        return token;
                    }

                    if (ch == '\uFFFF')
                    {
                        lastToken = token = TokenType.Eof;
                        return token;
                    }

                    // Any other character, such as ')' or '{', stays unconsumed and lastToken
                    // keeps its value, so another call returns None again at the same spot.
                    return TokenType.None;
                }
        }
    }

    private void ClearBuffer()
    {
        buffer.Length = 0;
    }

    private char SkipWhitespace()
    {
        while (current != '\uFFFF')
        {
            switch (current)
            {
                case '\0':
                case '\b':
                case '\t':
                case '\n':
                case '\f':
                case '\r':
                case ' ':
                    Advance();
                    break;

                default:
                    return current;
            }
        }

        return current;
    }

    /// <summary>
    /// Moves only the read index back; current and next keep their values, so the next advance
    /// reloads next from the earlier position.
    /// </summary>
    internal void Rewind(int count)
    {
        position -= count;
    }

    /// <summary>
    /// Shifts next into current and loads the following byte; e.g. bytes 'a', '\r', '\n', 'b' come
    /// out as 'a', '\n', 'b', and a lone CR is also reported as '\n'.
    /// </summary>
    internal char Advance()
    {
        if (data.Length <= position)
        {
            if (next == 'Q')
            {
                current = next;
                next = '\uFFFF';
                return current;
            }

            current = '\uFFFF';
            next = '\uFFFF';
        }
        else
        {
            current = next;
            next = (char)data[position++];
            if (current == '\r')
            {
                if (next == '\n')
                {
                    current = next;
                    if (data.Length <= position)
                    {
                        next = '\uFFFF';
                    }
                    else
                    {
                        next = (char)data[position++];
                    }
                }
                else
                {
                    current = '\n';
                }
            }
        }

        return current;
    }

    /// <summary>
    /// For CRLF this returns '\r' and leaves '\n' in next, so the pair comes out as '\r' then '\n';
    /// a lone CR still becomes '\n', and there is no pending-'Q' case.
    /// </summary>
    internal char AdvanceRaw()
    {
        if (data.Length <= position)
        {
            current = '\uFFFF';
            next = '\uFFFF';
        }
        else
        {
            current = next;
            next = (char)data[position++];
            if (current == '\r')
            {
                if (next == '\n')
                {
                    current = '\r';
                }
                else
                {
                    current = '\n';
                }
            }
        }

        return current;
    }

    /// <summary>
    /// Folds CRLF into one '\n' as Advance does, but returns a lone CR unchanged and has no
    /// pending-'Q' case.
    /// </summary>
    internal char AdvanceKeepCrlf()
    {
        if (data.Length <= position)
        {
            current = '\uFFFF';
            next = '\uFFFF';
        }
        else
        {
            current = next;
            next = (char)data[position++];
            if (current == '\r')
            {
                if (next == '\n')
                {
                    current = next;
                    if (data.Length <= position)
                    {
                        next = '\uFFFF';
                    }
                    else
                    {
                        next = (char)data[position++];
                    }
                }
            }
        }

        return current;
    }

    /// <summary>
    /// The argument is not used; the lookahead is returned without advancing.
    /// </summary>
    internal char PeekNext(bool peek)
    {
        return next;
    }

    /// <summary>
    /// Appends from '%' up to, but not including, the line end; that '\n' stays current and is
    /// skipped as blank by the next call.
    /// </summary>
    private TokenType ReadComment()
    {
        ClearBuffer();
        char ch;
        do
        {
            ch = AppendAndAdvance();
        }
        while (ch != '\n' && ch != '\uFFFF');

        return TokenType.Comment;
    }

    /// <summary>
    /// Keeps the leading '/' and stops before whitespace, the end marker or a delimiter, which
    /// stays current; "/A/B" yields "/A" and the next call starts at the second '/'.
    /// </summary>
    private TokenType ReadName()
    {
        ClearBuffer();
        char ch;
        do
        {
            ch = AppendAndAdvance();
            if (IsWhitespace(ch) || ch == '\uFFFF') break;
        }
        while (!IsDelimiter(ch));
        return TokenType.Name;
    }

    /// <summary>
    /// Takes an optional sign and any run of digits and dots, reporting Integer even for reals;
    /// "-1.5 " gives "-1.5", and a lone '-' gives "-".
    /// </summary>
    private TokenType ReadNumber()
    {
        char ch = current;
        if (ch == '+' || ch == '-')
        {
            buffer.Append(current);
            ch = Advance();
        }

        while (true)
        {
            if (char.IsDigit(ch))
            {
                buffer.Append(current);
            }
            else
            {
                if (ch != '.') break;
                buffer.Append(current);
            }

            ch = Advance();
        }

        return TokenType.Integer;
    }

    /// <summary>
    /// Both branches store the same character; opening only decides between one parenthesised
    /// string and a bracketed array.
    /// </summary>
    private TokenType ReadString()
    {
        ClearBuffer();
        char opening;
        if (current == '(')
        {
            opening = current;
        }
        else
        {
            opening = current;
        }

        string text;
        char ch = AppendAndAdvance();
        while (true)
        {
            if (opening == '(')
            {
                text = ReadParenthesized(ch);
                buffer.Append(text);
                ch = Advance();
                break;
            }

            // A nested string goes through ReadParenthesized, so a ']' inside parentheses does not
            // end the array; "[(a])]" stays one token.
            if (ch == '(')
            {
                ch = AppendAndAdvance();
                text = ReadParenthesized(ch);
                buffer.Append(text);
                ch = Advance();
            }
            else
            {
                if (ch == ']' || ch == '\uFFFF')
                {
                    ch = AppendAndAdvance();
                    break;
                }

                ch = AppendAndAdvance();
            }
        }

        return TokenType.String;
    }

    /// <summary>
    /// Returns the text after an already consumed '(' up to and including its matching ')',
    /// counting nesting in depth; for "a(b)c)" it returns all six characters. That ')' is left as
    /// current for the caller to step past, and end of input returns the text so far.
    /// </summary>
    private string ReadParenthesized(char ch)
    {
        int depth = 0;
        string text = string.Empty;
        while (true)
        {
            if (ch == '\uFFFF')
            {
                return text;
            }

            // A backslash and the character after it are copied together, so an escaped
            // parenthesis neither opens nor closes a level.
            if (ch == '\\')
            {
                text += ch.ToString();
                ch = Advance();
                text += ch.ToString();
                ch = Advance();
            }
            else if (ch == '(')
            {
                depth++;
                text += ch.ToString();
                ch = Advance();
            }
            else if (ch == ')' && depth != 0)
            {
                text += ch.ToString();
                ch = Advance();
                depth--;
            }
            else
            {
                if (ch == ')' && depth == 0)
                {
                    text += ch.ToString();
                    return text;
                }
                else
                {
                    text += ch.ToString();
                    ch = Advance();
                }
            }
        }
    }

    /// <summary>
    /// "&lt;48AB&gt;" ends at its first '&gt;' with depth 0; in "&lt;&lt; /A 1 &gt;&gt;" the second
    /// '&lt;' raises depth to 1 and the token ends after both '&gt;'. Each further '&lt;' adds one
    /// level.
    /// </summary>
    private TokenType ReadHexOrDictionary()
    {
        int depth;
        char ch;
        char open = '<';
        char close = '>';
        char space = ' ';
        depth = 0;
        ch = AppendAndAdvance();
        while (true)
        {
            if (ch == '\uFFFF')
            {
                break;
            }

            if (ch == open)
            {
                depth++;
                ch = AppendAndAdvance();
            }
            else if (ch == close && !ignoreBrackets)
            {
                if (depth == 0)
                {
                    AppendAndAdvance();
                    break;
                }

                // At depth 1 a single '>' closes the pair only if another '>' follows; otherwise
                // the token ends on a following space, or on 'B' while eexecSection is set, and
                // that character is not appended.
                if (depth == 1)
                {
                    ch = AppendAndAdvance();
                    if (ch.Equals('>'))
                    {
                        depth--;
                    }

                    if (depth != 1) continue;
                    if (ch == space) break;
                    if (!eexecSection) continue;
                    if (ch != 'B') continue;
                    break;
                }

                // Here ch is always '>', so deeper levels drop by one per '>'.
                if (ch.Equals('>'))
                {
                    depth--;
                }

                ch = AppendAndAdvance();
            }
            else
            {
                ch = AppendAndAdvance();
            }
        }

        // Resetting here means each eexec read must set eexecSection again.
        ignoreDone = false;
        eexecSection = false;
        return TokenType.HexString;
    }

    /// <summary>
    /// Reads letters, quotes, '*', '0' and '1'; "def " gives "def", and "a2" gives only "a".
    /// </summary>
    private TokenType ReadOperator()
    {
        ClearBuffer();
        for (char ch = current; IsOperatorChar(ch); ch = AppendAndAdvance())
        {
        }

        return TokenType.Operator;
    }

    private bool IsOperatorChar(char ch)
    {
        if (char.IsLetter(ch))
        {
            return true;
        }

        switch (ch)
        {
            case '"':
            case '\'':
            case '*':
            case '0':
            case '1':
                return true;

            default:
                return false;
        }
    }

    /// <summary>
    /// Adds current to the buffer, then advances and returns the new current; ReadNumber and
    /// ReadParenthesized bypass this and so skip the marker check.
    /// </summary>
    private char AppendAndAdvance()
    {
        buffer.Append(current);
        // With eexecSection set and the decoded marker already in the text, '>' handling stays off
        // until the lookahead is a ')' not preceded by a backslash; ignoreDone then stops it from
        // switching on again.
        if (eexecSection && buffer.ToString().Contains(StringResolver.Decode(-75525328)) && !ignoreDone)
        {
            ignoreBrackets = true;
            if (next == ')')
            {
                if (current != '\\')
                {
                    ignoreBrackets = false;
                    ignoreDone = true;
                }
            }
        }

        return Advance();
    }

    /// <summary>
    /// Used by ReadName; a '\b' does not end a name.
    /// </summary>
    private bool IsWhitespace(char ch)
    {
        switch (ch)
        {
            case '\0':
            case '\t':
            case '\n':
            case '\f':
            case '\r':
            case ' ':
                return true;

            default:
                return false;
        }
    }

    private bool IsDelimiter(char ch)
    {
        switch (ch)
        {
            case '%':
            case '(':
            case ')':
            case '/':
            case '<':
            case '>':
            case '[':
            case ']':
                return true;

            default:
                return false;
        }
    }

    /// <summary>
    /// Any advance after this dereferences a null array, so Close must be the last call on the
    /// lexer.
    /// </summary>
    internal void Close()
    {
        if (data != null)
        {
            data = null;
        }
    }
}
