/*
 * Fills a grid of filter pairs, one pair per row and column, where rows are selected by 'T' masks
 * and columns by 'C' masks. With no filter spec, the grid copies the scope kinds of the
 * quantization grid. With a spec, it parses tokens that narrow scope by row and column masks
 * before each filter name. Afterwards it makes sure a default exists and checks every cell against
 * its quantization type. The accessors read the resolved cell through ReadCell. The other types
 * stand alone: a name-plus-owner value key, a string-keyed bag that mirrors font entries, a
 * bounds-plus-shape record, a two-field position, a lazily registered options collection and a
 * reader that skips a record.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;

/// <summary>
/// Each stored value is a two-element array of ConvolutionFilter arrays built by CreateFilters, and
/// the 'T' and 'C' masks are sized by RowCount and ColumnCount.
/// </summary>
internal sealed class TileGrid : CellGrid {
    /// <summary>
    /// Precondition: quantTypes must cover the same rows and columns, since every cell is looked up
    /// in it, and its tag and values are cast to string and compared by name.
    /// </summary>
    internal TileGrid(int rows, int columns, byte type, KeyMatcher quantTypes, ByteWriter parameters) : base(rows, columns, type) {
        // Validates the 'F' options against the filter name table before any value is read.
        parameters.CheckOptions('F', ByteWriter.ToNameArray(ConvolutionFilter.GetNameTable()));
        string spec = parameters.GetParameter(StringResolver.Decode(-75509291));
        // A null spec means no explicit filter option was given, so filters are derived from the
        // quantization grid instead.
        if (spec == null) {
            // When this boolean option is set, the whole grid gets the Lifting53Filter pair as
            // default with no per-cell entries, and quantization types are not consulted.
            if (parameters.GetBoolean(StringResolver.Decode(-75509794))) {
                SetTag(CreateFilters(StringResolver.Decode(-75509821)));
                return;
            }
            // Walks every cell backwards and copies the quantization grid's scope kind: 0 default,
            // 1 per column, 2 per row, 3 per cell. The first visit to each scope creates its
            // filters and later visits reuse them.
            for (int row = rows - 1; row >= 0; row--) {
                for (int column = columns - 1; column >= 0; column--) {
                    switch (quantTypes.GetCellType(row, column)) {
                    case 0:
                        if (GetTag() == null) {
                            if (parameters.GetBoolean(StringResolver.Decode(-75509794))) {
                                SetTag(CreateFilters(StringResolver.Decode(-75509821)));
                            }
                            // A quantization type equal to this name selects Lifting53Filter and
                            // any other name selects Cdf97Wavelet; the same rule repeats for each
                            // scope below.
                            if (((string)quantTypes.GetTag()).Equals(StringResolver.Decode(-75509783))) {
                                SetTag(CreateFilters(StringResolver.Decode(-75509821)));
                            } else {
                                SetTag(CreateFilters(StringResolver.Decode(-75510220)));
                            }
                        }
                        CellTypes[row][column] = 0;
                        break;
                    case 1:
                        if (!HasColumnValue(column)) {
                            if (((string)quantTypes.GetColumnValue(column)).Equals(StringResolver.Decode(-75509783))) {
                                SetColumnValue(column, CreateFilters(StringResolver.Decode(-75509821)));
                            } else {
                                SetColumnValue(column, CreateFilters(StringResolver.Decode(-75510220)));
                            }
                        }
                        CellTypes[row][column] = 1;
                        break;
                    case 2:
                        if (!HasRowValue(row)) {
                            if (((string)quantTypes.GetRowValue(row)).Equals(StringResolver.Decode(-75509783))) {
                                SetRowValue(row, CreateFilters(StringResolver.Decode(-75509821)));
                            } else {
                                SetRowValue(row, CreateFilters(StringResolver.Decode(-75510220)));
                            }
                        }
                        CellTypes[row][column] = 2;
                        break;
                    case 3:
                        if (!HasCellValue(row, column)) {
                            if (((string)quantTypes.GetCellValue(row, column)).Equals(StringResolver.Decode(-75509783))) {
                                SetCellValue(row, column, CreateFilters(StringResolver.Decode(-75509821)));
                            } else {
                                SetCellValue(row, column, CreateFilters(StringResolver.Decode(-75510220)));
                            }
                        }
                        CellTypes[row][column] = 3;
                        break;
                    // Any other type code from quantTypes is rejected.
                    default:
                        throw new System.ArgumentException(StringResolver.Decode(-75509762));
                    }
                }
            }
            return;
        }
        // Explicit spec path: tokens are read left to right, and each filter name applies to
        // whichever row and column masks came before it.
        ByteHelpers.CharCursor tokens = new ByteHelpers.CharCursor(spec);
        // scope is 0 with no mask, 1 with a column mask only, 2 with a row mask only and 3 with
        // both; for example "T0 C1" then a filter name goes 0, 2, 3 and stores that filter only at
        // cell (0,1).
        byte scope = 0;
        bool[] rowMask = null;
        bool[] columnMask = null;
        while (tokens.HasMoreTokens()) {
            string word = tokens.NextToken();
            switch (word[0]) {
            case 'T':
            case 't':
                // A second 'T' token before a filter name replaces the earlier row mask rather
                // than merging with it.
                rowMask = CellGrid.ParseIndexMask(word, RowCount);
                if (scope == 1) {
                    scope = 3;
                } else {
                    scope = 2;
                }
                break;
            case 'C':
            case 'c':
                columnMask = CellGrid.ParseIndexMask(word, ColumnCount);
                if (scope == 2) {
                    scope = 3;
                } else {
                    scope = 1;
                }
                break;
            case 'W':
            case 'w':
                // With the same boolean option set as in the derived path, naming the filter that
                // CreateFilters maps to Cdf97Wavelet is an error; the comparison ignores case.
                if (parameters.GetBoolean(StringResolver.Decode(-75509794)) && word.ToUpper().Equals(StringResolver.Decode(-75510220).ToUpper())) {
                    throw new System.ArgumentException(StringResolver.Decode(-75509869));
                }
                // One pair is shared by reference by every cell the masks select.
                ConvolutionFilter[][] filters = CreateFilters(word);
                if (scope == 0) {
                    SetTag(filters);
                } else if (scope == 2) {
                    for (int row = rowMask.Length - 1; row >= 0; row--) {
                        if (rowMask[row]) {
                            SetRowValue(row, filters);
                        }
                    }
                } else if (scope == 1) {
                    for (int column = columnMask.Length - 1; column >= 0; column--) {
                        if (columnMask[column]) {
                            SetColumnValue(column, filters);
                        }
                    }
                } else {
                    for (int row = rowMask.Length - 1; row >= 0; row--) {
                        for (int column = columnMask.Length - 1; column >= 0; column--) {
                            if (rowMask[row] && columnMask[column]) {
                                SetCellValue(row, column, filters);
                            }
                        }
                    }
                }
                // Masks and scope reset after each filter name, so each name needs its own masks,
                // and masks with no following filter name have no effect.
                scope = 0;
                rowMask = null;
                columnMask = null;
                break;
            default:
                // Tokens must start with T, C or W, in either case.
                throw new System.ArgumentException(string.Concat(StringResolver.Decode(-75509911), word));
            }
        }
        // Every grid must end with a default, so if the spec never set one it is chosen here.
        if (GetTag() == null) {
            int unspecified = 0;
            for (int row = rows - 1; row >= 0; row--) {
                for (int column = columns - 1; column >= 0; column--) {
                    if (CellTypes[row][column] == 0) {
                        unspecified++;
                    }
                }
            }
            // If any cell is still type 0 it relies on the default, which again follows the
            // quantization grid's default name.
            if (unspecified != 0) {
                if (((string)quantTypes.GetTag()).Equals(StringResolver.Decode(-75509783))) {
                    SetTag(CreateFilters(StringResolver.Decode(-75509821)));
                } else {
                    SetTag(CreateFilters(StringResolver.Decode(-75510220)));
                }
            } else {
                // Otherwise every cell has its own scope, so cell (0,0)'s filters become the
                // default and that entry is demoted to type 0. For a row entry only row 0 cells of
                // type 2 are reset and RowValues[0] cleared; a column entry does the same for
                // column 0.
                SetTag(GetCellValue(0, 0));
                switch (CellTypes[0][0]) {
                case 2:
                    for (int column = columns - 1; column >= 0; column--) {
                        if (CellTypes[0][column] == 2) {
                            CellTypes[0][column] = 0;
                        }
                    }
                    RowValues[0] = null;
                    break;
                case 1:
                    for (int row = rows - 1; row >= 0; row--) {
                        if (CellTypes[row][0] == 1) {
                            CellTypes[row][0] = 0;
                        }
                    }
                    ColumnValues[0] = null;
                    break;
                case 3:
                    CellTypes[0][0] = 0;
                    CellValues[StringResolver.Decode(-75510016)] = null;
                    break;
                }
            }
        }
        // Final check: cells whose quantization type is the Lifting53Filter name must have IsFree
        // true, all others must have IsFree false, or the constructor throws with the row and
        // column in the message.
        for (int row = rows - 1; row >= 0; row--) {
            for (int column = columns - 1; column >= 0; column--) {
                if (((string)quantTypes.GetCellValue(row, column)).Equals(StringResolver.Decode(-75509783))) {
                    if (!IsFree(row, column)) {
                        throw new System.ArgumentException(string.Concat(new string[]{StringResolver.Decode(-75509985), row.ToString(), StringResolver.Decode(-75670775), column.ToString(), StringResolver.Decode(-75509956)}));
                    }
                } else if (IsFree(row, column)) {
                    throw new System.ArgumentException(string.Concat(new string[]{StringResolver.Decode(-75509985), row.ToString(), StringResolver.Decode(-75670775), column.ToString(), StringResolver.Decode(-75510621)}));
                }
            }
        }
    }
    /// <summary>
    /// Returns a new pair in which index 0 and index 1 each hold one filter of the named kind; the
    /// name match ignores case and unknown names throw.
    /// </summary>
    private ConvolutionFilter[][] CreateFilters(string name) {
        ConvolutionFilter[][] filters = new ConvolutionFilter[2][];
        for (int i = 0; i < 2; i++) {
            filters[i] = new ConvolutionFilter[1];
        }
        if (name.ToUpper().Equals(StringResolver.Decode(-75509821).ToUpper())) {
            filters[0][0] = new Lifting53Filter();
            filters[1][0] = new Lifting53Filter();
            return filters;
        }
        if (name.ToUpper().Equals(StringResolver.Decode(-75510220).ToUpper())) {
            filters[0][0] = new Cdf97Wavelet();
            filters[1][0] = new Cdf97Wavelet();
            return filters;
        }
        throw new System.ArgumentException(string.Concat(StringResolver.Decode(-75510777), name));
    }
    /// <summary>
    /// Reads the resolved cell through ReadCell and returns GetBottomMargin of its first primary
    /// filter.
    /// </summary>
    public int GetValue(int row, int column) {
        return ((ConvolutionFilter[][])ReadCell(row, column))[0][0].GetBottomMargin();
    }
    /// <summary>
    /// Returns index 0 of the stored pair; GetSecondaryCells returns index 1.
    /// </summary>
    public ConvolutionFilter[] GetPrimaryCells(int row, int column) {
        return ((ConvolutionFilter[][])ReadCell(row, column))[0];
    }
    public ConvolutionFilter[] GetSecondaryCells(int row, int column) {
        return ((ConvolutionFilter[][])ReadCell(row, column))[1];
    }
    /// <summary>
    /// Lists each cell's primary and secondary filters in row-major order, and null filters print
    /// as empty text.
    /// </summary>
    public override string ToString() {
        string text = string.Empty;
        text = text + StringResolver.Decode(-75510725) + RowCount.ToString() + StringResolver.Decode(-75510731) + ColumnCount.ToString() + StringResolver.Decode(-75510329);
        for (int row = 0; row < RowCount; row++) {
            for (int column = 0; column < ColumnCount; column++) {
                ConvolutionFilter[][] filters = (ConvolutionFilter[][])ReadCell(row, column);
                text = text + StringResolver.Decode(-75510308) + row.ToString() + StringResolver.Decode(-75510294) + column.ToString() + StringResolver.Decode(-75510304);
                text += StringResolver.Decode(-75510279);
                for (int i = 0; i < filters[0].Length; i++) {
                    text = text + StringResolver.Decode(-75665965) + filters[0][i]?.ToString();
                }
                text += StringResolver.Decode(-75510281);
                for (int i = 0; i < filters[1].Length; i++) {
                    text = text + StringResolver.Decode(-75665965) + filters[1][i]?.ToString();
                }
                text += StringResolver.Decode(-75673153);
            }
        }
        return text;
    }
    /// <summary>
    /// True only when every primary filter and the secondary filter at the same index report
    /// IsEnabled. The secondary array is indexed by the primary length, so it must be at least as
    /// long.
    /// </summary>
    public bool IsFree(int row, int column) {
        ConvolutionFilter[] primary = GetPrimaryCells(row, column);
        ConvolutionFilter[] secondary = GetSecondaryCells(row, column);
        for (int i = primary.Length - 1; i >= 0; i--) {
            if (!primary[i].IsEnabled() || !secondary[i].IsEnabled()) {
                return false;
            }
        }
        return true;
    }
}

/// <summary>
/// Two keys are equal when their Key values compare equal through == and their Owner is the same
/// reference.
/// </summary>
internal struct PairKey {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public PdfName Key;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public PdfObject2 Owner;
    public PairKey(PdfName key, PdfObject2 owner) {
        Key = key;
        Owner = owner;
    }
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public static readonly PairKey Empty = new PairKey(null, null);
    /// <summary>
    /// The right side is a boxed object, and anything that is not a PairKey, including null, is
    /// never equal.
    /// </summary>
    public static bool operator ==(PairKey left, object right) {
        bool equal = false;
        if (right == null || !(right is PairKey)) {
            equal = false;
        } else {
            PairKey other = (PairKey)right;
            equal = other.Key == left.Key && (object)left.Owner == (object)other.Owner;
        }
        return equal;
    }
    public static bool operator !=(PairKey left, object right) {
        return !(left == right);
    }
    public override bool Equals(object obj) {
        return this == obj;
    }
    public override int GetHashCode() {
        return base.GetHashCode();
    }
}

/// <summary>
/// entries stores every added value, and TypedEntries holds the subset whose runtime type is
/// exactly EmbeddedFont2, so Add updates both together.
/// </summary>
internal sealed class PropertyBag {
    private System.Collections.Generic.Dictionary<string, object> entries;
    internal System.Collections.Generic.Dictionary<string, EmbeddedFont2> TypedEntries = new System.Collections.Generic.Dictionary<string, EmbeddedFont2>();
    public PropertyBag() {
        entries = new System.Collections.Generic.Dictionary<string, object>();
    }
    public System.Collections.Generic.Dictionary<string, object> GetEntries() {
        return entries;
    }
    /// <summary>
    /// Reading a missing key returns null rather than throwing. Writing rejects null keys and
    /// values and overwrites any existing entry without touching TypedEntries.
    /// </summary>
    public object this[string key] {
        get {
            if (key == null) {
                throw new System.ArgumentNullException(StringResolver.Decode(-75579683));
            }
            if (!entries.ContainsKey(key)) {
                return null;
            }
            return entries[key];
        }
        set {
            if (value == null) {
                throw new System.ArgumentNullException(StringResolver.Decode(-75579672));
            }
            if (key == null) {
                throw new System.ArgumentNullException(StringResolver.Decode(-75579673));
            }
            entries[key] = value;
        }
    }
    /// <summary>
    /// Compares the font names of every ordered pair, so the cost is quadratic in the count; an
    /// empty or single-entry bag returns true.
    /// </summary>
    public bool AllSameKind() {
        bool allSame = true;
        foreach (System.Collections.Generic.KeyValuePair<string, EmbeddedFont2> outer in TypedEntries) {
            foreach (System.Collections.Generic.KeyValuePair<string, EmbeddedFont2> inner in TypedEntries) {
                if (outer.Value.GetFontName() != inner.Value.GetFontName()) {
                    allSame = false;
                }
            }
        }
        return allSame;
    }
    /// <summary>
    /// One reserved key is ignored and an existing key keeps its first value. A subclass of
    /// EmbeddedFont2 fails the exact type test and is not mirrored.
    /// </summary>
    public void Add(string key, object value) {
        if (string.Equals(key, StringResolver.Decode(-75579662))) {
            return;
        }
        if (!entries.ContainsKey(key)) {
            entries.Add(key, value);
            if (value.GetType() == typeof(EmbeddedFont2)) {
                TypedEntries.Add(key, value as EmbeddedFont2);
            }
        }
    }
    public bool Contains(string key) {
        return entries.ContainsKey(key);
    }
    /// <summary>
    /// Clears and nulls both dictionaries, so it must be the last call on the bag, since other
    /// members use the fields without null checks.
    /// </summary>
    internal void Release() {
        if (entries != null) {
            entries.Clear();
            entries = null;
        }
        if (TypedEntries != null) {
            TypedEntries.Clear();
            TypedEntries = null;
        }
    }
}

/// <summary>
/// Adds a shape reference to the bounds and page held by the base.
/// </summary>
internal sealed class ViewState : BoundedElement2 {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ShapeBase layout;
    internal ViewState(System.Drawing.RectangleF bounds, PdfPage4 page, ShapeBase shape) : base(bounds, page) {
        layout = shape;
    }
    public ShapeBase GetLayout() {
        return layout;
    }
}

/// <summary>
/// The setters are private, so values change only through ReadFrom.
/// </summary>
internal sealed class Position {
    private ushort x;
    private short y;
    public ushort X() {
        return x;
    }
    private void SetX(ushort value) {
        x = value;
    }
    public short Y() {
        return y;
    }
    private void SetY(short value) {
        y = value;
    }
    /// <summary>
    /// Reads X as unsigned 16-bit and then Y as signed 16-bit, and WriteTo uses the same order so a
    /// written record reads back unchanged.
    /// </summary>
    public void ReadFrom(BinaryPacketReader reader) {
        SetX(reader.ReadUInt16());
        SetY(reader.ReadInt16());
    }
    public void WriteTo(BinarySerializer writer) {
        writer.WriteUInt16(X());
        writer.WriteInt16(Y());
    }
}

internal class ObservedOptions : NodeBase {
    private bool enabled;
    private ItemCollection15 options;
    public virtual bool GetEnabled() {
        return enabled;
    }
    public virtual void SetEnabled(bool value) {
        enabled = value;
    }
    /// <summary>
    /// The collection is created on first access and registered with the observers under one name
    /// at that moment, so each instance registers it once.
    /// </summary>
    public ItemCollection15 GetOptions() {
        if (options == null) {
            options = new ItemCollection15();
            GetObservers().Register(StringResolver.Decode(-75577849), (ISource)options);
        }
        return options;
    }
}

internal sealed class StateReleaser {
    /// <summary>
    /// Reads and discards a value from ReadByte2 and one from ReadUInt16Value, only moving the
    /// reader past them.
    /// </summary>
    public void ReleaseState(BinaryDataReader2 reader) {
        reader.ReadByte2();
        reader.ReadUInt16Value();
    }
}
