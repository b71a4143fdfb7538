/*
 * Builds a table of OpenType and related font table tags as 32-bit integers, so a tag can be
 * compared as a single number instead of four characters. Each entry is made by MakeTag when the
 * type loads. The trailing comments pair each position with a table name, so the array order
 * carries meaning.
 */
using System;

#pragma warning disable CS1591
#pragma warning disable CS0618
#pragma warning disable CS1573

internal sealed class FourCc {
    /// <summary>
    /// Public and static, so every caller shares this one array. Case matters: 'feat' and 'Feat'
    /// give different integers, and both appear here as separate entries. Tags shorter than four
    /// letters, such as 'cvt ' and 'CFF ', are padded with a trailing space so that every tag is
    /// exactly four characters.
    /// </summary>
    public static int[] FourCcTags = new[] {
        MakeTag('c', 'm', 'a', 'p'), // OpenTypeDataTable.CMap
        MakeTag('h', 'e', 'a', 'd'), // OpenTypeDataTable.Head
        MakeTag('h', 'h', 'e', 'a'), // OpenTypeDataTable.HHea
        MakeTag('h', 'm', 't', 'x'), // OpenTypeDataTable.HMtx
        MakeTag('m', 'a', 'x', 'p'), // OpenTypeDataTable.MaxP
        MakeTag('n', 'a', 'm', 'e'), // OpenTypeDataTable.Name
        MakeTag('O', 'S', '/', '2'), // OpenTypeDataTable.Os2
        MakeTag('p', 'o', 's', 't'), // OpenTypeDataTable.Post
        MakeTag('c', 'v', 't', ' '), // OpenTypeDataTable.Cvt
        MakeTag('f', 'p', 'g', 'm'), // OpenTypeDataTable.Fpgm
        MakeTag('g', 'l', 'y', 'f'), // OpenTypeDataTable.Glyf
        MakeTag('l', 'o', 'c', 'a'), // OpenTypeDataTable.Loca
        MakeTag('p', 'r', 'e', 'p'), // OpenTypeDataTable.Prep
        MakeTag('C', 'F', 'F', ' '), // OpenTypeDataTable.CFF
        MakeTag('V', 'O', 'R', 'G'), // OpenTypeDataTable.VORG
        MakeTag('E', 'B', 'D', 'T'), // OpenTypeDataTable.EBDT
        MakeTag('E', 'B', 'L', 'C'), // OpenTypeDataTable.EBLC
        MakeTag('g', 'a', 's', 'p'), // OpenTypeDataTable.Gasp
        MakeTag('h', 'd', 'm', 'x'), // OpenTypeDataTable.Hdmx
        MakeTag('k', 'e', 'r', 'n'), // OpenTypeDataTable.Kern
        MakeTag('L', 'T', 'S', 'H'), // OpenTypeDataTable.LTSH
        MakeTag('P', 'C', 'L', 'T'), // OpenTypeDataTable.PCLT
        MakeTag('V', 'D', 'M', 'X'), // OpenTypeDataTable.VDMX
        MakeTag('v', 'h', 'e', 'a'), // OpenTypeDataTable.VHea
        MakeTag('v', 'm', 't', 'x'), // OpenTypeDataTable.VMtx
        MakeTag('B', 'A', 'S', 'E'), // OpenTypeDataTable.Base
        MakeTag('G', 'D', 'E', 'F'), // OpenTypeDataTable.GDef
        MakeTag('G', 'P', 'O', 'S'), // OpenTypeDataTable.GPos
        MakeTag('G', 'S', 'U', 'B'), // OpenTypeDataTable.GSUB
        MakeTag('E', 'B', 'S', 'C'), // OpenTypeDataTable.EBSC
        MakeTag('J', 'S', 'T', 'F'), // OpenTypeDataTable.JSTF
        MakeTag('M', 'A', 'T', 'H'), // OpenTypeDataTable.Math
        MakeTag('C', 'B', 'D', 'T'), // OpenTypeDataTable.CBDT
        MakeTag('C', 'B', 'L', 'C'), // OpenTypeDataTable.CBLC
        MakeTag('C', 'O', 'L', 'R'), // OpenTypeDataTable.COLR
        MakeTag('C', 'P', 'A', 'L'), // OpenTypeDataTable.CPAL
        MakeTag('S', 'V', 'G', ' '), // OpenTypeDataTable.SVG
        MakeTag('s', 'b', 'i', 'x'), // OpenTypeDataTable.Sbix
        MakeTag('a', 'c', 'n', 't'), // OpenTypeDataTable.Acnt
        MakeTag('a', 'v', 'a', 'r'), // OpenTypeDataTable.Avar
        MakeTag('b', 'd', 'a', 't'), // OpenTypeDataTable.Bdat
        MakeTag('b', 'l', 'o', 'c'), // OpenTypeDataTable.Bloc
        MakeTag('b', 's', 'l', 'n'), // OpenTypeDataTable.Bsln
        MakeTag('c', 'v', 'a', 'r'), // OpenTypeDataTable.Cvar
        MakeTag('f', 'd', 's', 'c'), // OpenTypeDataTable.Fdsc
        MakeTag('f', 'e', 'a', 't'), // OpenTypeDataTable.Feat
        MakeTag('f', 'm', 't', 'x'), // OpenTypeDataTable.Fmtx
        MakeTag('f', 'v', 'a', 'r'), // OpenTypeDataTable.Fvar
        MakeTag('g', 'v', 'a', 'r'), // OpenTypeDataTable.Gvar
        MakeTag('h', 's', 't', 'y'), // OpenTypeDataTable.Hsty
        MakeTag('j', 'u', 's', 't'), // OpenTypeDataTable.Just
        MakeTag('l', 'c', 'a', 'r'), // OpenTypeDataTable.Lcar
        MakeTag('m', 'o', 'r', 't'), // OpenTypeDataTable.Mort
        MakeTag('m', 'o', 'r', 'x'), // OpenTypeDataTable.Morx
        MakeTag('o', 'p', 'b', 'd'), // OpenTypeDataTable.Opbd
        MakeTag('p', 'r', 'o', 'p'), // OpenTypeDataTable.Prop
        MakeTag('t', 'r', 'a', 'k'), // OpenTypeDataTable.Trak
        MakeTag('Z', 'a', 'p', 'f'), // OpenTypeDataTable.Zapf
        MakeTag('S', 'i', 'l', 'f'), // OpenTypeDataTable.Silf
        MakeTag('G', 'l', 'a', 't'), // OpenTypeDataTable.Glat
        MakeTag('G', 'l', 'o', 'c'), // OpenTypeDataTable.Gloc
        MakeTag('F', 'e', 'a', 't'), // OpenTypeDataTable.Feat
        MakeTag('S', 'i', 'l', 'l') // OpenTypeDataTable.Sill
    };

    /// <summary>
    /// Packs four characters into one int, with the first character in the most significant byte.
    /// Example: 'h','e','a','d' are 0x68, 0x65, 0x61, 0x64, giving 0x68656164. Each char is shifted
    /// whole, so it stays inside its own byte only if it is at most 0xFF; all tags in this file are
    /// ASCII. A first character of 0x80 or above would make the result negative.
    /// </summary>
    private static int MakeTag(char ch0, char ch1, char ch2, char ch3) {
        int n = ((int) ch0) << 24 | ((int) ch1) << 16 | ((int) ch2) << 8 | (int) ch3;
        return  n;
    }
}
