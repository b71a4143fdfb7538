/*
 * Turns a content stream's bytes into a list of NamedValue entries, one per operator, each
 * carrying the operand token texts that came before it. Parse drives ParseUntil, which pulls
 * tokens from a Type1Lexer; operands accumulate until an operator flushes them through
 * EmitOperator. After BI, ReadInlineImage reads characters directly until an EI that ends the
 * image, then emits an EI entry holding the collected bytes. The same result list is returned on
 * every Parse and cleared by Reset.
 */
using System;
using System.Collections.Generic;
using System.Text;

internal sealed class ContentParser
{
    private readonly Type1Lexer lexer;
    /// <summary>
    /// Belongs to the lexer and holds the text of the most recent token, so it is read right after
    /// each NextToken call.
    /// </summary>
    private readonly StringBuilder tokenText;
    private readonly ChildList2 result;
    /// <summary>
    /// True only while the EI entry is being emitted, making EmitOperator use the image bytes
    /// instead of the operand strings.
    /// </summary>
    private bool isInlineImage;
    internal bool isLenient;
    internal bool hasFilter;
    private readonly List<string> operands = new List<string>();
    private readonly List<byte> imageData = new List<byte>();

    public ContentParser(byte[] data)
    {
        this.lexer = new Type1Lexer(data);
        this.tokenText = this.lexer.TokenText();
        this.result = new ChildList2();
    }

    /// <summary>
    /// Clears the list that Parse returned earlier, so callers holding that list see it emptied.
    /// </summary>
    internal void Reset()
    {
        this.tokenText.Clear();
        this.lexer.Close();
        this.result.GetChildren().Clear();
    }

    public ChildList2 Parse()
    {
        this.ParseUntil(TokenType.Eof);
        if (this.isLenient)
            this.lexer.Close();
        return this.result;
    }

    private void ParseUntil(TokenType endToken)
    {
        TokenType token;
        // Stops on end of input or a lexer error; any operands collected after the last operator
        // are then left unemitted.
        for (token = this.NextTokenType(); token != TokenType.Eof && token != endToken && token != TokenType.Error; token = this.NextTokenType())
        {
            switch (token)
            {
                case TokenType.Integer:
                    this.operands.Add(this.tokenText.ToString());
                    continue;
                case TokenType.Real:
                    this.operands.Add(this.tokenText.ToString());
                    continue;
                case TokenType.String:
                case TokenType.HexString:
                case TokenType.UnicodeString:
                case TokenType.UnicodeHexString:
                    this.operands.Add(this.tokenText.ToString());
                    continue;
                case TokenType.Name:
                    if (this.tokenText.ToString() == "Subtype")
                        this.lexer.eexecSection = true;
                    this.operands.Add(this.tokenText.ToString());
                    continue;
                case TokenType.Operator:
                    // ID is kept as an operand instead of being emitted, so it never produces an
                    // entry of its own.
                    if (this.tokenText.ToString() == "ID")
                        this.operands.Add(this.tokenText.ToString());
                    else if (this.tokenText.ToString() == "BI")
                    {
                        // BI is emitted with its preceding operands before the raw read starts;
                        // ReadInlineImage then consumes everything up to the closing EI, so the
                        // lexer resumes after it.
                        this.EmitOperator();
                        this.operands.Clear();
                        this.ReadInlineImage();
                    }
                    else
                    {
                        this.EmitOperator();
                        this.operands.Clear();
                    }
                    continue;
                case TokenType.EndArray:
                    // A stray array close aborts the parse with an exception; entries already
                    // added stay in the result list.
                    throw new InvalidOperationException("Unexpected end of array in content stream.");
                case TokenType.Comment:
                    continue;
                default:
                    continue;
            }
        }
    }

    private TokenType NextTokenType()
    {
        return this.lexer.NextToken();
    }

    private void ReadInlineImage()
    {
        // With a filter, whitespace after a candidate EI is gathered into a list so it can be kept
        // as image bytes when the EI turns out not to end the image.
        if (this.hasFilter)
        {
            while (true)
            {
                List<char> following = new List<char>();
                int count = 0;
                char first = this.lexer.AdvanceKeepCrlf();
                if (first == '\uFFFF')
                {
                    this.imageData.Clear();
                    return;
                }
                if (first == 'E')
                {
                    char second = this.lexer.AdvanceRaw();
                    if (second == 'I')
                    {
                        char third = this.lexer.AdvanceRaw();
                        following.Add(this.lexer.PeekNext(true));
                        if ((third == ' ' || third == '\n' || third == '\uFFFF' || third == '\r') && following.Count > 0)
                        {
                            // Reads on while the last character taken is a space, CR or LF,
                            // leaving the first non-whitespace character at the end of the list.
                            while (following[following.Count - 1] == ' ' || following[following.Count - 1] == '\r' || following[following.Count - 1] == '\n')
                            {
                                following.Add(this.lexer.Advance());
                                ++count;
                            }
                        }
                        // Outside lenient mode the characters read past EI are given back to the
                        // lexer so later tokens are lexed normally.
                        if (!this.isLenient)
                            this.lexer.Rewind(count);
                        if ((third == ' ' || third == '\n' || third == '\uFFFF' || third == '\r') && following.Count > 0)
                        {
                            char last = following[following.Count - 1];
                            // EI counts as the end only when followed, after any whitespace, by Q,
                            // S or U+FFFF; for example "EI\nQ" ends the image while "EI 12" does
                            // not.
                            if (last == 'Q' || last == '\uFFFF' || last == 'S')
                            {
                                this.tokenText.Length = 0;
                                this.tokenText.Append(first);
                                this.tokenText.Append(second);
                                this.isInlineImage = true;
                                this.EmitOperator();
                                this.isInlineImage = false;
                                this.imageData.Clear();
                                this.lexer.AdvanceRaw();
                                return;
                            }
                            this.imageData.Add((byte)first);
                            this.imageData.Add((byte)second);
                            this.imageData.Add((byte)third);
                            if (following.Count > 1)
                            {
                                // Drops the first and last entries, keeping only the characters
                                // read between them as image data.
                                following.RemoveAt(0);
                                following.RemoveAt(following.Count - 1);
                            }
                            foreach (char c in following)
                                this.imageData.Add((byte)c);
                            this.lexer.AdvanceKeepCrlf();
                            continue;
                        }
                        this.imageData.Add((byte)first);
                        this.imageData.Add((byte)second);
                        this.imageData.Add((byte)third);
                        if (following.Count > 0)
                            this.imageData.Add((byte)following[0]);
                        this.lexer.AdvanceKeepCrlf();
                    }
                    else
                    {
                        this.imageData.Add((byte)first);
                        this.imageData.Add((byte)second);
                    }
                }
                else
                    this.imageData.Add((byte)first);
            }
        }
        while (true)
        {
            int count = 0;
            char first = this.lexer.AdvanceKeepCrlf();
            if (first == '\uFFFF')
            {
                this.imageData.Clear();
                return;
            }
            if (first == 'E')
            {
                char second = this.lexer.AdvanceRaw();
                if (second == 'I')
                {
                    char third = this.lexer.AdvanceRaw();
                    char next;
                    for (next = this.lexer.PeekNext(true); next == ' ' || next == '\r' || next == '\n'; ++count)
                        next = this.lexer.Advance();
                    if (!this.isLenient)
                        this.lexer.Rewind(count);
                    if (third == ' ' || third == '\n' || third == '\uFFFF' || third == '\r')
                    {
                        if (next == 'Q' || next == '\uFFFF' || next == 'S')
                        {
                            this.tokenText.Length = 0;
                            this.tokenText.Append(first);
                            this.tokenText.Append(second);
                            this.isInlineImage = true;
                            this.EmitOperator();
                            this.isInlineImage = false;
                            this.imageData.Clear();
                            this.lexer.AdvanceRaw();
                            return;
                        }
                        this.imageData.Add((byte)first);
                        this.imageData.Add((byte)second);
                        this.imageData.Add((byte)third);
                        continue;
                    }
                    // EI followed by a non-whitespace character, as in "EIx", is image data: E, I,
                    // x and the next character are stored.
                    this.imageData.Add((byte)first);
                    this.imageData.Add((byte)second);
                    this.imageData.Add((byte)third);
                    this.imageData.Add((byte)next);
                    this.lexer.AdvanceKeepCrlf();
                }
                else
                {
                    this.imageData.Add((byte)first);
                    this.imageData.Add((byte)second);
                }
            }
            else
                this.imageData.Add((byte)first);
        }
    }

    private void EmitOperator()
    {
        string op = this.tokenText.ToString();
        this.result.AddChild(!this.isInlineImage ? new NamedValue(op, this.operands.ToArray()) : new NamedValue(op, this.imageData.ToArray()));
    }
}
