/// <summary>
/// Builds, once per process, a 256-slot table that maps a one-byte code to a name string, and
/// copies it into an ObjectList2 when asked for the one encoding name it recognises. The static
/// constructor runs InitializeKeyNames before any member is first used, and every later call shares
/// that same array. Slots are filled for codes 0x20 to 0x7E and for a scattered set between 0xA1
/// and 0xFB. Every other slot, including 0x00 to 0x1F and 0x7F to 0xA0, stays null. All names come
/// from StringResolver.Decode rather than literals in this file.
/// </summary>
internal static class KeyNameTable
{
    /// <summary>
    /// The array is indexed directly by code value, so its length must stay 256 for every byte
    /// value to be a valid index.
    /// </summary>
    static string[] keyNames;

    static KeyNameTable()
    {
        InitializeKeyNames();
    }

    /// <summary>
    /// Returns the shared array itself, not a copy, so writing into it changes the table for every
    /// later caller, CreateKeyList included.
    /// </summary>
    public static string[] GetKeyNames()
    {
        return keyNames;
    }

    /// <summary>
    /// Private, so only initialization can replace the array.
    /// </summary>
    private static void SetKeyNames(string[] value)
    {
        keyNames = value;
    }

    private static void InitializeKeyNames()
    {
        // A fresh array of 256 nulls. Slots that are never assigned below keep null, so looking up
        // an unassigned code yields null rather than throwing.
        SetKeyNames(new string[256]);
        // This entry is written ahead of the rest but is stored at 0xB3 like any other. Order is
        // irrelevant here because no index is assigned twice.
        GetKeyNames()[0xb3] = StringResolver.Decode(-75706810);
        // Character literals cast to int index by their code: 'd' is 0x64 and '~' on the last line
        // of this run is 0x7E. Together with the hex run from 0x20 to 0x63 further down, every
        // code from 0x20 to 0x7E is filled.
        GetKeyNames()[(int)'d'] = StringResolver.Decode(-75684907);
        GetKeyNames()[(int)'e'] = StringResolver.Decode(-75684880);
        GetKeyNames()[(int)'f'] = StringResolver.Decode(-75684961);
        GetKeyNames()[(int)'g'] = StringResolver.Decode(-75684934);
        GetKeyNames()[(int)'h'] = StringResolver.Decode(-75685055);
        GetKeyNames()[(int)'i'] = StringResolver.Decode(-75685012);
        GetKeyNames()[(int)'j'] = StringResolver.Decode(-75661736);
        GetKeyNames()[(int)'k'] = StringResolver.Decode(-75685114);
        GetKeyNames()[(int)'l'] = StringResolver.Decode(-75685075);
        GetKeyNames()[(int)'m'] = StringResolver.Decode(-75685688);
        GetKeyNames()[(int)'n'] = StringResolver.Decode(-75682949);
        GetKeyNames()[(int)'o'] = StringResolver.Decode(-75685638);
        GetKeyNames()[(int)'p'] = StringResolver.Decode(-75685759);
        GetKeyNames()[(int)'q'] = StringResolver.Decode(-75685716);
        GetKeyNames()[(int)'r'] = StringResolver.Decode(-75685813);
        GetKeyNames()[(int)'s'] = StringResolver.Decode(-75685802);
        GetKeyNames()[(int)'t'] = StringResolver.Decode(-75685763);
        GetKeyNames()[(int)'u'] = StringResolver.Decode(-75685864);
        GetKeyNames()[(int)'v'] = StringResolver.Decode(-75685849);
        GetKeyNames()[(int)'w'] = StringResolver.Decode(-75685438);
        GetKeyNames()[(int)'x'] = StringResolver.Decode(-75685399);
        GetKeyNames()[(int)'y'] = StringResolver.Decode(-75685388);
        GetKeyNames()[(int)'z'] = StringResolver.Decode(-75685485);
        GetKeyNames()[(int)'{'] = StringResolver.Decode(-75698876);
        GetKeyNames()[(int)'|'] = StringResolver.Decode(-75697351);
        GetKeyNames()[(int)'}'] = StringResolver.Decode(-75699503);
        GetKeyNames()[(int)'~'] = StringResolver.Decode(-75697053);
        // From here the high codes are filled sparsely: 0xA1 to 0xAF, 0xB1 to 0xB4, 0xB6 to 0xBD,
        // 0xBF, 0xC1 to 0xC8, 0xCA, 0xCB, 0xCD to 0xD0, and then twelve codes between 0xE1 and
        // 0xFB. Codes skipped along the way, such as 0xB0, 0xB5, 0xBE, 0xC0, 0xC9, 0xCC and 0xD1
        // to 0xE0, stay null.
        GetKeyNames()[0xa1] = StringResolver.Decode(-75725145);
        GetKeyNames()[0xa2] = StringResolver.Decode(-75700623);
        GetKeyNames()[0xa3] = StringResolver.Decode(-75562478);
        GetKeyNames()[0xa4] = StringResolver.Decode(-75726567);
        GetKeyNames()[0xa5] = StringResolver.Decode(-75506757);
        GetKeyNames()[0xa6] = StringResolver.Decode(-75725895);
        GetKeyNames()[0xa7] = StringResolver.Decode(-75557930);
        GetKeyNames()[0xa8] = StringResolver.Decode(-75719619);
        GetKeyNames()[0xa9] = StringResolver.Decode(-75538416);
        GetKeyNames()[0xaa] = StringResolver.Decode(-75537603);
        GetKeyNames()[0xab] = StringResolver.Decode(-75712466);
        GetKeyNames()[0xac] = StringResolver.Decode(-75712057);
        GetKeyNames()[0xad] = StringResolver.Decode(-75712021);
        GetKeyNames()[0xae] = StringResolver.Decode(-75725689);
        GetKeyNames()[0xaf] = StringResolver.Decode(-75725920);
        GetKeyNames()[0xb1] = StringResolver.Decode(-75724033);
        GetKeyNames()[0xb2] = StringResolver.Decode(-75719382);
        GetKeyNames()[0xb4] = StringResolver.Decode(-75544374);
        GetKeyNames()[0xb6] = StringResolver.Decode(-75533943);
        GetKeyNames()[0xb7] = StringResolver.Decode(-75700129);
        GetKeyNames()[0xb8] = StringResolver.Decode(-75538417);
        GetKeyNames()[0xb9] = StringResolver.Decode(-75537618);
        GetKeyNames()[0xba] = StringResolver.Decode(-75538280);
        GetKeyNames()[0xbb] = StringResolver.Decode(-75712462);
        GetKeyNames()[0xbc] = StringResolver.Decode(-75723391);
        GetKeyNames()[0xbd] = StringResolver.Decode(-75535694);
        GetKeyNames()[0xbf] = StringResolver.Decode(-75537504);
        GetKeyNames()[0xc1] = StringResolver.Decode(-75711665);
        GetKeyNames()[0xc2] = StringResolver.Decode(-75706686);
        GetKeyNames()[0xc3] = StringResolver.Decode(-75701599);
        GetKeyNames()[0xc4] = StringResolver.Decode(-75717140);
        GetKeyNames()[0xc5] = StringResolver.Decode(-75542880);
        GetKeyNames()[0xc6] = StringResolver.Decode(-75699380);
        GetKeyNames()[0xc7] = StringResolver.Decode(-75721419);
        GetKeyNames()[0xc8] = StringResolver.Decode(-75720925);
        GetKeyNames()[0xca] = StringResolver.Decode(-75555853);
        GetKeyNames()[0xcb] = StringResolver.Decode(-75700650);
        GetKeyNames()[0xcd] = StringResolver.Decode(-75714786);
        GetKeyNames()[0xce] = StringResolver.Decode(-75531871);
        GetKeyNames()[0xcf] = StringResolver.Decode(-75699957);
        GetKeyNames()[0xd0] = StringResolver.Decode(-75723396);
        GetKeyNames()[0xe1] = StringResolver.Decode(-75759578);
        GetKeyNames()[0xe3] = StringResolver.Decode(-75533591);
        GetKeyNames()[0xe8] = StringResolver.Decode(-75748495);
        GetKeyNames()[0xe9] = StringResolver.Decode(-75750058);
        GetKeyNames()[0xea] = StringResolver.Decode(-75749107);
        GetKeyNames()[0xeb] = StringResolver.Decode(-75533569);
        GetKeyNames()[0xf1] = StringResolver.Decode(-75706415);
        GetKeyNames()[0xf5] = StringResolver.Decode(-75722093);
        GetKeyNames()[0xf8] = StringResolver.Decode(-75542165);
        GetKeyNames()[0xf9] = StringResolver.Decode(-75533746);
        GetKeyNames()[0xfa] = StringResolver.Decode(-75531879);
        GetKeyNames()[0xfb] = StringResolver.Decode(-75711270);
        // The low printable range is written in hex starting from 0x20, the ASCII space code, up
        // to 0x63. It meets the character-literal run that begins at 'd' (0x64), so no slot
        // between 0x20 and 0x7E is left empty.
        GetKeyNames()[0x20] = StringResolver.Decode(-75561101);
        GetKeyNames()[0x21] = StringResolver.Decode(-75725071);
        GetKeyNames()[0x22] = StringResolver.Decode(-75537633);
        GetKeyNames()[0x23] = StringResolver.Decode(-75531552);
        GetKeyNames()[0x24] = StringResolver.Decode(-75721307);
        GetKeyNames()[0x25] = StringResolver.Decode(-75534955);
        GetKeyNames()[0x26] = StringResolver.Decode(-75695452);
        GetKeyNames()[0x27] = StringResolver.Decode(-75538328);
        GetKeyNames()[0x28] = StringResolver.Decode(-75533912);
        GetKeyNames()[0x29] = StringResolver.Decode(-75534608);
        GetKeyNames()[0x2a] = StringResolver.Decode(-75696652);
        GetKeyNames()[0x2b] = StringResolver.Decode(-75535966);
        GetKeyNames()[0x2c] = StringResolver.Decode(-75702076);
        GetKeyNames()[0x2d] = StringResolver.Decode(-75715380);
        GetKeyNames()[0x2e] = StringResolver.Decode(-75535007);
        GetKeyNames()[0x2f] = StringResolver.Decode(-75561303);
        GetKeyNames()[0x30] = StringResolver.Decode(-75509062);
        GetKeyNames()[0x31] = StringResolver.Decode(-75532535);
        GetKeyNames()[0x32] = StringResolver.Decode(-75551066);
        GetKeyNames()[0x33] = StringResolver.Decode(-75548666);
        GetKeyNames()[0x34] = StringResolver.Decode(-75726060);
        GetKeyNames()[0x35] = StringResolver.Decode(-75725525);
        GetKeyNames()[0x36] = StringResolver.Decode(-75560873);
        GetKeyNames()[0x37] = StringResolver.Decode(-75558418);
        GetKeyNames()[0x38] = StringResolver.Decode(-75723198);
        GetKeyNames()[0x39] = StringResolver.Decode(-75546392);
        GetKeyNames()[0x3a] = StringResolver.Decode(-75701432);
        GetKeyNames()[0x3b] = StringResolver.Decode(-75558725);
        GetKeyNames()[0x3c] = StringResolver.Decode(-75541977);
        GetKeyNames()[0x3d] = StringResolver.Decode(-75723847);
        GetKeyNames()[0x3e] = StringResolver.Decode(-75712316);
        GetKeyNames()[0x3f] = StringResolver.Decode(-75537435);
        GetKeyNames()[0x40] = StringResolver.Decode(-75696833);
        GetKeyNames()[0x41] = StringResolver.Decode(-75685348);
        GetKeyNames()[0x42] = StringResolver.Decode(-75685317);
        GetKeyNames()[0x43] = StringResolver.Decode(-75684922);
        GetKeyNames()[0x44] = StringResolver.Decode(-75684883);
        GetKeyNames()[0x45] = StringResolver.Decode(-75684984);
        GetKeyNames()[0x46] = StringResolver.Decode(-75684969);
        GetKeyNames()[0x47] = StringResolver.Decode(-75684942);
        GetKeyNames()[0x48] = StringResolver.Decode(-75685031);
        GetKeyNames()[0x49] = StringResolver.Decode(-75685020);
        GetKeyNames()[0x4a] = StringResolver.Decode(-75661744);
        GetKeyNames()[0x4b] = StringResolver.Decode(-75685090);
        GetKeyNames()[0x4c] = StringResolver.Decode(-75685083);
        GetKeyNames()[0x4d] = StringResolver.Decode(-75685696);
        GetKeyNames()[0x4e] = StringResolver.Decode(-75685673);
        GetKeyNames()[0x4f] = StringResolver.Decode(-75685646);
        GetKeyNames()[0x50] = StringResolver.Decode(-75685735);
        GetKeyNames()[0x51] = StringResolver.Decode(-75685724);
        GetKeyNames()[0x52] = StringResolver.Decode(-75685821);
        GetKeyNames()[0x53] = StringResolver.Decode(-75685778);
        GetKeyNames()[0x54] = StringResolver.Decode(-75685771);
        GetKeyNames()[0x55] = StringResolver.Decode(-75685872);
        GetKeyNames()[0x56] = StringResolver.Decode(-75685825);
        GetKeyNames()[0x57] = StringResolver.Decode(-75685414);
        GetKeyNames()[0x58] = StringResolver.Decode(-75685407);
        GetKeyNames()[0x59] = StringResolver.Decode(-75685492);
        GetKeyNames()[0x5a] = StringResolver.Decode(-75685461);
        GetKeyNames()[0x5b] = StringResolver.Decode(-75699611);
        GetKeyNames()[0x5c] = StringResolver.Decode(-75697248);
        GetKeyNames()[0x5d] = StringResolver.Decode(-75699246);
        GetKeyNames()[0x5e] = StringResolver.Decode(-75696970);
        GetKeyNames()[0x5f] = StringResolver.Decode(-75551828);
        GetKeyNames()[0x60] = StringResolver.Decode(-75538260);
        GetKeyNames()[0x61] = StringResolver.Decode(-75685372);
        GetKeyNames()[0x62] = StringResolver.Decode(-75685341);
        GetKeyNames()[0x63] = StringResolver.Decode(-75684914);
    }

    /// <summary>
    /// Returns null for a null encoding or for any name other than the single one recognised; only
    /// that name yields a list.
    /// </summary>
    public static ObjectList2 CreateKeyList(string encoding)
    {
        string[] encodingArray = null;
        // String == compares ordinally and is case-sensitive, so a name that differs only in
        // letter case is not recognised.
        if (encoding != null && encoding == StringResolver.Decode(-75588881))
        {
            encodingArray = GetKeyNames();
        }
        // else null will be returned...

        if (encodingArray == null)
            return null;

        // The capacity is the table length, 256. Every slot, null ones included, is passed to Add
        // in index order starting at code 0, so each code's entry keeps its position in the list.
        ObjectList2 set = new ObjectList2(encodingArray.Length);
        foreach (string s in encodingArray)
            set.Add(s);
        // A new list is built on every call, so changing the returned list leaves the shared table
        // untouched.
        return set;
    }
}
