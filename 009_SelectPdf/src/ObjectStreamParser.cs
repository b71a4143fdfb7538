/*
 * Turns a content stream into values and executed commands. Parse resets the result deque and both
 * stacks, then reads tokens until the reader's end check returns true. Unknown tokens are skipped.
 * Operator tokens are looked up with CommandHandler.Find and executed against this parser, so
 * handlers can use its stacks, pending arrays and result. Every other token becomes a value
 * through ReadValue, which recurses into nested arrays and dictionaries, and the value is appended
 * to the result. The root dictionary and named objects are created once, in the constructor, and
 * persist across Parse calls.
 */
using System.Collections.Generic;
using System.Globalization;

internal sealed class ObjectStreamParser
{
  private readonly Dictionary<string, FontResourceSet> namedObjects;
  private readonly DynamicDictionary rootDictionary;
  /// <summary>
  /// Null until the first Parse. Parse replaces it, along with both stacks and the reader.
  /// </summary>
  private Deque result;
  private Stack<DynamicDictionary> dictionaryStack;
  private Stack<MatrixArray> arrayStack;
  private TokenReader reader;
  /// <summary>
  /// Parse never resets the three pending arrays, so their values carry over between parses.
  /// </summary>
  private MatrixArray pendingArray;
  private MatrixArray pendingArrayAlt;
  private MatrixArray pendingArrayAux;

  public ObjectStreamParser()
  {
    this.namedObjects = new Dictionary<string, FontResourceSet>();
    this.rootDictionary = new DynamicDictionary();
    this.InitializeRoot();
  }

  internal Deque GetResult() => this.result;

  private void SetResult(Deque value) => this.result = value;

  internal Stack<DynamicDictionary> GetDictionaryStack() => this.dictionaryStack;

  private void SetDictionaryStack(Stack<DynamicDictionary> value) => this.dictionaryStack = value;

  internal Stack<MatrixArray> GetArrayStack() => this.arrayStack;

  private void SetArrayStack(Stack<MatrixArray> value) => this.arrayStack = value;

  /// <summary>
  /// Stack.Peek throws InvalidOperationException when the stack is empty, and the call fails if
  /// Parse has not run.
  /// </summary>
  internal DynamicDictionary GetCurrentDictionary() => this.GetDictionaryStack().Peek();

  internal MatrixArray GetCurrentArray() => this.GetArrayStack().Peek();

  internal TokenReader GetReader() => this.reader;

  private void SetReader(TokenReader value) => this.reader = value;

  internal DynamicDictionary GetRootDictionary() => this.rootDictionary;

  internal MatrixArray GetPendingArray() => this.pendingArray;

  internal void SetPendingArray(MatrixArray value) => this.pendingArray = value;

  internal MatrixArray GetPendingArrayAlt() => this.pendingArrayAlt;

  internal void SetPendingArrayAlt(MatrixArray value) => this.pendingArrayAlt = value;

  internal MatrixArray GetPendingArrayAux() => this.pendingArrayAux;

  internal void SetPendingArrayAux(MatrixArray value) => this.pendingArrayAux = value;

  public Dictionary<string, FontResourceSet> GetNamedObjects() => this.namedObjects;

  /// <summary>
  /// Maps one token, already read, to a value. Operators give the handler from Find, which may be
  /// null. ArrayEnd and Unknown give null.
  /// </summary>
  private static object ReadValue(TokenKind3 kind, TokenReader reader)
  {
    switch (kind)
    {
      case TokenKind3.ArrayEnd:
      case TokenKind3.Unknown:
        return null;
      case TokenKind3.Operator:
        return CommandHandler.Find(reader.TokenText());
      case TokenKind3.Integer:
        return ParseInt(reader.TokenText());
      case TokenKind3.Real:
        return ParseReal(reader.TokenText());
      case TokenKind3.Name:
        return reader.TokenText();
      case TokenKind3.ArrayStart:
        return ReadArray(reader);
      case TokenKind3.Keyword:
        return ResourceHelper.CreateForName(reader.TokenText());
      case TokenKind3.String:
        return new CharBuffer(reader.TokenText());
      case TokenKind3.Boolean:
        return ParseBool(reader.TokenText());
      case TokenKind3.DictionaryStart:
        return ReadDictionary(reader);
      default:
        return null;
    }
  }

  /// <summary>
  /// True only when the text exactly equals the decoded literal. Anything else is false.
  /// </summary>
  private static object ParseBool(string text) => (object) (text == StringResolver.Decode(-75673253));

  /// <summary>
  /// Uses invariant culture, so parsing does not depend on locale. Text out of int range throws
  /// OverflowException.
  /// </summary>
  private static int ParseInt(string text) => int.Parse(text, CultureInfo.InvariantCulture.NumberFormat);

  private static double ParseReal(string text) => double.Parse(text, CultureInfo.InvariantCulture.NumberFormat);

  private static MatrixArray ReadArray(TokenReader reader)
  {
    MatrixArray array = new MatrixArray();
    TokenKind3 kind;
    // Stops at ArrayEnd or at the end of input, so an unterminated array ends quietly.
    while (!reader.__nfeff59a10fd578a8d682374e() && (kind = reader.ReadToken()) != TokenKind3.ArrayEnd)
    {
      object value = ObjectStreamParser.ReadValue(kind, reader);
      // Operator tokens with no matching handler are dropped. Null values from other tokens are
      // still added.
      if (kind != TokenKind3.Operator || value != null)
        array.Add(value);
    }
    return array;
  }

  private static DynamicDictionary ReadDictionary(TokenReader reader)
  {
    DynamicDictionary dictionary = new DynamicDictionary();
    TokenKind3 kind;
    // An ArrayEnd token also ends a dictionary.
    while (!reader.__nfeff59a10fd578a8d682374e() && (kind = reader.ReadToken()) != TokenKind3.ArrayEnd)
    {
      // Only Name or String tokens act as keys. The key's value is read from the token that
      // follows.
      if (kind == TokenKind3.Name || kind == TokenKind3.String)
      {
        string key = reader.TokenText();
        dictionary[key] = ObjectStreamParser.ReadValue(reader.ReadToken(), reader);
      }
      else
        reader.ReadToken();
    }
    return dictionary;
  }

  public void Parse(byte[] data)
  {
    // Resetting here lets one parser be reused for several streams.
    this.SetResult(new Deque());
    this.SetDictionaryStack(new Stack<DynamicDictionary>());
    this.SetArrayStack(new Stack<MatrixArray>());
    this.SetReader(new TokenReader(data));
    while (!this.GetReader().__nfeff59a10fd578a8d682374e())
    {
      TokenKind3 kind = this.GetReader().ReadToken();
      switch (kind)
      {
        case TokenKind3.Unknown:
          continue;
        case TokenKind3.Operator:
          // Handlers run at once, in stream order, and can act on the values already collected in
          // the result.
          CommandHandler.Find(this.GetReader().TokenText())?.Execute(this);
          continue;
        default:
          this.GetResult().Append(ObjectStreamParser.ReadValue(kind, this.GetReader()));
          continue;
      }
    }
  }

  /// <summary>
  /// Replays parsed items in order: handlers are executed and all other items are appended. Null
  /// input does nothing.
  /// </summary>
  internal void AppendItems(MatrixArray items)
  {
    if (items == null)
      return;
    foreach (object obj in items)
    {
      CommandHandler handler = obj as CommandHandler;
      if (handler != null)
        handler.Execute(this);
      else
        this.GetResult().Append(obj);
    }
  }

  /// <summary>
  /// Gives the root dictionary one entry that holds an empty dictionary.
  /// </summary>
  private void InitializeRoot() => this.rootDictionary[StringResolver.Decode(-75588255)] = new DynamicDictionary();
}
