/*
 * Turns a byte stream into values through TokenReader2. Parse reads operators and values: each
 * operator's handler is applied to the parser, and every other value is appended to the sink
 * deque. The handlers work on the same parser through its sink, dictionary and array stacks and
 * the current, pending and last array slots. Parse replaces the sink, stacks and lexer on each
 * call, while the root dictionary and the objects-by-name map last as long as the instance. Nested
 * arrays and dictionaries are read recursively by static helpers that use only the reader.
 */
using System.Collections.Generic;
using System.Globalization;

/// <summary>
/// Parses a token stream into values, arrays and dictionaries.
/// </summary>
internal sealed class ObjectParser
{
    /// <summary>
    /// Lives for the parser's lifetime and is never cleared by Parse.
    /// </summary>
    private readonly Dictionary<string, MapDataProvider> objectsByName;
    private readonly PropertyBag2 rootDict;
    private ObjectDeque sink;
    private Stack<PropertyBag2> dictStack;
    private Stack<ObjectList2> arrayStack;
    private TokenReader2 lexer;
    private ObjectList2 currentArray;
    private ObjectList2 pendingArray;
    private ObjectList2 lastArray;

    public ObjectParser()
    {
        objectsByName = new Dictionary<string, MapDataProvider>();
        rootDict = new PropertyBag2();
        this.Initialize();
    }

    internal ObjectDeque GetSink()
    {
        return sink;
    }

    private void SetSink(ObjectDeque a)
    {
        sink = a;
    }

    internal Stack<PropertyBag2> GetDictStack()
    {
        return dictStack;
    }

    private void SetDictStack(Stack<PropertyBag2> a)
    {
        dictStack = a;
    }

    internal Stack<ObjectList2> GetArrayStack()
    {
        return arrayStack;
    }

    private void SetArrayStack(Stack<ObjectList2> a)
    {
        arrayStack = a;
    }

    internal PropertyBag2 PeekDict()
    {
        return this.GetDictStack().Peek();
    }

    internal ObjectList2 PeekArray()
    {
        return GetArrayStack().Peek();
    }

    internal TokenReader2 GetLexer()
    {
        return lexer;
    }

    private void SetLexer(TokenReader2 a)
    {
        lexer = a;
    }

    internal PropertyBag2 GetRootDict()
    {
        return rootDict;
    }

    internal ObjectList2 GetCurrentArray()
    {
        return currentArray;
    }

    internal void SetCurrentArray(ObjectList2 a)
    {
        currentArray = a;
    }

    internal ObjectList2 GetPendingArray()
    {
        return pendingArray;
    }

    internal void SetPendingArray(ObjectList2 a)
    {
        pendingArray = a;
    }

    internal ObjectList2 GetLastArray()
    {
        return lastArray;
    }

    internal void SetLastArray(ObjectList2 a)
    {
        lastArray = a;
    }

    public Dictionary<string, MapDataProvider> GetObjectsByName()
    {
        return objectsByName;
    }

    /// <summary>
    /// Turns the token just read into a value. Arrays and dictionaries read on from the same reader
    /// until they close; unrecognized kinds yield null.
    /// </summary>
    private static object ReadValue(TokenKind2 a, TokenReader2 c)
    {
        switch (a)
        {
            case TokenKind2.Operator:
                return HandlerRegistry.GetHandler(c.Text());

            case TokenKind2.Integer:
                return ParseInteger(c.Text());

            case TokenKind2.Real:
                return ParseReal(c.Text());

            case TokenKind2.Name:
                return c.Text();

            case TokenKind2.ArrayStart:
                return ReadArray(c);

            case TokenKind2.Keyword:
                return ValueHelpers.TryCreate(c.Text());

            case TokenKind2.String:
                return new CharBuffer2(c.Text());

            case TokenKind2.Boolean:
                return ParseBoolean(c.Text());

            case TokenKind2.DictionaryStart:
                return ReadDictionary(c);

            default:
                return null;
        }
    }

    private static object ParseBoolean(string a)
    {
        // True only for an exact match with one decoded literal; any other text, including other
        // casings, gives false.
        return a == StringResolver.Decode(-75673253);
    }

    private static int ParseInteger(string a)
    {
        // Invariant culture keeps parsing independent of the machine's locale. int.Parse throws on
        // text that is not an integer or falls outside the Int32 range.
        return int.Parse(a, CultureInfo.InvariantCulture.NumberFormat);
    }

    private static double ParseReal(string a)
    {
        return double.Parse(a, CultureInfo.InvariantCulture.NumberFormat);
    }

    private static ObjectList2 ReadArray(TokenReader2 a)
    {
        ObjectList2 list = new ObjectList2();
        while (!a.IsAtEnd())
        {
            TokenKind2 kind = a.NextToken();
            // Stops at the closing token or at the end of input, so an unclosed array returns what
            // was read so far.
            if (kind == TokenKind2.ArrayEnd)
            {
                break;
            }
            object value = ReadValue(kind, a);
            // Operators with no handler (null) are left out; other null values, such as
            // unrecognized tokens, are added.
            if (kind != TokenKind2.Operator || value != null)
            {
                list.Add(value);
            }
        }
        return list;
    }

    private static PropertyBag2 ReadDictionary(TokenReader2 a)
    {
        PropertyBag2 dict = new PropertyBag2();
        TokenKind2 kind;
        // The loop ends on an ArrayEnd token or at end of input.
        while (!a.IsAtEnd() && (kind = a.NextToken()) != TokenKind2.ArrayEnd)
        {
            if (kind == TokenKind2.Name || kind == TokenKind2.String)
            {
                string key = a.Text();
                // The value is read from the next token; a repeated key overwrites the earlier
                // value.
                dict[key] = ReadValue(a.NextToken(), a);
            }
            else
            {
                // A token that is neither a name nor a string is skipped together with the token
                // after it.
                a.NextToken();
            }
        }
        return dict;
    }

    public void Parse(byte[] a)
    {
        // Fresh state per call, so parsing a new buffer discards the previous sink and stacks.
        this.SetSink(new ObjectDeque());
        this.SetDictStack(new Stack<PropertyBag2>());
        this.SetArrayStack(new Stack<ObjectList2>());
        this.SetLexer(new TokenReader2(a));
        while (!GetLexer().IsAtEnd())
        {
            TokenKind2 kind = GetLexer().NextToken();
            if (kind == TokenKind2.Operator)
            {
                // Operator handlers run immediately with this parser, so they see every value
                // appended before them.
                HandlerRegistry.GetHandler(GetLexer().Text())?.Apply(this);
            }
            else if (kind != TokenKind2.Unknown)
            {
                this.GetSink().AddLast(ReadValue(kind, GetLexer()));
            }
        }
    }

    /// <summary>
    /// Replays a stored array: handler items are applied in order, as in Parse, and other items are
    /// appended to the sink. A null array does nothing.
    /// </summary>
    internal void WriteArray(ObjectList2 a)
    {
        if (a == null)
        {
            return;
        }
        foreach (object item in a)
        {
            HandlerRegistry handler = item as HandlerRegistry;
            if (handler != null)
            {
                handler.Apply(this);
                continue;
            }
            this.GetSink().AddLast(item);
        }
    }

    private void Initialize()
    {
        // The root dictionary starts with one empty nested dictionary under a fixed key.
        rootDict[StringResolver.Decode(-75588255)] = new PropertyBag2();
    }
}
