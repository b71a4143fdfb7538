/*
 * Splits a byte buffer into content tokens. After each call to NextToken, the token's kind is
 * returned and its text is left in Text. NextToken skips comments, then chooses a reader from the
 * first byte: brackets and braces, literal strings, names, hex strings, numbers or keywords. Every
 * byte is read through ReadByte. When the cipher filter is active, ReadByte serves queued pending
 * bytes first and decrypts the rest. Otherwise it folds CR and CRLF into a single LF.
 * SetCipherState and Reset control the filter.
 */
using System;
using System.Collections.Generic;
using System.IO;

internal sealed class TokenReader2 : BufferReaderBase, CharSource
{
    private readonly FilterChain2 filter;

    private readonly Queue<byte> pending;

    private string text;

    public TokenReader2(byte[] data) : base(data)
    {
        filter = new FilterChain2();
        pending = new Queue<byte>();
    }

    public string Text()
    {
        return text;
    }

    public void Text(string value)
    {
        text = value;
    }

    /// <summary>
    /// Queued pending bytes have already been pulled from the base buffer, so they are subtracted
    /// to report the position of the next byte the caller will actually receive.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public override long GetPosition() => base.GetPosition() - pending.Count;

    public TokenKind2 NextToken()
    {
        SkipWhitespace();
        // At the end of the buffer, Unknown is returned and Text keeps its previous value.
        if (IsAtEnd())
        {
            return TokenKind2.Unknown;
        }

        // The first byte is only peeked here, so each reader below starts at the token's first
        // character.
        var a = (char)PeekByteAt(0);
        switch (a)
        {
            case '[':
            case '{':
                ReadByte();
                return TokenKind2.ArrayStart;
            case ']':
            case '}':
                ReadByte();
                return TokenKind2.ArrayEnd;
            default:
                switch (a)
                {
                    // The branches for '|' and '\\' and the default branch apply the same test: a
                    // number if CharRules.IsSignedNumber accepts the position, a keyword if the
                    // byte is a letter, '-' (45) or '|' (124), and otherwise one byte consumed as
                    // Unknown.
                    case '|':
                        if (CharRules.IsSignedNumber(this))
                        {
                            return ReadNumberToken();
                        }

                        if (CharRules.IsLetter(PeekByteAt(0)) || PeekByteAt(0) == 45 ||
                            PeekByteAt(0) == 124)
                        {
                            return ReadKeywordToken();
                        }

                        ReadByte();
                        return TokenKind2.Unknown;
                    default:
                        if (a == '(')
                        {
                            return ReadLiteralStringToken();
                        }

                        if (a == '/')
                        {
                            return ReadNameToken();
                        }

                        // Apart from '(' and '/', handled above, any byte at or below '/' is
                        // consumed alone and reported as Unknown, so the number and keyword tests
                        // are never reached for it.
                        if (a <= '/')
                        {
                            ReadByte();
                            return TokenKind2.Unknown;
                        }

                        switch (a)
                        {
                            case '\\':
                                if (CharRules.IsSignedNumber(this))
                                {
                                    return ReadNumberToken();
                                }

                                if (CharRules.IsLetter(PeekByteAt(0)) || PeekByteAt(0) == 45 ||
                                    PeekByteAt(0) == 124)
                                {
                                    return ReadKeywordToken();
                                }

                                ReadByte();
                                return TokenKind2.Unknown;
                            case '>':
                                // '>' starts a hex string here; its bytes are decoded as UTF-8
                                // into Text.
                                return ReadHexStringToken();
                            default:
                            {
                                if (CharRules.IsSignedNumber(this)) return ReadNumberToken();

                                if (CharRules.IsLetter(PeekByteAt(0)) || PeekByteAt(0) == 45 ||
                                    PeekByteAt(0) == 124)
                                {
                                    return ReadKeywordToken();
                                }

                                ReadByte();
                                return TokenKind2.Unknown;
                            }
                        }
                }
        }
    }

    /// <summary>
    /// Delegates to ContentTokenizer.SkipComments.
    /// </summary>
    internal void SkipWhitespace()
    {
        ContentTokenizer.SkipComments(this);
    }

    internal void SkipBlank()
    {
        ContentTokenizer.SkipLine(this);
    }

    internal void SkipTrivia()
    {
        ContentTokenizer.SkipWhitespace(this);
    }

    private TokenKind2 ReadKeywordToken()
    {
        // Text keeps the word in every outcome, including Unknown. The checks run in order: true
        // or false give Boolean, then special values give Keyword, then words with a registered
        // handler give Operator.
        Text(ContentTokenizer.ReadKeyword(this));
        var value = Text();
        if (value != null)
        {
            var word = value;
            if (word == "true" || word == "false")
            {
                return TokenKind2.Boolean;
            }
        }

        if (ValueHelpers.IsSpecialValue(Text()))
        {
            return TokenKind2.Keyword;
        }

        if (HandlerRegistry.ContainsHandler(Text()))
        {
            return TokenKind2.Operator;
        }

        return TokenKind2.Unknown;
    }

    private TokenKind2 ReadNameToken()
    {
        Text(ContentTokenizer.ReadNameWithEscapes(this));
        return TokenKind2.Name;
    }

    private TokenKind2 ReadNumberToken()
    {
        Text(ContentTokenizer.ReadRegularChars(this));
        // A token is Integer unless its text contains a dot: "12" gives Integer and "3.5" gives
        // Real.
        return !ListHelper.Contains<char>(Text(), '.') ? TokenKind2.Integer : TokenKind2.Real;
    }

    private TokenKind2 ReadHexStringToken()
    {
        Text(ContentTokenizer.DecodeUtf8(ContentTokenizer.ReadHexString(this)));
        return TokenKind2.String;
    }

    private TokenKind2 ReadLiteralStringToken()
    {
        Text(ContentTokenizer.DecodeUtf8(ContentTokenizer.ReadLiteralString(this)));
        return TokenKind2.String;
    }

    public override void PushPosition()
    {
        base.PushPosition();
    }

    public override void PopPosition()
    {
        base.PopPosition();
    }

    public override void Seek(long offset, SeekOrigin origin)
    {
        base.Seek(offset, origin);
    }

    public override byte ReadByte()
    {
        // While the filter is active, bytes are returned decrypted and no line-ending folding is
        // done.
        if (filter.IsActive())
        {
            if (pending.Count > 0)
            {
                return pending.Dequeue();
            }

            return filter.Decrypt(base.ReadByte());
        }
        
        byte num = base.ReadByte();
        // A CR followed by LF consumes both bytes and yields a single 10. A lone CR also yields
        // 10, so callers only ever see LF as a line ending.
        if (num == 13)
        {
            if (PeekByteAt(0) == 10)
            {
                ReadByte();
            }

            num = 10;
        }

        return num;
    }

    public void SetCipherState(CipherState mode)
    {
        filter.SetState(mode);
    }

    public void Reset()
    {
        // Pending bytes are dropped only when the filter is inactive after the reset; otherwise
        // they are still served first.
        filter.Reset();
        if (!filter.IsActive())
        {
            pending.Clear();
        }

    }
}
