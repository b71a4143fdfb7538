/*
 * Declares the shared types of a PDF compression add-on: a public compression-level enum, internal
 * licence enums, and contracts for a typed settings store, date values, node trees, byte output,
 * hashing and scaling, plus a few sealed records that hold only fields. Nearly everything here is
 * a declaration with no behaviour of its own. The one piece of running code is the exception
 * logger, which has its base class format an entry and then writes it to the debug output.
 * Defining DEBUG here, ahead of every other token as C# requires, keeps that Debug.WriteLine call
 * compiled in even in release builds, because Debug methods are conditional on that symbol.
 */
#define DEBUG

using System;
using System.Security.Permissions;
using System.Text;
using System.Diagnostics;
using System.Collections;
using System.Collections.Generic;

namespace SelectPdf.Compressor {
    /// <summary>
    /// Only this enum sits in the SelectPdf.Compressor namespace, and all other types here are in
    /// the global namespace. Its values are implicitly 0, 1 and 2, so an unassigned field of this
    /// type reads as NoCompression.
    /// </summary>
    public enum PdfCompressionLevel
    {
        NoCompression,
        Normal,
        BestCompression
    }

}

/// <summary>
/// Permanent is value 0, so a default or unassigned LicenseDuration reads as Permanent.
/// </summary>
internal enum LicenseDuration
{
    Permanent,
    Limited
}

/// <summary>
/// Demo is value 0 and is therefore what a default LicenseCategory holds.
/// </summary>
internal enum LicenseCategory
{
    Demo,
    Customer,
    Company
}

public interface IDocumentElement
{
    string Label();
    FlagSet2 Style();
    string Title();
}

internal interface IFontElement : IDocumentElement
{
    string FontName();
    string FontFile();
}

/// <summary>
/// Most operations come in pairs, one taking a trailing FlagSet2 and one without it.
/// </summary>
public interface IDataStore : System.ICloneable
{
    IDocumentElement Write(string s1, string s2);
    IDocumentElement Write(string s1, string s2, int i);
    int Read(string s1, string s2);
    IDocumentElement Write(string s1, string s2, string s3, string s4);
    IDocumentElement Read(string s1, string s2, string s3, string s4);
    void Write(string s1, string s2, object o, FlagSet2 b1);
    void Write(string s1, string s2, object o);
    void Write(string s1, string s2, int i1, string s3, FlagSet2 b1);
    void Write(string s1, string s2, int i1, string s3);
    void Read(string s1, string s2, int i1, string s3, FlagSet2 b1);
    void Read(string s1, string s2, int i1, string s3);
    void Write(string s1, string s2, FlagSet2 b1, string s3, FlagSet2 b2);
    void Write(string s1, string s2, string s3);
    void Write(string s1, string s2, string s3, string s4, string s5, FlagSet2 b1);
    void Write(string s1, string s2, string s3, string s4, string s5);
    void Read(string s1, string s2, string s3, string s4, string s5, FlagSet2 b1);
    void Read(string s1, string s2, string s3, string s4, string s5);
    void Append(string s1, string s2);
    void Read(string s1, string s2, int i);
    void Remove(string s1, string s2, string s3, string s4);
    void Delete(string s1, string s2, string s3, string s4);
    bool Contains(string s1, string s2);
    bool Contains(string s1, string s2, int i);
    bool Exists(string s1, string s2, string s3, string s4);
    bool Verify(string s1, string s2, string s3, string s4);
    IDocumentElement Append(string s1, string s2, string s3, string s4);
    void Append(string s1, string s2, string s3, string s4, string s5, FlagSet2 b1);
    void Append(string s1, string s2, string s3, string s4, string s5);
    /// <summary>
    /// These typed reads return nullable values, so an implementation can report a missing entry as
    /// null. ReadDate returns a plain DateTime and cannot report one that way.
    /// </summary>
    bool? ReadFlag(string s1, string s2);
    int? ReadInt(string s1, string s2);
    long? ReadLong(string s1, string s2);
    double? ReadDouble(string s1, string s2);
    IDateValue ReadDateValue(string s1, string s2);
    DateTime ReadDate(string s1, string s2);
    byte[] ReadBytes(string s1, string s2);
    string ReadText(string s1, string s2);
    void Write(string s1, string s2, bool b);
    void Write(string s1, string s2, bool b1, FlagSet2 b2);
    void Write(string s1, string s2, int i, FlagSet2 b1);
    void Append(string s1, string s2, int i);
    void Write(string s1, string s2, long l, FlagSet2 b1);
    void Write(string s1, string s2, long l);
    void Write(string s1, string s2, double d, FlagSet2 b1);
    void Write(string s1, string s2, double d);
    void Write(string s1, string s2, IDateValue c, FlagSet2 b1);
    void Write(string s1, string s2, IDateValue c);
    void Write(string s1, string s2, DateTime d, FlagSet2 b1);
    void Write(string s1, string s2, DateTime d);
    void Write(string s1, string s2, byte[] b, FlagSet2 b1);
    void Write(string s1, string s2, byte[] b);
    IEnumeratorCursor Write();
    IEnumeratorCursor Write(EnumerationOptions b);
    IEnumeratorCursor Write(string s1, string s2, EnumerationOptions b);
    string Read();
    void Write(string s);
    string Append();
    /// <summary>
    /// The new modifier redeclares ICloneable.Clone with the same signature. A single public Clone
    /// method in an implementing class satisfies both declarations.
    /// </summary>
    new object Clone();
    void Reset();
    void Write(DataSource r);
    string Describe();
}

internal interface IEnvelopeFilter
{
    void Apply(Value a1);
    Value Transform(Value a1);
}

/// <summary>
/// Field-only record with no constructor, so Source and Target stay null until a caller assigns
/// them.
/// </summary>
internal sealed class PdfResourcePair
{
    internal TreeNode Source;
    internal TreeNode Target;
    internal Point Options;
}

/// <summary>
/// Same shape as PdfResourcePair, with Key and Value null until set.
/// </summary>
internal sealed class ObjectEntryPair
{
    internal LayoutNode Key;
    internal LayoutNode Value;
    internal Point Flags;
}

internal interface IMetricsProvider
{
    int Width();
    int Height();
    int Depth();
    int Ascent();
    bool HasMetrics();
    string Name();
}

/// <summary>
/// Marked Serializable, so instances can be serialized as long as the base logger type allows it.
/// </summary>
[Serializable]
internal sealed class DebugExceptionLogger : ExceptionLogger
{
    protected override void Log(Severity severity, object state, Exception exception)
    {
        // A new builder is made on each call, so separate log calls share no buffer.
        StringBuilder stringBuilder = new System.Text.StringBuilder();
        FormatEntry(stringBuilder, severity, state, exception);
        // This call stays in the build only because DEBUG is defined at the top, and its text goes
        // to the registered Debug listeners.
        Debug.WriteLine(stringBuilder.ToString());
    }
}

internal interface IValidator
{
    bool Validate(Value a1);
}

internal interface IRenderer2
{
    void Render(AttributeSet a1);
}

internal interface IEncoder
{
    IHashProvider Encode(IPredicateSet a1);
}

internal interface IByteWriter
{
    void WriteBytes(byte[] by);
    void WriteLong(long al);
    void WriteChunk(byte[] by);
    void WriteBytes(byte[] by, int i1, int i2);
}

internal interface IHashProvider
{
    int Hash();
    int Hash(byte[] by1, byte[] by2, bool b);
    void Hash(byte[] by);
}

internal interface IBufferTransform
{
    BigNumber[] Transform(BigNumber xx, byte[] by);
    byte[] Transform(BigNumber xx, BigNumber xx2, BigNumber xx3);
}

internal interface IStreamState
{
    bool IsOpen();
    void Open(BigNumber xx, RandomSource2 dh);
    void Open(BigNumber xx, BigNumber xx2, byte[] by);
    BigNumber Current();
}

/// <summary>
/// Links run both ways, and keeping Next and Previous in step is left to whatever code joins the
/// nodes.
/// </summary>
internal sealed class ChainNode
{
    internal long Timestamp;
    internal ChainNode Next;
    internal ChainNode Previous;
}

internal interface IFilterRule
{
    bool Matches(IPathSource xx, Listener xx2);
}

/// <summary>
/// Each node holds its own Head and Tail plus a Successor link, so nodes can form a forward-only
/// chain.
/// </summary>
internal sealed class SequenceNode
{
    internal long Offset;
    internal LayoutNode Head;
    internal LayoutNode Tail;
    internal SequenceNode Successor;
}

internal interface IAccessChecker
{
    bool IsAllowed(TextSpanList xx, int i1);
}

internal interface IScaler
{
    Bitmap Scale(Bitmap xx, double d);
}

public interface INode2
{
    INode2 Parent();
    IList<INode2> Children();
    AttributeKey Owner();
}

public interface ICipherTransform
{
    byte[] Encrypt(byte[] by, AttributeKey xx, Value xx2, AttributeSet xx3);
}

/// <summary>
/// MoveNext2 and Reset2 return nothing, so only the inherited MoveNext reports whether another
/// element was reached.
/// </summary>
public interface IEnumeratorCursor : System.Collections.IEnumerator
{
    void MoveNext2();
    void Reset2();
}

/// <summary>
/// Each date part is exposed as a getter and setter method pair rather than as a property. Because
/// the type extends IComparable, instances can be ordered with standard sorting calls.
/// </summary>
public interface IDateValue : IComparable
{
    int Year();
    void Year(int value);
    int Month();
    void Month(int value);
    int Day();
    void Day(int value);
    int Hour();
    void Hour(int value);
    int Minute();
    void Minute(int value);
    int Second();
    void Second(int value);
    int Millisecond();
    void Millisecond(int value);
    TimeZoneInfo TimeZone();
    void TimeZone(TimeZoneInfo value);
    bool IsValid();
    bool IsUtc();
    bool IsLocal();
    ZonedDateTime Kind();
    string Format();
}

internal interface IListConsumer
{
    void Consume(IList<Entry> list);
}
