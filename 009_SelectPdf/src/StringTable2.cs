/*
 * Builds five shared lookup tables, each mapping a byte code to a glyph name obtained from
 * StringResolver.Decode, and each with a reverse dictionary from name back to code. The static
 * constructor builds all five once through private builders. Each builder creates a fresh
 * instance, fills every slot with a default string, overwrites chosen slots, and only then builds
 * the reverse index, so the index always sees the finished array. Callers reach a table through
 * its static getter or by name through FindTable, then copy its entries with GetEntries or look up
 * a code with GetIndex. InitializeAll replaces all five with newly built instances, while ResetAll
 * empties the existing instances in place.
 */
using System;
using System.Collections.Generic;

/// <summary>
/// Code-to-name tables for single-byte encodings, with a reverse index from name to code.
/// </summary>
internal sealed class StringTable2
{
    /// <summary>
    /// Slot i holds the name for byte code i. The four hand-built tables always have exactly 256
    /// slots, while the fifth takes its length from the symbol name table it copies.
    /// </summary>
    private string[] _baseCharNames;
    /// <summary>
    /// Reverse index from name to code, filled by BuildCodeIndex from _baseCharNames. It stays null
    /// until then, and when one name sits in several slots it keeps the highest code, because the
    /// scan runs upward and later writes overwrite earlier ones.
    /// </summary>
    private Dictionary<string, byte> _baseCharNoToByte;
    /// <summary>
    /// One shared instance per table. Only the private setters below write these fields, and each
    /// builder stores a brand-new object instead of editing the old one, so a reference fetched
    /// earlier keeps pointing at the previous table.
    /// </summary>
    private static StringTable2 _firstTable;
    /// <summary>
    /// Written only by BuildSecondTable through SetSecondTable.
    /// </summary>
    private static StringTable2 _secondTable;
    /// <summary>
    /// Written only by BuildThirdTable through SetThirdTable.
    /// </summary>
    private static StringTable2 _thirdTable;
    /// <summary>
    /// Written only by BuildFourthTable through SetFourthTable.
    /// </summary>
    private static StringTable2 _fourthTable;
    /// <summary>
    /// Written only by BuildFifthTable through SetFifthTable.
    /// </summary>
    private static StringTable2 _fifthTable;
    /// <summary>
    /// Set only through the private SetTag, which the second, third and fourth builders call. The
    /// first and fifth tables never call it, so their tag stays null.
    /// </summary>
    private string _tag;

#pragma warning disable 1591 // XML comments
    /// <summary>
    /// Runs once, before the first use of any static member. On that run every table field is still
    /// null, so each condition below holds and all five tables get built. The Length == 0 test
    /// would also accept a table emptied by ResetAll, but the constructor does not run again after
    /// ResetAll. Each builder touches only its own field, so the order of the calls does not change
    /// any table.
    /// </summary>
    static StringTable2()
    {
        if (GetFirstTable() == null || GetFirstTable()._baseCharNames.Length == 0)
            BuildFirstTable();

        if (GetThirdTable() == null || GetThirdTable()._baseCharNames.Length == 0)
            BuildThirdTable();

        if (GetFourthTable() == null || GetFourthTable()._baseCharNames.Length == 0)
            BuildFourthTable();

        if (GetFifthTable() == null || GetFifthTable()._baseCharNames.Length == 0)
            BuildFifthTable();

        // Built last here, in the same order InitializeAll uses, although no builder reads another
        // table.
        if (GetSecondTable() == null || GetSecondTable()._baseCharNames.Length == 0)
            BuildSecondTable();
    }

    /// <summary>
    /// Returns whatever the field holds and never builds anything. After InitializeAll this is a
    /// new object, while a caller that cached the older reference still sees the older table,
    /// including any emptying done by ResetAll on it.
    /// </summary>
    public static StringTable2 GetFirstTable()
    {
        return _firstTable;
    }
    /// <summary>
    /// Private, so only the builder can replace the first table.
    /// </summary>
    private static void SetFirstTable(StringTable2 value) { _firstTable = value; }
    /// <summary>
    /// Returns the current second table instance, which FindTable also returns for that table's tag
    /// string.
    /// </summary>
    public static StringTable2 GetSecondTable()
    {
        return _secondTable;
    }
    private static void SetSecondTable(StringTable2 value) { _secondTable = value; }
    /// <summary>
    /// Returns the current third table instance. FindTable maps the string shared by the third and
    /// fourth tags to this one.
    /// </summary>
    public static StringTable2 GetThirdTable()
    {
        return _thirdTable;
    }
    private static void SetThirdTable(StringTable2 value) { _thirdTable = value; }
    /// <summary>
    /// FindTable never returns this table, so this getter is the only way callers can reach it.
    /// </summary>
    public static StringTable2 GetFourthTable()
    {
        return _fourthTable;
    }
    private static void SetFourthTable(StringTable2 value) { _fourthTable = value; }
    /// <summary>
    /// Returns the current fifth table instance, whose contents are a copy of the symbol name
    /// table.
    /// </summary>
    public static StringTable2 GetFifthTable()
    {
        return _fifthTable;
    }
    private static void SetFifthTable(StringTable2 value) { _fifthTable = value; }

    /// <summary>
    /// Gets the tag of the table.
    /// </summary>
    /// <returns>The tag.</returns>
    public string GetTag()
    {
        // Null for the first and fifth tables. For the second and third tables it equals the
        // string FindTable matches to reach them, because the tag and the comparison use the same
        // Decode argument. The fourth table carries the same tag as the third.
        return _tag;
    }
    /// <summary>
    /// Private, so a tag is fixed by the builder that creates the table and cannot be changed from
    /// outside.
    /// </summary>
    private void SetTag(string value) { _tag = value; }

    /// <summary>
    /// Builds the first table.
    /// </summary>
    private static void BuildFirstTable()
    {
        // A new instance means the reverse index starts out null, so BuildCodeIndex below really
        // builds it instead of stopping at its early-return guard.
        SetFirstTable(new StringTable2());
        // Must run before any slot is written. It allocates the 256 slots and fills them with a
        // default string, so codes never assigned below hold that default rather than null.
        GetFirstTable().InitializeBaseArray();

        // Slots are written in text order of the code, not numeric order. This does not matter,
        // because each code here is written once and the index is built only after the last write.
        // The argument stored at 130 appears at 135 in the second table and at 224 in the third
        // and fourth.
        GetFirstTable()._baseCharNames[130] = StringResolver.Decode(-75706810);
        // Codes 100 to 126 receive the same Decode arguments in all four hand-built tables, so
        // these slots agree across them.
        GetFirstTable()._baseCharNames[100] = StringResolver.Decode(-75684907);
        GetFirstTable()._baseCharNames[101] = StringResolver.Decode(-75684880);
        GetFirstTable()._baseCharNames[102] = StringResolver.Decode(-75684961);
        GetFirstTable()._baseCharNames[103] = StringResolver.Decode(-75684934);
        GetFirstTable()._baseCharNames[104] = StringResolver.Decode(-75685055);
        GetFirstTable()._baseCharNames[105] = StringResolver.Decode(-75685012);
        GetFirstTable()._baseCharNames[106] = StringResolver.Decode(-75661736);
        GetFirstTable()._baseCharNames[107] = StringResolver.Decode(-75685114);
        GetFirstTable()._baseCharNames[108] = StringResolver.Decode(-75685075);
        GetFirstTable()._baseCharNames[109] = StringResolver.Decode(-75685688);
        GetFirstTable()._baseCharNames[110] = StringResolver.Decode(-75682949);
        GetFirstTable()._baseCharNames[111] = StringResolver.Decode(-75685638);
        GetFirstTable()._baseCharNames[112] = StringResolver.Decode(-75685759);
        GetFirstTable()._baseCharNames[113] = StringResolver.Decode(-75685716);
        GetFirstTable()._baseCharNames[114] = StringResolver.Decode(-75685813);
        GetFirstTable()._baseCharNames[115] = StringResolver.Decode(-75685802);
        GetFirstTable()._baseCharNames[116] = StringResolver.Decode(-75685763);
        GetFirstTable()._baseCharNames[117] = StringResolver.Decode(-75685864);
        GetFirstTable()._baseCharNames[118] = StringResolver.Decode(-75685849);
        GetFirstTable()._baseCharNames[119] = StringResolver.Decode(-75685438);
        GetFirstTable()._baseCharNames[120] = StringResolver.Decode(-75685399);
        GetFirstTable()._baseCharNames[121] = StringResolver.Decode(-75685388);
        GetFirstTable()._baseCharNames[122] = StringResolver.Decode(-75685485);
        GetFirstTable()._baseCharNames[123] = StringResolver.Decode(-75698876);
        GetFirstTable()._baseCharNames[124] = StringResolver.Decode(-75697351);
        GetFirstTable()._baseCharNames[125] = StringResolver.Decode(-75699503);
        GetFirstTable()._baseCharNames[126] = StringResolver.Decode(-75697053);
        // Above 127 this table fills 128 to 158, 160 to 172, 174 to 208 and 210 to 255. Codes 159,
        // 173 and 209, together with 127 and everything below 24, keep the default string.
        GetFirstTable()._baseCharNames[128] = StringResolver.Decode(-75700129);
        GetFirstTable()._baseCharNames[129] = StringResolver.Decode(-75719382);
        GetFirstTable()._baseCharNames[131] = StringResolver.Decode(-75723391);
        GetFirstTable()._baseCharNames[132] = StringResolver.Decode(-75723396);
        GetFirstTable()._baseCharNames[133] = StringResolver.Decode(-75724033);
        GetFirstTable()._baseCharNames[134] = StringResolver.Decode(-75725895);
        GetFirstTable()._baseCharNames[135] = StringResolver.Decode(-75726567);
        GetFirstTable()._baseCharNames[136] = StringResolver.Decode(-75712057);
        GetFirstTable()._baseCharNames[137] = StringResolver.Decode(-75712021);
        GetFirstTable()._baseCharNames[138] = StringResolver.Decode(-75544097);
        GetFirstTable()._baseCharNames[139] = StringResolver.Decode(-75535694);
        GetFirstTable()._baseCharNames[140] = StringResolver.Decode(-75537618);
        GetFirstTable()._baseCharNames[141] = StringResolver.Decode(-75537603);
        GetFirstTable()._baseCharNames[142] = StringResolver.Decode(-75538280);
        GetFirstTable()._baseCharNames[143] = StringResolver.Decode(-75538260);
        GetFirstTable()._baseCharNames[144] = StringResolver.Decode(-75538328);
        GetFirstTable()._baseCharNames[145] = StringResolver.Decode(-75538417);
        GetFirstTable()._baseCharNames[146] = StringResolver.Decode(-75550193);
        GetFirstTable()._baseCharNames[147] = StringResolver.Decode(-75725689);
        GetFirstTable()._baseCharNames[148] = StringResolver.Decode(-75725920);
        GetFirstTable()._baseCharNames[149] = StringResolver.Decode(-75748495);
        GetFirstTable()._baseCharNames[150] = StringResolver.Decode(-75749107);
        GetFirstTable()._baseCharNames[151] = StringResolver.Decode(-75702289);
        GetFirstTable()._baseCharNames[152] = StringResolver.Decode(-75705322);
        GetFirstTable()._baseCharNames[153] = StringResolver.Decode(-75705688);
        GetFirstTable()._baseCharNames[154] = StringResolver.Decode(-75722093);
        GetFirstTable()._baseCharNames[155] = StringResolver.Decode(-75542165);
        GetFirstTable()._baseCharNames[156] = StringResolver.Decode(-75531879);
        GetFirstTable()._baseCharNames[157] = StringResolver.Decode(-75557572);
        GetFirstTable()._baseCharNames[158] = StringResolver.Decode(-75508369);
        // The argument for 160 is the one the second table stores at 128 and the fourth at 219, so
        // equal names land on different codes in different tables.
        GetFirstTable()._baseCharNames[160] = StringResolver.Decode(-75745911);
        GetFirstTable()._baseCharNames[161] = StringResolver.Decode(-75725145);
        GetFirstTable()._baseCharNames[162] = StringResolver.Decode(-75700623);
        GetFirstTable()._baseCharNames[163] = StringResolver.Decode(-75562478);
        GetFirstTable()._baseCharNames[164] = StringResolver.Decode(-75719619);
        GetFirstTable()._baseCharNames[165] = StringResolver.Decode(-75506757);
        GetFirstTable()._baseCharNames[166] = StringResolver.Decode(-75699971);
        GetFirstTable()._baseCharNames[167] = StringResolver.Decode(-75557930);
        GetFirstTable()._baseCharNames[168] = StringResolver.Decode(-75720925);
        GetFirstTable()._baseCharNames[169] = StringResolver.Decode(-75718834);
        GetFirstTable()._baseCharNames[170] = StringResolver.Decode(-75533591);
        GetFirstTable()._baseCharNames[171] = StringResolver.Decode(-75712466);
        GetFirstTable()._baseCharNames[172] = StringResolver.Decode(-75542472);
        GetFirstTable()._baseCharNames[174] = StringResolver.Decode(-75554933);
        GetFirstTable()._baseCharNames[175] = StringResolver.Decode(-75542880);
        GetFirstTable()._baseCharNames[176] = StringResolver.Decode(-75721144);
        GetFirstTable()._baseCharNames[177] = StringResolver.Decode(-75536035);
        GetFirstTable()._baseCharNames[178] = StringResolver.Decode(-75551530);
        GetFirstTable()._baseCharNames[179] = StringResolver.Decode(-75549094);
        GetFirstTable()._baseCharNames[180] = StringResolver.Decode(-75706686);
        GetFirstTable()._baseCharNames[181] = StringResolver.Decode(-75545066);
        GetFirstTable()._baseCharNames[182] = StringResolver.Decode(-75533943);
        GetFirstTable()._baseCharNames[183] = StringResolver.Decode(-75544374);
        GetFirstTable()._baseCharNames[184] = StringResolver.Decode(-75700650);
        GetFirstTable()._baseCharNames[185] = StringResolver.Decode(-75532866);
        GetFirstTable()._baseCharNames[186] = StringResolver.Decode(-75533569);
        GetFirstTable()._baseCharNames[187] = StringResolver.Decode(-75712462);
        GetFirstTable()._baseCharNames[188] = StringResolver.Decode(-75532898);
        GetFirstTable()._baseCharNames[189] = StringResolver.Decode(-75533229);
        GetFirstTable()._baseCharNames[190] = StringResolver.Decode(-75549029);
        GetFirstTable()._baseCharNames[191] = StringResolver.Decode(-75537504);
        // Arguments from 192 upward recur in the third and fourth tables at other codes. For
        // example, the argument at 196 is the one those tables store at 128, and the one at 214 is
        // their 133.
        GetFirstTable()._baseCharNames[192] = StringResolver.Decode(-75743237);
        GetFirstTable()._baseCharNames[193] = StringResolver.Decode(-75759126);
        GetFirstTable()._baseCharNames[194] = StringResolver.Decode(-75759337);
        GetFirstTable()._baseCharNames[195] = StringResolver.Decode(-75744044);
        GetFirstTable()._baseCharNames[196] = StringResolver.Decode(-75743625);
        GetFirstTable()._baseCharNames[197] = StringResolver.Decode(-75743464);
        GetFirstTable()._baseCharNames[198] = StringResolver.Decode(-75759578);
        GetFirstTable()._baseCharNames[199] = StringResolver.Decode(-75743868);
        GetFirstTable()._baseCharNames[200] = StringResolver.Decode(-75745761);
        GetFirstTable()._baseCharNames[201] = StringResolver.Decode(-75744794);
        GetFirstTable()._baseCharNames[202] = StringResolver.Decode(-75744941);
        GetFirstTable()._baseCharNames[203] = StringResolver.Decode(-75745607);
        GetFirstTable()._baseCharNames[204] = StringResolver.Decode(-75747821);
        GetFirstTable()._baseCharNames[205] = StringResolver.Decode(-75746977);
        GetFirstTable()._baseCharNames[206] = StringResolver.Decode(-75747050);
        GetFirstTable()._baseCharNames[207] = StringResolver.Decode(-75747601);
        GetFirstTable()._baseCharNames[208] = StringResolver.Decode(-75745855);
        GetFirstTable()._baseCharNames[210] = StringResolver.Decode(-75749035);
        GetFirstTable()._baseCharNames[211] = StringResolver.Decode(-75749100);
        GetFirstTable()._baseCharNames[212] = StringResolver.Decode(-75749724);
        GetFirstTable()._baseCharNames[213] = StringResolver.Decode(-75750092);
        GetFirstTable()._baseCharNames[214] = StringResolver.Decode(-75749493);
        GetFirstTable()._baseCharNames[215] = StringResolver.Decode(-75544752);
        GetFirstTable()._baseCharNames[216] = StringResolver.Decode(-75750058);
        GetFirstTable()._baseCharNames[217] = StringResolver.Decode(-75704143);
        GetFirstTable()._baseCharNames[218] = StringResolver.Decode(-75703353);
        GetFirstTable()._baseCharNames[219] = StringResolver.Decode(-75703394);
        GetFirstTable()._baseCharNames[220] = StringResolver.Decode(-75703538);
        GetFirstTable()._baseCharNames[221] = StringResolver.Decode(-75705279);
        GetFirstTable()._baseCharNames[222] = StringResolver.Decode(-75702977);
        GetFirstTable()._baseCharNames[223] = StringResolver.Decode(-75711270);
        GetFirstTable()._baseCharNames[224] = StringResolver.Decode(-75694496);
        GetFirstTable()._baseCharNames[225] = StringResolver.Decode(-75705581);
        GetFirstTable()._baseCharNames[226] = StringResolver.Decode(-75705930);
        GetFirstTable()._baseCharNames[227] = StringResolver.Decode(-75696844);
        GetFirstTable()._baseCharNames[228] = StringResolver.Decode(-75706762);
        GetFirstTable()._baseCharNames[229] = StringResolver.Decode(-75695647);
        GetFirstTable()._baseCharNames[230] = StringResolver.Decode(-75706415);
        GetFirstTable()._baseCharNames[231] = StringResolver.Decode(-75700504);
        GetFirstTable()._baseCharNames[232] = StringResolver.Decode(-75723043);
        GetFirstTable()._baseCharNames[233] = StringResolver.Decode(-75721956);
        GetFirstTable()._baseCharNames[234] = StringResolver.Decode(-75722722);
        GetFirstTable()._baseCharNames[235] = StringResolver.Decode(-75722391);
        GetFirstTable()._baseCharNames[236] = StringResolver.Decode(-75716748);
        GetFirstTable()._baseCharNames[237] = StringResolver.Decode(-75715393);
        GetFirstTable()._baseCharNames[238] = StringResolver.Decode(-75715568);
        GetFirstTable()._baseCharNames[239] = StringResolver.Decode(-75717102);
        // Code 24 sits between 239 and 240 because the lines follow text order. Codes 24 to 31 are
        // filled only in this table among the first two, and their arguments reappear in the third
        // and fourth tables within 246 to 255.
        GetFirstTable()._baseCharNames[24] = StringResolver.Decode(-75699380);
        GetFirstTable()._baseCharNames[240] = StringResolver.Decode(-75724408);
        GetFirstTable()._baseCharNames[241] = StringResolver.Decode(-75530937);
        GetFirstTable()._baseCharNames[242] = StringResolver.Decode(-75531966);
        GetFirstTable()._baseCharNames[243] = StringResolver.Decode(-75531386);
        GetFirstTable()._baseCharNames[244] = StringResolver.Decode(-75532135);
        GetFirstTable()._baseCharNames[245] = StringResolver.Decode(-75533355);
        GetFirstTable()._baseCharNames[246] = StringResolver.Decode(-75531823);
        GetFirstTable()._baseCharNames[247] = StringResolver.Decode(-75721659);
        GetFirstTable()._baseCharNames[248] = StringResolver.Decode(-75533746);
        GetFirstTable()._baseCharNames[249] = StringResolver.Decode(-75551479);
        GetFirstTable()._baseCharNames[25] = StringResolver.Decode(-75699957);
        GetFirstTable()._baseCharNames[250] = StringResolver.Decode(-75551610);
        GetFirstTable()._baseCharNames[251] = StringResolver.Decode(-75551647);
        GetFirstTable()._baseCharNames[252] = StringResolver.Decode(-75551253);
        GetFirstTable()._baseCharNames[253] = StringResolver.Decode(-75506603);
        GetFirstTable()._baseCharNames[254] = StringResolver.Decode(-75548460);
        GetFirstTable()._baseCharNames[255] = StringResolver.Decode(-75506420);
        GetFirstTable()._baseCharNames[26] = StringResolver.Decode(-75701599);
        GetFirstTable()._baseCharNames[27] = StringResolver.Decode(-75721419);
        GetFirstTable()._baseCharNames[28] = StringResolver.Decode(-75714786);
        GetFirstTable()._baseCharNames[29] = StringResolver.Decode(-75531871);
        GetFirstTable()._baseCharNames[30] = StringResolver.Decode(-75555853);
        GetFirstTable()._baseCharNames[31] = StringResolver.Decode(-75717140);
        // From 32 to 64 every code gets the same argument in all four hand-built tables.
        GetFirstTable()._baseCharNames[32] = StringResolver.Decode(-75561101);
        GetFirstTable()._baseCharNames[33] = StringResolver.Decode(-75725071);
        GetFirstTable()._baseCharNames[34] = StringResolver.Decode(-75537633);
        GetFirstTable()._baseCharNames[35] = StringResolver.Decode(-75531552);
        GetFirstTable()._baseCharNames[36] = StringResolver.Decode(-75721307);
        GetFirstTable()._baseCharNames[37] = StringResolver.Decode(-75534955);
        GetFirstTable()._baseCharNames[38] = StringResolver.Decode(-75695452);
        GetFirstTable()._baseCharNames[39] = StringResolver.Decode(-75538416);
        GetFirstTable()._baseCharNames[40] = StringResolver.Decode(-75533912);
        GetFirstTable()._baseCharNames[41] = StringResolver.Decode(-75534608);
        GetFirstTable()._baseCharNames[42] = StringResolver.Decode(-75696652);
        GetFirstTable()._baseCharNames[43] = StringResolver.Decode(-75535966);
        GetFirstTable()._baseCharNames[44] = StringResolver.Decode(-75702076);
        GetFirstTable()._baseCharNames[45] = StringResolver.Decode(-75715380);
        GetFirstTable()._baseCharNames[46] = StringResolver.Decode(-75535007);
        GetFirstTable()._baseCharNames[47] = StringResolver.Decode(-75561303);
        GetFirstTable()._baseCharNames[48] = StringResolver.Decode(-75509062);
        GetFirstTable()._baseCharNames[49] = StringResolver.Decode(-75532535);
        GetFirstTable()._baseCharNames[50] = StringResolver.Decode(-75551066);
        GetFirstTable()._baseCharNames[51] = StringResolver.Decode(-75548666);
        GetFirstTable()._baseCharNames[52] = StringResolver.Decode(-75726060);
        GetFirstTable()._baseCharNames[53] = StringResolver.Decode(-75725525);
        GetFirstTable()._baseCharNames[54] = StringResolver.Decode(-75560873);
        GetFirstTable()._baseCharNames[55] = StringResolver.Decode(-75558418);
        GetFirstTable()._baseCharNames[56] = StringResolver.Decode(-75723198);
        GetFirstTable()._baseCharNames[57] = StringResolver.Decode(-75546392);
        GetFirstTable()._baseCharNames[58] = StringResolver.Decode(-75701432);
        GetFirstTable()._baseCharNames[59] = StringResolver.Decode(-75558725);
        GetFirstTable()._baseCharNames[60] = StringResolver.Decode(-75541977);
        GetFirstTable()._baseCharNames[61] = StringResolver.Decode(-75723847);
        GetFirstTable()._baseCharNames[62] = StringResolver.Decode(-75712316);
        GetFirstTable()._baseCharNames[63] = StringResolver.Decode(-75537435);
        GetFirstTable()._baseCharNames[64] = StringResolver.Decode(-75696833);
        // Worked example of the reverse index: code 65 gets Decode(-75685348). After
        // BuildCodeIndex, GetIndex with that string returns 65, unless the same string also sits
        // at a higher code in this table.
        GetFirstTable()._baseCharNames[65] = StringResolver.Decode(-75685348);
        GetFirstTable()._baseCharNames[66] = StringResolver.Decode(-75685317);
        GetFirstTable()._baseCharNames[67] = StringResolver.Decode(-75684922);
        GetFirstTable()._baseCharNames[68] = StringResolver.Decode(-75684883);
        GetFirstTable()._baseCharNames[69] = StringResolver.Decode(-75684984);
        GetFirstTable()._baseCharNames[70] = StringResolver.Decode(-75684969);
        GetFirstTable()._baseCharNames[71] = StringResolver.Decode(-75684942);
        GetFirstTable()._baseCharNames[72] = StringResolver.Decode(-75685031);
        GetFirstTable()._baseCharNames[73] = StringResolver.Decode(-75685020);
        GetFirstTable()._baseCharNames[74] = StringResolver.Decode(-75661744);
        GetFirstTable()._baseCharNames[75] = StringResolver.Decode(-75685090);
        GetFirstTable()._baseCharNames[76] = StringResolver.Decode(-75685083);
        GetFirstTable()._baseCharNames[77] = StringResolver.Decode(-75685696);
        GetFirstTable()._baseCharNames[78] = StringResolver.Decode(-75685673);
        GetFirstTable()._baseCharNames[79] = StringResolver.Decode(-75685646);
        GetFirstTable()._baseCharNames[80] = StringResolver.Decode(-75685735);
        GetFirstTable()._baseCharNames[81] = StringResolver.Decode(-75685724);
        GetFirstTable()._baseCharNames[82] = StringResolver.Decode(-75685821);
        GetFirstTable()._baseCharNames[83] = StringResolver.Decode(-75685778);
        GetFirstTable()._baseCharNames[84] = StringResolver.Decode(-75685771);
        GetFirstTable()._baseCharNames[85] = StringResolver.Decode(-75685872);
        GetFirstTable()._baseCharNames[86] = StringResolver.Decode(-75685825);
        GetFirstTable()._baseCharNames[87] = StringResolver.Decode(-75685414);
        GetFirstTable()._baseCharNames[88] = StringResolver.Decode(-75685407);
        GetFirstTable()._baseCharNames[89] = StringResolver.Decode(-75685492);
        GetFirstTable()._baseCharNames[90] = StringResolver.Decode(-75685461);
        GetFirstTable()._baseCharNames[91] = StringResolver.Decode(-75699611);
        GetFirstTable()._baseCharNames[92] = StringResolver.Decode(-75697248);
        GetFirstTable()._baseCharNames[93] = StringResolver.Decode(-75699246);
        GetFirstTable()._baseCharNames[94] = StringResolver.Decode(-75696970);
        GetFirstTable()._baseCharNames[95] = StringResolver.Decode(-75551828);
        GetFirstTable()._baseCharNames[96] = StringResolver.Decode(-75711665);
        GetFirstTable()._baseCharNames[97] = StringResolver.Decode(-75685372);
        GetFirstTable()._baseCharNames[98] = StringResolver.Decode(-75685341);
        GetFirstTable()._baseCharNames[99] = StringResolver.Decode(-75684914);
        // Called only after the last write. Called earlier, a later call would hit the
        // early-return guard and writes made in between would never reach the dictionary. If the
        // default string is not null, it fills codes 0 to 23, 127, 159, 173 and 209, so the index
        // maps it to 209.
        GetFirstTable().BuildCodeIndex();
    }

    /// <summary>
    /// Builds the second table.
    /// </summary>
    private static void BuildSecondTable()
    {
        // Same pattern as the first builder: fresh instance, default fill, tag, slot writes, and
        // the index last.
        SetSecondTable(new StringTable2());
        GetSecondTable().InitializeBaseArray();
        // Uses the argument FindTable compares against for this table, so GetTag on the table
        // FindTable returns gives back the name that found it.
        GetSecondTable().SetTag(StringResolver.Decode(-75517404));

        // Codes 173 and 45 both use Decode(-75715380), with 45 written further down. Because
        // BuildCodeIndex scans upward, GetIndex for that name returns 173, not 45.
        GetSecondTable()._baseCharNames[173] = StringResolver.Decode(-75715380);
        // Codes 160 and 32 both use Decode(-75561101), so GetIndex for that name returns 160.
        GetSecondTable()._baseCharNames[160] = StringResolver.Decode(-75561101);
        GetSecondTable()._baseCharNames[135] = StringResolver.Decode(-75706810);
        GetSecondTable()._baseCharNames[100] = StringResolver.Decode(-75684907);
        GetSecondTable()._baseCharNames[101] = StringResolver.Decode(-75684880);
        GetSecondTable()._baseCharNames[102] = StringResolver.Decode(-75684961);
        GetSecondTable()._baseCharNames[103] = StringResolver.Decode(-75684934);
        GetSecondTable()._baseCharNames[104] = StringResolver.Decode(-75685055);
        GetSecondTable()._baseCharNames[105] = StringResolver.Decode(-75685012);
        GetSecondTable()._baseCharNames[106] = StringResolver.Decode(-75661736);
        GetSecondTable()._baseCharNames[107] = StringResolver.Decode(-75685114);
        GetSecondTable()._baseCharNames[108] = StringResolver.Decode(-75685075);
        GetSecondTable()._baseCharNames[109] = StringResolver.Decode(-75685688);
        GetSecondTable()._baseCharNames[110] = StringResolver.Decode(-75682949);
        GetSecondTable()._baseCharNames[111] = StringResolver.Decode(-75685638);
        GetSecondTable()._baseCharNames[112] = StringResolver.Decode(-75685759);
        GetSecondTable()._baseCharNames[113] = StringResolver.Decode(-75685716);
        GetSecondTable()._baseCharNames[114] = StringResolver.Decode(-75685813);
        GetSecondTable()._baseCharNames[115] = StringResolver.Decode(-75685802);
        GetSecondTable()._baseCharNames[116] = StringResolver.Decode(-75685763);
        GetSecondTable()._baseCharNames[117] = StringResolver.Decode(-75685864);
        GetSecondTable()._baseCharNames[118] = StringResolver.Decode(-75685849);
        GetSecondTable()._baseCharNames[119] = StringResolver.Decode(-75685438);
        GetSecondTable()._baseCharNames[120] = StringResolver.Decode(-75685399);
        GetSecondTable()._baseCharNames[121] = StringResolver.Decode(-75685388);
        GetSecondTable()._baseCharNames[122] = StringResolver.Decode(-75685485);
        GetSecondTable()._baseCharNames[123] = StringResolver.Decode(-75698876);
        GetSecondTable()._baseCharNames[124] = StringResolver.Decode(-75697351);
        GetSecondTable()._baseCharNames[125] = StringResolver.Decode(-75699503);
        GetSecondTable()._baseCharNames[126] = StringResolver.Decode(-75697053);
        // Above 127 this table fills 128, 130 to 140, 142, 145 to 156 and 158 to 255. Codes 129,
        // 141, 143, 144 and 157, along with 0 to 31 and 127, keep the default string.
        GetSecondTable()._baseCharNames[128] = StringResolver.Decode(-75745911);
        // Codes 128 to 159 reuse arguments the first table places elsewhere. For example, 130 here
        // takes the first table's 145 and 133 takes its 131.
        GetSecondTable()._baseCharNames[130] = StringResolver.Decode(-75538417);
        GetSecondTable()._baseCharNames[131] = StringResolver.Decode(-75725895);
        GetSecondTable()._baseCharNames[132] = StringResolver.Decode(-75537618);
        GetSecondTable()._baseCharNames[133] = StringResolver.Decode(-75723391);
        GetSecondTable()._baseCharNames[134] = StringResolver.Decode(-75719382);
        GetSecondTable()._baseCharNames[136] = StringResolver.Decode(-75701599);
        GetSecondTable()._baseCharNames[137] = StringResolver.Decode(-75535694);
        GetSecondTable()._baseCharNames[138] = StringResolver.Decode(-75702289);
        GetSecondTable()._baseCharNames[139] = StringResolver.Decode(-75712057);
        GetSecondTable()._baseCharNames[140] = StringResolver.Decode(-75749107);
        GetSecondTable()._baseCharNames[142] = StringResolver.Decode(-75705688);
        GetSecondTable()._baseCharNames[145] = StringResolver.Decode(-75538260);
        GetSecondTable()._baseCharNames[146] = StringResolver.Decode(-75538328);
        GetSecondTable()._baseCharNames[147] = StringResolver.Decode(-75537603);
        GetSecondTable()._baseCharNames[148] = StringResolver.Decode(-75538280);
        GetSecondTable()._baseCharNames[149] = StringResolver.Decode(-75700129);
        GetSecondTable()._baseCharNames[150] = StringResolver.Decode(-75724033);
        GetSecondTable()._baseCharNames[151] = StringResolver.Decode(-75723396);
        GetSecondTable()._baseCharNames[152] = StringResolver.Decode(-75717140);
        GetSecondTable()._baseCharNames[153] = StringResolver.Decode(-75550193);
        GetSecondTable()._baseCharNames[154] = StringResolver.Decode(-75557572);
        GetSecondTable()._baseCharNames[155] = StringResolver.Decode(-75712021);
        GetSecondTable()._baseCharNames[156] = StringResolver.Decode(-75531879);
        GetSecondTable()._baseCharNames[158] = StringResolver.Decode(-75508369);
        GetSecondTable()._baseCharNames[159] = StringResolver.Decode(-75705322);
        // From 161 to 255, apart from 173 and 209 to 210, the arguments match the first table code
        // for code. Here 209 takes the first table's 210 argument, and 210 takes one the first
        // table never uses.
        GetSecondTable()._baseCharNames[161] = StringResolver.Decode(-75725145);
        GetSecondTable()._baseCharNames[162] = StringResolver.Decode(-75700623);
        GetSecondTable()._baseCharNames[163] = StringResolver.Decode(-75562478);
        GetSecondTable()._baseCharNames[164] = StringResolver.Decode(-75719619);
        GetSecondTable()._baseCharNames[165] = StringResolver.Decode(-75506757);
        GetSecondTable()._baseCharNames[166] = StringResolver.Decode(-75699971);
        GetSecondTable()._baseCharNames[167] = StringResolver.Decode(-75557930);
        GetSecondTable()._baseCharNames[168] = StringResolver.Decode(-75720925);
        GetSecondTable()._baseCharNames[169] = StringResolver.Decode(-75718834);
        GetSecondTable()._baseCharNames[170] = StringResolver.Decode(-75533591);
        GetSecondTable()._baseCharNames[171] = StringResolver.Decode(-75712466);
        GetSecondTable()._baseCharNames[172] = StringResolver.Decode(-75542472);
        GetSecondTable()._baseCharNames[174] = StringResolver.Decode(-75554933);
        GetSecondTable()._baseCharNames[175] = StringResolver.Decode(-75542880);
        GetSecondTable()._baseCharNames[176] = StringResolver.Decode(-75721144);
        GetSecondTable()._baseCharNames[177] = StringResolver.Decode(-75536035);
        GetSecondTable()._baseCharNames[178] = StringResolver.Decode(-75551530);
        GetSecondTable()._baseCharNames[179] = StringResolver.Decode(-75549094);
        GetSecondTable()._baseCharNames[180] = StringResolver.Decode(-75706686);
        GetSecondTable()._baseCharNames[181] = StringResolver.Decode(-75545066);
        GetSecondTable()._baseCharNames[182] = StringResolver.Decode(-75533943);
        GetSecondTable()._baseCharNames[183] = StringResolver.Decode(-75544374);
        GetSecondTable()._baseCharNames[184] = StringResolver.Decode(-75700650);
        GetSecondTable()._baseCharNames[185] = StringResolver.Decode(-75532866);
        GetSecondTable()._baseCharNames[186] = StringResolver.Decode(-75533569);
        GetSecondTable()._baseCharNames[187] = StringResolver.Decode(-75712462);
        GetSecondTable()._baseCharNames[188] = StringResolver.Decode(-75532898);
        GetSecondTable()._baseCharNames[189] = StringResolver.Decode(-75533229);
        GetSecondTable()._baseCharNames[190] = StringResolver.Decode(-75549029);
        GetSecondTable()._baseCharNames[191] = StringResolver.Decode(-75537504);
        GetSecondTable()._baseCharNames[192] = StringResolver.Decode(-75743237);
        GetSecondTable()._baseCharNames[193] = StringResolver.Decode(-75759126);
        GetSecondTable()._baseCharNames[194] = StringResolver.Decode(-75759337);
        GetSecondTable()._baseCharNames[195] = StringResolver.Decode(-75744044);
        GetSecondTable()._baseCharNames[196] = StringResolver.Decode(-75743625);
        GetSecondTable()._baseCharNames[197] = StringResolver.Decode(-75743464);
        GetSecondTable()._baseCharNames[198] = StringResolver.Decode(-75759578);
        GetSecondTable()._baseCharNames[199] = StringResolver.Decode(-75743868);
        GetSecondTable()._baseCharNames[200] = StringResolver.Decode(-75745761);
        GetSecondTable()._baseCharNames[201] = StringResolver.Decode(-75744794);
        GetSecondTable()._baseCharNames[202] = StringResolver.Decode(-75744941);
        GetSecondTable()._baseCharNames[203] = StringResolver.Decode(-75745607);
        GetSecondTable()._baseCharNames[204] = StringResolver.Decode(-75747821);
        GetSecondTable()._baseCharNames[205] = StringResolver.Decode(-75746977);
        GetSecondTable()._baseCharNames[206] = StringResolver.Decode(-75747050);
        GetSecondTable()._baseCharNames[207] = StringResolver.Decode(-75747601);
        GetSecondTable()._baseCharNames[208] = StringResolver.Decode(-75745855);
        GetSecondTable()._baseCharNames[209] = StringResolver.Decode(-75749035);
        GetSecondTable()._baseCharNames[210] = StringResolver.Decode(-75749526);
        GetSecondTable()._baseCharNames[211] = StringResolver.Decode(-75749100);
        GetSecondTable()._baseCharNames[212] = StringResolver.Decode(-75749724);
        GetSecondTable()._baseCharNames[213] = StringResolver.Decode(-75750092);
        GetSecondTable()._baseCharNames[214] = StringResolver.Decode(-75749493);
        GetSecondTable()._baseCharNames[215] = StringResolver.Decode(-75544752);
        GetSecondTable()._baseCharNames[216] = StringResolver.Decode(-75750058);
        GetSecondTable()._baseCharNames[217] = StringResolver.Decode(-75704143);
        GetSecondTable()._baseCharNames[218] = StringResolver.Decode(-75703353);
        GetSecondTable()._baseCharNames[219] = StringResolver.Decode(-75703394);
        GetSecondTable()._baseCharNames[220] = StringResolver.Decode(-75703538);
        GetSecondTable()._baseCharNames[221] = StringResolver.Decode(-75705279);
        GetSecondTable()._baseCharNames[222] = StringResolver.Decode(-75702977);
        GetSecondTable()._baseCharNames[223] = StringResolver.Decode(-75711270);
        GetSecondTable()._baseCharNames[224] = StringResolver.Decode(-75694496);
        GetSecondTable()._baseCharNames[225] = StringResolver.Decode(-75705581);
        GetSecondTable()._baseCharNames[226] = StringResolver.Decode(-75705930);
        GetSecondTable()._baseCharNames[227] = StringResolver.Decode(-75696844);
        GetSecondTable()._baseCharNames[228] = StringResolver.Decode(-75706762);
        GetSecondTable()._baseCharNames[229] = StringResolver.Decode(-75695647);
        GetSecondTable()._baseCharNames[230] = StringResolver.Decode(-75706415);
        GetSecondTable()._baseCharNames[231] = StringResolver.Decode(-75700504);
        GetSecondTable()._baseCharNames[232] = StringResolver.Decode(-75723043);
        GetSecondTable()._baseCharNames[233] = StringResolver.Decode(-75721956);
        GetSecondTable()._baseCharNames[234] = StringResolver.Decode(-75722722);
        GetSecondTable()._baseCharNames[235] = StringResolver.Decode(-75722391);
        GetSecondTable()._baseCharNames[236] = StringResolver.Decode(-75716748);
        GetSecondTable()._baseCharNames[237] = StringResolver.Decode(-75715393);
        GetSecondTable()._baseCharNames[238] = StringResolver.Decode(-75715568);
        GetSecondTable()._baseCharNames[239] = StringResolver.Decode(-75717102);
        GetSecondTable()._baseCharNames[240] = StringResolver.Decode(-75724408);
        GetSecondTable()._baseCharNames[241] = StringResolver.Decode(-75530937);
        GetSecondTable()._baseCharNames[242] = StringResolver.Decode(-75531966);
        GetSecondTable()._baseCharNames[243] = StringResolver.Decode(-75531386);
        GetSecondTable()._baseCharNames[244] = StringResolver.Decode(-75532135);
        GetSecondTable()._baseCharNames[245] = StringResolver.Decode(-75533355);
        GetSecondTable()._baseCharNames[246] = StringResolver.Decode(-75531823);
        GetSecondTable()._baseCharNames[247] = StringResolver.Decode(-75721659);
        GetSecondTable()._baseCharNames[248] = StringResolver.Decode(-75533746);
        GetSecondTable()._baseCharNames[249] = StringResolver.Decode(-75551479);
        GetSecondTable()._baseCharNames[250] = StringResolver.Decode(-75551610);
        GetSecondTable()._baseCharNames[251] = StringResolver.Decode(-75551647);
        GetSecondTable()._baseCharNames[252] = StringResolver.Decode(-75551253);
        GetSecondTable()._baseCharNames[253] = StringResolver.Decode(-75506603);
        GetSecondTable()._baseCharNames[254] = StringResolver.Decode(-75548460);
        GetSecondTable()._baseCharNames[255] = StringResolver.Decode(-75506420);
        // Code 32 shares its argument with 160 set above, so the reverse index keeps 160 for this
        // name.
        GetSecondTable()._baseCharNames[32] = StringResolver.Decode(-75561101);
        GetSecondTable()._baseCharNames[33] = StringResolver.Decode(-75725071);
        GetSecondTable()._baseCharNames[34] = StringResolver.Decode(-75537633);
        GetSecondTable()._baseCharNames[35] = StringResolver.Decode(-75531552);
        GetSecondTable()._baseCharNames[36] = StringResolver.Decode(-75721307);
        GetSecondTable()._baseCharNames[37] = StringResolver.Decode(-75534955);
        GetSecondTable()._baseCharNames[38] = StringResolver.Decode(-75695452);
        GetSecondTable()._baseCharNames[39] = StringResolver.Decode(-75538416);
        GetSecondTable()._baseCharNames[40] = StringResolver.Decode(-75533912);
        GetSecondTable()._baseCharNames[41] = StringResolver.Decode(-75534608);
        GetSecondTable()._baseCharNames[42] = StringResolver.Decode(-75696652);
        GetSecondTable()._baseCharNames[43] = StringResolver.Decode(-75535966);
        GetSecondTable()._baseCharNames[44] = StringResolver.Decode(-75702076);
        // Code 45 shares its argument with 173 set above, so the reverse index keeps 173 for this
        // name.
        GetSecondTable()._baseCharNames[45] = StringResolver.Decode(-75715380);
        GetSecondTable()._baseCharNames[46] = StringResolver.Decode(-75535007);
        GetSecondTable()._baseCharNames[47] = StringResolver.Decode(-75561303);
        GetSecondTable()._baseCharNames[48] = StringResolver.Decode(-75509062);
        GetSecondTable()._baseCharNames[49] = StringResolver.Decode(-75532535);
        GetSecondTable()._baseCharNames[50] = StringResolver.Decode(-75551066);
        GetSecondTable()._baseCharNames[51] = StringResolver.Decode(-75548666);
        GetSecondTable()._baseCharNames[52] = StringResolver.Decode(-75726060);
        GetSecondTable()._baseCharNames[53] = StringResolver.Decode(-75725525);
        GetSecondTable()._baseCharNames[54] = StringResolver.Decode(-75560873);
        GetSecondTable()._baseCharNames[55] = StringResolver.Decode(-75558418);
        GetSecondTable()._baseCharNames[56] = StringResolver.Decode(-75723198);
        GetSecondTable()._baseCharNames[57] = StringResolver.Decode(-75546392);
        GetSecondTable()._baseCharNames[58] = StringResolver.Decode(-75701432);
        GetSecondTable()._baseCharNames[59] = StringResolver.Decode(-75558725);
        GetSecondTable()._baseCharNames[60] = StringResolver.Decode(-75541977);
        GetSecondTable()._baseCharNames[61] = StringResolver.Decode(-75723847);
        GetSecondTable()._baseCharNames[62] = StringResolver.Decode(-75712316);
        GetSecondTable()._baseCharNames[63] = StringResolver.Decode(-75537435);
        GetSecondTable()._baseCharNames[64] = StringResolver.Decode(-75696833);
        GetSecondTable()._baseCharNames[65] = StringResolver.Decode(-75685348);
        GetSecondTable()._baseCharNames[66] = StringResolver.Decode(-75685317);
        GetSecondTable()._baseCharNames[67] = StringResolver.Decode(-75684922);
        GetSecondTable()._baseCharNames[68] = StringResolver.Decode(-75684883);
        GetSecondTable()._baseCharNames[69] = StringResolver.Decode(-75684984);
        GetSecondTable()._baseCharNames[70] = StringResolver.Decode(-75684969);
        GetSecondTable()._baseCharNames[71] = StringResolver.Decode(-75684942);
        GetSecondTable()._baseCharNames[72] = StringResolver.Decode(-75685031);
        GetSecondTable()._baseCharNames[73] = StringResolver.Decode(-75685020);
        GetSecondTable()._baseCharNames[74] = StringResolver.Decode(-75661744);
        GetSecondTable()._baseCharNames[75] = StringResolver.Decode(-75685090);
        GetSecondTable()._baseCharNames[76] = StringResolver.Decode(-75685083);
        GetSecondTable()._baseCharNames[77] = StringResolver.Decode(-75685696);
        GetSecondTable()._baseCharNames[78] = StringResolver.Decode(-75685673);
        GetSecondTable()._baseCharNames[79] = StringResolver.Decode(-75685646);
        GetSecondTable()._baseCharNames[80] = StringResolver.Decode(-75685735);
        GetSecondTable()._baseCharNames[81] = StringResolver.Decode(-75685724);
        GetSecondTable()._baseCharNames[82] = StringResolver.Decode(-75685821);
        GetSecondTable()._baseCharNames[83] = StringResolver.Decode(-75685778);
        GetSecondTable()._baseCharNames[84] = StringResolver.Decode(-75685771);
        GetSecondTable()._baseCharNames[85] = StringResolver.Decode(-75685872);
        GetSecondTable()._baseCharNames[86] = StringResolver.Decode(-75685825);
        GetSecondTable()._baseCharNames[87] = StringResolver.Decode(-75685414);
        GetSecondTable()._baseCharNames[88] = StringResolver.Decode(-75685407);
        GetSecondTable()._baseCharNames[89] = StringResolver.Decode(-75685492);
        GetSecondTable()._baseCharNames[90] = StringResolver.Decode(-75685461);
        GetSecondTable()._baseCharNames[91] = StringResolver.Decode(-75699611);
        GetSecondTable()._baseCharNames[92] = StringResolver.Decode(-75697248);
        GetSecondTable()._baseCharNames[93] = StringResolver.Decode(-75699246);
        GetSecondTable()._baseCharNames[94] = StringResolver.Decode(-75696970);
        GetSecondTable()._baseCharNames[95] = StringResolver.Decode(-75551828);
        GetSecondTable()._baseCharNames[96] = StringResolver.Decode(-75711665);
        GetSecondTable()._baseCharNames[97] = StringResolver.Decode(-75685372);
        GetSecondTable()._baseCharNames[98] = StringResolver.Decode(-75685341);
        GetSecondTable()._baseCharNames[99] = StringResolver.Decode(-75684914);
        // If the default string is not null, it fills codes 0 to 31, 127, 129, 141, 143, 144 and
        // 157, so the reverse index maps it to 157.
        GetSecondTable().BuildCodeIndex();
    }

    /// <summary>
    /// Builds the third table.
    /// </summary>
    private static void BuildThirdTable()
    {
        // Fresh instance with the default fill, then the tag, then the slot writes, and the index
        // last.
        SetThirdTable(new StringTable2());
        GetThirdTable().InitializeBaseArray();
        // Uses the same Decode argument as FindTable's third branch and as the fourth table's tag.
        GetThirdTable().SetTag(StringResolver.Decode(-75517411));

        // Codes 202 and 32 both use Decode(-75561101), with 32 written later. The upward scan in
        // BuildCodeIndex makes GetIndex return 202 for that name.
        GetThirdTable()._baseCharNames[202] = StringResolver.Decode(-75561101);
        // Code 224 gets the argument the first table stores at 130.
        GetThirdTable()._baseCharNames[224] = StringResolver.Decode(-75706810);
        GetThirdTable()._baseCharNames[100] = StringResolver.Decode(-75684907);
        GetThirdTable()._baseCharNames[101] = StringResolver.Decode(-75684880);
        GetThirdTable()._baseCharNames[102] = StringResolver.Decode(-75684961);
        GetThirdTable()._baseCharNames[103] = StringResolver.Decode(-75684934);
        GetThirdTable()._baseCharNames[104] = StringResolver.Decode(-75685055);
        GetThirdTable()._baseCharNames[105] = StringResolver.Decode(-75685012);
        GetThirdTable()._baseCharNames[106] = StringResolver.Decode(-75661736);
        GetThirdTable()._baseCharNames[107] = StringResolver.Decode(-75685114);
        GetThirdTable()._baseCharNames[108] = StringResolver.Decode(-75685075);
        GetThirdTable()._baseCharNames[109] = StringResolver.Decode(-75685688);
        GetThirdTable()._baseCharNames[110] = StringResolver.Decode(-75682949);
        GetThirdTable()._baseCharNames[111] = StringResolver.Decode(-75685638);
        GetThirdTable()._baseCharNames[112] = StringResolver.Decode(-75685759);
        GetThirdTable()._baseCharNames[113] = StringResolver.Decode(-75685716);
        GetThirdTable()._baseCharNames[114] = StringResolver.Decode(-75685813);
        GetThirdTable()._baseCharNames[115] = StringResolver.Decode(-75685802);
        GetThirdTable()._baseCharNames[116] = StringResolver.Decode(-75685763);
        GetThirdTable()._baseCharNames[117] = StringResolver.Decode(-75685864);
        GetThirdTable()._baseCharNames[118] = StringResolver.Decode(-75685849);
        GetThirdTable()._baseCharNames[119] = StringResolver.Decode(-75685438);
        GetThirdTable()._baseCharNames[120] = StringResolver.Decode(-75685399);
        GetThirdTable()._baseCharNames[121] = StringResolver.Decode(-75685388);
        GetThirdTable()._baseCharNames[122] = StringResolver.Decode(-75685485);
        GetThirdTable()._baseCharNames[123] = StringResolver.Decode(-75698876);
        GetThirdTable()._baseCharNames[124] = StringResolver.Decode(-75697351);
        GetThirdTable()._baseCharNames[125] = StringResolver.Decode(-75699503);
        GetThirdTable()._baseCharNames[126] = StringResolver.Decode(-75697053);
        // Codes 128 to 159 take arguments the first table spreads over 192 to 255, in another
        // order. For example, 128 takes the first table's 196 and 133 its 214.
        GetThirdTable()._baseCharNames[128] = StringResolver.Decode(-75743625);
        GetThirdTable()._baseCharNames[129] = StringResolver.Decode(-75743464);
        GetThirdTable()._baseCharNames[130] = StringResolver.Decode(-75743868);
        GetThirdTable()._baseCharNames[131] = StringResolver.Decode(-75744794);
        GetThirdTable()._baseCharNames[132] = StringResolver.Decode(-75749526);
        GetThirdTable()._baseCharNames[133] = StringResolver.Decode(-75749493);
        GetThirdTable()._baseCharNames[134] = StringResolver.Decode(-75703538);
        GetThirdTable()._baseCharNames[135] = StringResolver.Decode(-75705581);
        GetThirdTable()._baseCharNames[137] = StringResolver.Decode(-75705930);
        GetThirdTable()._baseCharNames[137] = StringResolver.Decode(-75694496);
        GetThirdTable()._baseCharNames[138] = StringResolver.Decode(-75706762);
        GetThirdTable()._baseCharNames[139] = StringResolver.Decode(-75696844);
        GetThirdTable()._baseCharNames[140] = StringResolver.Decode(-75695647);
        GetThirdTable()._baseCharNames[141] = StringResolver.Decode(-75700504);
        GetThirdTable()._baseCharNames[142] = StringResolver.Decode(-75721956);
        GetThirdTable()._baseCharNames[143] = StringResolver.Decode(-75723043);
        GetThirdTable()._baseCharNames[144] = StringResolver.Decode(-75722722);
        GetThirdTable()._baseCharNames[145] = StringResolver.Decode(-75722391);
        GetThirdTable()._baseCharNames[146] = StringResolver.Decode(-75715393);
        GetThirdTable()._baseCharNames[147] = StringResolver.Decode(-75716748);
        GetThirdTable()._baseCharNames[148] = StringResolver.Decode(-75715568);
        GetThirdTable()._baseCharNames[149] = StringResolver.Decode(-75717102);
        GetThirdTable()._baseCharNames[150] = StringResolver.Decode(-75530937);
        GetThirdTable()._baseCharNames[151] = StringResolver.Decode(-75531386);
        GetThirdTable()._baseCharNames[152] = StringResolver.Decode(-75531966);
        GetThirdTable()._baseCharNames[153] = StringResolver.Decode(-75532135);
        GetThirdTable()._baseCharNames[154] = StringResolver.Decode(-75531823);
        GetThirdTable()._baseCharNames[155] = StringResolver.Decode(-75533355);
        GetThirdTable()._baseCharNames[156] = StringResolver.Decode(-75551610);
        GetThirdTable()._baseCharNames[157] = StringResolver.Decode(-75551479);
        GetThirdTable()._baseCharNames[158] = StringResolver.Decode(-75551647);
        GetThirdTable()._baseCharNames[159] = StringResolver.Decode(-75551253);
        // Between 160 and 255 this table leaves 173, 176, 178, 179, 182 to 186, 189, 195, 197,
        // 198, 215 and 240 at the default string. The fourth table fills most of exactly these
        // codes.
        GetThirdTable()._baseCharNames[160] = StringResolver.Decode(-75719382);
        GetThirdTable()._baseCharNames[161] = StringResolver.Decode(-75721144);
        GetThirdTable()._baseCharNames[162] = StringResolver.Decode(-75700623);
        GetThirdTable()._baseCharNames[163] = StringResolver.Decode(-75562478);
        GetThirdTable()._baseCharNames[164] = StringResolver.Decode(-75557930);
        GetThirdTable()._baseCharNames[165] = StringResolver.Decode(-75700129);
        GetThirdTable()._baseCharNames[166] = StringResolver.Decode(-75533943);
        GetThirdTable()._baseCharNames[167] = StringResolver.Decode(-75711270);
        GetThirdTable()._baseCharNames[168] = StringResolver.Decode(-75554933);
        GetThirdTable()._baseCharNames[169] = StringResolver.Decode(-75718834);
        GetThirdTable()._baseCharNames[170] = StringResolver.Decode(-75550193);
        GetThirdTable()._baseCharNames[171] = StringResolver.Decode(-75706686);
        GetThirdTable()._baseCharNames[172] = StringResolver.Decode(-75720925);
        GetThirdTable()._baseCharNames[174] = StringResolver.Decode(-75759578);
        GetThirdTable()._baseCharNames[175] = StringResolver.Decode(-75750058);
        GetThirdTable()._baseCharNames[177] = StringResolver.Decode(-75536035);
        GetThirdTable()._baseCharNames[180] = StringResolver.Decode(-75506757);
        GetThirdTable()._baseCharNames[181] = StringResolver.Decode(-75545066);
        GetThirdTable()._baseCharNames[187] = StringResolver.Decode(-75533591);
        GetThirdTable()._baseCharNames[188] = StringResolver.Decode(-75533569);
        GetThirdTable()._baseCharNames[190] = StringResolver.Decode(-75706415);
        GetThirdTable()._baseCharNames[191] = StringResolver.Decode(-75533746);
        GetThirdTable()._baseCharNames[192] = StringResolver.Decode(-75537504);
        GetThirdTable()._baseCharNames[193] = StringResolver.Decode(-75725145);
        GetThirdTable()._baseCharNames[194] = StringResolver.Decode(-75542472);
        GetThirdTable()._baseCharNames[196] = StringResolver.Decode(-75725895);
        GetThirdTable()._baseCharNames[199] = StringResolver.Decode(-75712466);
        GetThirdTable()._baseCharNames[200] = StringResolver.Decode(-75712462);
        GetThirdTable()._baseCharNames[201] = StringResolver.Decode(-75723391);
        GetThirdTable()._baseCharNames[203] = StringResolver.Decode(-75743237);
        GetThirdTable()._baseCharNames[204] = StringResolver.Decode(-75744044);
        GetThirdTable()._baseCharNames[205] = StringResolver.Decode(-75750092);
        GetThirdTable()._baseCharNames[206] = StringResolver.Decode(-75749107);
        GetThirdTable()._baseCharNames[207] = StringResolver.Decode(-75531879);
        GetThirdTable()._baseCharNames[208] = StringResolver.Decode(-75724033);
        GetThirdTable()._baseCharNames[209] = StringResolver.Decode(-75723396);
        GetThirdTable()._baseCharNames[210] = StringResolver.Decode(-75537603);
        GetThirdTable()._baseCharNames[211] = StringResolver.Decode(-75538280);
        GetThirdTable()._baseCharNames[212] = StringResolver.Decode(-75538260);
        GetThirdTable()._baseCharNames[213] = StringResolver.Decode(-75538328);
        GetThirdTable()._baseCharNames[214] = StringResolver.Decode(-75721659);
        // Code 216 takes the argument the first table stores at 255.
        GetThirdTable()._baseCharNames[216] = StringResolver.Decode(-75506420);
        GetThirdTable()._baseCharNames[217] = StringResolver.Decode(-75705322);
        GetThirdTable()._baseCharNames[218] = StringResolver.Decode(-75726567);
        GetThirdTable()._baseCharNames[219] = StringResolver.Decode(-75719619);
        GetThirdTable()._baseCharNames[220] = StringResolver.Decode(-75712057);
        GetThirdTable()._baseCharNames[221] = StringResolver.Decode(-75712021);
        GetThirdTable()._baseCharNames[222] = StringResolver.Decode(-75725689);
        GetThirdTable()._baseCharNames[223] = StringResolver.Decode(-75725920);
        GetThirdTable()._baseCharNames[225] = StringResolver.Decode(-75544374);
        GetThirdTable()._baseCharNames[226] = StringResolver.Decode(-75538417);
        GetThirdTable()._baseCharNames[227] = StringResolver.Decode(-75537618);
        GetThirdTable()._baseCharNames[228] = StringResolver.Decode(-75535694);
        GetThirdTable()._baseCharNames[229] = StringResolver.Decode(-75759337);
        GetThirdTable()._baseCharNames[230] = StringResolver.Decode(-75744941);
        GetThirdTable()._baseCharNames[231] = StringResolver.Decode(-75759126);
        GetThirdTable()._baseCharNames[232] = StringResolver.Decode(-75745607);
        GetThirdTable()._baseCharNames[233] = StringResolver.Decode(-75745761);
        GetThirdTable()._baseCharNames[234] = StringResolver.Decode(-75746977);
        GetThirdTable()._baseCharNames[235] = StringResolver.Decode(-75747050);
        GetThirdTable()._baseCharNames[236] = StringResolver.Decode(-75747601);
        GetThirdTable()._baseCharNames[237] = StringResolver.Decode(-75747821);
        GetThirdTable()._baseCharNames[238] = StringResolver.Decode(-75749100);
        GetThirdTable()._baseCharNames[239] = StringResolver.Decode(-75749724);
        GetThirdTable()._baseCharNames[241] = StringResolver.Decode(-75749035);
        GetThirdTable()._baseCharNames[242] = StringResolver.Decode(-75703353);
        GetThirdTable()._baseCharNames[243] = StringResolver.Decode(-75703394);
        GetThirdTable()._baseCharNames[244] = StringResolver.Decode(-75704143);
        GetThirdTable()._baseCharNames[245] = StringResolver.Decode(-75722093);
        GetThirdTable()._baseCharNames[246] = StringResolver.Decode(-75701599);
        GetThirdTable()._baseCharNames[247] = StringResolver.Decode(-75717140);
        GetThirdTable()._baseCharNames[248] = StringResolver.Decode(-75542880);
        // Codes 246 to 255 reuse the eight arguments the first table stores at 24 to 31, in a
        // different order.
        GetThirdTable()._baseCharNames[249] = StringResolver.Decode(-75699380);
        GetThirdTable()._baseCharNames[250] = StringResolver.Decode(-75721419);
        GetThirdTable()._baseCharNames[251] = StringResolver.Decode(-75555853);
        GetThirdTable()._baseCharNames[252] = StringResolver.Decode(-75700650);
        GetThirdTable()._baseCharNames[253] = StringResolver.Decode(-75714786);
        GetThirdTable()._baseCharNames[254] = StringResolver.Decode(-75531871);
        GetThirdTable()._baseCharNames[255] = StringResolver.Decode(-75699957);
        // Code 32 shares its argument with 202, so the reverse index keeps 202 for it.
        GetThirdTable()._baseCharNames[32] = StringResolver.Decode(-75561101);
        GetThirdTable()._baseCharNames[33] = StringResolver.Decode(-75725071);
        GetThirdTable()._baseCharNames[34] = StringResolver.Decode(-75537633);
        GetThirdTable()._baseCharNames[35] = StringResolver.Decode(-75531552);
        GetThirdTable()._baseCharNames[36] = StringResolver.Decode(-75721307);
        GetThirdTable()._baseCharNames[37] = StringResolver.Decode(-75534955);
        GetThirdTable()._baseCharNames[38] = StringResolver.Decode(-75695452);
        GetThirdTable()._baseCharNames[39] = StringResolver.Decode(-75538416);
        GetThirdTable()._baseCharNames[40] = StringResolver.Decode(-75533912);
        GetThirdTable()._baseCharNames[41] = StringResolver.Decode(-75534608);
        GetThirdTable()._baseCharNames[42] = StringResolver.Decode(-75696652);
        GetThirdTable()._baseCharNames[43] = StringResolver.Decode(-75535966);
        GetThirdTable()._baseCharNames[44] = StringResolver.Decode(-75702076);
        GetThirdTable()._baseCharNames[45] = StringResolver.Decode(-75715380);
        GetThirdTable()._baseCharNames[46] = StringResolver.Decode(-75535007);
        GetThirdTable()._baseCharNames[47] = StringResolver.Decode(-75561303);
        GetThirdTable()._baseCharNames[48] = StringResolver.Decode(-75509062);
        GetThirdTable()._baseCharNames[49] = StringResolver.Decode(-75532535);
        GetThirdTable()._baseCharNames[50] = StringResolver.Decode(-75551066);
        GetThirdTable()._baseCharNames[51] = StringResolver.Decode(-75548666);
        GetThirdTable()._baseCharNames[52] = StringResolver.Decode(-75726060);
        GetThirdTable()._baseCharNames[53] = StringResolver.Decode(-75725525);
        GetThirdTable()._baseCharNames[54] = StringResolver.Decode(-75560873);
        GetThirdTable()._baseCharNames[55] = StringResolver.Decode(-75558418);
        GetThirdTable()._baseCharNames[56] = StringResolver.Decode(-75723198);
        GetThirdTable()._baseCharNames[57] = StringResolver.Decode(-75546392);
        GetThirdTable()._baseCharNames[58] = StringResolver.Decode(-75701432);
        GetThirdTable()._baseCharNames[59] = StringResolver.Decode(-75558725);
        GetThirdTable()._baseCharNames[60] = StringResolver.Decode(-75541977);
        GetThirdTable()._baseCharNames[61] = StringResolver.Decode(-75723847);
        GetThirdTable()._baseCharNames[62] = StringResolver.Decode(-75712316);
        GetThirdTable()._baseCharNames[63] = StringResolver.Decode(-75537435);
        GetThirdTable()._baseCharNames[64] = StringResolver.Decode(-75696833);
        GetThirdTable()._baseCharNames[65] = StringResolver.Decode(-75685348);
        GetThirdTable()._baseCharNames[66] = StringResolver.Decode(-75685317);
        GetThirdTable()._baseCharNames[67] = StringResolver.Decode(-75684922);
        GetThirdTable()._baseCharNames[68] = StringResolver.Decode(-75684883);
        GetThirdTable()._baseCharNames[69] = StringResolver.Decode(-75684984);
        GetThirdTable()._baseCharNames[70] = StringResolver.Decode(-75684969);
        GetThirdTable()._baseCharNames[71] = StringResolver.Decode(-75684942);
        GetThirdTable()._baseCharNames[72] = StringResolver.Decode(-75685031);
        GetThirdTable()._baseCharNames[73] = StringResolver.Decode(-75685020);
        GetThirdTable()._baseCharNames[74] = StringResolver.Decode(-75661744);
        GetThirdTable()._baseCharNames[75] = StringResolver.Decode(-75685090);
        GetThirdTable()._baseCharNames[76] = StringResolver.Decode(-75685083);
        GetThirdTable()._baseCharNames[77] = StringResolver.Decode(-75685696);
        GetThirdTable()._baseCharNames[78] = StringResolver.Decode(-75685673);
        GetThirdTable()._baseCharNames[79] = StringResolver.Decode(-75685646);
        GetThirdTable()._baseCharNames[80] = StringResolver.Decode(-75685735);
        GetThirdTable()._baseCharNames[81] = StringResolver.Decode(-75685724);
        GetThirdTable()._baseCharNames[82] = StringResolver.Decode(-75685821);
        GetThirdTable()._baseCharNames[83] = StringResolver.Decode(-75685778);
        GetThirdTable()._baseCharNames[84] = StringResolver.Decode(-75685771);
        GetThirdTable()._baseCharNames[85] = StringResolver.Decode(-75685872);
        GetThirdTable()._baseCharNames[86] = StringResolver.Decode(-75685825);
        GetThirdTable()._baseCharNames[87] = StringResolver.Decode(-75685414);
        GetThirdTable()._baseCharNames[88] = StringResolver.Decode(-75685407);
        GetThirdTable()._baseCharNames[89] = StringResolver.Decode(-75685492);
        GetThirdTable()._baseCharNames[90] = StringResolver.Decode(-75685461);
        GetThirdTable()._baseCharNames[91] = StringResolver.Decode(-75699611);
        GetThirdTable()._baseCharNames[92] = StringResolver.Decode(-75697248);
        GetThirdTable()._baseCharNames[93] = StringResolver.Decode(-75699246);
        GetThirdTable()._baseCharNames[94] = StringResolver.Decode(-75696970);
        GetThirdTable()._baseCharNames[95] = StringResolver.Decode(-75551828);
        GetThirdTable()._baseCharNames[96] = StringResolver.Decode(-75711665);
        GetThirdTable()._baseCharNames[97] = StringResolver.Decode(-75685372);
        GetThirdTable()._baseCharNames[98] = StringResolver.Decode(-75685341);
        GetThirdTable()._baseCharNames[99] = StringResolver.Decode(-75684914);
        // If the default string is not null, the highest code still holding it is 240, so the
        // reverse index maps the default to 240.
        GetThirdTable().BuildCodeIndex();
    }

    /// <summary>
    /// Builds the fourth table.
    /// </summary>
    private static void BuildFourthTable()
    {
        // Fresh instance, so the fourth table never shares an array or index with the third, even
        // though most slots get the same arguments.
        SetFourthTable(new StringTable2());
        GetFourthTable().InitializeBaseArray();
        // Same tag as the third table. FindTable returns the third table for this string, so the
        // fourth one is reached only through GetFourthTable.
        GetFourthTable().SetTag(StringResolver.Decode(-75517411));

        // The writes up to code 99 repeat the third table's, except that 202 is never set and 219
        // is set only near the end.
        GetFourthTable()._baseCharNames[224] = StringResolver.Decode(-75706810);
        GetFourthTable()._baseCharNames[100] = StringResolver.Decode(-75684907);
        GetFourthTable()._baseCharNames[101] = StringResolver.Decode(-75684880);
        GetFourthTable()._baseCharNames[102] = StringResolver.Decode(-75684961);
        GetFourthTable()._baseCharNames[103] = StringResolver.Decode(-75684934);
        GetFourthTable()._baseCharNames[104] = StringResolver.Decode(-75685055);
        GetFourthTable()._baseCharNames[105] = StringResolver.Decode(-75685012);
        GetFourthTable()._baseCharNames[106] = StringResolver.Decode(-75661736);
        GetFourthTable()._baseCharNames[107] = StringResolver.Decode(-75685114);
        GetFourthTable()._baseCharNames[108] = StringResolver.Decode(-75685075);
        GetFourthTable()._baseCharNames[109] = StringResolver.Decode(-75685688);
        GetFourthTable()._baseCharNames[110] = StringResolver.Decode(-75682949);
        GetFourthTable()._baseCharNames[111] = StringResolver.Decode(-75685638);
        GetFourthTable()._baseCharNames[112] = StringResolver.Decode(-75685759);
        GetFourthTable()._baseCharNames[113] = StringResolver.Decode(-75685716);
        GetFourthTable()._baseCharNames[114] = StringResolver.Decode(-75685813);
        GetFourthTable()._baseCharNames[115] = StringResolver.Decode(-75685802);
        GetFourthTable()._baseCharNames[116] = StringResolver.Decode(-75685763);
        GetFourthTable()._baseCharNames[117] = StringResolver.Decode(-75685864);
        GetFourthTable()._baseCharNames[118] = StringResolver.Decode(-75685849);
        GetFourthTable()._baseCharNames[119] = StringResolver.Decode(-75685438);
        GetFourthTable()._baseCharNames[120] = StringResolver.Decode(-75685399);
        GetFourthTable()._baseCharNames[121] = StringResolver.Decode(-75685388);
        GetFourthTable()._baseCharNames[122] = StringResolver.Decode(-75685485);
        GetFourthTable()._baseCharNames[123] = StringResolver.Decode(-75698876);
        GetFourthTable()._baseCharNames[124] = StringResolver.Decode(-75697351);
        GetFourthTable()._baseCharNames[125] = StringResolver.Decode(-75699503);
        GetFourthTable()._baseCharNames[126] = StringResolver.Decode(-75697053);
        // Codes 128 to 159 get the same arguments as in the third table.
        GetFourthTable()._baseCharNames[128] = StringResolver.Decode(-75743625);
        GetFourthTable()._baseCharNames[129] = StringResolver.Decode(-75743464);
        GetFourthTable()._baseCharNames[130] = StringResolver.Decode(-75743868);
        GetFourthTable()._baseCharNames[131] = StringResolver.Decode(-75744794);
        GetFourthTable()._baseCharNames[132] = StringResolver.Decode(-75749526);
        GetFourthTable()._baseCharNames[133] = StringResolver.Decode(-75749493);
        GetFourthTable()._baseCharNames[134] = StringResolver.Decode(-75703538);
        GetFourthTable()._baseCharNames[135] = StringResolver.Decode(-75705581);
        GetFourthTable()._baseCharNames[137] = StringResolver.Decode(-75705930);
        GetFourthTable()._baseCharNames[137] = StringResolver.Decode(-75694496);
        GetFourthTable()._baseCharNames[138] = StringResolver.Decode(-75706762);
        GetFourthTable()._baseCharNames[139] = StringResolver.Decode(-75696844);
        GetFourthTable()._baseCharNames[140] = StringResolver.Decode(-75695647);
        GetFourthTable()._baseCharNames[141] = StringResolver.Decode(-75700504);
        GetFourthTable()._baseCharNames[142] = StringResolver.Decode(-75721956);
        GetFourthTable()._baseCharNames[143] = StringResolver.Decode(-75723043);
        GetFourthTable()._baseCharNames[144] = StringResolver.Decode(-75722722);
        GetFourthTable()._baseCharNames[145] = StringResolver.Decode(-75722391);
        GetFourthTable()._baseCharNames[146] = StringResolver.Decode(-75715393);
        GetFourthTable()._baseCharNames[147] = StringResolver.Decode(-75716748);
        GetFourthTable()._baseCharNames[148] = StringResolver.Decode(-75715568);
        GetFourthTable()._baseCharNames[149] = StringResolver.Decode(-75717102);
        GetFourthTable()._baseCharNames[150] = StringResolver.Decode(-75530937);
        GetFourthTable()._baseCharNames[151] = StringResolver.Decode(-75531386);
        GetFourthTable()._baseCharNames[152] = StringResolver.Decode(-75531966);
        GetFourthTable()._baseCharNames[153] = StringResolver.Decode(-75532135);
        GetFourthTable()._baseCharNames[154] = StringResolver.Decode(-75531823);
        GetFourthTable()._baseCharNames[155] = StringResolver.Decode(-75533355);
        GetFourthTable()._baseCharNames[156] = StringResolver.Decode(-75551610);
        GetFourthTable()._baseCharNames[157] = StringResolver.Decode(-75551479);
        GetFourthTable()._baseCharNames[158] = StringResolver.Decode(-75551647);
        GetFourthTable()._baseCharNames[159] = StringResolver.Decode(-75551253);
        GetFourthTable()._baseCharNames[160] = StringResolver.Decode(-75719382);
        GetFourthTable()._baseCharNames[161] = StringResolver.Decode(-75721144);
        GetFourthTable()._baseCharNames[162] = StringResolver.Decode(-75700623);
        GetFourthTable()._baseCharNames[163] = StringResolver.Decode(-75562478);
        GetFourthTable()._baseCharNames[164] = StringResolver.Decode(-75557930);
        GetFourthTable()._baseCharNames[165] = StringResolver.Decode(-75700129);
        GetFourthTable()._baseCharNames[166] = StringResolver.Decode(-75533943);
        GetFourthTable()._baseCharNames[167] = StringResolver.Decode(-75711270);
        GetFourthTable()._baseCharNames[168] = StringResolver.Decode(-75554933);
        GetFourthTable()._baseCharNames[169] = StringResolver.Decode(-75718834);
        GetFourthTable()._baseCharNames[170] = StringResolver.Decode(-75550193);
        GetFourthTable()._baseCharNames[171] = StringResolver.Decode(-75706686);
        GetFourthTable()._baseCharNames[172] = StringResolver.Decode(-75720925);
        GetFourthTable()._baseCharNames[174] = StringResolver.Decode(-75759578);
        GetFourthTable()._baseCharNames[175] = StringResolver.Decode(-75750058);
        GetFourthTable()._baseCharNames[177] = StringResolver.Decode(-75536035);
        GetFourthTable()._baseCharNames[180] = StringResolver.Decode(-75506757);
        GetFourthTable()._baseCharNames[181] = StringResolver.Decode(-75545066);
        GetFourthTable()._baseCharNames[187] = StringResolver.Decode(-75533591);
        GetFourthTable()._baseCharNames[188] = StringResolver.Decode(-75533569);
        GetFourthTable()._baseCharNames[190] = StringResolver.Decode(-75706415);
        GetFourthTable()._baseCharNames[191] = StringResolver.Decode(-75533746);
        GetFourthTable()._baseCharNames[192] = StringResolver.Decode(-75537504);
        GetFourthTable()._baseCharNames[193] = StringResolver.Decode(-75725145);
        GetFourthTable()._baseCharNames[194] = StringResolver.Decode(-75542472);
        GetFourthTable()._baseCharNames[196] = StringResolver.Decode(-75725895);
        GetFourthTable()._baseCharNames[199] = StringResolver.Decode(-75712466);
        GetFourthTable()._baseCharNames[200] = StringResolver.Decode(-75712462);
        GetFourthTable()._baseCharNames[201] = StringResolver.Decode(-75723391);
        GetFourthTable()._baseCharNames[203] = StringResolver.Decode(-75743237);
        GetFourthTable()._baseCharNames[204] = StringResolver.Decode(-75744044);
        GetFourthTable()._baseCharNames[205] = StringResolver.Decode(-75750092);
        GetFourthTable()._baseCharNames[206] = StringResolver.Decode(-75749107);
        GetFourthTable()._baseCharNames[207] = StringResolver.Decode(-75531879);
        GetFourthTable()._baseCharNames[208] = StringResolver.Decode(-75724033);
        GetFourthTable()._baseCharNames[209] = StringResolver.Decode(-75723396);
        GetFourthTable()._baseCharNames[210] = StringResolver.Decode(-75537603);
        GetFourthTable()._baseCharNames[211] = StringResolver.Decode(-75538280);
        GetFourthTable()._baseCharNames[212] = StringResolver.Decode(-75538260);
        GetFourthTable()._baseCharNames[213] = StringResolver.Decode(-75538328);
        GetFourthTable()._baseCharNames[214] = StringResolver.Decode(-75721659);
        GetFourthTable()._baseCharNames[216] = StringResolver.Decode(-75506420);
        GetFourthTable()._baseCharNames[217] = StringResolver.Decode(-75705322);
        GetFourthTable()._baseCharNames[218] = StringResolver.Decode(-75726567);
        // Code 219 is skipped here and filled among the last writes, with an argument different
        // from the third table's.
        GetFourthTable()._baseCharNames[220] = StringResolver.Decode(-75712057);
        GetFourthTable()._baseCharNames[221] = StringResolver.Decode(-75712021);
        GetFourthTable()._baseCharNames[222] = StringResolver.Decode(-75725689);
        GetFourthTable()._baseCharNames[223] = StringResolver.Decode(-75725920);
        GetFourthTable()._baseCharNames[225] = StringResolver.Decode(-75544374);
        GetFourthTable()._baseCharNames[226] = StringResolver.Decode(-75538417);
        GetFourthTable()._baseCharNames[227] = StringResolver.Decode(-75537618);
        GetFourthTable()._baseCharNames[228] = StringResolver.Decode(-75535694);
        GetFourthTable()._baseCharNames[229] = StringResolver.Decode(-75759337);
        GetFourthTable()._baseCharNames[230] = StringResolver.Decode(-75744941);
        GetFourthTable()._baseCharNames[231] = StringResolver.Decode(-75759126);
        GetFourthTable()._baseCharNames[232] = StringResolver.Decode(-75745607);
        GetFourthTable()._baseCharNames[233] = StringResolver.Decode(-75745761);
        GetFourthTable()._baseCharNames[234] = StringResolver.Decode(-75746977);
        GetFourthTable()._baseCharNames[235] = StringResolver.Decode(-75747050);
        GetFourthTable()._baseCharNames[236] = StringResolver.Decode(-75747601);
        GetFourthTable()._baseCharNames[237] = StringResolver.Decode(-75747821);
        GetFourthTable()._baseCharNames[238] = StringResolver.Decode(-75749100);
        GetFourthTable()._baseCharNames[239] = StringResolver.Decode(-75749724);
        GetFourthTable()._baseCharNames[241] = StringResolver.Decode(-75749035);
        GetFourthTable()._baseCharNames[242] = StringResolver.Decode(-75703353);
        GetFourthTable()._baseCharNames[243] = StringResolver.Decode(-75703394);
        GetFourthTable()._baseCharNames[244] = StringResolver.Decode(-75704143);
        GetFourthTable()._baseCharNames[245] = StringResolver.Decode(-75722093);
        GetFourthTable()._baseCharNames[246] = StringResolver.Decode(-75701599);
        GetFourthTable()._baseCharNames[247] = StringResolver.Decode(-75717140);
        GetFourthTable()._baseCharNames[248] = StringResolver.Decode(-75542880);
        GetFourthTable()._baseCharNames[249] = StringResolver.Decode(-75699380);
        GetFourthTable()._baseCharNames[250] = StringResolver.Decode(-75721419);
        GetFourthTable()._baseCharNames[251] = StringResolver.Decode(-75555853);
        GetFourthTable()._baseCharNames[252] = StringResolver.Decode(-75700650);
        GetFourthTable()._baseCharNames[253] = StringResolver.Decode(-75714786);
        GetFourthTable()._baseCharNames[254] = StringResolver.Decode(-75531871);
        GetFourthTable()._baseCharNames[255] = StringResolver.Decode(-75699957);
        // No code 202 is written in this table, so GetIndex for this name returns 32 here, whereas
        // the third table gives 202.
        GetFourthTable()._baseCharNames[32] = StringResolver.Decode(-75561101);
        GetFourthTable()._baseCharNames[33] = StringResolver.Decode(-75725071);
        GetFourthTable()._baseCharNames[34] = StringResolver.Decode(-75537633);
        GetFourthTable()._baseCharNames[35] = StringResolver.Decode(-75531552);
        GetFourthTable()._baseCharNames[36] = StringResolver.Decode(-75721307);
        GetFourthTable()._baseCharNames[37] = StringResolver.Decode(-75534955);
        GetFourthTable()._baseCharNames[38] = StringResolver.Decode(-75695452);
        GetFourthTable()._baseCharNames[39] = StringResolver.Decode(-75538416);
        GetFourthTable()._baseCharNames[40] = StringResolver.Decode(-75533912);
        GetFourthTable()._baseCharNames[41] = StringResolver.Decode(-75534608);
        GetFourthTable()._baseCharNames[42] = StringResolver.Decode(-75696652);
        GetFourthTable()._baseCharNames[43] = StringResolver.Decode(-75535966);
        GetFourthTable()._baseCharNames[44] = StringResolver.Decode(-75702076);
        GetFourthTable()._baseCharNames[45] = StringResolver.Decode(-75715380);
        GetFourthTable()._baseCharNames[46] = StringResolver.Decode(-75535007);
        GetFourthTable()._baseCharNames[47] = StringResolver.Decode(-75561303);
        GetFourthTable()._baseCharNames[48] = StringResolver.Decode(-75509062);
        GetFourthTable()._baseCharNames[49] = StringResolver.Decode(-75532535);
        GetFourthTable()._baseCharNames[50] = StringResolver.Decode(-75551066);
        GetFourthTable()._baseCharNames[51] = StringResolver.Decode(-75548666);
        GetFourthTable()._baseCharNames[52] = StringResolver.Decode(-75726060);
        GetFourthTable()._baseCharNames[53] = StringResolver.Decode(-75725525);
        GetFourthTable()._baseCharNames[54] = StringResolver.Decode(-75560873);
        GetFourthTable()._baseCharNames[55] = StringResolver.Decode(-75558418);
        GetFourthTable()._baseCharNames[56] = StringResolver.Decode(-75723198);
        GetFourthTable()._baseCharNames[57] = StringResolver.Decode(-75546392);
        GetFourthTable()._baseCharNames[58] = StringResolver.Decode(-75701432);
        GetFourthTable()._baseCharNames[59] = StringResolver.Decode(-75558725);
        GetFourthTable()._baseCharNames[60] = StringResolver.Decode(-75541977);
        GetFourthTable()._baseCharNames[61] = StringResolver.Decode(-75723847);
        GetFourthTable()._baseCharNames[62] = StringResolver.Decode(-75712316);
        GetFourthTable()._baseCharNames[63] = StringResolver.Decode(-75537435);
        GetFourthTable()._baseCharNames[64] = StringResolver.Decode(-75696833);
        GetFourthTable()._baseCharNames[65] = StringResolver.Decode(-75685348);
        GetFourthTable()._baseCharNames[66] = StringResolver.Decode(-75685317);
        GetFourthTable()._baseCharNames[67] = StringResolver.Decode(-75684922);
        GetFourthTable()._baseCharNames[68] = StringResolver.Decode(-75684883);
        GetFourthTable()._baseCharNames[69] = StringResolver.Decode(-75684984);
        GetFourthTable()._baseCharNames[70] = StringResolver.Decode(-75684969);
        GetFourthTable()._baseCharNames[71] = StringResolver.Decode(-75684942);
        GetFourthTable()._baseCharNames[72] = StringResolver.Decode(-75685031);
        GetFourthTable()._baseCharNames[73] = StringResolver.Decode(-75685020);
        GetFourthTable()._baseCharNames[74] = StringResolver.Decode(-75661744);
        GetFourthTable()._baseCharNames[75] = StringResolver.Decode(-75685090);
        GetFourthTable()._baseCharNames[76] = StringResolver.Decode(-75685083);
        GetFourthTable()._baseCharNames[77] = StringResolver.Decode(-75685696);
        GetFourthTable()._baseCharNames[78] = StringResolver.Decode(-75685673);
        GetFourthTable()._baseCharNames[79] = StringResolver.Decode(-75685646);
        GetFourthTable()._baseCharNames[80] = StringResolver.Decode(-75685735);
        GetFourthTable()._baseCharNames[81] = StringResolver.Decode(-75685724);
        GetFourthTable()._baseCharNames[82] = StringResolver.Decode(-75685821);
        GetFourthTable()._baseCharNames[83] = StringResolver.Decode(-75685778);
        GetFourthTable()._baseCharNames[84] = StringResolver.Decode(-75685771);
        GetFourthTable()._baseCharNames[85] = StringResolver.Decode(-75685872);
        GetFourthTable()._baseCharNames[86] = StringResolver.Decode(-75685825);
        GetFourthTable()._baseCharNames[87] = StringResolver.Decode(-75685414);
        GetFourthTable()._baseCharNames[88] = StringResolver.Decode(-75685407);
        GetFourthTable()._baseCharNames[89] = StringResolver.Decode(-75685492);
        GetFourthTable()._baseCharNames[90] = StringResolver.Decode(-75685461);
        GetFourthTable()._baseCharNames[91] = StringResolver.Decode(-75699611);
        GetFourthTable()._baseCharNames[92] = StringResolver.Decode(-75697248);
        GetFourthTable()._baseCharNames[93] = StringResolver.Decode(-75699246);
        GetFourthTable()._baseCharNames[94] = StringResolver.Decode(-75696970);
        GetFourthTable()._baseCharNames[95] = StringResolver.Decode(-75551828);
        GetFourthTable()._baseCharNames[96] = StringResolver.Decode(-75711665);
        GetFourthTable()._baseCharNames[97] = StringResolver.Decode(-75685372);
        GetFourthTable()._baseCharNames[98] = StringResolver.Decode(-75685341);
        GetFourthTable()._baseCharNames[99] = StringResolver.Decode(-75684914);
        // These last writes fill the codes the third table leaves at default, plus 219. The
        // argument for 219 is the one the second table stores at 128. Once they are done, the
        // codes still holding the default are 0 to 31, 127 and 202, among others.
        GetFourthTable()._baseCharNames[173] = StringResolver.Decode(-75531099);
        GetFourthTable()._baseCharNames[176] = StringResolver.Decode(-75717258);
        GetFourthTable()._baseCharNames[178] = StringResolver.Decode(-75541966);
        GetFourthTable()._baseCharNames[179] = StringResolver.Decode(-75712298);
        GetFourthTable()._baseCharNames[182] = StringResolver.Decode(-75534378);
        GetFourthTable()._baseCharNames[183] = StringResolver.Decode(-75562222);
        GetFourthTable()._baseCharNames[184] = StringResolver.Decode(-75536413);
        GetFourthTable()._baseCharNames[185] = StringResolver.Decode(-75535556);
        GetFourthTable()._baseCharNames[186] = StringResolver.Decode(-75717353);
        GetFourthTable()._baseCharNames[189] = StringResolver.Decode(-75750285);
        GetFourthTable()._baseCharNames[195] = StringResolver.Decode(-75538040);
        GetFourthTable()._baseCharNames[197] = StringResolver.Decode(-75696023);
        GetFourthTable()._baseCharNames[198] = StringResolver.Decode(-75744489);
        GetFourthTable()._baseCharNames[215] = StringResolver.Decode(-75542196);
        GetFourthTable()._baseCharNames[219] = StringResolver.Decode(-75745911);
        GetFourthTable()._baseCharNames[240] = StringResolver.Decode(-75696052);
        // If the default string is not null, the highest code still holding it is 202, so the
        // reverse index maps the default to 202.
        GetFourthTable().BuildCodeIndex();
    }

    /// <summary>
    /// Builds the fifth table from the symbol name table.
    /// </summary>
    private static void BuildFifthTable()
    {
        // No tag is set on this table, so GetTag returns null for it.
        SetFifthTable(new StringTable2());
        // Its 256 defaults are discarded at once when the next line replaces the array, so none of
        // them survive in this table.
        GetFifthTable().InitializeBaseArray();
        // Clone gives this table its own array, so replacing or editing it never touches the array
        // SymbolNames.GetTable returns. Length and contents follow that table, and any null entry
        // in it is skipped by the index.
        GetFifthTable()._baseCharNames = (string[])SymbolNames.GetTable().Clone();
        // BuildCodeIndex casts each position to byte, which in the default unchecked context keeps
        // the low 8 bits. A position of 256 would therefore map to 0 and 300 to 44.
        GetFifthTable().BuildCodeIndex();
    }

    /// <summary>
    /// Finds the table for the given name.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns>The table, or null if none matches.</returns>
    public static StringTable2 FindTable(string name)
    {
        // Null returns null before any comparison, so none of the Decode calls below run for it.
        if (name == null)
            return null;

        // String == compares ordinally and is case-sensitive, so the name must match the decoded
        // string exactly, with no trimming or case folding.
        if (name == StringResolver.Decode(-75588812))
            return GetFirstTable();

        // The third and fourth tables share this tag, and this branch always picks the third.
        if (name == StringResolver.Decode(-75517411))
            return GetThirdTable();

        // Same Decode argument as the second table's tag, so looking up that table's GetTag value
        // returns the second table.
        if (name == StringResolver.Decode(-75517404))
            return GetSecondTable();

        // The fifth table has no tag, so its lookup name comes only from this comparison.
        if (name == StringResolver.Decode(-75588881))
            return GetFifthTable();

        // Any other string gives null, so callers must check for null before calling GetEntries or
        // GetIndex on the result.
        return null;
    }

    private void InitializeBaseArray()
    {
        // Always 256 slots, so every byte value 0 to 255 indexes a slot and the byte cast in
        // BuildCodeIndex cannot wrap for these tables.
        _baseCharNames = new string[256];
        for (int i = 0; i < 256; i++)
        {
            // Decode is called 256 times with one argument, and every code a builder never writes
            // keeps this result. The reverse index therefore maps the default string to the
            // highest such code.
            _baseCharNames[i] = StringResolver.Decode(-75514211);
        }
    }

    private void BuildCodeIndex()
    {
        // Once built, the index is never rebuilt on the same instance, even if slots changed
        // afterwards. Builders avoid this by always working on a new instance whose index is still
        // null.
        if (_baseCharNoToByte != null)
            return;

        // Capacity equals the slot count, since there can be at most one entry per slot.
        _baseCharNoToByte = new Dictionary<string, byte>(_baseCharNames.Length);
        for (int i = 0; i < _baseCharNames.Length; i++)
        {
            // Null slots are skipped. For a repeated name the indexer assignment overwrites, so
            // the highest code wins: slots 32 and 160 holding equal strings map that string to
            // 160.
            if (_baseCharNames[i] != null)
                _baseCharNoToByte[_baseCharNames[i]] = (byte)i;
        }
    }

    /// <summary>
    /// Gets a copy of the base char names.
    /// </summary>
    /// <returns>The base char names.</returns>
    public string[] GetEntries()
    {
        // Array.Clone makes a shallow copy. Callers may change the returned array without
        // affecting the table, and the strings themselves are shared, which is harmless because
        // strings are immutable.
        return (string[])_baseCharNames.Clone();
    }

    /// <summary>
    /// Gets the code position of a name.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns>System.Byte.</returns>
    public byte GetIndex(string name)
    {
        // Dictionary indexer: throws KeyNotFoundException for a name not in the index, including
        // every name after ResetAll clears it, and ArgumentNullException for null.
        return _baseCharNoToByte[name];
    }

    /// <summary>
    /// Replaces all five tables with newly built instances, in the same order as the static
    /// constructor. Earlier references keep the old objects, and a table emptied by ResetAll
    /// becomes usable again only through the getters.
    /// </summary>
    internal static void InitializeAll()
    {
        BuildFirstTable();
        BuildThirdTable();
        BuildFourthTable();
        BuildFifthTable();
        BuildSecondTable();
    }

    /// <summary>
    /// Empties the current instances in place rather than replacing them, so references cached by
    /// callers see the change too. It reads every field without a null check, so all five tables
    /// must exist, as they do once the static constructor has finished. Afterwards GetEntries
    /// returns an empty array and GetIndex throws for every name until InitializeAll runs.
    /// </summary>
    internal static void ResetAll()
    {
        // Cleared, not set to null. A BuildCodeIndex call on this same instance would therefore
        // stop at its guard and leave the index empty.
        if (GetFirstTable()._baseCharNoToByte != null)
            GetFirstTable()._baseCharNoToByte.Clear();

        if (GetThirdTable()._baseCharNoToByte != null)
            GetThirdTable()._baseCharNoToByte.Clear();

        if (GetFifthTable()._baseCharNoToByte != null)
            GetFifthTable()._baseCharNoToByte.Clear();

        if (GetFourthTable()._baseCharNoToByte != null)
            GetFourthTable()._baseCharNoToByte.Clear();

        if (GetSecondTable()._baseCharNoToByte != null)
            GetSecondTable()._baseCharNoToByte.Clear();

        // The field is pointed at a new empty array and the old array itself is left unchanged.
        // GetEntries then returns a zero-length copy, and the static constructor's Length == 0
        // check would match it.
        if (GetFirstTable()._baseCharNames != null)
            GetFirstTable()._baseCharNames = new string[0];

        if (GetThirdTable()._baseCharNames != null)
            GetThirdTable()._baseCharNames = new string[0];

        if (GetFifthTable()._baseCharNames != null)
            GetFifthTable()._baseCharNames = new string[0];

        if (GetFourthTable()._baseCharNames != null)
            GetFourthTable()._baseCharNames = new string[0];

        if (GetSecondTable()._baseCharNames != null)
            GetSecondTable()._baseCharNames = new string[0];
    }
}
