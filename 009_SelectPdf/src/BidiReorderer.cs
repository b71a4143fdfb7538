/// <summary>
/// Puts a logical-order string or glyph list that mixes left-to-right and right-to-left runs into
/// display order, and swaps a character for its mirror partner wherever that character sits at an
/// odd level. Both entry points follow one flow: BidiLevelResolver supplies one level byte per
/// item, InitMapping sets an identity permutation, ReorderRunLevels reverses runs inside that
/// permutation, decoded applies mirroring by source position, and the result is read back through
/// the permutation. The levels and the permutation are instance fields that every call overwrites,
/// so calls on one instance must not overlap. The constructor fills the mirror table once per
/// instance.
/// </summary>
sealed class BidiReorderer
{
    /// <summary>
    /// Permutation rebuilt on every call: mapping[k] is the source index of the item shown at
    /// display position k. It starts as the identity, and only Reverse changes it afterwards.
    /// </summary>
    int[] mapping;
    /// <summary>
    /// One level byte per source position, as returned by BidiLevelResolver.Resolve. An odd value
    /// marks a position that ReorderRunLevels reverses and decoded mirrors.
    /// </summary>
    byte[] verticalVariants;
    /// <summary>
    /// Mirror table from one code point to its partner. Most pairs are stored in both directions,
    /// so a lookup works from either side.
    /// </summary>
    System.Collections.Generic.Dictionary<int, int> verticalAlternatives = new System.Collections.Generic.Dictionary<int, int>();

    /// <summary>
    /// Fills the mirror table. Dictionary.Add throws ArgumentException when the key is already
    /// present, so a new pair must not reuse a code point that is already a key anywhere in this
    /// list; otherwise every construction of the class fails.
    /// </summary>
    internal BidiReorderer()
    {
        // ASCII bracket pairs, written as char literals cast to int. Each pair is added twice so
        // that both the opening and the closing form have a partner.
        verticalAlternatives.Add((int)'(', (int)')');
        verticalAlternatives.Add((int)')', (int)'(');

        verticalAlternatives.Add((int)'<', (int)'>');
        verticalAlternatives.Add((int)'>', (int)'<');

        verticalAlternatives.Add((int)'[', (int)']');
        verticalAlternatives.Add((int)']', (int)'[');

        verticalAlternatives.Add((int)'{', (int)'}');
        verticalAlternatives.Add((int)'}', (int)'{');

        // Without an explicit cast, these char literals still widen implicitly to the int key and
        // value.
        verticalAlternatives.Add('«', '»');
        verticalAlternatives.Add('»', '«');

        // From here on, entries are written as numeric code points. All of them are below 65536,
        // so they can match the single char values that decoded looks up.
        verticalAlternatives.Add(8249, 8250);
        verticalAlternatives.Add(8250, 8249);

        verticalAlternatives.Add(8261, 8262);
        verticalAlternatives.Add(8262, 8261);

        verticalAlternatives.Add(8317, 8318);
        verticalAlternatives.Add(8318, 8317);

        verticalAlternatives.Add(8333, 8334);
        verticalAlternatives.Add(8334, 8333);

        // Add widens the char casts back to int, so each stored key equals the number written.
        // Some pairs in this list are split: 8725 maps to 10741 here, and its reverse entry
        // appears much further down.
        verticalAlternatives.Add((char)8712, (char)8715);
        verticalAlternatives.Add((char)8713, (char)8716);
        verticalAlternatives.Add((char)8714, (char)8717);
        verticalAlternatives.Add((char)8715, (char)8712);
        verticalAlternatives.Add((char)8716, (char)8713);
        verticalAlternatives.Add((char)8717, (char)8714);
        verticalAlternatives.Add((char)8725, (char)10741);

        verticalAlternatives.Add((char)8764, (char)8765);
        verticalAlternatives.Add((char)8765, (char)8764);
        verticalAlternatives.Add((char)8771, (char)8909);
        verticalAlternatives.Add((char)8786, (char)8787);
        verticalAlternatives.Add((char)8787, (char)8786);
        verticalAlternatives.Add((char)8788, (char)8789);
        verticalAlternatives.Add((char)8789, (char)8788);

        verticalAlternatives.Add((char)8804, (char)8805);
        verticalAlternatives.Add((char)8805, (char)8804);
        verticalAlternatives.Add((char)8806, (char)8807);
        verticalAlternatives.Add((char)8807, (char)8806);
        verticalAlternatives.Add((char)8808, (char)8809);
        verticalAlternatives.Add((char)8809, (char)8808);
        verticalAlternatives.Add((char)8810, (char)8811);
        verticalAlternatives.Add((char)8811, (char)8810);
        verticalAlternatives.Add((char)8814, (char)8815);
        verticalAlternatives.Add((char)8815, (char)8814);
        verticalAlternatives.Add((char)8816, (char)8817);
        verticalAlternatives.Add((char)8817, (char)8816);
        verticalAlternatives.Add((char)8818, (char)8819);
        verticalAlternatives.Add((char)8819, (char)8818);
        verticalAlternatives.Add((char)8820, (char)8821);
        verticalAlternatives.Add((char)8821, (char)8820);
        verticalAlternatives.Add((char)8822, (char)8823);
        verticalAlternatives.Add((char)8823, (char)8822);
        verticalAlternatives.Add((char)8824, (char)8825);
        verticalAlternatives.Add((char)8825, (char)8824);
        verticalAlternatives.Add((char)8826, (char)8827);
        verticalAlternatives.Add((char)8827, (char)8826);
        verticalAlternatives.Add((char)8828, (char)8829);
        verticalAlternatives.Add((char)8829, (char)8828);
        verticalAlternatives.Add((char)8830, (char)8831);
        verticalAlternatives.Add((char)8831, (char)8830);
        verticalAlternatives.Add((char)8832, (char)8833);
        verticalAlternatives.Add((char)8833, (char)8832);
        verticalAlternatives.Add((char)8834, (char)8835);
        verticalAlternatives.Add((char)8835, (char)8834);
        verticalAlternatives.Add((char)8836, (char)8837);
        verticalAlternatives.Add((char)8837, (char)8836);
        verticalAlternatives.Add((char)8838, (char)8839);
        verticalAlternatives.Add((char)8839, (char)8838);
        verticalAlternatives.Add((char)8840, (char)8841);
        verticalAlternatives.Add((char)8841, (char)8840);
        verticalAlternatives.Add((char)8842, (char)8843);
        verticalAlternatives.Add((char)8843, (char)8842);

        verticalAlternatives.Add((char)8847, (char)8848);
        verticalAlternatives.Add((char)8848, (char)8847);
        verticalAlternatives.Add((char)8849, (char)8850);
        verticalAlternatives.Add((char)8850, (char)8849);

        // Another split pair: 8856 maps to 10680 here, and 10680 maps back further down. The same
        // holds for 8870, 8872, 8873 and 8875, whose reverse entries come after 10966.
        verticalAlternatives.Add((char)8856, (char)10680);
        verticalAlternatives.Add((char)8866, (char)8867);
        verticalAlternatives.Add((char)8867, (char)8866);
        verticalAlternatives.Add((char)8870, (char)10974);
        verticalAlternatives.Add((char)8872, (char)10980);
        verticalAlternatives.Add((char)8873, (char)10979);
        verticalAlternatives.Add((char)8875, (char)10981);

        verticalAlternatives.Add((char)8880, (char)8881);
        verticalAlternatives.Add((char)8881, (char)8880);
        verticalAlternatives.Add((char)8882, (char)8883);
        verticalAlternatives.Add((char)8883, (char)8882);
        verticalAlternatives.Add((char)8884, (char)8885);
        verticalAlternatives.Add((char)8885, (char)8884);
        verticalAlternatives.Add((char)8886, (char)8887);
        verticalAlternatives.Add((char)8887, (char)8886);

        verticalAlternatives.Add((char)8905, (char)8906);
        verticalAlternatives.Add((char)8906, (char)8905);
        verticalAlternatives.Add((char)8907, (char)8908);
        verticalAlternatives.Add((char)8908, (char)8907);
        verticalAlternatives.Add((char)8909, (char)8771);

        verticalAlternatives.Add((char)8912, (char)8913);
        verticalAlternatives.Add((char)8913, (char)8912);
        verticalAlternatives.Add((char)8918, (char)8919);
        verticalAlternatives.Add((char)8919, (char)8918);
        verticalAlternatives.Add((char)8920, (char)8921);
        verticalAlternatives.Add((char)8921, (char)8920);
        verticalAlternatives.Add((char)8922, (char)8923);
        verticalAlternatives.Add((char)8923, (char)8922);
        verticalAlternatives.Add((char)8924, (char)8925);
        verticalAlternatives.Add((char)8925, (char)8924);
        verticalAlternatives.Add((char)8926, (char)8927);
        verticalAlternatives.Add((char)8927, (char)8926);
        verticalAlternatives.Add((char)8928, (char)8929);
        verticalAlternatives.Add((char)8929, (char)8928);
        verticalAlternatives.Add((char)8930, (char)8931);
        verticalAlternatives.Add((char)8931, (char)8930);
        verticalAlternatives.Add((char)8932, (char)8933);
        verticalAlternatives.Add((char)8933, (char)8932);
        verticalAlternatives.Add((char)8934, (char)8935);
        verticalAlternatives.Add((char)8935, (char)8934);
        verticalAlternatives.Add((char)8936, (char)8937);
        verticalAlternatives.Add((char)8937, (char)8936);
        verticalAlternatives.Add((char)8938, (char)8939);
        verticalAlternatives.Add((char)8939, (char)8938);
        verticalAlternatives.Add((char)8940, (char)8941);
        verticalAlternatives.Add((char)8941, (char)8940);

        verticalAlternatives.Add((char)8944, (char)8945);
        verticalAlternatives.Add((char)8945, (char)8944);
        // These five keys map to partners whose reverse entries follow right after them, so each
        // of the ten code points resolves to the other member of its pair.
        verticalAlternatives.Add((char)8946, (char)8954);
        verticalAlternatives.Add((char)8947, (char)8955);
        verticalAlternatives.Add((char)8948, (char)8956);
        verticalAlternatives.Add((char)8950, (char)8957);
        verticalAlternatives.Add((char)8951, (char)8958);
        verticalAlternatives.Add((char)8954, (char)8946);
        verticalAlternatives.Add((char)8955, (char)8947);
        verticalAlternatives.Add((char)8956, (char)8948);
        verticalAlternatives.Add((char)8957, (char)8950);
        verticalAlternatives.Add((char)8958, (char)8951);

        verticalAlternatives.Add((char)8968, (char)8969);
        verticalAlternatives.Add((char)8969, (char)8968);
        verticalAlternatives.Add((char)8970, (char)8971);
        verticalAlternatives.Add((char)8971, (char)8970);

        verticalAlternatives.Add((char)9001, (char)9002);
        verticalAlternatives.Add((char)9002, (char)9001);
        verticalAlternatives.Add((char)10088, (char)10089);
        verticalAlternatives.Add((char)10089, (char)10088);
        verticalAlternatives.Add((char)10090, (char)10091);
        verticalAlternatives.Add((char)10091, (char)10090);
        verticalAlternatives.Add((char)10092, (char)10093);
        verticalAlternatives.Add((char)10093, (char)10092);
        verticalAlternatives.Add((char)10094, (char)10095);
        verticalAlternatives.Add((char)10095, (char)10094);
        verticalAlternatives.Add((char)10096, (char)10097);
        verticalAlternatives.Add((char)10097, (char)10096);
        verticalAlternatives.Add((char)10098, (char)10099);
        verticalAlternatives.Add((char)10099, (char)10098);
        verticalAlternatives.Add((char)10100, (char)10101);
        verticalAlternatives.Add((char)10101, (char)10100);
        verticalAlternatives.Add((char)10197, (char)10198);
        verticalAlternatives.Add((char)10198, (char)10197);
        verticalAlternatives.Add((char)10205, (char)10206);
        verticalAlternatives.Add((char)10206, (char)10205);
        verticalAlternatives.Add((char)10210, (char)10211);
        verticalAlternatives.Add((char)10211, (char)10210);
        verticalAlternatives.Add((char)10212, (char)10213);
        verticalAlternatives.Add((char)10213, (char)10212);
        verticalAlternatives.Add((char)10214, (char)10215);
        verticalAlternatives.Add((char)10215, (char)10214);
        verticalAlternatives.Add((char)10216, (char)10217);
        verticalAlternatives.Add((char)10217, (char)10216);
        verticalAlternatives.Add((char)10218, (char)10219);
        verticalAlternatives.Add((char)10219, (char)10218);

        verticalAlternatives.Add((char)10627, (char)10628);
        verticalAlternatives.Add((char)10628, (char)10627);
        verticalAlternatives.Add((char)10629, (char)10630);
        verticalAlternatives.Add((char)10630, (char)10629);
        verticalAlternatives.Add((char)10631, (char)10632);
        verticalAlternatives.Add((char)10632, (char)10631);
        verticalAlternatives.Add((char)10633, (char)10634);
        verticalAlternatives.Add((char)10634, (char)10633);
        verticalAlternatives.Add((char)10635, (char)10636);
        verticalAlternatives.Add((char)10636, (char)10635);
        verticalAlternatives.Add((char)10637, (char)10640);
        verticalAlternatives.Add((char)10638, (char)10639);
        verticalAlternatives.Add((char)10639, (char)10638);
        verticalAlternatives.Add((char)10640, (char)10637);
        verticalAlternatives.Add((char)10641, (char)10642);
        verticalAlternatives.Add((char)10642, (char)10641);
        verticalAlternatives.Add((char)10643, (char)10644);
        verticalAlternatives.Add((char)10644, (char)10643);
        verticalAlternatives.Add((char)10645, (char)10646);
        verticalAlternatives.Add((char)10646, (char)10645);
        verticalAlternatives.Add((char)10647, (char)10648);
        verticalAlternatives.Add((char)10648, (char)10647);
        verticalAlternatives.Add((char)10680, (char)8856);
        verticalAlternatives.Add((char)10688, (char)10689);
        verticalAlternatives.Add((char)10689, (char)10688);
        verticalAlternatives.Add((char)10692, (char)10693);
        verticalAlternatives.Add((char)10693, (char)10692);
        verticalAlternatives.Add((char)10703, (char)10704);
        verticalAlternatives.Add((char)10704, (char)10703);
        verticalAlternatives.Add((char)10705, (char)10706);
        verticalAlternatives.Add((char)10706, (char)10705);
        verticalAlternatives.Add((char)10708, (char)10709);
        verticalAlternatives.Add((char)10709, (char)10708);
        verticalAlternatives.Add((char)10712, (char)10713);
        verticalAlternatives.Add((char)10713, (char)10712);
        verticalAlternatives.Add((char)10714, (char)10715);
        verticalAlternatives.Add((char)10715, (char)10714);
        verticalAlternatives.Add((char)10741, (char)8725);
        verticalAlternatives.Add((char)10744, (char)10745);
        verticalAlternatives.Add((char)10745, (char)10744);
        verticalAlternatives.Add((char)10748, (char)10749);
        verticalAlternatives.Add((char)10749, (char)10748);

        verticalAlternatives.Add((char)10795, (char)10796);
        verticalAlternatives.Add((char)10796, (char)10795);
        verticalAlternatives.Add((char)10797, (char)10798);
        verticalAlternatives.Add((char)10798, (char)10797);
        verticalAlternatives.Add((char)10804, (char)10805);
        verticalAlternatives.Add((char)10805, (char)10804);
        verticalAlternatives.Add((char)10812, (char)10813);
        verticalAlternatives.Add((char)10813, (char)10812);
        verticalAlternatives.Add((char)10852, (char)10853);
        verticalAlternatives.Add((char)10853, (char)10852);
        verticalAlternatives.Add((char)10873, (char)10874);
        verticalAlternatives.Add((char)10874, (char)10873);
        verticalAlternatives.Add((char)10877, (char)10878);
        verticalAlternatives.Add((char)10878, (char)10877);
        verticalAlternatives.Add((char)10879, (char)10880);
        verticalAlternatives.Add((char)10880, (char)10879);
        verticalAlternatives.Add((char)10881, (char)10882);
        verticalAlternatives.Add((char)10882, (char)10881);
        verticalAlternatives.Add((char)10883, (char)10884);
        verticalAlternatives.Add((char)10884, (char)10883);
        verticalAlternatives.Add((char)10891, (char)10892);
        verticalAlternatives.Add((char)10892, (char)10891);
        verticalAlternatives.Add((char)10897, (char)10898);
        verticalAlternatives.Add((char)10898, (char)10897);
        verticalAlternatives.Add((char)10899, (char)10900);
        verticalAlternatives.Add((char)10900, (char)10899);
        verticalAlternatives.Add((char)10901, (char)10902);
        verticalAlternatives.Add((char)10902, (char)10901);
        verticalAlternatives.Add((char)10903, (char)10904);
        verticalAlternatives.Add((char)10904, (char)10903);
        verticalAlternatives.Add((char)10905, (char)10906);
        verticalAlternatives.Add((char)10906, (char)10905);
        verticalAlternatives.Add((char)10907, (char)10908);
        verticalAlternatives.Add((char)10908, (char)10907);
        verticalAlternatives.Add((char)10913, (char)10914);
        verticalAlternatives.Add((char)10914, (char)10913);
        verticalAlternatives.Add((char)10918, (char)10919);
        verticalAlternatives.Add((char)10919, (char)10918);
        verticalAlternatives.Add((char)10920, (char)10921);
        verticalAlternatives.Add((char)10921, (char)10920);
        verticalAlternatives.Add((char)10922, (char)10923);
        verticalAlternatives.Add((char)10923, (char)10922);
        verticalAlternatives.Add((char)10924, (char)10925);
        verticalAlternatives.Add((char)10925, (char)10924);
        verticalAlternatives.Add((char)10927, (char)10928);
        verticalAlternatives.Add((char)10928, (char)10927);
        verticalAlternatives.Add((char)10931, (char)10932);
        verticalAlternatives.Add((char)10932, (char)10931);
        verticalAlternatives.Add((char)10939, (char)10940);
        verticalAlternatives.Add((char)10940, (char)10939);
        verticalAlternatives.Add((char)10941, (char)10942);
        verticalAlternatives.Add((char)10942, (char)10941);
        verticalAlternatives.Add((char)10943, (char)10944);
        verticalAlternatives.Add((char)10944, (char)10943);
        verticalAlternatives.Add((char)10945, (char)10946);
        verticalAlternatives.Add((char)10946, (char)10945);
        verticalAlternatives.Add((char)10947, (char)10948);
        verticalAlternatives.Add((char)10948, (char)10947);
        verticalAlternatives.Add((char)10949, (char)10950);
        verticalAlternatives.Add((char)10950, (char)10949);
        verticalAlternatives.Add((char)10957, (char)10958);
        verticalAlternatives.Add((char)10958, (char)10957);
        verticalAlternatives.Add((char)10959, (char)10960);
        verticalAlternatives.Add((char)10960, (char)10959);
        verticalAlternatives.Add((char)10961, (char)10962);
        verticalAlternatives.Add((char)10962, (char)10961);
        verticalAlternatives.Add((char)10963, (char)10964);
        verticalAlternatives.Add((char)10964, (char)10963);
        verticalAlternatives.Add((char)10965, (char)10966);
        verticalAlternatives.Add((char)10966, (char)10965);
        verticalAlternatives.Add((char)10974, (char)8870);
        verticalAlternatives.Add((char)10979, (char)8873);
        verticalAlternatives.Add((char)10980, (char)8872);
        verticalAlternatives.Add((char)10981, (char)8875);
        verticalAlternatives.Add((char)10988, (char)10989);
        verticalAlternatives.Add((char)10989, (char)10988);
        verticalAlternatives.Add((char)10999, (char)11000);
        verticalAlternatives.Add((char)11000, (char)10999);
        verticalAlternatives.Add((char)11001, (char)11002);
        verticalAlternatives.Add((char)11002, (char)11001);

        verticalAlternatives.Add((char)12296, (char)12297);
        verticalAlternatives.Add((char)12297, (char)12296);
        verticalAlternatives.Add((char)12298, (char)12299);
        verticalAlternatives.Add((char)12299, (char)12298);
        verticalAlternatives.Add((char)12300, (char)12301);
        verticalAlternatives.Add((char)12301, (char)12300);
        verticalAlternatives.Add((char)12302, (char)12303);
        verticalAlternatives.Add((char)12303, (char)12302);
        verticalAlternatives.Add((char)12304, (char)12305);
        verticalAlternatives.Add((char)12305, (char)12304);
        verticalAlternatives.Add((char)12308, (char)12309);
        verticalAlternatives.Add((char)12309, (char)12308);
        verticalAlternatives.Add((char)12310, (char)12311);
        verticalAlternatives.Add((char)12311, (char)12310);
        verticalAlternatives.Add((char)12312, (char)12313);
        verticalAlternatives.Add((char)12313, (char)12312);
        verticalAlternatives.Add((char)12314, (char)12315);
        verticalAlternatives.Add((char)12315, (char)12314);

        // The last block uses code points near the top of the 16-bit range. Each still fits in a
        // single char, so the casts keep its value.
        verticalAlternatives.Add((char)65288, (char)65289);
        verticalAlternatives.Add((char)65289, (char)65288);
        verticalAlternatives.Add((char)65308, (char)65310);
        verticalAlternatives.Add((char)65310, (char)65308);
        verticalAlternatives.Add((char)65339, (char)65341);
        verticalAlternatives.Add((char)65341, (char)65339);
        verticalAlternatives.Add((char)65371, (char)65373);
        verticalAlternatives.Add((char)65373, (char)65371);
        verticalAlternatives.Add((char)65375, (char)65376);
        verticalAlternatives.Add((char)65376, (char)65375);
        verticalAlternatives.Add((char)65378, (char)65379);
        verticalAlternatives.Add((char)65379, (char)65378);
    }

    /// <summary>
    /// Returns the display-order form of input. Levels come from the resolver, mapping is
    /// reordered, mirroring is applied to the logical-order characters, and the characters are
    /// emitted in mapping order. Example: levels [0,1,1,2,0] for ABCDE give mapping [0,3,2,1,4] and
    /// the output ADCBE; any mirrorable character among B, C and D is swapped for its partner.
    /// </summary>
    internal string ReorderText(string input, bool vertical)
    {
        verticalVariants = new byte[input.Length];
        // mapping is sized from input.Length, while InitMapping and ReorderRunLevels walk
        // verticalVariants. The resolver must therefore return exactly one level per character.
        mapping = new int[input.Length];

        BidiLevelResolver byteResolver = new BidiLevelResolver();
        verticalVariants = byteResolver.Resolve(input, vertical);

        InitMapping();
        // end is inclusive. An empty input makes end -1, and ReorderRunLevels then reads
        // verticalVariants[0] of an empty array and throws IndexOutOfRangeException, so at least
        // one character is needed.
        ReorderRunLevels(0, verticalVariants.Length - 1);

        // Mirroring is decided by source index before any reordering, so each character's own
        // level decides whether it is swapped.
        string decodedChars = decoded(input);

        System.Text.StringBuilder sb = new System.Text.StringBuilder();

        // Output position k takes the possibly mirrored character from source index mapping[k].
        for (int i = 0; i < mapping.Length; i++)
        {
            int map = mapping[i];
            sb.Append(decodedChars[map]);
        }

        return sb.ToString();
    }

    /// <summary>
    /// Glyph counterpart of ReorderText, with the same levels, mapping and reversal. Mirrored items
    /// are replaced with glyphs looked up through dm, and the result is an array in display order.
    /// </summary>
    internal Glyph[] ReorderGlyphs(System.Collections.Generic.List<Glyph> input, bool vertical, FontSubsetter2 dm)
    {

        verticalVariants = new byte[input.Count];
        mapping = new int[input.Count];

        BidiLevelResolver byteResolver = new BidiLevelResolver();
        // The resolver receives a copy of the list as an array. The same rules as in ReorderText
        // apply: one level per item, and an empty list fails in ReorderRunLevels.
        verticalVariants = byteResolver.Resolve(input.ToArray(), vertical);

        InitMapping();
        ReorderRunLevels(0, verticalVariants.Length - 1);

        // decodedChars stays in logical order; only the copy into gpl follows mapping.
        Glyph[] decodedChars = decoded(input, dm);

        System.Collections.Generic.List<Glyph> gpl = new System.Collections.Generic.List<Glyph>();

        for (int i = 0; i < mapping.Length; i++)
        {
            int map = mapping[i];
            gpl.Add(decodedChars[map]);
        }

        return gpl.ToArray();
    }

    /// <summary>
    /// Returns a logical-order copy of input in which every character at an odd level that is a
    /// mirror-table key is replaced by its partner; all other characters pass through unchanged.
    /// Example: '(' at level 1 becomes ')', while at level 2 it stays '('.
    /// </summary>
    string decoded(string input)
    {

        char[] chars = new char[input.Length];
        for (int i = 0; i < input.Length; i++)
        {
            // Only the lowest bit of the level is tested, so levels 1, 3 and 5 all mirror.
            if ((verticalVariants[i] & 0x1) == 0x1 && verticalAlternatives.ContainsKey(input[i]))
            {
                chars[i] = (char)verticalAlternatives[(int)input[i]];
            }
            else
            {
                chars[i] = input[i];
            }
        }
        return new string(chars);
    }

    /// <summary>
    /// Glyph version of the mirroring step. The character is taken from the glyph itself, and a
    /// replacement glyph for its partner is fetched from dm.
    /// </summary>
    Glyph[] decoded(System.Collections.Generic.List<Glyph> input, FontSubsetter2 dm)
    {

        Glyph[] chars = new Glyph[input.Count];
        for (int i = 0; i < input.Count; i++)
        {
            // A positive code point is used as it is. Otherwise the first element of GetChars is
            // taken, so such a glyph must carry at least one char. The ushort cast reduces the
            // value to 16 bits before the lookup.
            int cvalue = (ushort)(input[i].GetCodePoint() > 0 ? input[i].GetCodePoint() : input[i].GetChars()[0]);
            char cv = (char)cvalue;
            if ((verticalVariants[i] & 0x1) == 0x1 && verticalAlternatives.ContainsKey((int)cv))
            {
                // The new Glyph is built only from the looked-up cell's Flags, GlyphId and
                // Cluster; nothing from the original glyph at this position is carried over.
                GlyphCell v = dm.LookupCharGlyph((char)verticalAlternatives[(int)cv]);
                var gp = new Glyph(v.Flags, v.GlyphId, (float)v.Cluster);
                chars[i] = gp;
            }
            else
            {
                chars[i] = input[i];
            }
        }
        return chars;
    }

    /// <summary>
    /// Reverses runs in mapping between start and end, both inclusive. For each level from the
    /// highest down to the lowest odd one, every maximal run whose levels are at least that value
    /// is reversed. Example: levels [0,1,1,2,0] give lowest 1 and max 2; pass 2 reverses only index
    /// 3, pass 1 reverses indices 1 to 3, and mapping becomes [0,3,2,1,4].
    /// </summary>
    void ReorderRunLevels(int start, int end)
    {

        byte lowestLevel = verticalVariants[start];
        int i, j;
        byte max = verticalVariants[start];
        byte temp;
        byte bit = verticalVariants[start];
        byte check = verticalVariants[start];

        // A single scan gathers the highest and lowest level, plus the AND (check) and OR (bit) of
        // all levels for the two shortcuts below.
        for (i = start + 1; i <= end; i++)
        {

            temp = verticalVariants[i];

            // A value that raises max cannot also be below lowestLevel, because lowestLevel never
            // exceeds max, so one branch per item is enough.
            if (temp > max)
                max = temp;
            else if (temp < lowestLevel)
                lowestLevel = temp;

            check &= temp;
            bit |= temp;
        }

        // If no level has its low bit set, every position is left-to-right and mapping stays the
        // identity.
        if ((bit & (byte)1) == 0x0) return;
        // If every level is odd, one full reversal gives the same result as the pass loop. With
        // only odd levels, the passes at 2k+1 and 2k reverse the same runs and cancel out, leaving
        // just the pass at the lowest odd level, which covers the whole range. Reverse takes an
        // exclusive end, hence end + 1.
        if ((check & 1) == 1)
        {
            //Reverse Complete String
            Reverse(start, end + 1);
            return;
        }

        // Raises an even lowest level to the next odd value (0 becomes 1, 2 becomes 3), so no pass
        // runs at an even level below every odd one. It also keeps lowestLevel at least 1, so the
        // byte max-- can never wrap past zero into an endless loop.
        lowestLevel |= 1;

        for (; max >= lowestLevel; max--)
        {
            i = start;
            while (true)
            {
                // Skips positions whose level is below the current pass.
                while (i <= end && verticalVariants[i] < max)
                    i++;
                if (i > end)
                    break;

                // j ends one past the run. The item at j is known to be below max, so the next
                // search can start at j + 1.
                j = i + 1;
                while (j <= end && verticalVariants[j] >= max)
                    j++;
                Reverse(i, j);
                i = j + 1;
            }
        }
    }

    /// <summary>
    /// Reverses mapping[start] through mapping[end - 1]; end is exclusive. Example: Reverse(1, 4)
    /// has middle 2 and swaps indices 1 and 3, leaving index 2 in place. A one-item range swaps
    /// nothing.
    /// </summary>
    void Reverse(int start, int end)
    {
        int middle = (start + end) / 2, i = start, j = end - 1, mapTemp;
        while (i < middle)
        {
            mapTemp = mapping[i];
            mapping[i] = mapping[j];
            mapping[j] = mapTemp;
            i++; j--;
        }
    }

    /// <summary>
    /// Sets mapping to the identity over the length of the level array; mapping must already be at
    /// least that long.
    /// </summary>
    void InitMapping()
    {
        int i = 0;
        while (i < verticalVariants.Length)
        {
            mapping[i] = i;
            i++;
        }
    }


}
