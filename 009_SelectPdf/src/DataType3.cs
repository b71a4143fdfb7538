/// <summary>
/// Describes the fixed set of field value types, each pairing a name, a FieldKind3 and a per-value
/// byte size. The constructor is private, so the twelve static instances below are the only ones,
/// and a reference comparison is enough to identify a type. FromKind maps a kind back to its shared
/// instance.
/// </summary>
internal sealed class DataType3
{
    string name; int size; FieldKind3 kind;

    DataType3(string name, FieldKind3 fullType, int dataSize)
    {
        this.name = name; this.kind = fullType; this.size = dataSize;
    }

    /// <summary>
    /// Sizes are bytes per single value: 1 for the 8-bit kinds, text and Undefined; 2 for 16-bit
    /// integers; 4 for 32-bit integers and Float; 8 for both rational kinds and Double.
    /// </summary>
    internal static readonly DataType3 Byte = new DataType3(StringResolver.Decode(-75608577), FieldKind3.Int8Unsigned, 1);
    internal static readonly DataType3 Ascii = new DataType3(StringResolver.Decode(-75608694), FieldKind3.String, 1);
    internal static readonly DataType3 UShort = new DataType3(StringResolver.Decode(-75608697), FieldKind3.Int16Unsigned, 2);
    internal static readonly DataType3 UInt = new DataType3(StringResolver.Decode(-75608688), FieldKind3.Int32Unsigned, 4);
    internal static readonly DataType3 URational = new DataType3(StringResolver.Decode(-75608660), FieldKind3.RationalUnsigned, 8);
    internal static readonly DataType3 SByte = new DataType3(StringResolver.Decode(-75608644), FieldKind3.Int8Signed, 1);
    internal static readonly DataType3 Undefined = new DataType3(StringResolver.Decode(-75608760), FieldKind3.Undefined, 1);
    internal static readonly DataType3 Short = new DataType3(StringResolver.Decode(-75608744), FieldKind3.Int16Signed, 2);
    internal static readonly DataType3 Int = new DataType3(StringResolver.Decode(-75608747), FieldKind3.Int32Signed, 4);
    internal static readonly DataType3 SRational = new DataType3(StringResolver.Decode(-75608735), FieldKind3.RationalSigned, 8);
    internal static readonly DataType3 Float = new DataType3(StringResolver.Decode(-75608719), FieldKind3.Single, 4);
    internal static readonly DataType3 Double = new DataType3(StringResolver.Decode(-75608830), FieldKind3.Double, 8);

    /// <summary>
    /// Returns the shared instance for each of the twelve kinds and null for any other value, such
    /// as a number cast to FieldKind3 that names no member, so callers must handle null.
    /// </summary>
    internal static DataType3 FromKind(FieldKind3 fullType)
    {
        switch (fullType)
        {
            case FieldKind3.Int8Unsigned: return Byte;
            case FieldKind3.String: return Ascii;
            case FieldKind3.Int16Unsigned: return UShort;
            case FieldKind3.Int32Unsigned: return UInt;
            case FieldKind3.RationalUnsigned: return URational;
            case FieldKind3.Int8Signed: return SByte;
            case FieldKind3.Undefined: return Undefined;
            case FieldKind3.Int16Signed: return Short;
            case FieldKind3.Int32Signed: return Int;
            case FieldKind3.RationalSigned: return SRational;
            case FieldKind3.Single: return Float;
            case FieldKind3.Double: return Double;
            default: return null;
        }
    }

    internal string GetName() => name;

    internal int GetSize() => size;

    internal FieldKind3 GetKind() => kind;

    /// <summary>
    /// Prints the descriptor as its decoded name.
    /// </summary>
    public override string ToString() => this.GetName();
}
