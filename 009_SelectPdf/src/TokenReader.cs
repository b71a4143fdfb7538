/// <summary>
/// Splits a byte buffer into calculator-program tokens: ReadToken skips blanks, classifies the next
/// token by its first byte, stores the token's text through TokenText and returns its kind. All
/// reading goes through the overridden ReadByte, so the PdfParser2 helpers that call back into this
/// reader see the same bytes. With no filters, ReadByte folds line endings. Once WriteValue pushes
/// a filter, each byte passes through the filter chain instead. ClearBuffer removes one filter at a
/// time.
/// </summary>
internal class TokenReader : ByteReader2, ITokenSource {
    private readonly FilterChain _filters;
    private readonly System.Collections.Generic.Queue<byte> _pending;
    /// <summary>
    /// Only the Read*Token helpers set this, so after an Unknown or array token it still holds the
    /// previous token's text.
    /// </summary>
    private string _tokenText;
    public TokenReader(byte[] data) : base(data) {
        _filters = new FilterChain();
        _pending = new System.Collections.Generic.Queue<byte>();
    }
    public string TokenText() {
        return _tokenText;
    }
    public void TokenText(string text) {
        _tokenText = text;
    }
    public override long GetPosition() {
        // Bytes still waiting in _pending are subtracted so the position matches what callers have
        // actually consumed.
        return base.GetPosition() - _pending.Count;
    }
    public TokenKind3 ReadToken() {
        SkipBlanks();
        // End of input yields Unknown, the same kind as an unrecognized byte, so the kind alone
        // does not tell end from junk.
        if (AtEnd()) {
            return TokenKind3.Unknown;
        }
        char current = (char)Peek(0);
        switch (current) {
            case '(':
                return ReadLiteralStringToken();
            case '/':
                return ReadNameToken();
            case '>':
                return ReadHexStringToken();
            case '[':
            case '{':
                // Brackets and braces are treated alike: one byte is consumed and ArrayStart or
                // ArrayEnd is returned.
                ReadByte();
                return TokenKind3.ArrayStart;
            case ']':
            case '}':
                ReadByte();
                return TokenKind3.ArrayEnd;
        }
        // Any other byte at or below '/' in code order, such as ')' or ',', is consumed and
        // reported as Unknown so the reader always advances.
        if (current <= '/') {
            ReadByte();
            return TokenKind3.Unknown;
        }
        // Numbers are tested before words, so a token that StartsWithNumber accepts is never read
        // as a keyword.
        if (CharPredicates.StartsWithNumber(this)) {
            return ReadNumberToken();
        }
        if (CharPredicates.IsLetter(Peek(0)) || Peek(0) == 45 || Peek(0) == 124) {
            return ReadWordToken();
        }
        ReadByte();
        return TokenKind3.Unknown;
    }
    internal void SkipBlanks() {
        PdfParser2.SkipComments(this);
    }
    internal void SkipLine() {
        PdfParser2.SkipLiteralBody(this);
    }
    internal void SkipRest() {
        PdfParser2.SkipWhitespace(this);
    }
    private TokenKind3 ReadWordToken() {
        TokenText(PdfParser2.ReadKeyword(this));
        string text = TokenText();
        // Words are checked in order: the two boolean literals, then known names, then registered
        // operators; a word matching none is still consumed but reported as Unknown.
        if (text == StringResolver.Decode(-75673253) || text == StringResolver.Decode(-75673265)) {
            return TokenKind3.Boolean;
        }
        if (ResourceHelper.IsKnownName(TokenText())) {
            return TokenKind3.Keyword;
        }
        if (CommandHandler.IsRegistered(TokenText())) {
            return TokenKind3.Operator;
        }
        return TokenKind3.Unknown;
    }
    private TokenKind3 ReadNameToken() {
        TokenText(PdfParser2.ReadName(this));
        return TokenKind3.Name;
    }
    private TokenKind3 ReadNumberToken() {
        TokenText(PdfParser2.ReadWord(this));
        // The kind depends only on a dot: "12" gives Integer, while "1.5" or "3." gives Real.
        if (!StringUtil2.Contains<char>(TokenText(), '.')) {
            return TokenKind3.Integer;
        }
        return TokenKind3.Real;
    }
    private TokenKind3 ReadHexStringToken() {
        // Both string forms are decoded as UTF-8 into TokenText, so callers cannot tell which
        // delimiter was used.
        TokenText(PdfParser2.DecodeUtf8(PdfParser2.ReadHexString(this)));
        return TokenKind3.String;
    }
    private TokenKind3 ReadLiteralStringToken() {
        TokenText(PdfParser2.DecodeUtf8(PdfParser2.ReadLiteralString(this)));
        return TokenKind3.String;
    }
    public override void PushPosition() {
        base.PushPosition();
    }
    public override void PopPosition() {
        base.PopPosition();
    }
    public override void Seek(long offset, System.IO.SeekOrigin origin) {
        base.Seek(offset, origin);
    }
    public override byte ReadByte() {
        // Without filters, a lone CR or a CR followed by LF comes back as one LF; for example,
        // bytes 13,10,65 read as 10 then 65.
        if (!_filters.HasFilters()) {
            byte value = base.ReadByte();
            if (value == 13) {
                if (Peek(0) == 10) {
                    ReadByte();
                }
                value = 10;
            }
            return value;
        }
        // With filters active, queued bytes are served first, then each raw byte goes through the
        // chain, and line endings are not folded.
        if (_pending.Count > 0) {
            return _pending.Dequeue();
        }
        return _filters.Apply(base.ReadByte());
    }
    public void WriteValue(CipherChannel channel) {
        _filters.AddFilter(channel);
    }
    public void ClearBuffer() {
        // Queued bytes are discarded only once the chain is empty, so they survive while an outer
        // filter is still active.
        _filters.RemoveFilter();
        if (!_filters.HasFilters()) {
            _pending.Clear();
        }
    }
}
