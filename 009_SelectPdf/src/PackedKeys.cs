/*
 * Holds a table of 32-bit tag values, each built once at type initialization by passing a resolved
 * string to DecodeKey, which packs the string's first four characters into one uint with the first
 * character in the high byte. EncodeKey turns such a uint back into a four-character string, so
 * tags can be stored and compared as integers yet still be written out as text. All fields are
 * static readonly, so they are computed in declaration order the first time the class is touched
 * and never change afterwards.
 */
using sysColl = System.Collections;
using Microsoft.IO;

internal static class PackedKeys
{ internal static readonly uint PackedKey001 = DecodeKey(StringResolver.Decode(-75589389));
    internal static readonly uint PackedKey002 = DecodeKey(StringResolver.Decode(-75517058));
    internal static readonly uint PackedKey003 = DecodeKey(StringResolver.Decode(-75516976));
    internal static readonly uint PackedKey004 = DecodeKey(StringResolver.Decode(-75516934));
    internal static readonly uint PackedKey005 = DecodeKey(StringResolver.Decode(-75516978));
    internal static readonly uint PackedKey006 = DecodeKey(StringResolver.Decode(-75516945));
    internal static readonly uint PackedKey007 = DecodeKey(StringResolver.Decode(-75516987));
    internal static readonly uint PackedKey008 = DecodeKey(StringResolver.Decode(-75516943));
    internal static readonly uint PackedKey009 = DecodeKey(StringResolver.Decode(-75517044));
    internal static readonly uint PackedKey010 = DecodeKey(StringResolver.Decode(-75517001));
    internal static readonly uint PackedKey011 = DecodeKey(StringResolver.Decode(-75517067));
    internal static readonly uint PackedKey012 = DecodeKey(StringResolver.Decode(-75667581));
    internal static readonly uint PackedKey013 = DecodeKey(StringResolver.Decode(-75517118));
    internal static readonly uint PackedKey014 = DecodeKey(StringResolver.Decode(-75517029));
    internal static readonly uint PackedKey015 = DecodeKey(StringResolver.Decode(-75589490));
    internal static readonly uint PackedKey016 = DecodeKey(StringResolver.Decode(-75589499));
    /// <summary>
    /// ByteMask is 255, the same eight-bit mask that EncodeKey applies as a literal to each shifted
    /// byte; it is initialized in its place among the keys but depends on none of them.
    /// </summary>
    internal static readonly ushort ByteMask = (ushort)255;
    internal static readonly uint PackedKey017 = DecodeKey(StringResolver.Decode(-75628396));
    internal static readonly uint PackedKey018 = DecodeKey(StringResolver.Decode(-75589488));
    internal static readonly uint PackedKey019 = DecodeKey(StringResolver.Decode(-75599076));
    internal static readonly uint PackedKey020 = DecodeKey(StringResolver.Decode(-75599728));
    internal static readonly uint PackedKey021 = DecodeKey(StringResolver.Decode(-75599639));
    internal static readonly uint PackedKey022 = DecodeKey(StringResolver.Decode(-75589457));
    internal static readonly uint PackedKey023 = DecodeKey(StringResolver.Decode(-75599019));
    internal static readonly uint PackedKey024 = DecodeKey(StringResolver.Decode(-75599103));
    internal static readonly uint PackedKey025 = DecodeKey(StringResolver.Decode(-75599697));
    internal static readonly uint PackedKey026 = DecodeKey(StringResolver.Decode(-75599644));
    internal static readonly uint PackedKey027 = DecodeKey(StringResolver.Decode(-75599695));
    internal static readonly uint PackedKey028 = DecodeKey(StringResolver.Decode(-75589446));
    internal static readonly uint PackedKey029 = DecodeKey(StringResolver.Decode(-75598919));
    internal static readonly uint PackedKey030 = DecodeKey(StringResolver.Decode(-75599673));
    internal static readonly uint PackedKey031 = DecodeKey(StringResolver.Decode(-75599672));
    internal static readonly uint PackedKey032 = DecodeKey(StringResolver.Decode(-75599796));
    internal static readonly uint PackedKey033 = DecodeKey(StringResolver.Decode(-75589455));
    internal static readonly uint PackedKey034 = DecodeKey(StringResolver.Decode(-75589556));
    internal static readonly uint PackedKey035 = DecodeKey(StringResolver.Decode(-75589541));
    internal static readonly uint PackedKey036 = DecodeKey(StringResolver.Decode(-75589546));
    internal static readonly uint PackedKey037 = DecodeKey(StringResolver.Decode(-75589523));
    internal static readonly uint PackedKey038 = DecodeKey(StringResolver.Decode(-75589512));
    internal static readonly uint PackedKey039 = DecodeKey(StringResolver.Decode(-75599739));
    internal static readonly uint PackedKey040 = DecodeKey(StringResolver.Decode(-75589513));
    internal static readonly uint PackedKey041 = DecodeKey(StringResolver.Decode(-75589630));
    internal static readonly uint PackedKey042 = DecodeKey(StringResolver.Decode(-75589607));
    internal static readonly uint PackedKey043 = DecodeKey(StringResolver.Decode(-75589612));
    internal static readonly uint PackedKey044 = DecodeKey(StringResolver.Decode(-75589597));
    internal static readonly uint PackedKey045 = DecodeKey(StringResolver.Decode(-75589570));
    internal static readonly uint PackedKey046 = DecodeKey(StringResolver.Decode(-75589579));
    internal static readonly uint PackedKey047 = DecodeKey(StringResolver.Decode(-75589184));
    internal static readonly uint PackedKey048 = DecodeKey(StringResolver.Decode(-75589153));
    internal static readonly uint PackedKey049 = DecodeKey(StringResolver.Decode(-75599061));
    internal static readonly uint PackedKey050 = DecodeKey(StringResolver.Decode(-75599730));
    internal static readonly uint PackedKey051 = DecodeKey(StringResolver.Decode(-75589142));
    internal static readonly uint PackedKey052 = DecodeKey(StringResolver.Decode(-75589151));
    internal static readonly uint PackedKey053 = DecodeKey(StringResolver.Decode(-75589124));
    internal static readonly uint PackedKey054 = DecodeKey(StringResolver.Decode(-75589237));
    internal static readonly uint PackedKey055 = DecodeKey(StringResolver.Decode(-75589242));
    internal static readonly uint PackedKey056 = DecodeKey(StringResolver.Decode(-75589219));
    internal static readonly uint PackedKey057 = DecodeKey(StringResolver.Decode(-75589208));
    internal static readonly uint PackedKey058 = DecodeKey(StringResolver.Decode(-75681572));
    internal static readonly uint PackedKey059 = DecodeKey(StringResolver.Decode(-75589209));
    internal static readonly uint PackedKey060 = DecodeKey(StringResolver.Decode(-75589198));
    internal static readonly uint PackedKey061 = DecodeKey(StringResolver.Decode(-75589303));
    internal static readonly uint PackedKey062 = DecodeKey(StringResolver.Decode(-75589308));
    internal static readonly uint PackedKey063 = DecodeKey(StringResolver.Decode(-75589293));
    internal static readonly uint PackedKey064 = DecodeKey(StringResolver.Decode(-75589266));
    internal static readonly uint PackedKey065 = DecodeKey(StringResolver.Decode(-75589275));
    /// <summary>
    /// Built from the same resolver argument as PackedKey010.
    /// </summary>
    internal static readonly uint PackedKey066 = DecodeKey(StringResolver.Decode(-75517001));
    internal static readonly uint PackedKey067 = DecodeKey(StringResolver.Decode(-75589264));
    internal static readonly uint PackedKey068 = DecodeKey(StringResolver.Decode(-75589361));
    internal static readonly uint PackedKey069 = DecodeKey(StringResolver.Decode(-75589350));
    internal static readonly uint PackedKey070 = DecodeKey(StringResolver.Decode(-75589359));
    internal static readonly uint PackedKey071 = DecodeKey(StringResolver.Decode(-75599686));
    internal static readonly uint PackedKey072 = DecodeKey(StringResolver.Decode(-75589332));
    internal static readonly uint PackedKey073 = DecodeKey(StringResolver.Decode(-75589317));
    internal static readonly uint PackedKey074 = DecodeKey(StringResolver.Decode(-75598924));
    internal static readonly uint PackedKey075 = DecodeKey(StringResolver.Decode(-75589322));
    internal static readonly uint PackedKey076 = DecodeKey(StringResolver.Decode(-75589939));
    internal static readonly uint PackedKey077 = DecodeKey(StringResolver.Decode(-75589928));
    internal static readonly uint PackedKey078 = DecodeKey(StringResolver.Decode(-75599037));
    internal static readonly uint PackedKey079 = DecodeKey(StringResolver.Decode(-75589929));
    internal static readonly uint PackedKey080 = DecodeKey(StringResolver.Decode(-75589918));
    internal static readonly uint PackedKey081 = DecodeKey(StringResolver.Decode(-75589895));
    internal static readonly uint PackedKey082 = DecodeKey(StringResolver.Decode(-75599010));
    internal static readonly uint PackedKey083 = DecodeKey(StringResolver.Decode(-75589900));
    internal static readonly uint PackedKey084 = DecodeKey(StringResolver.Decode(-75590013));
    internal static readonly uint PackedKey085 = DecodeKey(StringResolver.Decode(-75589986));
    internal static readonly uint PackedKey086 = DecodeKey(StringResolver.Decode(-75589995));
    internal static readonly uint PackedKey087 = DecodeKey(StringResolver.Decode(-75589984));
    internal static readonly uint PackedKey088 = DecodeKey(StringResolver.Decode(-75589953));
    internal static readonly uint PackedKey089 = DecodeKey(StringResolver.Decode(-75590070));
    internal static readonly uint PackedKey090 = DecodeKey(StringResolver.Decode(-75590079));
    internal static readonly uint PackedKey091 = DecodeKey(StringResolver.Decode(-75590052));
    internal static readonly uint PackedKey092 = DecodeKey(StringResolver.Decode(-75599094));
    internal static readonly uint PackedKey093 = DecodeKey(StringResolver.Decode(-75599662));
    internal static readonly uint PackedKey094 = DecodeKey(StringResolver.Decode(-75599066));
    internal static readonly uint PackedKey095 = DecodeKey(StringResolver.Decode(-75599629));
    internal static readonly uint PackedKey096 = DecodeKey(StringResolver.Decode(-75590037));
    internal static readonly uint PackedKey097 = DecodeKey(StringResolver.Decode(-75590042));
    internal static readonly uint PackedKey098 = DecodeKey(StringResolver.Decode(-75590019));
    internal static readonly uint PackedKey099 = DecodeKey(StringResolver.Decode(-75598977));
    internal static readonly uint PackedKey100 = DecodeKey(StringResolver.Decode(-75590136));
    internal static readonly uint PackedKey101 = DecodeKey(StringResolver.Decode(-75599008));
    internal static readonly uint PackedKey102 = DecodeKey(StringResolver.Decode(-75590137));
    internal static readonly uint PackedKey103 = DecodeKey(StringResolver.Decode(-75590126));
    internal static readonly uint PackedKey104 = DecodeKey(StringResolver.Decode(-75590103));
    internal static readonly uint PackedKey105 = DecodeKey(StringResolver.Decode(-75590108));
    internal static readonly uint PackedKey106 = DecodeKey(StringResolver.Decode(-75590093));
    internal static readonly uint PackedKey107 = DecodeKey(StringResolver.Decode(-75589682));
    internal static readonly uint PackedKey108 = DecodeKey(StringResolver.Decode(-75626709));
    internal static readonly uint PackedKey109 = DecodeKey(StringResolver.Decode(-75589691));
    internal static readonly uint PackedKey110 = DecodeKey(StringResolver.Decode(-75589680));
    internal static readonly uint PackedKey111 = DecodeKey(StringResolver.Decode(-75589649));
    internal static readonly uint PackedKey112 = DecodeKey(StringResolver.Decode(-75589638));
    internal static readonly uint PackedKey113 = DecodeKey(StringResolver.Decode(-75589647));
    internal static readonly uint PackedKey114 = DecodeKey(StringResolver.Decode(-75589748));
    internal static readonly uint PackedKey115 = DecodeKey(StringResolver.Decode(-75589733));
    internal static readonly uint PackedKey116 = DecodeKey(StringResolver.Decode(-75589738));
    internal static readonly uint PackedKey117 = DecodeKey(StringResolver.Decode(-75589715));
    internal static readonly uint PackedKey118 = DecodeKey(StringResolver.Decode(-75589704));
    internal static readonly uint PackedKey119 = DecodeKey(StringResolver.Decode(-75589705));
    internal static readonly uint PackedKey120 = DecodeKey(StringResolver.Decode(-75589822));
    internal static readonly uint PackedKey121 = DecodeKey(StringResolver.Decode(-75589799));
    internal static readonly uint PackedKey122 = DecodeKey(StringResolver.Decode(-75589804));
    internal static readonly uint PackedKey123 = DecodeKey(StringResolver.Decode(-75589789));
    internal static readonly uint PackedKey124 = DecodeKey(StringResolver.Decode(-75589762));
    internal static readonly uint PackedKey125 = DecodeKey(StringResolver.Decode(-75589771));
    internal static readonly uint PackedKey126 = DecodeKey(StringResolver.Decode(-75589888));
    internal static readonly uint PackedKey127 = DecodeKey(StringResolver.Decode(-75589857));
    internal static readonly uint PackedKey128 = DecodeKey(StringResolver.Decode(-75589846));
    internal static readonly uint PackedKey129 = DecodeKey(StringResolver.Decode(-75589855));
    internal static readonly uint PackedKey130 = DecodeKey(StringResolver.Decode(-75589828));
    internal static readonly uint PackedKey131 = DecodeKey(StringResolver.Decode(-75590453));
    internal static readonly uint PackedKey132 = DecodeKey(StringResolver.Decode(-75590458));
    internal static readonly uint PackedKey133 = DecodeKey(StringResolver.Decode(-75590435));
    internal static readonly uint PackedKey134 = DecodeKey(StringResolver.Decode(-75590424));
    internal static readonly uint PackedKey135 = DecodeKey(StringResolver.Decode(-75590425));
    internal static readonly uint PackedKey136 = DecodeKey(StringResolver.Decode(-75590414));
    internal static readonly uint PackedKey137 = DecodeKey(StringResolver.Decode(-75590519));
    internal static readonly uint PackedKey138 = DecodeKey(StringResolver.Decode(-75590524));
    internal static readonly uint PackedKey139 = DecodeKey(StringResolver.Decode(-75590509));
    internal static readonly uint PackedKey140 = DecodeKey(StringResolver.Decode(-75590482));
    internal static readonly uint PackedKey141 = DecodeKey(StringResolver.Decode(-75590491));
    internal static readonly uint PackedKey142 = DecodeKey(StringResolver.Decode(-75599043));
    internal static readonly uint PackedKey143 = DecodeKey(StringResolver.Decode(-75590480));
    internal static readonly uint PackedKey144 = DecodeKey(StringResolver.Decode(-75590577));
    internal static readonly uint PackedKey145 = DecodeKey(StringResolver.Decode(-75590566));
    internal static readonly uint PackedKey146 = DecodeKey(StringResolver.Decode(-75590575));
    internal static readonly uint PackedKey147 = DecodeKey(StringResolver.Decode(-75590548));
    internal static readonly uint PackedKey148 = DecodeKey(StringResolver.Decode(-75590533));
    internal static readonly uint PackedKey149 = DecodeKey(StringResolver.Decode(-75590538));
    /// <summary>
    /// As with every key above, an exception thrown while computing this value surfaces as
    /// TypeInitializationException on the first use of PackedKeys, and every later access in the
    /// same AppDomain fails the same way.
    /// </summary>
    internal static readonly uint PackedKey150 = DecodeKey(StringResolver.Decode(-75509062));
    /// <summary>
    /// EncodeKey reverses DecodeKey by splitting the uint into four bytes from most to least
    /// significant and turning each into a character between 0 and 255. For example, 0x41424344
    /// becomes the characters 0x41, 0x42, 0x43 and 0x44 in that order, and DecodeKey of that string
    /// gives 0x41424344 again; this round trip holds for every uint.
    /// </summary>
    internal static string EncodeKey(uint a)
    { char[] c = new char[4];
        // After a >> 24 only eight bits remain, so the mask changes nothing here; on the next two
        // lines it removes the higher bytes that the smaller shifts leave in place.
        c[0] = (char)((int)(a >> 24) & (int)((uint)255));
        c[1] = (char)((int)(a >> 16) & (int)((uint)255));
        c[2] = (char)((int)(a >> 8) & (int)((uint)255));
        // The lowest byte needs no shift; masking with 255 keeps bits 0 to 7 only.
        c[3] = (char)((uint)255 & (int)a);
        return new string(c);
    }
    /// <summary>
    /// DecodeKey places a[0] in bits 24 to 31, a[1] in bits 16 to 23, a[2] in bits 8 to 15 and a[3]
    /// in bits 0 to 7, then ORs them together. Characters are 16 bits wide, so the packing is exact
    /// only when all four are below 256. A higher a[1], a[2] or a[3] has its upper bits ORed into
    /// the next byte up, and the upper bits of a[0] are shifted out. A null string throws
    /// NullReferenceException, a string shorter than four characters throws
    /// IndexOutOfRangeException, and any characters after the fourth are ignored.
    /// </summary>
    internal static uint DecodeKey(string a)
    { return ((uint)a[0] << 24) | ((uint)a[1] << 16) | ((uint)a[2] << 8) | (uint)a[3];
    }
}
