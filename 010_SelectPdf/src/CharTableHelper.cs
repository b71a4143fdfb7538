/// <summary>
/// Builds lookup tables for character encodings and makes short random uppercase strings.
/// FillRangeTable writes consecutive numbers into a 256-slot int table. BuildByteMap expands a flat
/// list of runs and ranges into a code-to-value ByteMap. LoadFromSource turns a stream node into a
/// CodePageTable by running its bytes through ScriptRunner, or builds a table when handed the
/// AttributeKey marker. Both random-string helpers use the same letter formula.
/// </summary>
internal sealed class CharTableHelper {
    private static readonly global::System.Collections.Generic.Dictionary<string, CodePageTable> tables = new global::System.Collections.Generic.Dictionary<string, CodePageTable>();

    /// <returns>The given string, but with 6 random chars and a plus sign prepended</returns>
    public static string CreateRandomPrefixed(string text) {
        // Capacity is six letters plus the '+' plus the text.
        global::System.Text.StringBuilder builder = new global::System.Text.StringBuilder(text.Length + 7);
        for (int index = 0; index < 6; index++) {
            // Scales the random double by 26 and offsets it by 65, so a draw in [0,1) lands on
            // codes 65 to 90, the uppercase ASCII letters; for example, 0.5 gives 78.
            builder.Append((char)(ushort)(DataHelper.NextRandomDouble() * 26d + 65d));
            continue;
        }
        builder.Append('+').Append(text);
        return builder.ToString();
    }

    internal static CodePageTable LoadFromSource(Value source) {
        IParser parser = null;
        CodePageTable table = null;
        if (source is AttributeNode) {
            try {
                ByteReader reader = new ByteReader(((AttributeNode)source).GetData());
                parser = reader;
                CodePageTable loaded = new CodePageTable();
                table = loaded;
                // Parsing fills the new table in place, so a failure partway leaves it half-built;
                // the catch below discards it.
                ScriptRunner.RunScript(string.Empty, loaded, parser);
            }
            catch (global::System.Exception) {
                // Any parse failure is only logged, and the built-in default table is used so
                // callers still get a usable table.
                LogFactory.GetLogger(typeof(CodePageTable)).Warn(StringTable.Get(-1703008981));
                table = CodePageTable.Default;
            }
        }
        else if (AttributeKey.Instance.Equals(source)) {
            table = CodePageTable.BuildTable();
        }

        // Stays null for any source that is neither a stream node nor the AttributeKey marker.
        return table;
    }

    /// <returns>7 random chars</returns>
    internal static string CreateRandomLetters() {
        global::System.Text.StringBuilder builder = new global::System.Text.StringBuilder();
        for (int index = 0; index < 7; index++) {
            builder.Append((char)(ushort)(DataHelper.NextRandomDouble() * 26d + 65d));
            continue;
        }
        return builder.ToString();
    }

    internal static int[] FillRangeTable(NodeList values, int start, int defaultValue) {
        int[] table = new int[256];
        for (int index = 0; index < table.Length; index++) {
            // Every slot starts at defaultValue, so slots the list does not reach keep it.
            table[index] = defaultValue;
        }

        // A null list is only logged and still yields the fully defaulted table.
        if (values == null) {
            LogFactory.GetLogger(typeof(CharTableHelper)).Debug(StringTable.Get(-1702972696));
            return table;
        }

        // Entry i goes to slot start+i, and entries that would pass slot 255 are dropped. For
        // example, start 32 with [250, 300, null] sets slot 32 to 250, slot 33 to 300 and slot 34
        // to defaultValue.
        for (int offset = 0; offset < values.GetCount() && start + offset < 256; offset++) {
            NumberValue number = values.GetNumber(offset);
            table[start + offset] = number != null ? number.IntValue() : defaultValue;
        }

        return table;
    }

    internal static ByteMap BuildByteMap(NodeList values) {
        int index, code;
        ByteMap map = new ByteMap();
        if (values == null) {
            return map;
        }

        // The list is read as groups that begin with a code. The code is followed either by a list
        // of values for consecutive codes, or by a last code and one target for the whole span.
        // The loop index is advanced inside the body to consume each group. For example, [10,
        // [5,6], 20, 22, 7] maps 10→5, 11→6, and 20, 21, 22→7.
        for (index = 0; index < values.GetCount(); index++) {
            code = values.GetNumber(index).IntValue();
            int inner;
            Value entry = values.GetItem(++index);
            if (entry.IsList()) {
                NodeList list = (NodeList)entry;
                for (inner = 0; inner < list.GetCount(); inner++) {
                    int mapped = list.GetNumber(inner).IntValue();
                    // code is post-incremented, so each list element goes to the next code.
                    map.Put(code++, mapped);
                }
            }
            else {
                int last = ((NumberValue)entry).IntValue();
                // Consumes the third entry of a range group, the value shared by every code up to
                // last.
                int target = values.GetNumber(++index).IntValue();
                for (; code <= last; code++) {
                    map.Put(code, target);
                }
            }
        }

        return map;
    }
}
