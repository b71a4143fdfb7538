/*
 * Gathers low-level helpers: element-wise conversions between sbyte, byte, boxed-object and UTF-8
 * char arrays, unsigned right shifts emulated on signed int and long, and reads from a Stream or
 * TextReader into sbyte arrays. Its reader subclasses first drain a small private buffer in their
 * Read methods and then fall through to the base reader. Scanner builds on these: each constructor
 * wraps its source in one of those readers, and ToString describes the current token from Kind,
 * Word, Number and the line counter. CharCursor exposes the tokens of a string through
 * IEnumerator.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;


internal sealed partial class ByteHelpers
{
/// <summary>
/// Converts array of sbytes to array of bytes
/// </summary>
/// <param name="sbyteArray">Array of sbytes</param>
/// <returns>Array of bytes</returns>
public static byte [] ToBytes(sbyte[] sbyteArray)
{
// A null input gives null rather than an empty array, and each element is cast unchecked, so -1
// becomes 255.
byte[] byteArray = null;
if(sbyteArray != null)
{
byteArray = new byte[sbyteArray.Length];
for (int index=0; index < sbyteArray.Length; index++)
byteArray[index] = (byte) sbyteArray[index];
}
return byteArray;
}


public static byte[] ToUtf8Bytes(string v)
{
    // Encoding.UTF8.GetBytes throws ArgumentNullException for null, unlike the array helpers here,
    // which pass null through.
    return Encoding.UTF8.GetBytes(v);
}


/// <summary>
/// Converts array of objects to array of bytes
/// </summary>
/// <param name="objectArray"></param>
/// <returns></returns>
public static byte [] ToBytesFromObjects(object[] objectArray)
{
// Each (byte) cast is an unbox, so every element must be a boxed byte: a boxed int throws
// InvalidCastException, and a null element throws NullReferenceException.
byte[] byteArray = null;
if(objectArray != null)
{
byteArray = new byte[objectArray.Length];
for (int index=0; index < objectArray.Length; index++)
byteArray[index] = (byte) objectArray[index];
}
return byteArray;
}
/// <summary>
/// Writes the exception stack trace to the received writer
/// </summary>
/// <param name="exception">Exception to obtain information from</param>
/// <param name="writer">Output writer used to write to</param>
public static void WriteStackTrace(Exception exception, TextWriter writer)
{
// StackTrace is null for an exception that was never thrown, and then nothing is written; Flush
// pushes the text through any buffering in the writer.
writer.Write(exception.StackTrace);
writer.Flush();
}

/// <summary>
/// Converts a array of bytes into an array of sbytes
/// </summary>
/// <param name="byteArray">Array of bytes</param>
/// <returns>Array of sbytes</returns>
public static sbyte [] ToSBytes(byte[] byteArray)
{
sbyte[] sbyteArray = null;
if(byteArray != null)
{
// The cast is unchecked, so bytes 128 to 255 become -128 to -1; for example, 200 becomes -56.
sbyteArray = new sbyte[byteArray.Length];
for (int index=0; index < byteArray.Length; index++)
sbyteArray[index] = (sbyte) byteArray[index];
}
return sbyteArray;
}

/// <summary>
/// The sbytes are first converted to bytes and then decoded as UTF-8. A null array reaches GetChars
/// as null and throws ArgumentNullException, and invalid byte sequences decode to U+FFFD.
/// </summary>
public static char [] ToCharsFromSBytes(sbyte[] v)
{ return Encoding.UTF8.GetChars(ByteHelpers.ToBytes(v));
}


public static char[] ToCharsFromBytes(byte[] v)
{ return Encoding.UTF8.GetChars(v); }
/// <summary>
/// Returns the specified number unchanged
/// </summary>
/// <param name="number">Number to return</param>
/// <returns>The same number</returns>
public static long PassThroughInt64(long number)
{
return number;
}

/// <summary>
/// Returns the specified number unchanged
/// </summary>
/// <param name="number">Number to return</param>
/// <returns>The same number</returns>
public static ulong PassThroughUInt64(ulong number)
{
return number;
}


/// <summary>
/// Returns the specified number unchanged
/// </summary>
/// <param name="number">Number to return</param>
/// <returns>The same number</returns>
public static float PassThroughSingle(float number)
{
return number;
}

/// <summary>
/// Returns the specified number unchanged
/// </summary>
/// <param name="number">Number to return</param>
/// <returns>The same number</returns>
public static double PassThroughDouble(double number)
{
return number;
}


/// <summary>
/// Performs an unsigned bitwise right shift with the specified number
/// </summary>
/// <param name="number">Number to operate on</param>
/// <param name="bits">Ammount of bits to shift</param>
/// <returns>The resulting number from the shift operation</returns>
public static int SafeShiftRight(int number, int bits)
{
// For a negative number, the arithmetic shift fills the top bits with ones, and adding 2 << ~bits
// clears them. C# masks an int shift count to five bits, so 2 << ~bits equals 2 to the power 32 -
// bits, wrapping in int. For example, with -8 and 1, -8 >> 1 is -4 and 2 << 30 wraps to
// int.MinValue, so the sum wraps to 2147483644, the same as 0xFFFFFFF8 shifted right by one as
// unsigned. With bits 0 the added term is 0. This relies on unchecked arithmetic, the C# default.
if (number >= 0)
return number >> bits;
else
return (number >> bits) + (2 << ~bits);
}

/// <summary>
/// Performs an unsigned bitwise right shift with the specified number
/// </summary>
/// <param name="number">Number to operate on</param>
/// <param name="bits">Ammount of bits to shift</param>
/// <returns>The resulting number from the shift operation</returns>
public static int SafeShiftRightIntLong(int number, long bits)
{
// The cast keeps the low 32 bits of bits, and the shift then uses only five of them, so bits 33
// shifts by one.
return SafeShiftRight(number, (int)bits);
}

/// <summary>
/// Performs an unsigned bitwise right shift with the specified number
/// </summary>
/// <param name="number">Number to operate on</param>
/// <param name="bits">Ammount of bits to shift</param>
/// <returns>The resulting number from the shift operation</returns>
public static long SafeShiftRightLongInt(long number, int bits)
{
// This is the long form of the same method: the count is masked to six bits, so 2L << ~bits equals
// 2 to the power 64 - bits. For -8 and 1 the result is long.MaxValue - 3.
if (number >= 0)
return number >> bits;
else
return (number >> bits) + (2L << ~bits);
}


public static long SafeShiftRightLongs(long number, long bits)
{
return SafeShiftRightLongInt(number, (int)bits);
}

/// <summary>
/// Reads a number of characters from the current source Stream and writes the data to the target array at the specified index.
/// </summary>
/// <param name="sourceStream">The source Stream to read from.</param>
/// <param name="target">Contains the array of characteres read from the source Stream.</param>
/// <param name="start">The starting index of the target array.</param>
/// <param name="count">The maximum number of characters to read from the source Stream.</param>
/// <returns>The number of characters read. The number will be less than or equal to count depending on the data available in the source Stream. Returns -1 if the end of the stream is reached.</returns>
public static int ReadSBytesFromStream(Stream sourceStream, sbyte[] target, int start, int count)
{
// Returns 0 bytes if not enough space in target
if (target.Length == 0)
return 0;

byte[] receiver = new byte[target.Length];
// Stream.Read returns 0 at end of stream or when count is 0, and both cases reach the caller as
// -1. The scratch array is filled at the same offset as target, so start + count must not exceed
// target.Length.
int bytesRead   = sourceStream.Read(receiver, start, count);

// Returns -1 if EOF
if (bytesRead == 0)
return -1;

// Only the positions actually read are copied back, and values from 128 to 255 turn negative as in
// ToSBytes.
for(int i = start; i<start+bytesRead; i++)
target[i]=(sbyte)receiver[i];

return bytesRead;
}

/// <summary>
/// Reads a number of characters from the current source TextReader and writes the data to the target array at the specified index.
/// </summary>
/// <param name="sourceTextReader">The source TextReader to read from</param>
/// <param name="target">Contains the array of characteres read from the source TextReader.</param>
/// <param name="start">The starting index of the target array.</param>
/// <param name="count">The maximum number of characters to read from the source TextReader.</param>
/// <returns>The number of characters read. The number will be less than or equal to count depending on the data available in the source TextReader. Returns -1 if the end of the stream is reached.</returns>
public static int ReadSBytesFromReader(TextReader sourceTextReader, sbyte[] target, int start, int count)
{
// Returns 0 bytes if not enough space in target
if (target.Length == 0) return 0;

char[] charArray   = new char[target.Length];
// TextReader.Read returns 0 at end of input, and that is reported as -1; casting a char to sbyte
// keeps only its low eight bits.
int    bytesRead   = sourceTextReader.Read(charArray, start, count);

// Returns -1 if EOF
if (bytesRead == 0) return -1;

for(int index=start; index<start+bytesRead; index++)
target[index]=(sbyte)charArray[index];

return bytesRead;
}

/// <summary>
/// Performs character buffering/bulk reading
/// </summary>
internal sealed class BufferedBinaryReader : BinaryReader
{
/// <summary>
/// Bytes from currPos to the end of byteBuffer are served by Read before the stream is consulted.
/// </summary>
[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
private byte[] byteBuffer;
[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
private int currPos = 1;
public BufferedBinaryReader(Stream streamSource, int byteBufSize) : base(streamSource)
{
byteBuffer = new byte[byteBufSize];
// Starting currPos at the buffer length leaves the buffer empty, so reads go straight to the base
// reader.
currPos = byteBufSize;
}


public BufferedBinaryReader(Stream streamSource) : base(streamSource)
{
// The field initializer has already set currPos to 1, so the buffer has length 1 and also starts
// empty.
byteBuffer = new byte[currPos];
}

public override int Read()
{
if (currPos >= 0 && currPos < byteBuffer.Length)
return byteBuffer[currPos++];
else
return base.Read();
}
}

/// <summary>
/// Performs character buffering/bulk reading
/// </summary>
internal sealed class BufferedStreamReader : StreamReader
{
[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
private char[] charBuffer;
[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
private int currPos = 1;

public BufferedStreamReader(Stream streamSource, int charBufSize, System.Text.Encoding entryEncoding) : base(streamSource, entryEncoding)
{
charBuffer = new char[charBufSize];
// As in BufferedBinaryReader, setting currPos to the buffer length means the buffer starts empty.
currPos = charBufSize;
}

public BufferedStreamReader(Stream streamSource, System.Text.Encoding entryEncoding) : base(streamSource, entryEncoding)
{
charBuffer = new char[currPos];
}

public override int Read()
{
if (currPos >= 0 && currPos < charBuffer.Length)
return charBuffer[currPos++];
else
return base.Read();
}

/// <summary>
/// Serves up to count chars from the buffer and then asks the base reader for the rest. For
/// example, with a buffer of length 2, currPos 0 and count 5, diff is 2, two chars are copied,
/// count drops to 3, index moves by 2, and the base reads up to 3 more before the sum is returned.
/// diff is never negative, because currPos never passes the buffer length.
/// </summary>
public override int Read(char[] data_char, int index, int count)
{
int diff = charBuffer.Length-currPos;

if (count <= 0)
return 0;

if (diff > 0)
{
if(count < diff)
diff = count;

System.Array.Copy( charBuffer, currPos, data_char, index, diff);

count -= diff;
index += diff;
currPos += diff;
}

// When the buffer covered the whole request, count is 0 here and the base reader is not called.
if(count > 0)
{
int result = base.Read( data_char, index, count );
if (result == -1)
{
if(diff==0) return -1;
return diff;
}
return diff+result;
}

return diff;
}
}

/// <summary>
/// Splits text read from a string, reader or stream into tokens
/// </summary>
internal sealed partial class Scanner
{
    /// <summary>
    /// ToString indexes words by Kind, so a positive Kind must be below 256.
    /// </summary>
    private sbyte[]  words = new sbyte[256];

    private bool isEOF = false,isEOL = false,isEOLS = false;

    private bool isNumber = false, wasNumber = false;

    private BufferedStringReader inStream = null;

    private BufferedBinaryReader filein = null;
    private BufferedStreamReader filearch = null;

    private System.Text.StringBuilder buf = null;

    public double Number=0.0;

    public string Word=null;

    public int Kind;

    private int lineno = 1;

    public Scanner(System.IO.StringReader stringReader)
    { string data = string.Empty;

        int read;
        // Drains the given reader to its end, so the caller's reader has nothing left afterwards.
        while ((read = stringReader.Read()) != -1)
        { data += ((char)read).ToString();
        }

        inStream = new BufferedStringReader(data);
        Initialize();
    }

    public Scanner(System.IO.StreamReader streamReader)
    { System.IO.StreamReader reads = new System.IO.StreamReader(streamReader.BaseStream, streamReader.CurrentEncoding);
            System.IO.Stream unclosable = reads.BaseStream;
            filearch = new BufferedStreamReader(unclosable, 2, streamReader.CurrentEncoding);
        Initialize();
    }

    public Scanner(System.IO.Stream strm)
    { filein = new BufferedBinaryReader(strm, 2);
        Initialize();
    }

    public override string ToString()
    { string retValue = "";
        System.Text.StringBuilder buf = new System.Text.StringBuilder(StringResolver.Decode(-75997346));
        // Each listed negative code appends its own fixed text, -3 appends Word, and -2 appends
        // Number after its text; other codes add nothing here.
        switch(Kind)
        { case -4:
                {   buf.Append(StringResolver.Decode(-75997333));
                    break;
                }
            case -3:
                {   buf.Append(Word);
                    break;
                }
            case -2:
                {   buf.Append(StringResolver.Decode(-75997339));
                    buf.Append(Number);
                    break;
                }
            case -1:
                {   buf.Append(StringResolver.Decode(-75894215));
                    break;
                }
            case 10:
                {   buf.Append(StringResolver.Decode(-75997321));
                    break;
                }
        }
        // Kind 10 is described by its case above and skips this branch. A Kind whose
        // words entry is 8 shows fixed text plus Word, and any other shows the character with that
        // code in single quotes.
        if(Kind > 0 && Kind != 10)
        { if(words[Kind] == 8)
            { buf.Append(StringResolver.Decode(-75997427));
                buf.Append(Word);
            }
            else
            { buf.Append('\'');
                buf.Append((char)Kind);
                buf.Append('\'');
            }
        }
        buf.Append(StringResolver.Decode(-75997418));
        buf.Append(lineno);
        retValue = buf.ToString();

        return retValue;
    }
}

/// <summary>
/// Reads characters from a string with the same buffer-first Read logic as BufferedStreamReader,
/// where vhn and vho play the roles of charBuffer and currPos.
/// </summary>
private sealed class BufferedStringReader : System.IO.StringReader
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private char[] vhn;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int vho = 1;
    public BufferedStringReader(string str)
        : base(str)
    {
        // vho is already 1 from its initializer, so vhn has length 1 and starts empty.
        vhn = new char[vho];
    }

    public override int Read()
    {
        if (vho >= 0 && vho < vhn.Length)
            return vhn[vho++];
        else
            return base.Read();
    }

    public override int Read(char[] data_char, int index, int count)
    {
        int diff = vhn.Length - vho;

        if (count <= 0)
            return 0;

        if (diff > 0)
        {
            if (count < diff)
                diff = count;

            System.Array.Copy(vhn, vho, data_char, index, diff);

            count -= diff;
            index += diff;
            vho += diff;
        }

        if (count > 0)
        {
            // StringReader.Read returns 0 at the end of the string, so the total then equals the
            // buffered count.
            int result = base.Read(data_char, index, count);
            if (result == -1)
            {
                if (diff == 0)
                    return -1;
                return diff;
            }
            return diff + result;
        }

        return diff;
    }
}

internal sealed partial class CharCursor : System.Collections.IEnumerator
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private char[] chars;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private long position;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool flag = false;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string delimiters = StringResolver.Decode(-75997407);
    /// <summary>
    /// The string is copied into a char array once, and a null string throws
    /// NullReferenceException.
    /// </summary>
    public CharCursor(string str) { chars = str.ToCharArray(); }
    /// <summary>
    /// Current is computed again by GetCurrentToken on every read rather than stored.
    /// </summary>
    public object Current { get { return GetCurrentToken(); } }
    public bool MoveNext() { return MoveToNextToken(); }
    /// <summary>
    /// Reset does nothing, so an enumeration cannot be restarted.
    /// </summary>
    public void Reset() { }
}
}
