/*
 * A table-driven lexer for PDF text that reads characters from a TextReader, or from a Stream
 * wrapped in a StreamReader. It tracks position, line and column, and switches between an initial,
 * a hex-string and a string state.
 */
using System;
using System.IO;
using System.Text;

internal sealed partial class Lexer
{
    internal Lexer(TextReader reader) : this()
    {
        if (reader == null)
        {
            throw new Exception(StringResolver.Decode(-75892817));
        }
        this.reader = reader;
    }

    /// <summary>
    /// StreamReader uses its default UTF-8 decoding with byte-order-mark detection. A null stream
    /// throws a plain Exception, the same as the TextReader constructor.
    /// </summary>
    internal Lexer(Stream stream) : this()
    {
        if (stream == null)
        {
            throw new Exception(StringResolver.Decode(-75892817));
        }
        this.reader = new StreamReader(stream);
    }

    private StringBuilder textBuilder;

    private int bufferIndex;

    private bool atLineStart;

    internal bool endReached;

    private TextReader reader;

    public int CharPosition = 0;

    private int bufferStart;

    /// <summary>
    /// Lines count from 1 and columns from 0.
    /// </summary>
    public int LineNumber = 1;

    public int ColumnNumber = 0;

    private char[] buffer;

    private int bufferEnd;

    private bool lastCharWasReturn;

    /// <summary>
    /// Scanning always begins in the initial state.
    /// </summary>
    private Lexer.LexState lexState = Lexer.LexState.YYINITIAL;

    private bool endOfInputHandled = false;

    private string[] errorMessages;

    private int[] actionTable;

    private int[] columnMap;

    private int[] rowMap;

    private int[][] transitionTable;

    /// <summary>
    /// Indexed by LexState value: initial 0, HexString 1, String 2.
    /// </summary>
    private static readonly int[] stateOffsets = new int[]
    {
        0,
        81,
        83
    };

    private enum LexState
    {
        HexString = 1,
        String,
        YYINITIAL = 0
    }

    private enum MatchKind
    {
        Internal,
        Match = 1
    }
}
