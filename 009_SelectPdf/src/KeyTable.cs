/// <summary>
/// Holds a fixed table of 32-bit codes. Each code is made at type initialization by passing a
/// string from StringResolver.Decode to DecodeToUInt, which packs its first four characters
/// big-endian into a uint. EncodeToString does the reverse and turns a code back into a
/// four-character string, one character per byte, so a code can be compared as a number or written
/// out as text. Every field is static readonly, so the codes are computed once, in declaration
/// order, when the class is first used, and never change after that. The round trip between the two
/// methods holds only for characters in the range 0 to 255.
/// </summary>
internal static class KeyTable
{
    /// <summary>
    /// If Decode returns fewer than four characters, DecodeToUInt throws IndexOutOfRangeException.
    /// Because this runs in a static initializer, that failure surfaces as a
    /// TypeInitializationException on the first use of KeyTable, and every member of the class
    /// becomes unusable. Characters after the fourth are ignored, so two strings that share their
    /// first four characters give the same code.
    /// </summary>
    internal static readonly uint HashKey001 = DecodeToUInt(StringResolver.Decode(-75589389));
    internal static readonly uint HashKey002 = DecodeToUInt(StringResolver.Decode(-75517058));
    internal static readonly uint HashKey003 = DecodeToUInt(StringResolver.Decode(-75516976));
    internal static readonly uint HashKey004 = DecodeToUInt(StringResolver.Decode(-75516934));
    internal static readonly uint HashKey005 = DecodeToUInt(StringResolver.Decode(-75516978));
    internal static readonly uint HashKey006 = DecodeToUInt(StringResolver.Decode(-75516945));
    internal static readonly uint HashKey007 = DecodeToUInt(StringResolver.Decode(-75516987));
    internal static readonly uint HashKey008 = DecodeToUInt(StringResolver.Decode(-75516943));
    internal static readonly uint HashKey009 = DecodeToUInt(StringResolver.Decode(-75517044));
    internal static readonly uint HashKey010 = DecodeToUInt(StringResolver.Decode(-75517001));
    internal static readonly uint HashKey011 = DecodeToUInt(StringResolver.Decode(-75517067));
    internal static readonly uint HashKey012 = DecodeToUInt(StringResolver.Decode(-75667581));
    internal static readonly uint HashKey013 = DecodeToUInt(StringResolver.Decode(-75517118));
    internal static readonly uint HashKey014 = DecodeToUInt(StringResolver.Decode(-75517029));
    internal static readonly uint HashKey015 = DecodeToUInt(StringResolver.Decode(-75589490));
    internal static readonly uint HashKey016 = DecodeToUInt(StringResolver.Decode(-75589499));
    /// <summary>
    /// Keeps the low eight bits of each shifted value in EncodeToString. It sits among the codes,
    /// but no field initializer reads it, because DecodeToUInt does not use it, so its place in the
    /// initialization order does not matter. Declared as ushort, it is widened to int in each &amp;
    /// expression, so the masked value is an int before the cast to char.
    /// </summary>
    internal static readonly ushort ByteMask  = 255;
    internal static readonly uint HashKey017 = DecodeToUInt(StringResolver.Decode(-75628396));
    internal static readonly uint HashKey018 = DecodeToUInt(StringResolver.Decode(-75589488));
    internal static readonly uint HashKey019 = DecodeToUInt(StringResolver.Decode(-75599076));
    internal static readonly uint HashKey020 = DecodeToUInt(StringResolver.Decode(-75599728));
    internal static readonly uint HashKey021 = DecodeToUInt(StringResolver.Decode(-75599639));
    internal static readonly uint HashKey022 = DecodeToUInt(StringResolver.Decode(-75589457));
    internal static readonly uint HashKey023 = DecodeToUInt(StringResolver.Decode(-75599019));
    internal static readonly uint HashKey024 = DecodeToUInt(StringResolver.Decode(-75599103));
    internal static readonly uint HashKey025 = DecodeToUInt(StringResolver.Decode(-75599697));
    internal static readonly uint HashKey026 = DecodeToUInt(StringResolver.Decode(-75599644));
    internal static readonly uint HashKey027 = DecodeToUInt(StringResolver.Decode(-75599695));
    internal static readonly uint HashKey028 = DecodeToUInt(StringResolver.Decode(-75589446));
    internal static readonly uint HashKey029 = DecodeToUInt(StringResolver.Decode(-75598919));
    internal static readonly uint HashKey030 = DecodeToUInt(StringResolver.Decode(-75599673));
    internal static readonly uint HashKey031 = DecodeToUInt(StringResolver.Decode(-75599672));
    internal static readonly uint HashKey032 = DecodeToUInt(StringResolver.Decode(-75599796));
    internal static readonly uint HashKey033 = DecodeToUInt(StringResolver.Decode(-75589455));
    internal static readonly uint HashKey034 = DecodeToUInt(StringResolver.Decode(-75589556));
    internal static readonly uint HashKey035 = DecodeToUInt(StringResolver.Decode(-75589541));
    internal static readonly uint HashKey036 = DecodeToUInt(StringResolver.Decode(-75589546));
    internal static readonly uint HashKey037 = DecodeToUInt(StringResolver.Decode(-75589523));
    internal static readonly uint HashKey038 = DecodeToUInt(StringResolver.Decode(-75589512));
    internal static readonly uint HashKey039 = DecodeToUInt(StringResolver.Decode(-75599739));
    internal static readonly uint HashKey040 = DecodeToUInt(StringResolver.Decode(-75589513));
    internal static readonly uint HashKey041 = DecodeToUInt(StringResolver.Decode(-75589630));
    internal static readonly uint HashKey042 = DecodeToUInt(StringResolver.Decode(-75589607));
    internal static readonly uint HashKey043 = DecodeToUInt(StringResolver.Decode(-75589612));
    internal static readonly uint HashKey044 = DecodeToUInt(StringResolver.Decode(-75589597));
    internal static readonly uint HashKey045 = DecodeToUInt(StringResolver.Decode(-75589570));
    internal static readonly uint HashKey046 = DecodeToUInt(StringResolver.Decode(-75589579));
    internal static readonly uint HashKey047 = DecodeToUInt(StringResolver.Decode(-75589184));
    internal static readonly uint HashKey048 = DecodeToUInt(StringResolver.Decode(-75589153));
    internal static readonly uint HashKey049 = DecodeToUInt(StringResolver.Decode(-75599061));
    internal static readonly uint HashKey050 = DecodeToUInt(StringResolver.Decode(-75599730));
    internal static readonly uint HashKey051 = DecodeToUInt(StringResolver.Decode(-75589142));
    internal static readonly uint HashKey052 = DecodeToUInt(StringResolver.Decode(-75589151));
    internal static readonly uint HashKey053 = DecodeToUInt(StringResolver.Decode(-75589124));
    internal static readonly uint HashKey054 = DecodeToUInt(StringResolver.Decode(-75589237));
    internal static readonly uint HashKey055 = DecodeToUInt(StringResolver.Decode(-75589242));
    internal static readonly uint HashKey056 = DecodeToUInt(StringResolver.Decode(-75589219));
    internal static readonly uint HashKey057 = DecodeToUInt(StringResolver.Decode(-75589208));
    internal static readonly uint HashKey058 = DecodeToUInt(StringResolver.Decode(-75681572));
    internal static readonly uint HashKey059 = DecodeToUInt(StringResolver.Decode(-75589209));
    internal static readonly uint HashKey060 = DecodeToUInt(StringResolver.Decode(-75589198));
    internal static readonly uint HashKey061 = DecodeToUInt(StringResolver.Decode(-75589303));
    internal static readonly uint HashKey062 = DecodeToUInt(StringResolver.Decode(-75589308));
    internal static readonly uint HashKey063 = DecodeToUInt(StringResolver.Decode(-75589293));
    internal static readonly uint HashKey064 = DecodeToUInt(StringResolver.Decode(-75589266));
    internal static readonly uint HashKey065 = DecodeToUInt(StringResolver.Decode(-75589275));
    /// <summary>
    /// Built from the same Decode argument as HashKey010, so both fields receive the same code
    /// whenever Decode returns the same text for the same argument.
    /// </summary>
    internal static readonly uint HashKey066 = DecodeToUInt(StringResolver.Decode(-75517001));
    internal static readonly uint HashKey067 = DecodeToUInt(StringResolver.Decode(-75589264));
    internal static readonly uint HashKey068 = DecodeToUInt(StringResolver.Decode(-75589361));
    internal static readonly uint HashKey069 = DecodeToUInt(StringResolver.Decode(-75589350));
    internal static readonly uint HashKey070 = DecodeToUInt(StringResolver.Decode(-75589359));
    internal static readonly uint HashKey071 = DecodeToUInt(StringResolver.Decode(-75599686));
    internal static readonly uint HashKey072 = DecodeToUInt(StringResolver.Decode(-75589332));
    internal static readonly uint HashKey073 = DecodeToUInt(StringResolver.Decode(-75589317));
    internal static readonly uint HashKey074 = DecodeToUInt(StringResolver.Decode(-75598924));
    internal static readonly uint HashKey075 = DecodeToUInt(StringResolver.Decode(-75589322));
    internal static readonly uint HashKey076 = DecodeToUInt(StringResolver.Decode(-75589939));
    internal static readonly uint HashKey077 = DecodeToUInt(StringResolver.Decode(-75589928));
    internal static readonly uint HashKey078 = DecodeToUInt(StringResolver.Decode(-75599037));
    internal static readonly uint HashKey079 = DecodeToUInt(StringResolver.Decode(-75589929));
    internal static readonly uint HashKey080 = DecodeToUInt(StringResolver.Decode(-75589918));
    internal static readonly uint HashKey081 = DecodeToUInt(StringResolver.Decode(-75589895));
    internal static readonly uint HashKey082 = DecodeToUInt(StringResolver.Decode(-75599010));
    internal static readonly uint HashKey083 = DecodeToUInt(StringResolver.Decode(-75589900));
    internal static readonly uint HashKey084 = DecodeToUInt(StringResolver.Decode(-75590013));
    internal static readonly uint HashKey085 = DecodeToUInt(StringResolver.Decode(-75589986));
    internal static readonly uint HashKey086 = DecodeToUInt(StringResolver.Decode(-75589995));
    internal static readonly uint HashKey087 = DecodeToUInt(StringResolver.Decode(-75589984));
    internal static readonly uint HashKey088 = DecodeToUInt(StringResolver.Decode(-75589953));
    internal static readonly uint HashKey089 = DecodeToUInt(StringResolver.Decode(-75590070));
    internal static readonly uint HashKey090 = DecodeToUInt(StringResolver.Decode(-75590079));
    internal static readonly uint HashKey091 = DecodeToUInt(StringResolver.Decode(-75590052));
    internal static readonly uint HashKey092 = DecodeToUInt(StringResolver.Decode(-75599094));
    internal static readonly uint HashKey093 = DecodeToUInt(StringResolver.Decode(-75599662));
    internal static readonly uint HashKey094 = DecodeToUInt(StringResolver.Decode(-75599066));
    internal static readonly uint HashKey095 = DecodeToUInt(StringResolver.Decode(-75599629));
    internal static readonly uint HashKey096 = DecodeToUInt(StringResolver.Decode(-75590037));
    internal static readonly uint HashKey097 = DecodeToUInt(StringResolver.Decode(-75590042));
    internal static readonly uint HashKey098 = DecodeToUInt(StringResolver.Decode(-75590019));
    internal static readonly uint HashKey099 = DecodeToUInt(StringResolver.Decode(-75598977));
    internal static readonly uint HashKey100 = DecodeToUInt(StringResolver.Decode(-75590136));
    internal static readonly uint HashKey101 = DecodeToUInt(StringResolver.Decode(-75599008));
    internal static readonly uint HashKey102 = DecodeToUInt(StringResolver.Decode(-75590137));
    internal static readonly uint HashKey103 = DecodeToUInt(StringResolver.Decode(-75590126));
    internal static readonly uint HashKey104 = DecodeToUInt(StringResolver.Decode(-75590103));
    internal static readonly uint HashKey105 = DecodeToUInt(StringResolver.Decode(-75590108));
    internal static readonly uint HashKey106 = DecodeToUInt(StringResolver.Decode(-75590093));
    internal static readonly uint HashKey107 = DecodeToUInt(StringResolver.Decode(-75589682));
    internal static readonly uint HashKey108 = DecodeToUInt(StringResolver.Decode(-75626709));
    internal static readonly uint HashKey109 = DecodeToUInt(StringResolver.Decode(-75589691));
    internal static readonly uint HashKey110 = DecodeToUInt(StringResolver.Decode(-75589680));
    internal static readonly uint HashKey111 = DecodeToUInt(StringResolver.Decode(-75589649));
    internal static readonly uint HashKey112 = DecodeToUInt(StringResolver.Decode(-75589638));
    internal static readonly uint HashKey113 = DecodeToUInt(StringResolver.Decode(-75589647));
    internal static readonly uint HashKey114 = DecodeToUInt(StringResolver.Decode(-75589748));
    internal static readonly uint HashKey115 = DecodeToUInt(StringResolver.Decode(-75589733));
    internal static readonly uint HashKey116 = DecodeToUInt(StringResolver.Decode(-75589738));
    internal static readonly uint HashKey117 = DecodeToUInt(StringResolver.Decode(-75589715));
    internal static readonly uint HashKey118 = DecodeToUInt(StringResolver.Decode(-75589704));
    internal static readonly uint HashKey119 = DecodeToUInt(StringResolver.Decode(-75589705));
    internal static readonly uint HashKey120 = DecodeToUInt(StringResolver.Decode(-75589822));
    internal static readonly uint HashKey121 = DecodeToUInt(StringResolver.Decode(-75589799));
    internal static readonly uint HashKey122 = DecodeToUInt(StringResolver.Decode(-75589804));
    internal static readonly uint HashKey123 = DecodeToUInt(StringResolver.Decode(-75589789));
    internal static readonly uint HashKey124 = DecodeToUInt(StringResolver.Decode(-75589762));
    internal static readonly uint HashKey125 = DecodeToUInt(StringResolver.Decode(-75589771));
    internal static readonly uint HashKey126 = DecodeToUInt(StringResolver.Decode(-75589888));
    internal static readonly uint HashKey127 = DecodeToUInt(StringResolver.Decode(-75589857));
    internal static readonly uint HashKey128 = DecodeToUInt(StringResolver.Decode(-75589846));
    internal static readonly uint HashKey129 = DecodeToUInt(StringResolver.Decode(-75589855));
    internal static readonly uint HashKey130 = DecodeToUInt(StringResolver.Decode(-75589828));
    internal static readonly uint HashKey131 = DecodeToUInt(StringResolver.Decode(-75590453));
    internal static readonly uint HashKey132 = DecodeToUInt(StringResolver.Decode(-75590458));
    internal static readonly uint HashKey133 = DecodeToUInt(StringResolver.Decode(-75590435));
    internal static readonly uint HashKey134 = DecodeToUInt(StringResolver.Decode(-75590424));
    internal static readonly uint HashKey135 = DecodeToUInt(StringResolver.Decode(-75590425));
    internal static readonly uint HashKey136 = DecodeToUInt(StringResolver.Decode(-75590414));
    internal static readonly uint HashKey137 = DecodeToUInt(StringResolver.Decode(-75590519));
    internal static readonly uint HashKey138 = DecodeToUInt(StringResolver.Decode(-75590524));
    internal static readonly uint HashKey139 = DecodeToUInt(StringResolver.Decode(-75590509));
    internal static readonly uint HashKey140 = DecodeToUInt(StringResolver.Decode(-75590482));
    internal static readonly uint HashKey141 = DecodeToUInt(StringResolver.Decode(-75590491));
    internal static readonly uint HashKey142 = DecodeToUInt(StringResolver.Decode(-75599043));
    internal static readonly uint HashKey143 = DecodeToUInt(StringResolver.Decode(-75590480));
    internal static readonly uint HashKey144 = DecodeToUInt(StringResolver.Decode(-75590577));
    internal static readonly uint HashKey145 = DecodeToUInt(StringResolver.Decode(-75590566));
    internal static readonly uint HashKey146 = DecodeToUInt(StringResolver.Decode(-75590575));
    internal static readonly uint HashKey147 = DecodeToUInt(StringResolver.Decode(-75590548));
    internal static readonly uint HashKey148 = DecodeToUInt(StringResolver.Decode(-75590533));
    internal static readonly uint HashKey149 = DecodeToUInt(StringResolver.Decode(-75590538));
    /// <summary>
    /// HashKey150 is the last code; nothing in the class gathers the fields into a collection, so
    /// callers read each code by its field name.
    /// </summary>
    internal static readonly uint HashKey150 = DecodeToUInt(StringResolver.Decode(-75509062));


    /// <summary>
    /// Splits a code into four characters, most significant byte first, so the result reads in the
    /// same order as the string DecodeToUInt consumed. For example, 0x41424344 gives the characters
    /// 0x41, 0x42, 0x43 and 0x44, that is "ABCD", and DecodeToUInt("ABCD") gives 0x41424344 back.
    /// Every character is in the range 0 to 255, and the string always has length four.
    /// </summary>
    internal static string EncodeToString(uint value)
    {
        // Exactly four slots, one per byte of the 32-bit value, filled from index 0 for the most
        // significant byte.
        char[] chars = new char[4];
        // Shifting right by 24 leaves only the top byte, so the mask changes nothing here. On the
        // next lines it strips the higher bytes that remain after shifts of 16 and 8; for example,
        // 0x41424344 >> 16 is 0x4142, and masking keeps 0x42.
        chars[0] = (char)( ByteMask & (int)(value >>  24));
        chars[1] = (char)( ByteMask & (int)(value >>  16));
        chars[2] = (char)( ByteMask & (int)(value >>   8));
        // In the default unchecked context the cast to int wraps for values above int.MaxValue,
        // but the mask keeps only the low byte, which the cast leaves unchanged: 0xFFFFFF44
        // becomes a negative int whose low byte is still 0x44.
        chars[3] = (char)(ByteMask &        (int)value);

        // The string constructor copies the array, so the buffer is not shared with the returned
        // string.
        return new string(chars);
    }

    /// <summary>
    /// Packs the first four characters of text into one code, with the first character in the top
    /// byte. Text shorter than four characters throws IndexOutOfRangeException, null text throws
    /// NullReferenceException, and characters beyond the fourth are ignored.
    /// </summary>
    internal static uint DecodeToUInt(string text)
    {
        // Each char is promoted to int before shifting, so a character above 255 spills into the
        // byte of its left neighbour and the OR merges the two; with all four characters in 0 to
        // 255 the bytes never overlap. A first character of 0x80 or more sets the sign bit of the
        // shifted int, and in the default unchecked context the cast to uint keeps that bit
        // pattern, so 0xC8 << 24 becomes 0xC8000000.
        return  ((uint)( text[ 0] << 24))
            | ((uint)( text[ 1] << 16))
            | ((uint)( text[ 2] << 8))
            | ((uint)text[3]);
    }
}
