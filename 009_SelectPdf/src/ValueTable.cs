/*
 * Parses a block of font operator data of fixed length. Apply reads exactly length bytes and
 * splits them into operands and operator bytes. Each operator stores the operands collected since
 * the previous operator under its key. The getters then look up a key, fall back to the key's Tag
 * default when the key is absent, and throw when neither exists. Apply must run first, since the
 * map is null until then.
 */
using System;
using System.Collections.Generic;

internal class ValueTable : SourceReader {
    private readonly int length;
    private Dictionary<ByteKey2, ObjectDeque> values;

    public ValueTable(FontFile2 font, long offset, int length) : base(font, offset) {
        this.length = length;
    }

    protected Dictionary<ByteKey2, ObjectDeque> GetValueMap() {
        return values;
    }

    private void SetValueMap(Dictionary<ByteKey2, ObjectDeque> map) {
        values = map;
    }

    /// <summary>
    /// End of the block: the current position plus the fixed length given to the constructor.
    /// </summary>
    public long GetEndOffset() {
        return GetPosition() + length;
    }

    /// <summary>
    /// Because byte is unsigned, the lower bound always holds; only values 0 to 21 are operators,
    /// and every other byte starts an operand.
    /// </summary>
    private static bool IsOperator(byte value) {
        if (0 <= value) {
            return value <= 21;
        }
        else {
            return false;
        }
    }

    private static bool IsEscape(byte value) {
        return value == 12;
    }

    /// <summary>
    /// Reads the last operand stored for the key through PopLastInt. An absent key falls back to
    /// the Tag default cast to int.
    /// </summary>
    protected int GetInt(ByteKey2 key) {
        Dictionary<ByteKey2, ObjectDeque> map = GetValueMap();
        ByteKey2 lookupKey = key;
        ObjectDeque found;
        if (map.TryGetValue(lookupKey, out found)) {
            ObjectDeque operands = found;
            return operands.PopLastInt();
        }
        else if (key.Tag() != null) {
            return (int)key.Tag();
        }

        throw new ArgumentException(StringResolver.Decode(-75588162));
    }

    protected ObjectDeque GetItem(ByteKey2 key) {
        Dictionary<ByteKey2, ObjectDeque> map = GetValueMap();
        ByteKey2 lookupKey = key;
        ObjectDeque found;
        if (map.TryGetValue(lookupKey, out found)) {
            ObjectDeque operands = found;
            return operands;
        }

        throw new ArgumentException(StringResolver.Decode(-75588162));
    }

    protected double GetDouble(ByteKey2 key) {
        Dictionary<ByteKey2, ObjectDeque> map = GetValueMap();
        ByteKey2 lookupKey = key;
        ObjectDeque found;
        if (map.TryGetValue(lookupKey, out found)) {
            ObjectDeque operands = found;
            return operands.PopLastDouble();
        }
        else if (key.Tag() != null) {
            return (double)key.Tag();
        }

        throw new ArgumentException(StringResolver.Decode(-75588162));
    }

    /// <summary>
    /// Drains the stored deque front to back, so a second call for the same key finds it empty. An
    /// absent key falls back to a Tag that must be an ObjectList2.
    /// </summary>
    protected ObjectList2 GetList(ByteKey2 key) {
        ObjectDeque operands;
        if (GetValueMap().TryGetValue(key, out operands)) {
            ObjectList2 list = new ObjectList2();
            while (operands.GetCount() > 0) {
                list.Add(operands.RemoveFirst());
            }

            return list;
        }
        else if (key.Tag() != null) {
            return (ObjectList2)key.Tag();
        }

        throw new ArgumentException(StringResolver.Decode(-75588162));
    }

    public override void Apply(BinaryDataReader2 reader) {
        byte[] data = new byte[length];
        reader.ReadBytes(data, length);
        ValueReader2 parser = new ValueReader2(data, ConverterBase2.GetReadRegistry());
        SetValueMap(new Dictionary<ByteKey2, ObjectDeque>());
        ObjectDeque operands = new ObjectDeque();
        while (!parser.IsAtEnd()) {
            byte next = parser.PeekByteAt(0);
            if (IsOperator(next)) {
                ByteKey2 key;
                // Byte 12 is an escape: it and the byte after it are combined into one key. For
                // example, 12 followed by 7 makes a single key, not two operators.
                if (IsEscape(next)) {
                    key = new ByteKey2(Conversions.CombineBytes(new byte[] { parser.ReadByte(), parser.ReadByte() }));
                }
                else {
                    key = new ByteKey2(parser.ReadByte());
                }

                // If the same operator appears again, its operands replace the earlier ones.
                // Operands after the last operator are never stored.
                GetValueMap()[key] = operands;
                // A new deque per operator keeps each key's operands separate from the next run.
                operands = new ObjectDeque();
                continue;
            }

            operands.AddLast(parser.ReadOperand());
        }
    }
}
