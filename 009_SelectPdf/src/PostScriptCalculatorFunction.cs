/// <summary>
/// Evaluates a stack program read from the function's stream. The constructor reads the filter
/// names, decodes the stream bytes through them, and splits the text into NUMBER and OPERATOR
/// tokens; a nested procedure stays one OPERATOR token. Each Evaluate resets a fixed 100-slot
/// stack, pushes the inputs, runs the tokens through Execute and copies the bottom slots into the
/// output array. Stack entries carry a type code kept in step with the values: 2 marks numbers and
/// 4 marks boolean results of comparisons. Every operator shares Pop, Push and lastType, including
/// the recursive runs of conditional procedures.
/// </summary>
internal sealed class PostScriptCalculatorFunction : RangeMapper
{
    private PdfStream2 stream;

    private string[] filters;

    /// <summary>
    /// Index of the next free slot. Pop decrements it even on an empty stack, so it can go
    /// negative, and Push keeps counting past the 100-slot end without storing anything.
    /// </summary>
    private int stackPointer;

    private System.Collections.Generic.List<Credentials> tokens;

    private double[] stackValues;

    /// <summary>
    /// Type code for each slot: 2 for numbers, 4 for booleans, and 0 for slots never written.
    /// </summary>
    private int[] stackTypes;

    /// <summary>
    /// Type of the value most recently popped; operators read it right after Pop to keep or test
    /// the operand's type.
    /// </summary>
    private int lastType;

    public PostScriptCalculatorFunction(PropertyBag3 dictionary)
        : base(dictionary)
    {
        stream = dictionary as PdfStream2;
        // Filters must be read before LoadProgram because decoding consults GetFilters; a
        // dictionary that is not a stream gets no token list.
        ReadFilters(dictionary);
        if (stream != null)
        {
            LoadProgram(stream);
        }
    }

    internal int GetOutputCount()
    {
        // The output range holds a min/max pair for each output, so six range numbers mean three
        // outputs.
        return GetOutputRange().GetCount() / 2;
    }

    internal string[] GetFilters()
    {
        return filters;
    }

    internal void SetFilters(string[] value)
    {
        filters = value;
    }

    private void LoadProgram(PdfStream2 programStream)
    {
        tokens = new System.Collections.Generic.List<Credentials>();
        // The decoded bytes are read as UTF-8 text before tokenizing.
        byte[] data = DecodeStreamData(programStream);
        string program = System.Text.Encoding.UTF8.GetString(data, 0, data.Length);
        Tokenize(program, out tokens);
    }

    private byte[] DecodeStreamData(PdfStream2 programStream)
    {
        System.IO.MemoryStream decoded = new System.IO.MemoryStream();
        // Filters apply in listed order, and each decoded result becomes the next filter's source;
        // when there is no filter entry, the raw stream bytes are returned.
        if (GetFilters() != null)
        {
            System.IO.MemoryStream source = programStream.GetStream();
            for (int index = 0; index < GetFilters().Length; index++)
            {
                string filter = GetFilters()[index];
                if (filter == StringResolver.Decode(-75518807) || filter == StringResolver.Decode(-75518809))
                {
                    // Either of two filter names selects Ascii85Decoder; every other name is
                    // treated as deflate data.
                    decoded = DecodeAscii85(source);
                    decoded.Position = 0L;
                }
                else
                {
                    // A failing inflate is swallowed and decoded keeps its previous stream. On the
                    // first filter that is the empty stream created above, so the result is no
                    // bytes.
                    try
                    {
                        decoded = Inflate(source);
                    }
                    catch
                    {
                    }
                }

                source = decoded;
            }

            return decoded.ToArray();
        }

        return programStream.GetBytes();
    }

    protected override double[] Evaluate(double[] input)
    {
        double[] output = new double[GetOutputCount()];
        InitializeStack(input);
        Execute(tokens);
        if (GetInputRange().GetCount() / 2 == 1)
        {
            for (int index = 0, count = GetOutputRange().GetCount() / 2; index < count; index++)
            {
                // Outputs come from the bottom slots upward, not from the top, and each is rounded
                // to float precision before being stored as a double.
                output[index] = (float)stackValues[index];
            }
        }
        else
        {
            for (int index = 0, count = GetOutputRange().GetCount() / 2; index < count; index++)
            {
                output[index] = (float)stackValues[index];
            }
        }

        return output;
    }

    private void ReadFilters(PropertyBag3 dictionary)
    {
        // The filter entry may be a single name, an array of names, or a reference to such an
        // array; any other form leaves filters null, so the stream is used undecoded.
        if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75501114))))
        {
            PdfName name = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75501114))] as PdfName;
            if (name != null)
            {
                filters = new string[1];
                filters[0] = name.GetName();
                return;
            }

            ObjectArray2 array = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75501114))] as ObjectArray2;
            if (array != null)
            {
                filters = new string[array.GetCount()];
                for (int index = 0; index < array.GetCount(); index++)
                {
                    filters[index] = (array[index] as PdfName).GetName();
                }

                return;
            }

            ValueReference reference = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75501114))] as ValueReference;
            if (reference != null)
            {
                int index;
                ObjectArray2 referenced = reference.GetValue() as ObjectArray2;
                filters = new string[referenced.GetCount()];
                for (index = 0; index < referenced.GetCount(); index++)
                {
                    filters[index] = (referenced[index] as PdfName).GetName();
                }

                return;
            }
        }
    }

    private System.IO.MemoryStream Inflate(System.IO.MemoryStream compressed)
    {
        // Rewinds, then skips the two-byte zlib header, since DeflateStream reads raw deflate
        // data; leaveOpen keeps the source stream open.
        compressed.Position = 0L;
        compressed.ReadByte();
        compressed.ReadByte();
        System.IO.Compression.DeflateStream inflater = new System.IO.Compression.DeflateStream(compressed, System.IO.Compression.CompressionMode.Decompress, true);
        byte[] buffer = new byte[4096];
        System.IO.MemoryStream output = new System.IO.MemoryStream();
        while (true)
        {
            // Reads 4096-byte chunks until Read reports no more data.
            int read = inflater.Read(buffer, 0, 4096);
            if (read <= 0)
            {
                break;
            }

            output.Write(buffer, 0, read);
        }

        return output;
    }

    private System.IO.MemoryStream DecodeAscii85(System.IO.MemoryStream encoded)
    {
        Ascii85Decoder decoder = new Ascii85Decoder();
        byte[] data = decoder.Decode(encoded.ToArray());
        // The stream is writable and exposes its buffer, with Position at 0 so that the next
        // filter or ToArray starts at the beginning.
        return new System.IO.MemoryStream(data, 0, data.Length, true, true) { Position = 0L };
    }

    private void Tokenize(string text, out System.Collections.Generic.List<Credentials> result)
    {
        int index;
        string procedure;
        string[] parts;
        int depth;
        System.Collections.Generic.List<Credentials> list = new System.Collections.Generic.List<Credentials>();
        depth = 0;
        procedure = string.Empty;
        // When the text contains the searched string, newline characters become spaces, so words
        // split only on spaces.
        if (text.Contains(StringResolver.Decode(-75673153)))
        {
            text = text.Replace('\n', ' ');
        }

        if (text.Contains(StringResolver.Decode(-75590160)))
        {
            // Rewrites one string as the separator that is also used below to join words inside a
            // procedure.
            text = text.Replace(StringResolver.Decode(-75590160), StringResolver.Decode(-75665965));
        }

        // One enclosing brace pair is removed, so the program body is tokenized rather than kept
        // as a single procedure.
        if (text.Length > 0 && text[0] == '{' && text[text.Length - 1] == '}')
        {
            text = text.Substring(1, text.Length - 2);
        }

        // Only one leading space and one trailing space are trimmed; runs of spaces still produce
        // empty words from Split.
        if (text.Length > 0 && text[0] == ' ')
        {
            text = text.Substring(1, text.Length - 1);
        }

        if (text.Length > 0 && text[text.Length - 1] == ' ')
        {
            text = text.Substring(0, text.Length - 1);
        }

        parts = text.Split(new char[] { ' ' });
        for (index = 0; index < parts.Length; index++)
        {
            // Depth counts words containing the opening or closing marker, once per word even if a
            // word holds several markers.
            if (parts[index].Contains(StringResolver.Decode(-75684643)))
            {
                depth++;
            }

            if (parts[index].Contains(StringResolver.Decode(-75684635)))
            {
                depth--;
                // When depth returns to 0, the collected words plus this closing word become one
                // OPERATOR token; for example, an opening word, a middle word and a closing word
                // become one token of all three, joined by the separator.
                if (depth == 0)
                {
                    procedure += parts[index];
                    list.Add(new Credentials(TokenKind.OPERATOR, procedure));
                    procedure = string.Empty;
                    continue;
                }
            }

            if (depth > 0)
            {
                procedure += parts[index];
                procedure += StringResolver.Decode(-75665965);
            }
            else
            {
                // A leading sign or digit makes a NUMBER, and anything else makes an OPERATOR. An
                // empty word, produced by doubled spaces, throws on chars[0] and is dropped by the
                // catch.
                char[] chars = parts[index].ToCharArray();
                try
                {
                    switch (chars[0])
                    {
                        case '+':
                        case '-':
                        case '0':
                        case '1':
                        case '2':
                        case '3':
                        case '4':
                        case '5':
                        case '6':
                        case '7':
                        case '8':
                        case '9':
                            list.Add(new Credentials(TokenKind.NUMBER, parts[index]));
                            break;
                        default:
                            list.Add(new Credentials(TokenKind.OPERATOR, parts[index]));
                            break;
                    }
                }
                catch
                {
                }
            }
        }

        result = list;
    }

    private double Pop()
    {
        // Decrements first. On an empty stack it returns 0, leaves lastType unchanged and leaves
        // the pointer at -1, so the next Push stores nothing and only brings the pointer back to
        // 0.
        stackPointer--;
        double value = 0;
        if (stackPointer >= 0)
        {
            value = stackValues[stackPointer];
            lastType = stackTypes[stackPointer];
        }

        return value;
    }

    private void Push(double value, int type)
    {
        // Only slots 0 to 99 are written, but the pointer always advances, so pushes past the end
        // are lost yet still counted.
        if (stackPointer <= 99 && stackPointer >= 0)
        {
            stackValues[stackPointer] = value;
            stackTypes[stackPointer] = type;
        }

        stackPointer++;
    }

    private void Copy(double count)
    {
        double[] values;
        int index, pushIndex, copyIndex;
        // The count is clamped to the stack size. Nothing is copied for a zero or negative count,
        // or when lastType, still the type of the count Execute just popped, is not numeric.
        int length = (int)count;
        if (length > stackValues.Length)
        {
            length = stackValues.Length;
        }

        if (lastType == 2)
        {
            if (length > 0)
            {
                values = new double[length];
                int[] types = new int[length];
                // The top n values are popped, pushed back in their original order, then pushed
                // again; for example, 1 2 3 with count 2 becomes 1 2 3 2 3.
                for (index = 0; index < values.Length; index++)
                {
                    values[index] = Pop();
                    types[index] = lastType;
                }

                for (pushIndex = values.Length; pushIndex > 0; pushIndex--)
                {
                    Push(values[pushIndex - 1], types[pushIndex - 1]);
                }

                for (copyIndex = values.Length; copyIndex > 0; copyIndex--)
                {
                    Push(values[copyIndex - 1], types[copyIndex - 1]);
                }
            }
        }
    }

    private void Duplicate()
    {
        double value = Pop();
        int type = lastType;
        Push(value, type);
        Push(value, type);
    }

    private void Index()
    {
        int popIndex, pushIndex;
        // A position of 0 duplicates the top value; a negative position is consumed and nothing is
        // pushed.
        int position = (int)Pop();
        if (position == 0)
        {
            Duplicate();
            return;
        }

        if (position > 0)
        {
            if (position > stackValues.Length)
            {
                position = stackValues.Length;
            }

            // Pops the n values above the target, takes the target, restores everything and pushes
            // a copy of the target; for example, a b c with position 2 becomes a b c a.
            double[] values = new double[position];
            int[] types = new int[position];
            for (popIndex = 0; popIndex < values.Length; popIndex++)
            {
                values[popIndex] = Pop();
                types[popIndex] = lastType;
            }

            double target = Pop();
            int targetType = lastType;
            Push(target, targetType);
            for (pushIndex = values.Length; pushIndex > 0; pushIndex--)
            {
                Push(values[pushIndex - 1], types[pushIndex - 1]);
            }

            Push(target, targetType);
        }
    }

    private void Roll()
    {
        int shift = (int)Pop();
        int count = (int)Pop();
        // The count is clamped to the current stack depth; a shift of 0 leaves the stack
        // unchanged.
        if (count > stackPointer)
        {
            count = stackPointer;
        }

        int index;
        if (shift > 0)
        {
            // A positive shift moves the top shift values beneath the next count minus shift
            // values, and a shift not less than count returns without change. For example, 1 2 3
            // with count 3 and shift 1 gives upper [3] and lower [2, 1], pushed back as 3 1 2.
            if (count - shift <= 0)
            {
                return;
            }

            double[] upperValues = new double[shift];
            int[] upperTypes = new int[shift];
            double[] lowerValues = new double[count - shift];
            int[] lowerTypes = new int[count - shift];
            for (index = 0; index < upperValues.Length; index++)
            {
                upperValues[index] = Pop();
                upperTypes[index] = lastType;
            }

            for (index = 0; index < lowerValues.Length; index++)
            {
                lowerValues[index] = Pop();
                lowerTypes[index] = lastType;
            }

            for (index = upperValues.Length; index > 0; index--)
            {
                Push(upperValues[index - 1], upperTypes[index - 1]);
            }

            for (index = lowerValues.Length; index > 0; index--)
            {
                Push(lowerValues[index - 1], lowerTypes[index - 1]);
            }

            return;
        }

        if (shift < 0)
        {
            // A negative shift moves the top count minus shift values beneath the rest. For
            // example, 1 2 3 with count 3 and shift -1 pops 3 and 2 as upper and 1 as lower,
            // giving 2 3 1; a shift larger than count returns unchanged.
            shift = -shift;
            if (shift < 0 || count - shift < 0)
            {
                return;
            }

            double[] upperValues = new double[count - shift];
            int[] upperTypes = new int[count - shift];
            double[] lowerValues = new double[shift];
            int[] lowerTypes = new int[shift];
            for (index = 0; index < upperValues.Length; index++)
            {
                upperValues[index] = Pop();
                upperTypes[index] = lastType;
            }

            for (index = 0; index < lowerValues.Length; index++)
            {
                lowerValues[index] = Pop();
                lowerTypes[index] = lastType;
            }

            for (index = upperValues.Length; index > 0; index--)
            {
                Push(upperValues[index - 1], upperTypes[index - 1]);
            }

            for (index = lowerValues.Length; index > 0; index--)
            {
                Push(lowerValues[index - 1], lowerTypes[index - 1]);
            }
        }
    }

    private void Execute(System.Collections.Generic.List<Credentials> program)
    {
        double value1, value2;
        int type1, type2, shiftValue, shiftCount;
        // Procedure slots are local to each Execute call, so nested runs keep their own. A
        // procedure token fills the then slot first, then the else slot, and each slot is cleared
        // after the conditional that uses it.
        System.Collections.Generic.List<Credentials> thenProcedure = new System.Collections.Generic.List<Credentials>();
        System.Collections.Generic.List<Credentials> elseProcedure = new System.Collections.Generic.List<Credentials>();
        foreach (Credentials token in program)
        {
            if (token.GetOwner() == TokenKind.NUMBER)
            {
                float number;
                // A NUMBER that fails to parse pushes 0, because TryParse leaves number at 0;
                // parsing uses the invariant culture, so '.' is the decimal point.
                float.TryParse(token.GetIdentifier(), System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out number);
                Push(number, 2);
                continue;
            }

            // A token holding both of the markers used by Tokenize is a procedure; it is
            // re-tokenized here and then still falls through to the operator comparisons.
            if (token.GetIdentifier().Contains(StringResolver.Decode(-75684643)) && token.GetIdentifier().Contains(StringResolver.Decode(-75684635)))
            {
                if (thenProcedure.Count == 0)
                {
                    Tokenize(token.GetIdentifier(), out thenProcedure);
                }
                else if (elseProcedure.Count == 0)
                {
                    Tokenize(token.GetIdentifier(), out elseProcedure);
                }
            }

            string op = token.GetIdentifier();
            if (op == StringResolver.Decode(-75588830))
            {
                // Pops the condition. Any positive value, such as boolean 1, runs the then
                // procedure, and the slot is cleared either way.
                if (Pop() > 0)
                {
                    Execute(thenProcedure);
                }

                thenProcedure.Clear();
            }
            else if (op == StringResolver.Decode(-75588805))
            {
                // Runs the then procedure for a positive condition and the else procedure
                // otherwise, then clears both slots.
                if (Pop() > 0)
                {
                    Execute(thenProcedure);
                }
                else
                {
                    Execute(elseProcedure);
                }

                thenProcedure.Clear();
                elseProcedure.Clear();
            }
            else if (op == StringResolver.Decode(-75590263))
            {
                // Pops two values and discards them.
                value2 = Pop();
                value1 = Pop();
            }
            else if (op == StringResolver.Decode(-75661736))
            {
                value1 = Pop();
            }
            else if (op == StringResolver.Decode(-75590306))
            {
                // Absolute value, always pushed as a number.
                value1 = Pop();
                if (value1 < 0)
                {
                    Push(-value1, 2);
                }
                else
                {
                    Push(value1, 2);
                }
            }
            else if (op == StringResolver.Decode(-75590302))
            {
                value1 = Pop();
                value2 = Pop();
                Push(value1 + value2, 2);
            }
            else if (op == StringResolver.Decode(-75590280))
            {
                value1 = Pop();
                type1 = lastType;
                value2 = Pop();
                type2 = lastType;
                // Bitwise AND works only on two numbers or two booleans; mixed types consume both
                // operands and push nothing.
                if (type1 == 2 && type2 == 2)
                {
                    Push((int)value1 & (int)value2, 2);
                }
                else if (type1 == 4 && type2 == 4)
                {
                    Push((int)value1 & (int)value2, 4);
                }
            }
            else if (op == StringResolver.Decode(-75590934))
            {
                value2 = Pop();
                value1 = Pop();
                // The deeper value is the numerator, and the angle is in degrees folded into the
                // range 0 to 360; for example, 1 0 gives 90, 0 -1 gives 180 and -1 0 gives 270.
                double angle = System.Math.Atan2(value1, value2) * 180.0 / System.Math.PI;
                if (angle < 0)
                {
                    angle += 360.0;
                }

                Push(angle, 2);
            }
            else if (op == StringResolver.Decode(-75591034))
            {
                shiftCount = (int)Pop();
                type2 = lastType;
                shiftValue = (int)Pop();
                type1 = lastType;
                // The deeper value is shifted as an int: a positive count shifts left and a
                // negative count shifts right keeping the sign, so 1 3 gives 8 and -8 -1 gives -4.
                if (shiftCount > 0)
                {
                    shiftValue <<= shiftCount;
                }

                if (shiftCount < 0)
                {
                    shiftValue >>= -shiftCount;
                }

                Push(shiftValue, 2);
            }
            else if (op == StringResolver.Decode(-75591008))
            {
                value1 = Pop();
                // Ceiling keeps the operand's type, unlike floor below, which always pushes a
                // number.
                Push(System.Math.Ceiling(value1), lastType);
            }
            else if (op == StringResolver.Decode(-75588854))
            {
                value1 = Pop();
                Copy(value1);
            }
            else if (op == StringResolver.Decode(-75590316))
            {
                value1 = Pop();
                // Cosine of an angle in degrees; the result keeps the operand's type.
                Push(System.Math.Cos(value1 * System.Math.PI / 180.0), lastType);
            }
            else if (op == StringResolver.Decode(-75590388))
            {
                // Truncates toward zero through an int cast and keeps the operand's type.
                value1 = (int)Pop();
                Push(value1, lastType);
            }
            else if (op == StringResolver.Decode(-75590374))
            {
                // Re-pushes the value unchanged as type 2, which turns a boolean into a number.
                value1 = Pop();
                Push(value1, 2);
            }
            else if (op == StringResolver.Decode(-75626751))
            {
                value2 = Pop();
                value1 = Pop();
                // Floating-point division; dividing by zero pushes infinity or NaN rather than
                // failing.
                Push(value1 / value2, 2);
            }
            else if (op == StringResolver.Decode(-75517252))
            {
                Duplicate();
            }
            else if (op == StringResolver.Decode(-75590266))
            {
                value2 = Pop();
                value1 = Pop();
                // Comparisons push 1 or 0 typed 4, which the conditionals treat as true only when
                // positive.
                if (value1 == value2)
                {
                    Push(1, 4);
                }
                else
                {
                    Push(0, 4);
                }
            }
            else if (op == StringResolver.Decode(-75588707))
            {
                value1 = Pop();
                type1 = lastType;
                value2 = Pop();
                type2 = lastType;
                // Pushing the former top first swaps the two top values, so a b becomes b a.
                Push(value1, type1);
                Push(value2, type2);
            }
            else if (op == StringResolver.Decode(-75590354))
            {
                value2 = Pop();
                value1 = Pop();
                // Raises the deeper value to the power of the top value; for example, 2 3 gives 8.
                Push(System.Math.Pow(value1, value2), 2);
            }
            else if (op == StringResolver.Decode(-75673265))
            {
                // Pushes boolean false as 0 typed 4; a later branch pushes true as 1.
                Push(0, 4);
            }
            else if (op == StringResolver.Decode(-75590990))
            {
                value1 = Pop();
                Push(System.Math.Floor(value1), 2);
            }
            else if (op == StringResolver.Decode(-75590241))
            {
                value2 = Pop();
                value1 = Pop();
                Push(value1 >= value2 ? 1 : 0, 4);
            }
            else if (op == StringResolver.Decode(-75590252))
            {
                value2 = Pop();
                value1 = Pop();
                Push(value1 > value2 ? 1 : 0, 4);
            }
            else if (op == StringResolver.Decode(-75590943))
            {
                value2 = Pop();
                value1 = Pop();
                // Quotient truncated toward zero: 7 2 gives 3 and -7 2 gives -3.
                Push(System.Math.Truncate(value1 / value2), 2);
            }
            else if (op == StringResolver.Decode(-75564224))
            {
                Index();
            }
            else if (op == StringResolver.Decode(-75590227))
            {
                value2 = Pop();
                value1 = Pop();
                Push(value1 <= value2 ? 1 : 0, 4);
            }
            else if (op == StringResolver.Decode(-75590214))
            {
                value1 = Pop();
                // Natural logarithm; an input of 0 gives negative infinity and a negative input
                // gives NaN.
                Push(System.Math.Log(value1), 2);
            }
            else if (op == StringResolver.Decode(-75590364))
            {
                value1 = Pop();
                Push(System.Math.Log10(value1), 2);
            }
            else if (op == StringResolver.Decode(-75590221))
            {
                value2 = Pop();
                value1 = Pop();
                Push(value1 < value2 ? 1 : 0, 4);
            }
            else if (op == StringResolver.Decode(-75590282))
            {
                value2 = Pop();
                value1 = Pop();
                // The remainder takes the dividend's sign: -7 2 gives -1.
                Push(value1 % value2, 2);
            }
            else if (op == StringResolver.Decode(-75590968))
            {
                value2 = Pop();
                value1 = Pop();
                Push(value1 * value2, 2);
            }
            else if (op == StringResolver.Decode(-75590328))
            {
                value2 = Pop();
                value1 = Pop();
                Push(!(value1 == value2) ? 1 : 0, 4);
            }
            else if (op == StringResolver.Decode(-75590350))
            {
                value1 = Pop();
                // Negation leaves 0 unchanged, so no negative zero is produced.
                Push(value1 != 0 ? -value1 : value1, 2);
            }
            else if (op == StringResolver.Decode(-75590970))
            {
                value1 = Pop();
                type1 = lastType;
                // Booleans 0 and 1 are inverted; any other value is bitwise complemented as an
                // int, so 5 gives -6.
                if (value1 == 0 && type1 == 4)
                {
                    Push(1, 4);
                }
                else if (value1 == 1 && type1 == 4)
                {
                    Push(0, 4);
                }
                else
                {
                    Push(~(int)value1, 2);
                }
            }
            else if (op == StringResolver.Decode(-75590335))
            {
                value2 = Pop();
                type2 = lastType;
                value1 = Pop();
                type1 = lastType;
                // Like AND above, this operator and the one at the end need matching operand types
                // and push nothing for mixed types.
                if (type1 == 4 && type2 == 4)
                {
                    Push((int)value1 | (int)value2, 4);
                }
                else if (type1 == 2 && type2 == 2)
                {
                    Push((int)value1 | (int)value2, 2);
                }
            }
            else if (op == StringResolver.Decode(-75588785))
            {
                Pop();
            }
            else if (op == StringResolver.Decode(-75590916))
            {
                Roll();
            }
            else if (op == StringResolver.Decode(-75591090))
            {
                value1 = Pop();
                // Rounds halves upward: 2.5 gives 3 and -2.5 gives -2.
                Push(System.Math.Floor(value1 + 0.5), 2);
            }
            else if (op == StringResolver.Decode(-75590948))
            {
                value1 = Pop();
                // Sine takes degrees like cosine but always pushes a number.
                Push(System.Math.Sin(value1 * System.Math.PI / 180.0), 2);
            }
            else if (op == StringResolver.Decode(-75591029))
            {
                value1 = Pop();
                // The square root of a negative value pushes NaN.
                Push(System.Math.Sqrt(value1), 2);
            }
            else if (op == StringResolver.Decode(-75626621))
            {
                value2 = Pop();
                value1 = Pop();
                Push(value1 - value2, 2);
            }
            else if (op == StringResolver.Decode(-75673253))
            {
                Push(1, 4);
            }
            else if (op == StringResolver.Decode(-75591023))
            {
                value1 = Pop();
                // Truncation toward zero: -2.7 gives -2 and 2.7 gives 2.
                value1 = value1 < 0 ? System.Math.Ceiling(value1) : System.Math.Floor(value1);
                Push(value1, 2);
            }
            else if (op == StringResolver.Decode(-75590384))
            {
                value2 = Pop();
                type2 = lastType;
                value1 = Pop();
                type1 = lastType;
                if (type1 == 4 && type2 == 4)
                {
                    Push((int)value1 ^ (int)value2, 4);
                }
                else if (type1 == 2 && type2 == 2)
                {
                    Push((int)value1 ^ (int)value2, 2);
                }
            }
        }
    }

    public void InitializeStack(double[] input)
    {
        // New 100-slot arrays and a reset pointer on each call, so no stack contents carry over
        // between evaluations.
        stackValues = new double[100];
        stackTypes = new int[100];
        stackPointer = 0;
        int count;
        for (int index = 0; index < 100; index++)
        {
            stackValues[index] = 0;
        }

        for (int index = 0; index < 100; index++)
        {
            stackTypes[index] = 0;
        }

        {
            count = input.Length;
            int index = 0;
            for (; index < count; index++)
            {
                // Inputs are pushed in order as numbers, so the first input is deepest and the
                // last is on top.
                Push(input[index], 2);
            }
        }
    }
}
