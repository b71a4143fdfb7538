/*
 * Builds one shared name-to-code-page table and answers two kinds of query from it. The static
 * constructor fills the dictionary once, before any member of the class is first used. After that,
 * nothing here writes to it, so both public methods only read it. GetCodePage upper-cases the name
 * and returns the mapped number or 0. GetEncoding upper-cases the same way. For four names that
 * the table maps to 1200 or 1201, it returns a UnicodeEncoding directly. For any other name it
 * passes either the mapped code page or the caller's unchanged name to EncodingFactory.Create.
 * Callers need no setup call, because the runtime triggers the static constructor on first access.
 */
using System;
using System.Text;
using System.Collections.Generic;

/// <summary>
/// Helper class that converts charset names to codepages.
/// </summary>
internal sealed class EncodingLookup
{
	/// <summary>
	/// List with charsets codepages.
	/// </summary>
	private static readonly Dictionary<String, int> charsetCodePages;

	/// <summary>
	/// The runtime runs this constructor exactly once, before GetCodePage or GetEncoding first
	/// reads the table, so callers never see a half-filled dictionary. Every key comes from
	/// StringTable.GetString and is stored exactly as that call returns it. Both lookup methods
	/// upper-case their input with ToUpperInvariant before searching. The default dictionary
	/// comparer is ordinal and case-sensitive, so a key is only ever found if it is stored in its
	/// upper-case invariant form; a key with any lower-case letter would be present but
	/// unreachable.
	/// </summary>
	static EncodingLookup()
	{
		// Uses the default comparer on purpose: case folding is done by the callers'
		// ToUpperInvariant, not by the dictionary. Entries are added with the indexer rather than
		// Add. If StringTable returned the same string for two numbers, the later line would
		// silently overwrite the earlier value instead of throwing during type initialization,
		// which would make the whole class unusable.
		charsetCodePages = new Dictionary<string, int>();
		// The mapping is many-to-one: the seven keys assigned here and below all share code page
		// 37. Nothing in this class maps a code page back to a name, so adding another alias only
		// takes one more line with the same value. Lines are grouped by ascending code page, but
		// the order has no effect on lookups except when keys repeat.
		charsetCodePages[StringTable.GetString(-1702955653)] = 37;
		charsetCodePages[StringTable.GetString(-1702955657)] = 37;
		charsetCodePages[StringTable.GetString(-1702955776)] = 37;
		charsetCodePages[StringTable.GetString(-1702955755)] = 37;
		charsetCodePages[StringTable.GetString(-1702955718)] = 37;
		charsetCodePages[StringTable.GetString(-1702955825)] = 37;
		charsetCodePages[StringTable.GetString(-1702955812)] = 37;
		// Each group of consecutive lines with the same value lists the alternative names accepted
		// for one code page. For example, GetCodePage returns 437 for any input whose upper-case
		// form equals one of the three keys in this group.
		charsetCodePages[StringTable.GetString(-1702955793)] = 437;
		charsetCodePages[StringTable.GetString(-1702955781)] = 437;
		charsetCodePages[StringTable.GetString(-1702955892)] = 437;
		charsetCodePages[StringTable.GetString(-1702955873)] = 500;
		charsetCodePages[StringTable.GetString(-1702955861)] = 500;
		charsetCodePages[StringTable.GetString(-1702955868)] = 500;
		charsetCodePages[StringTable.GetString(-1702955959)] = 500;
		charsetCodePages[StringTable.GetString(-1702955938)] = 500;
		charsetCodePages[StringTable.GetString(-1702955927)] = 708;
		charsetCodePages[StringTable.GetString(-1702955910)] = 720;
		charsetCodePages[StringTable.GetString(-1702955916)] = 737;
		charsetCodePages[StringTable.GetString(-1702956025)] = 775;
		charsetCodePages[StringTable.GetString(-1702956014)] = 850;
		charsetCodePages[StringTable.GetString(-1702955986)] = 850;
		charsetCodePages[StringTable.GetString(-1702955975)] = 852;
		charsetCodePages[StringTable.GetString(-1702955979)] = 852;
		charsetCodePages[StringTable.GetString(-1702954048)] = 855;
		charsetCodePages[StringTable.GetString(-1702954020)] = 855;
		charsetCodePages[StringTable.GetString(-1702954001)] = 857;
		charsetCodePages[StringTable.GetString(-1702953989)] = 857;
		charsetCodePages[StringTable.GetString(-1702953994)] = 858;
		charsetCodePages[StringTable.GetString(-1702954107)] = 858;
		charsetCodePages[StringTable.GetString(-1702954089)] = 858;
		charsetCodePages[StringTable.GetString(-1702954077)] = 858;
		charsetCodePages[StringTable.GetString(-1702954052)] = 858;
		charsetCodePages[StringTable.GetString(-1702954147)] = 860;
		charsetCodePages[StringTable.GetString(-1702954135)] = 860;
		charsetCodePages[StringTable.GetString(-1702954140)] = 861;
		charsetCodePages[StringTable.GetString(-1702954128)] = 861;
		charsetCodePages[StringTable.GetString(-1702954237)] = 862;
		charsetCodePages[StringTable.GetString(-1702954209)] = 862;
		charsetCodePages[StringTable.GetString(-1702954199)] = 862;
		charsetCodePages[StringTable.GetString(-1702954204)] = 863;
		charsetCodePages[StringTable.GetString(-1702954192)] = 863;
		charsetCodePages[StringTable.GetString(-1702954301)] = 864;
		charsetCodePages[StringTable.GetString(-1702954273)] = 864;
		charsetCodePages[StringTable.GetString(-1702954262)] = 865;
		charsetCodePages[StringTable.GetString(-1702954266)] = 865;
		charsetCodePages[StringTable.GetString(-1702954255)] = 866;
		charsetCodePages[StringTable.GetString(-1702954355)] = 866;
		charsetCodePages[StringTable.GetString(-1702954344)] = 869;
		charsetCodePages[StringTable.GetString(-1702954348)] = 869;
		charsetCodePages[StringTable.GetString(-1702954329)] = 870;
		charsetCodePages[StringTable.GetString(-1702954317)] = 870;
		charsetCodePages[StringTable.GetString(-1702954420)] = 870;
		charsetCodePages[StringTable.GetString(-1702954410)] = 870;
		charsetCodePages[StringTable.GetString(-1702954373)] = 870;
		charsetCodePages[StringTable.GetString(-1702954378)] = 874;
		charsetCodePages[StringTable.GetString(-1702954496)] = 874;
		charsetCodePages[StringTable.GetString(-1702954474)] = 874;
		charsetCodePages[StringTable.GetString(-1702954462)] = 874;
		charsetCodePages[StringTable.GetString(-1702954435)] = 874;
		charsetCodePages[StringTable.GetString(-1702954545)] = 874;
		charsetCodePages[StringTable.GetString(-1702954531)] = 875;
		charsetCodePages[StringTable.GetString(-1702954519)] = 932;
		charsetCodePages[StringTable.GetString(-1702954504)] = 932;
		charsetCodePages[StringTable.GetString(-1702954611)] = 932;
		charsetCodePages[StringTable.GetString(-1702954599)] = 932;
		charsetCodePages[StringTable.GetString(-1702954582)] = 932;
		charsetCodePages[StringTable.GetString(-1702954566)] = 932;
		charsetCodePages[StringTable.GetString(-1702954678)] = 932;
		charsetCodePages[StringTable.GetString(-1702954681)] = 932;
		charsetCodePages[StringTable.GetString(-1702954666)] = 932;
		charsetCodePages[StringTable.GetString(-1702954655)] = 936;
		charsetCodePages[StringTable.GetString(-1702954637)] = 936;
		charsetCodePages[StringTable.GetString(-1702954737)] = 936;
		charsetCodePages[StringTable.GetString(-1702954728)] = 936;
		charsetCodePages[StringTable.GetString(-1702954705)] = 936;
		charsetCodePages[StringTable.GetString(-1702954703)] = 936;
		charsetCodePages[StringTable.GetString(-1702954804)] = 936;
		charsetCodePages[StringTable.GetString(-1702954788)] = 936;
		charsetCodePages[StringTable.GetString(-1702954771)] = 936;
		charsetCodePages[StringTable.GetString(-1702954756)] = 936;
		charsetCodePages[StringTable.GetString(-1702954870)] = 936;
		charsetCodePages[StringTable.GetString(-1702954854)] = 936;
		charsetCodePages[StringTable.GetString(-1702954858)] = 949;
		charsetCodePages[StringTable.GetString(-1702954822)] = 949;
		charsetCodePages[StringTable.GetString(-1702954935)] = 949;
		charsetCodePages[StringTable.GetString(-1702954940)] = 949;
		charsetCodePages[StringTable.GetString(-1702954924)] = 949;
		charsetCodePages[StringTable.GetString(-1702954907)] = 949;
		charsetCodePages[StringTable.GetString(-1702954891)] = 949;
		charsetCodePages[StringTable.GetString(-1702954984)] = 949;
		charsetCodePages[StringTable.GetString(-1702954973)] = 949;
		charsetCodePages[StringTable.GetString(-1702954954)] = 949;
		charsetCodePages[StringTable.GetString(-1702953024)] = 949;
		charsetCodePages[StringTable.GetString(-1702953007)] = 949;
		charsetCodePages[StringTable.GetString(-1702952979)] = 950;
		charsetCodePages[StringTable.GetString(-1702952966)] = 950;
		charsetCodePages[StringTable.GetString(-1702953079)] = 950;
		charsetCodePages[StringTable.GetString(-1702953061)] = 950;
		charsetCodePages[StringTable.GetString(-1702953066)] = 950;
		charsetCodePages[StringTable.GetString(-1702953054)] = 950;
		charsetCodePages[StringTable.GetString(-1702953037)] = 1026;
		charsetCodePages[StringTable.GetString(-1702953138)] = 1026;
		charsetCodePages[StringTable.GetString(-1702953122)] = 1026;
		charsetCodePages[StringTable.GetString(-1702953112)] = 1047;
		charsetCodePages[StringTable.GetString(-1702953095)] = 1140;
		charsetCodePages[StringTable.GetString(-1702953208)] = 1140;
		charsetCodePages[StringTable.GetString(-1702953190)] = 1140;
		charsetCodePages[StringTable.GetString(-1702953182)] = 1140;
		charsetCodePages[StringTable.GetString(-1702953165)] = 1141;
		charsetCodePages[StringTable.GetString(-1702953278)] = 1141;
		charsetCodePages[StringTable.GetString(-1702953252)] = 1141;
		charsetCodePages[StringTable.GetString(-1702953221)] = 1141;
		charsetCodePages[StringTable.GetString(-1702953228)] = 1142;
		charsetCodePages[StringTable.GetString(-1702953317)] = 1142;
		charsetCodePages[StringTable.GetString(-1702953323)] = 1142;
		charsetCodePages[StringTable.GetString(-1702953284)] = 1142;
		charsetCodePages[StringTable.GetString(-1702953381)] = 1142;
		charsetCodePages[StringTable.GetString(-1702953388)] = 1143;
		charsetCodePages[StringTable.GetString(-1702953349)] = 1143;
		charsetCodePages[StringTable.GetString(-1702953355)] = 1143;
		charsetCodePages[StringTable.GetString(-1702953444)] = 1143;
		charsetCodePages[StringTable.GetString(-1702953413)] = 1143;
		charsetCodePages[StringTable.GetString(-1702953420)] = 1144;
		charsetCodePages[StringTable.GetString(-1702953509)] = 1144;
		charsetCodePages[StringTable.GetString(-1702953515)] = 1144;
		charsetCodePages[StringTable.GetString(-1702953476)] = 1144;
		charsetCodePages[StringTable.GetString(-1702953587)] = 1145;
		charsetCodePages[StringTable.GetString(-1702953572)] = 1145;
		charsetCodePages[StringTable.GetString(-1702953554)] = 1145;
		charsetCodePages[StringTable.GetString(-1702953547)] = 1145;
		charsetCodePages[StringTable.GetString(-1702953658)] = 1146;
		charsetCodePages[StringTable.GetString(-1702953643)] = 1146;
		charsetCodePages[StringTable.GetString(-1702953625)] = 1146;
		charsetCodePages[StringTable.GetString(-1702953714)] = 1146;
		charsetCodePages[StringTable.GetString(-1702953697)] = 1147;
		charsetCodePages[StringTable.GetString(-1702953682)] = 1147;
		charsetCodePages[StringTable.GetString(-1702953672)] = 1147;
		charsetCodePages[StringTable.GetString(-1702953785)] = 1147;
		charsetCodePages[StringTable.GetString(-1702953776)] = 1148;
		charsetCodePages[StringTable.GetString(-1702953753)] = 1148;
		charsetCodePages[StringTable.GetString(-1702953743)] = 1148;
		charsetCodePages[StringTable.GetString(-1702953835)] = 1148;
		charsetCodePages[StringTable.GetString(-1702953818)] = 1149;
		charsetCodePages[StringTable.GetString(-1702953803)] = 1149;
		charsetCodePages[StringTable.GetString(-1702953913)] = 1149;
		charsetCodePages[StringTable.GetString(-1702953874)] = 1149;
		// The keys assigned on this line through the one with value 1201 form the Unicode group.
		// Four of them are also compared by string in GetEncoding, so their dictionary values
		// matter only to GetCodePage and never reach EncodingFactory.
		charsetCodePages[StringTable.GetString(-1702953857)] = 1200;
		charsetCodePages[StringTable.GetString(-1702953983)] = 1200;
		charsetCodePages[StringTable.GetString(-1702953955)] = 1200;
		charsetCodePages[StringTable.GetString(-1702953937)] = 1200;
		charsetCodePages[StringTable.GetString(-1702953926)] = 1200;
		// This key and the next are the two that GetEncoding answers with a little-endian
		// UnicodeEncoding. Here they map to 1200, so GetCodePage reports 1200 for them, which
		// matches the byte order GetEncoding picks. If either line is changed, the two methods can
		// disagree about the same name.
		charsetCodePages[StringTable.GetString(-1702955054)] = 1200;
		charsetCodePages[StringTable.GetString(-1702955123)] = 1200;
		charsetCodePages[StringTable.GetString(-1702960181)] = 1201;
		charsetCodePages[StringTable.GetString(-1702960167)] = 1201;
		// This key and the next are the two that GetEncoding answers with a big-endian
		// UnicodeEncoding. They map to 1201 here, the same value as the two lines above, so
		// GetCodePage cannot tell them apart from the other 1201 names.
		charsetCodePages[StringTable.GetString(-1702955061)] = 1201;
		charsetCodePages[StringTable.GetString(-1702955010)] = 1201;
		charsetCodePages[StringTable.GetString(-1702960150)] = 1250;
		charsetCodePages[StringTable.GetString(-1702960155)] = 1250;
		charsetCodePages[StringTable.GetString(-1702960246)] = 1250;
		charsetCodePages[StringTable.GetString(-1702960229)] = 1251;
		charsetCodePages[StringTable.GetString(-1702960234)] = 1251;
		charsetCodePages[StringTable.GetString(-1702960197)] = 1251;
		charsetCodePages[StringTable.GetString(-1702960204)] = 1252;
		charsetCodePages[StringTable.GetString(-1702960313)] = 1252;
		charsetCodePages[StringTable.GetString(-1702960300)] = 1252;
		charsetCodePages[StringTable.GetString(-1702960281)] = 1253;
		charsetCodePages[StringTable.GetString(-1702960270)] = 1253;
		charsetCodePages[StringTable.GetString(-1702960377)] = 1254;
		charsetCodePages[StringTable.GetString(-1702960366)] = 1254;
		charsetCodePages[StringTable.GetString(-1702960345)] = 1255;
		charsetCodePages[StringTable.GetString(-1702960334)] = 1255;
		charsetCodePages[StringTable.GetString(-1702960441)] = 1256;
		charsetCodePages[StringTable.GetString(-1702960430)] = 1256;
		charsetCodePages[StringTable.GetString(-1702960409)] = 1257;
		charsetCodePages[StringTable.GetString(-1702960398)] = 1257;
		charsetCodePages[StringTable.GetString(-1702960505)] = 1258;
		charsetCodePages[StringTable.GetString(-1702960494)] = 1258;
		charsetCodePages[StringTable.GetString(-1702960473)] = 1361;
		charsetCodePages[StringTable.GetString(-1702960461)] = 10000;
		charsetCodePages[StringTable.GetString(-1702960573)] = 10000;
		charsetCodePages[StringTable.GetString(-1702960548)] = 10001;
		charsetCodePages[StringTable.GetString(-1702960537)] = 10002;
		charsetCodePages[StringTable.GetString(-1702960625)] = 10003;
		charsetCodePages[StringTable.GetString(-1702960612)] = 10004;
		charsetCodePages[StringTable.GetString(-1702960596)] = 10004;
		charsetCodePages[StringTable.GetString(-1702960591)] = 10005;
		charsetCodePages[StringTable.GetString(-1702960703)] = 10005;
		charsetCodePages[StringTable.GetString(-1702960682)] = 10006;
		charsetCodePages[StringTable.GetString(-1702960665)] = 10006;
		charsetCodePages[StringTable.GetString(-1702960651)] = 10007;
		charsetCodePages[StringTable.GetString(-1702960741)] = 10007;
		charsetCodePages[StringTable.GetString(-1702960722)] = 10008;
		charsetCodePages[StringTable.GetString(-1702960714)] = 10010;
		charsetCodePages[StringTable.GetString(-1702960827)] = 10010;
		charsetCodePages[StringTable.GetString(-1702960789)] = 10010;
		charsetCodePages[StringTable.GetString(-1702960770)] = 10017;
		charsetCodePages[StringTable.GetString(-1702960883)] = 10017;
		charsetCodePages[StringTable.GetString(-1702960878)] = 10017;
		charsetCodePages[StringTable.GetString(-1702960860)] = 10021;
		charsetCodePages[StringTable.GetString(-1702960842)] = 10021;
		charsetCodePages[StringTable.GetString(-1702960955)] = 10029;
		charsetCodePages[StringTable.GetString(-1702960914)] = 10029;
		charsetCodePages[StringTable.GetString(-1702960897)] = 10079;
		charsetCodePages[StringTable.GetString(-1702961012)] = 10079;
		charsetCodePages[StringTable.GetString(-1702961005)] = 10079;
		charsetCodePages[StringTable.GetString(-1702960987)] = 10081;
		charsetCodePages[StringTable.GetString(-1702960972)] = 10081;
		charsetCodePages[StringTable.GetString(-1702961064)] = 10082;
		charsetCodePages[StringTable.GetString(-1702961042)] = 10082;
		charsetCodePages[StringTable.GetString(-1702961039)] = 20000;
		charsetCodePages[StringTable.GetString(-1702961147)] = 20001;
		charsetCodePages[StringTable.GetString(-1702961131)] = 20002;
		charsetCodePages[StringTable.GetString(-1702961096)] = 20003;
		charsetCodePages[StringTable.GetString(-1702959160)] = 20004;
		charsetCodePages[StringTable.GetString(-1702959144)] = 20005;
		charsetCodePages[StringTable.GetString(-1702959128)] = 20105;
		charsetCodePages[StringTable.GetString(-1702959130)] = 20105;
		charsetCodePages[StringTable.GetString(-1702959118)] = 20106;
		charsetCodePages[StringTable.GetString(-1702959230)] = 20106;
		charsetCodePages[StringTable.GetString(-1702959203)] = 20106;
		charsetCodePages[StringTable.GetString(-1702959198)] = 20107;
		charsetCodePages[StringTable.GetString(-1702959177)] = 20107;
		charsetCodePages[StringTable.GetString(-1702959295)] = 20107;
		charsetCodePages[StringTable.GetString(-1702959275)] = 20108;
		charsetCodePages[StringTable.GetString(-1702959259)] = 20108;
		charsetCodePages[StringTable.GetString(-1702959243)] = 20108;
		charsetCodePages[StringTable.GetString(-1702959329)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959326)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959307)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959423)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959395)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959377)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959366)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959477)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959461)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959444)] = 20127;
		charsetCodePages[StringTable.GetString(-1703016522)] = 20127;
		charsetCodePages[StringTable.GetString(-1702959429)] = 20261;
		charsetCodePages[StringTable.GetString(-1702959541)] = 20269;
		charsetCodePages[StringTable.GetString(-1702959525)] = 20273;
		charsetCodePages[StringTable.GetString(-1702959529)] = 20273;
		charsetCodePages[StringTable.GetString(-1702959520)] = 20273;
		charsetCodePages[StringTable.GetString(-1702959501)] = 20277;
		charsetCodePages[StringTable.GetString(-1702959604)] = 20277;
		charsetCodePages[StringTable.GetString(-1702959599)] = 20277;
		charsetCodePages[StringTable.GetString(-1702959578)] = 20277;
		charsetCodePages[StringTable.GetString(-1702959567)] = 20278;
		charsetCodePages[StringTable.GetString(-1702959667)] = 20278;
		charsetCodePages[StringTable.GetString(-1702959650)] = 20278;
		charsetCodePages[StringTable.GetString(-1702959645)] = 20278;
		charsetCodePages[StringTable.GetString(-1702959632)] = 20278;
		charsetCodePages[StringTable.GetString(-1702959741)] = 20280;
		charsetCodePages[StringTable.GetString(-1702959713)] = 20280;
		charsetCodePages[StringTable.GetString(-1702959704)] = 20280;
		charsetCodePages[StringTable.GetString(-1702959683)] = 20280;
		charsetCodePages[StringTable.GetString(-1702959800)] = 20284;
		charsetCodePages[StringTable.GetString(-1702959804)] = 20284;
		charsetCodePages[StringTable.GetString(-1702959787)] = 20284;
		charsetCodePages[StringTable.GetString(-1702959750)] = 20284;
		charsetCodePages[StringTable.GetString(-1702959755)] = 20285;
		charsetCodePages[StringTable.GetString(-1702959871)] = 20285;
		charsetCodePages[StringTable.GetString(-1702959854)] = 20285;
		charsetCodePages[StringTable.GetString(-1702959833)] = 20285;
		charsetCodePages[StringTable.GetString(-1702959822)] = 20290;
		charsetCodePages[StringTable.GetString(-1702959922)] = 20290;
		charsetCodePages[StringTable.GetString(-1702959905)] = 20290;
		charsetCodePages[StringTable.GetString(-1702959902)] = 20290;
		charsetCodePages[StringTable.GetString(-1702959875)] = 20297;
		charsetCodePages[StringTable.GetString(-1702959991)] = 20297;
		charsetCodePages[StringTable.GetString(-1702959974)] = 20297;
		charsetCodePages[StringTable.GetString(-1702959953)] = 20297;
		charsetCodePages[StringTable.GetString(-1702959942)] = 20420;
		charsetCodePages[StringTable.GetString(-1702959946)] = 20420;
		charsetCodePages[StringTable.GetString(-1702960057)] = 20420;
		charsetCodePages[StringTable.GetString(-1702960021)] = 20420;
		charsetCodePages[StringTable.GetString(-1702960026)] = 20423;
		charsetCodePages[StringTable.GetString(-1702960014)] = 20423;
		charsetCodePages[StringTable.GetString(-1702960125)] = 20423;
		charsetCodePages[StringTable.GetString(-1702960112)] = 20423;
		charsetCodePages[StringTable.GetString(-1702960093)] = 20424;
		charsetCodePages[StringTable.GetString(-1702960065)] = 20424;
		charsetCodePages[StringTable.GetString(-1702958136)] = 20424;
		charsetCodePages[StringTable.GetString(-1702958115)] = 20424;
		charsetCodePages[StringTable.GetString(-1702958104)] = 20833;
		charsetCodePages[StringTable.GetString(-1702958198)] = 20838;
		charsetCodePages[StringTable.GetString(-1702958182)] = 20838;
		charsetCodePages[StringTable.GetString(-1702958165)] = 20866;
		charsetCodePages[StringTable.GetString(-1702958171)] = 20866;
		charsetCodePages[StringTable.GetString(-1702958157)] = 20866;
		charsetCodePages[StringTable.GetString(-1702958264)] = 20866;
		charsetCodePages[StringTable.GetString(-1702958245)] = 20866;
		charsetCodePages[StringTable.GetString(-1702958249)] = 20871;
		charsetCodePages[StringTable.GetString(-1702958237)] = 20871;
		charsetCodePages[StringTable.GetString(-1702958212)] = 20871;
		charsetCodePages[StringTable.GetString(-1702958335)] = 20871;
		charsetCodePages[StringTable.GetString(-1702958308)] = 20880;
		charsetCodePages[StringTable.GetString(-1702958296)] = 20880;
		charsetCodePages[StringTable.GetString(-1702958279)] = 20880;
		charsetCodePages[StringTable.GetString(-1702958397)] = 20880;
		charsetCodePages[StringTable.GetString(-1702958370)] = 20905;
		charsetCodePages[StringTable.GetString(-1702958358)] = 20905;
		charsetCodePages[StringTable.GetString(-1702958341)] = 20905;
		charsetCodePages[StringTable.GetString(-1702958456)] = 20905;
		charsetCodePages[StringTable.GetString(-1702958437)] = 20924;
		charsetCodePages[StringTable.GetString(-1702958422)] = 20924;
		charsetCodePages[StringTable.GetString(-1702958428)] = 20924;
		charsetCodePages[StringTable.GetString(-1702958526)] = 20924;
		charsetCodePages[StringTable.GetString(-1702958509)] = 20936;
		charsetCodePages[StringTable.GetString(-1702958493)] = 20949;
		charsetCodePages[StringTable.GetString(-1702958477)] = 21025;
		charsetCodePages[StringTable.GetString(-1702958578)] = 21027;
		charsetCodePages[StringTable.GetString(-1702958562)] = 21866;
		charsetCodePages[StringTable.GetString(-1702958552)] = 21866;
		charsetCodePages[StringTable.GetString(-1702958533)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958537)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958651)] = 28591;
		charsetCodePages[StringTable.GetString(-1702963678)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958640)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958617)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958601)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958714)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958680)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958681)] = 28591;
		charsetCodePages[StringTable.GetString(-1702958670)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958784)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958761)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958746)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958730)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958843)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958801)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958810)] = 28592;
		charsetCodePages[StringTable.GetString(-1702958799)] = 28593;
		charsetCodePages[StringTable.GetString(-1702958905)] = 28593;
		charsetCodePages[StringTable.GetString(-1702958890)] = 28593;
		charsetCodePages[StringTable.GetString(-1702958875)] = 28593;
		charsetCodePages[StringTable.GetString(-1702958860)] = 28593;
		charsetCodePages[StringTable.GetString(-1702958946)] = 28593;
		charsetCodePages[StringTable.GetString(-1702958955)] = 28593;
		charsetCodePages[StringTable.GetString(-1702958944)] = 28594;
		charsetCodePages[StringTable.GetString(-1702958922)] = 28594;
		charsetCodePages[StringTable.GetString(-1702959035)] = 28594;
		charsetCodePages[StringTable.GetString(-1702959020)] = 28594;
		charsetCodePages[StringTable.GetString(-1702958981)] = 28594;
		charsetCodePages[StringTable.GetString(-1702959091)] = 28594;
		charsetCodePages[StringTable.GetString(-1702959100)] = 28594;
		charsetCodePages[StringTable.GetString(-1702959081)] = 28595;
		charsetCodePages[StringTable.GetString(-1702959042)] = 28595;
		charsetCodePages[StringTable.GetString(-1702957105)] = 28595;
		charsetCodePages[StringTable.GetString(-1702957090)] = 28595;
		charsetCodePages[StringTable.GetString(-1702957075)] = 28595;
		charsetCodePages[StringTable.GetString(-1702957060)] = 28595;
		charsetCodePages[StringTable.GetString(-1702957178)] = 28596;
		charsetCodePages[StringTable.GetString(-1702957167)] = 28596;
		charsetCodePages[StringTable.GetString(-1702957126)] = 28596;
		charsetCodePages[StringTable.GetString(-1702957237)] = 28596;
		charsetCodePages[StringTable.GetString(-1702957222)] = 28596;
		charsetCodePages[StringTable.GetString(-1702957207)] = 28596;
		charsetCodePages[StringTable.GetString(-1702957192)] = 28596;
		charsetCodePages[StringTable.GetString(-1702957310)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957292)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957275)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957258)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957374)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957347)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957332)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957325)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957438)] = 28597;
		charsetCodePages[StringTable.GetString(-1702957420)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957379)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957496)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957473)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957458)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957443)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957561)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957551)] = 28598;
		charsetCodePages[StringTable.GetString(-1702957524)] = 28599;
		charsetCodePages[StringTable.GetString(-1702957518)] = 28599;
		charsetCodePages[StringTable.GetString(-1702957631)] = 28599;
		charsetCodePages[StringTable.GetString(-1702957616)] = 28599;
		charsetCodePages[StringTable.GetString(-1702957593)] = 28599;
		charsetCodePages[StringTable.GetString(-1702957687)] = 28599;
		charsetCodePages[StringTable.GetString(-1702957696)] = 28599;
		charsetCodePages[StringTable.GetString(-1702957677)] = 28603;
		charsetCodePages[StringTable.GetString(-1702957663)] = 28605;
		charsetCodePages[StringTable.GetString(-1702957641)] = 28605;
		charsetCodePages[StringTable.GetString(-1702957755)] = 28605;
		charsetCodePages[StringTable.GetString(-1702957717)] = 28605;
		charsetCodePages[StringTable.GetString(-1702957726)] = 28605;
		charsetCodePages[StringTable.GetString(-1702957699)] = 29001;
		charsetCodePages[StringTable.GetString(-1702957810)] = 38598;
		charsetCodePages[StringTable.GetString(-1702957805)] = 50220;
		charsetCodePages[StringTable.GetString(-1702957791)] = 50221;
		charsetCodePages[StringTable.GetString(-1702957769)] = 50225;
		charsetCodePages[StringTable.GetString(-1702957883)] = 50225;
		charsetCodePages[StringTable.GetString(-1702957845)] = 50225;
		charsetCodePages[StringTable.GetString(-1702957825)] = 50225;
		charsetCodePages[StringTable.GetString(-1702957952)] = 50227;
		charsetCodePages[StringTable.GetString(-1702957934)] = 50227;
		charsetCodePages[StringTable.GetString(-1702957918)] = 50930;
		charsetCodePages[StringTable.GetString(-1702957890)] = 50931;
		charsetCodePages[StringTable.GetString(-1702957997)] = 50933;
		charsetCodePages[StringTable.GetString(-1702957969)] = 50935;
		charsetCodePages[StringTable.GetString(-1702957957)] = 50937;
		charsetCodePages[StringTable.GetString(-1702957961)] = 50939;
		charsetCodePages[StringTable.GetString(-1702958077)] = 51932;
		charsetCodePages[StringTable.GetString(-1702958039)] = 51932;
		charsetCodePages[StringTable.GetString(-1702958044)] = 51932;
		charsetCodePages[StringTable.GetString(-1702980632)] = 51932;
		charsetCodePages[StringTable.GetString(-1702980621)] = 51932;
		charsetCodePages[StringTable.GetString(-1702980721)] = 51932;
		charsetCodePages[StringTable.GetString(-1702980712)] = 51936;
		charsetCodePages[StringTable.GetString(-1702980693)] = 51936;
		charsetCodePages[StringTable.GetString(-1702980700)] = 51949;
		charsetCodePages[StringTable.GetString(-1702980682)] = 51949;
		charsetCodePages[StringTable.GetString(-1702980799)] = 51949;
		charsetCodePages[StringTable.GetString(-1702980779)] = 51949;
		charsetCodePages[StringTable.GetString(-1702980738)] = 52936;
		charsetCodePages[StringTable.GetString(-1702980851)] = 54936;
		charsetCodePages[StringTable.GetString(-1702980833)] = 57002;
		charsetCodePages[StringTable.GetString(-1702980818)] = 57003;
		charsetCodePages[StringTable.GetString(-1702980803)] = 57004;
		charsetCodePages[StringTable.GetString(-1702980916)] = 57005;
		charsetCodePages[StringTable.GetString(-1702980909)] = 57006;
		charsetCodePages[StringTable.GetString(-1702980894)] = 57007;
		charsetCodePages[StringTable.GetString(-1702980879)] = 57008;
		charsetCodePages[StringTable.GetString(-1702980992)] = 57009;
		charsetCodePages[StringTable.GetString(-1702980969)] = 57010;
		charsetCodePages[StringTable.GetString(-1702980954)] = 57011;
		// Code pages in this last range are passed to EncodingFactory.Create like any other
		// number, which GetEncoding also does for the four Unicode names' siblings that are not
		// special-cased.
		charsetCodePages[StringTable.GetString(-1702980939)] = 65000;
		charsetCodePages[StringTable.GetString(-1702981025)] = 65000;
		charsetCodePages[StringTable.GetString(-1702981017)] = 65000;
		charsetCodePages[StringTable.GetString(-1702981105)] = 65000;
		charsetCodePages[StringTable.GetString(-1702981093)] = 65000;
		charsetCodePages[StringTable.GetString(-1702981087)] = 65000;
		charsetCodePages[StringTable.GetString(-1702981169)] = 65001;
		charsetCodePages[StringTable.GetString(-1702981161)] = 65001;
		charsetCodePages[StringTable.GetString(-1702956993)] = 65001;
		charsetCodePages[StringTable.GetString(-1702981121)] = 65001;
		charsetCodePages[StringTable.GetString(-1702981243)] = 65001;
	}

	/// <summary>
	/// Converts the given charset name to codepage.
	/// </summary>
	/// <param name="charset">Encoding charset name.</param>
	/// <returns>The codepage for the given charset, if not found then returns 0.</returns>
	public static int GetCodePage(string charset)
	{
		// Reassigns the parameter, so the caller's string is untouched. ToUpperInvariant folds
		// case the same way on every machine, independent of the current culture; a
		// culture-sensitive upper-casing could turn some letters into characters the table keys do
		// not contain. A null charset throws NullReferenceException here, before any lookup.
		charset = charset.ToUpperInvariant();
		// Checking ContainsKey first avoids the KeyNotFoundException the indexer throws for a
		// missing key. An empty string is handled like any other name: it upper-cases to itself
		// and is looked up as a key.
		if (charsetCodePages.ContainsKey(charset))
		{
			// Worked case: if the input upper-cases to one of the keys registered with 858, the
			// result is 858, whatever letter case the caller used.
			return charsetCodePages[charset];
		}
		// 0 is the miss value. No entry in the constructor is assigned 0, so a caller can treat 0
		// as "name not in the table" without ambiguity.
		return 0;
	}

	/// <summary>
	/// Converts the given encoding name to encoding.
	/// </summary>
	/// <param name="encodingName">Encoding name.</param>
	/// <returns>Encoding for the given encoding name.</returns>
	public static Encoding GetEncoding(string encodingName)
	{
		// Keeps encodingName itself unchanged, because the fallback branch below passes the
		// caller's original spelling to EncodingFactory.Create rather than the upper-cased copy.
		// As in GetCodePage, a null name throws NullReferenceException here.
		string tmpName = encodingName.ToUpperInvariant();
		// These four string comparisons run before the dictionary is consulted, so these names
		// never reach EncodingFactory.Create even though the table also holds them. Each
		// comparison is ordinal. It only matches if StringTable returns the name in upper case,
		// since tmpName has already been upper-cased.
		if (tmpName.Equals(StringTable.GetString(-1702955061)))
		{
			// UnicodeEncoding(bigEndian, byteOrderMark): big-endian, and GetPreamble returns no
			// byte order mark. This instance is built without the empty-string encoder fallback
			// used in the else branch, so it keeps UnicodeEncoding's own handling of characters it
			// cannot encode.
			return new UnicodeEncoding(true, false);
		}
		else if (tmpName.Equals(StringTable.GetString(-1702955010)))
		{
			// Same big-endian byte order, but with a byte order mark in GetPreamble. Writers that
			// emit the preamble will therefore start the output with one.
			return new UnicodeEncoding(true, true);
		}
		else if (tmpName.Equals(StringTable.GetString(-1702955054)))
		{
			// Little-endian without a byte order mark. The dictionary maps this name to 1200,
			// consistent with the little-endian order chosen here.
			return new UnicodeEncoding(false, false);
		}
		else if (tmpName.Equals(StringTable.GetString(-1702955123)))
		{
			// Little-endian with a byte order mark. This is the only special case that is both
			// little-endian and reports a preamble.
			return new UnicodeEncoding(false, true);
		}
		else
		{
			// Both branches below give the same two fallbacks; they differ only in whether a
			// number or a name identifies the encoding.
			Encoding result;
			// A hit means the name is one of the table's aliases, so the numeric code page is used
			// instead of the text. For example, an input that upper-cases to a key with value
			// 28591 is passed on as 28591.
			if (charsetCodePages.ContainsKey(tmpName))
			{
				// EncoderReplacementFallback(String.Empty) replaces each character the code page
				// cannot represent with an empty string, so such characters are dropped from
				// encoded output rather than causing an exception or a substitute character.
				// DecoderReplacementFallback() uses its default replacement string, a question
				// mark, for byte sequences that cannot be decoded. Fresh fallback objects are
				// created on every call.
				result = EncodingFactory.Create(
					charsetCodePages[tmpName],
					new EncoderReplacementFallback(String.Empty),
					new DecoderReplacementFallback());
			}
			else
			{
				// Reached for any name the table does not hold, including the unknown names for
				// which GetCodePage would return 0. The original, not upper-cased, encodingName is
				// passed, with the same dropping encoder fallback and question-mark decoder
				// fallback as above. What happens for a name EncodingFactory does not recognise
				// depends on that factory.
				result = EncodingFactory.Create(
					encodingName,
					new EncoderReplacementFallback(String.Empty),
					new DecoderReplacementFallback());
			}
			// Every path in this method returns a new Encoding object per call; nothing is cached
			// in the class, so callers that need one encoding repeatedly can keep the returned
			// instance themselves.
			return result;
		}
	}

}
