/*
 * A static constructor builds five shared StringPool instances before any static member is used,
 * and only the Init methods can assign them because every setter is private. Each hand-built
 * instance follows the same steps. ResetNames puts one filler string in every slot, the Init
 * method overwrites chosen slots with strings returned by StringResolver.Decode, and BuildCodes
 * then takes a one-time snapshot of the array as a string-to-byte dictionary. The image instance
 * instead takes its whole array as a clone of KeyNameTable.GetKeyNames. Callers reach an instance
 * through a Get accessor or FindByName, then read it with GetStringsCopy or GetCode.
 */
using System.Collections.Generic;

/// <summary>
/// The class has no declared constructor, so the implicit parameterless one is callable inside the
/// assembly. An instance made that way has null names and codes, and the private ResetNames and
/// BuildCodes never run on it. GetStringsCopy and GetCode then throw NullReferenceException on it.
/// Only the instances built by the static constructor have both fields filled.
/// </summary>
internal sealed class StringPool
{
	/// <summary>
	/// Indexed by byte code. After ResetNames it holds exactly 256 entries, and a slot that the
	/// Init method does not write keeps the filler string. The image instance replaces this array
	/// with a clone whose length is set by KeyNameTable, so code here reads names.Length rather
	/// than assuming 256.
	/// </summary>
	private string[] names;
	/// <summary>
	/// Reverse of names, built once by BuildCodes. Two slots can hold equal strings, but each key
	/// appears here once, paired with the lowest index that carries it. Because BuildCodes never
	/// rebuilds, this reflects names as they stood at the end of the Init method; a later change to
	/// names would not show up here.
	/// </summary>
	private System.Collections.Generic.Dictionary<string,byte> codes;
	/// <summary>
	/// Each of the five shared instances is assigned exactly once, inside the static constructor,
	/// through its private setter. Nothing in this class replaces or clears them afterwards.
	/// </summary>
	private static StringPool defaultInstance;
	/// <summary>
	/// Filled last by the static constructor, but it does not depend on the other instances, so
	/// that position has no effect on its contents.
	/// </summary>
	private static StringPool pageInstance;
	private static StringPool scriptInstance;
	/// <summary>
	/// FindByName has no branch that returns this instance, so GetStyleInstance is the only way to
	/// reach it. Its name string comes from the same key as the script instance's name.
	/// </summary>
	private static StringPool styleInstance;
	/// <summary>
	/// Unlike the other four, its names array comes from KeyNameTable rather than from ResetNames
	/// plus slot writes, so its length and null slots follow that table.
	/// </summary>
	private static StringPool imageInstance;
	/// <summary>
	/// Set only for the page, script and style instances; InitDefaultInstance and InitImageInstance
	/// never call SetName, so GetName returns null for those two. The script and style instances
	/// take their names from the same key, so a name alone does not tell those two tables apart.
	/// </summary>
	private string name;
	/// <summary>
	/// The runtime runs this once, before the first access to any static member, so every Get
	/// accessor sees a finished instance. The five Init calls do not read one another's results, so
	/// their order does not change any table. An exception thrown in any of them surfaces as
	/// TypeInitializationException, and the type then stays unusable for the rest of the process.
	/// </summary>
	static StringPool()
	{
		// Stores the default instance first; since it is independent of the others, nothing later
		// relies on it being built before them.
		InitDefaultInstance();
		InitScriptInstance();
		InitStyleInstance();
		// This is the only Init step that reads another class, KeyNameTable. A failure inside
		// GetKeyNames therefore makes every later use of StringPool throw, including the accessors
		// for the tables already built.
		InitImageInstance();
		InitPageInstance();
	}
	/// <summary>
	/// Returns the table whose written slots are 24 through 255, except 127, 159, 173 and 209,
	/// which keep the filler. Its name is null, so FindByName recognises it by a string of its own
	/// rather than one that GetName could return.
	/// </summary>
	public static StringPool GetDefaultInstance()
	{
		return defaultInstance;
	}
	/// <summary>
	/// Private setters are called only from the Init methods, once each. Because nothing calls them
	/// after the static constructor, each static field keeps the instance it first received.
	/// </summary>
	private static void SetDefaultInstance( StringPool value )
	{
		defaultInstance = value;
	}
	/// <summary>
	/// FindByName compares its argument against the string from the same key that InitPageInstance
	/// passes to SetName. So for this instance p, FindByName(p.GetName()) returns p again.
	/// </summary>
	public static StringPool GetPageInstance()
	{
		return pageInstance;
	}
	private static void SetPageInstance( StringPool value )
	{
		pageInstance = value;
	}
	/// <summary>
	/// FindByName maps the script key to this instance. The style instance's name is built from
	/// that same key, so FindByName(GetStyleInstance().GetName()) also returns this instance, not
	/// the style one.
	/// </summary>
	public static StringPool GetScriptInstance()
	{
		return scriptInstance;
	}
	private static void SetScriptInstance( StringPool value )
	{
		scriptInstance = value;
	}
	/// <summary>
	/// The style table shares keys with the script table in most slots. It differs in slot 202,
	/// which it leaves at the filler. It also differs in the slots written at the end of
	/// InitStyleInstance, which the script table leaves at the filler, and in slot 219, which gets
	/// another key.
	/// </summary>
	public static StringPool GetStyleInstance()
	{
		return styleInstance;
	}
	private static void SetStyleInstance( StringPool value )
	{
		styleInstance = value;
	}
	/// <summary>
	/// Its contents match KeyNameTable.GetKeyNames at the moment the static constructor ran, since
	/// the array was cloned then and not refreshed.
	/// </summary>
	public static StringPool GetImageInstance()
	{
		return imageInstance;
	}
	private static void SetImageInstance( StringPool value )
	{
		imageInstance = value;
	}
	/// <summary>
	/// Returns null for the default and image instances. Page, script and style return their names,
	/// and script and style return strings from the same key.
	/// </summary>
	public string GetName()
	{
		return name;
	}
	private void SetName( string value )
	{
		name = value;
	}
	/// <summary>
	/// Builds the default table. Slots are written out of numeric order, but every index appears
	/// once, so the order of the writes has no effect. Indices 0–23, 127, 159, 173 and 209 are
	/// never written and keep the filler. If the filler equals none of the written strings, GetCode
	/// on the filler returns 0, the lowest unwritten index, because BuildCodes keeps the first
	/// index it meets for each string.
	/// </summary>
	private static void InitDefaultInstance()
	{
		// The instance is stored first and every following line reaches it through
		// GetDefaultInstance, so all writes land on the stored object rather than on a local copy.
		SetDefaultInstance( new StringPool() );
		// Must come before any slot write: until ResetNames runs, names is null and the first
		// indexed assignment would throw NullReferenceException. It also gives the fixed length of
		// 256 that the index range 0–255 below relies on.
		GetDefaultInstance().ResetNames();
		// Slot 130 is written before the 100s. Each write only replaces the filler at its own
		// index, so its place in this list changes nothing.
		GetDefaultInstance().names[ 130 ] = StringResolver.Decode(-75706810);
		GetDefaultInstance().names[ 100 ] = StringResolver.Decode(-75684907);
		GetDefaultInstance().names[ 101 ] = StringResolver.Decode(-75684880);
		GetDefaultInstance().names[ 102 ] = StringResolver.Decode(-75684961);
		GetDefaultInstance().names[ 103 ] = StringResolver.Decode(-75684934);
		GetDefaultInstance().names[ 104 ] = StringResolver.Decode(-75685055);
		GetDefaultInstance().names[ 105 ] = StringResolver.Decode(-75685012);
		GetDefaultInstance().names[ 106 ] = StringResolver.Decode(-75661736);
		GetDefaultInstance().names[ 107 ] = StringResolver.Decode(-75685114);
		GetDefaultInstance().names[ 108 ] = StringResolver.Decode(-75685075);
		GetDefaultInstance().names[ 109 ] = StringResolver.Decode(-75685688);
		GetDefaultInstance().names[ 110 ] = StringResolver.Decode(-75682949);
		GetDefaultInstance().names[ 111 ] = StringResolver.Decode(-75685638);
		GetDefaultInstance().names[ 112 ] = StringResolver.Decode(-75685759);
		GetDefaultInstance().names[ 113 ] = StringResolver.Decode(-75685716);
		GetDefaultInstance().names[ 114 ] = StringResolver.Decode(-75685813);
		GetDefaultInstance().names[ 115 ] = StringResolver.Decode(-75685802);
		GetDefaultInstance().names[ 116 ] = StringResolver.Decode(-75685763);
		GetDefaultInstance().names[ 117 ] = StringResolver.Decode(-75685864);
		GetDefaultInstance().names[ 118 ] = StringResolver.Decode(-75685849);
		GetDefaultInstance().names[ 119 ] = StringResolver.Decode(-75685438);
		GetDefaultInstance().names[ 120 ] = StringResolver.Decode(-75685399);
		GetDefaultInstance().names[ 121 ] = StringResolver.Decode(-75685388);
		GetDefaultInstance().names[ 122 ] = StringResolver.Decode(-75685485);
		GetDefaultInstance().names[ 123 ] = StringResolver.Decode(-75698876);
		GetDefaultInstance().names[ 124 ] = StringResolver.Decode(-75697351);
		GetDefaultInstance().names[ 125 ] = StringResolver.Decode(-75699503);
		GetDefaultInstance().names[ 126 ] = StringResolver.Decode(-75697053);
		// The sequence jumps from 126 to 128, so slot 127 keeps the filler in this table.
		GetDefaultInstance().names[ 128 ] = StringResolver.Decode(-75700129);
		GetDefaultInstance().names[ 129 ] = StringResolver.Decode(-75719382);
		GetDefaultInstance().names[ 131 ] = StringResolver.Decode(-75723391);
		GetDefaultInstance().names[ 132 ] = StringResolver.Decode(-75723396);
		GetDefaultInstance().names[ 133 ] = StringResolver.Decode(-75724033);
		GetDefaultInstance().names[ 134 ] = StringResolver.Decode(-75725895);
		GetDefaultInstance().names[ 135 ] = StringResolver.Decode(-75726567);
		GetDefaultInstance().names[ 136 ] = StringResolver.Decode(-75712057);
		GetDefaultInstance().names[ 137 ] = StringResolver.Decode(-75712021);
		GetDefaultInstance().names[ 138 ] = StringResolver.Decode(-75544097);
		GetDefaultInstance().names[ 139 ] = StringResolver.Decode(-75535694);
		GetDefaultInstance().names[ 140 ] = StringResolver.Decode(-75537618);
		GetDefaultInstance().names[ 141 ] = StringResolver.Decode(-75537603);
		GetDefaultInstance().names[ 142 ] = StringResolver.Decode(-75538280);
		GetDefaultInstance().names[ 143 ] = StringResolver.Decode(-75538260);
		GetDefaultInstance().names[ 144 ] = StringResolver.Decode(-75538328);
		GetDefaultInstance().names[ 145 ] = StringResolver.Decode(-75538417);
		GetDefaultInstance().names[ 146 ] = StringResolver.Decode(-75550193);
		GetDefaultInstance().names[ 147 ] = StringResolver.Decode(-75725689);
		GetDefaultInstance().names[ 148 ] = StringResolver.Decode(-75725920);
		GetDefaultInstance().names[ 149 ] = StringResolver.Decode(-75748495);
		GetDefaultInstance().names[ 150 ] = StringResolver.Decode(-75749107);
		GetDefaultInstance().names[ 151 ] = StringResolver.Decode(-75702289);
		GetDefaultInstance().names[ 152 ] = StringResolver.Decode(-75705322);
		GetDefaultInstance().names[ 153 ] = StringResolver.Decode(-75705688);
		GetDefaultInstance().names[ 154 ] = StringResolver.Decode(-75722093);
		GetDefaultInstance().names[ 155 ] = StringResolver.Decode(-75542165);
		GetDefaultInstance().names[ 156 ] = StringResolver.Decode(-75531879);
		GetDefaultInstance().names[ 157 ] = StringResolver.Decode(-75557572);
		GetDefaultInstance().names[ 158 ] = StringResolver.Decode(-75508369);
		// Slot 159 is skipped between 158 and 160 and keeps the filler.
		GetDefaultInstance().names[ 160 ] = StringResolver.Decode(-75745911);
		GetDefaultInstance().names[ 161 ] = StringResolver.Decode(-75725145);
		GetDefaultInstance().names[ 162 ] = StringResolver.Decode(-75700623);
		GetDefaultInstance().names[ 163 ] = StringResolver.Decode(-75562478);
		GetDefaultInstance().names[ 164 ] = StringResolver.Decode(-75719619);
		GetDefaultInstance().names[ 165 ] = StringResolver.Decode(-75506757);
		GetDefaultInstance().names[ 166 ] = StringResolver.Decode(-75699971);
		GetDefaultInstance().names[ 167 ] = StringResolver.Decode(-75557930);
		GetDefaultInstance().names[ 168 ] = StringResolver.Decode(-75720925);
		GetDefaultInstance().names[ 169 ] = StringResolver.Decode(-75718834);
		GetDefaultInstance().names[ 170 ] = StringResolver.Decode(-75533591);
		GetDefaultInstance().names[ 171 ] = StringResolver.Decode(-75712466);
		GetDefaultInstance().names[ 172 ] = StringResolver.Decode(-75542472);
		// Slot 173 is skipped between 172 and 174 and keeps the filler. In the page table the same
		// key that fills slot 45 also lands in slot 173.
		GetDefaultInstance().names[ 174 ] = StringResolver.Decode(-75554933);
		GetDefaultInstance().names[ 175 ] = StringResolver.Decode(-75542880);
		GetDefaultInstance().names[ 176 ] = StringResolver.Decode(-75721144);
		GetDefaultInstance().names[ 177 ] = StringResolver.Decode(-75536035);
		GetDefaultInstance().names[ 178 ] = StringResolver.Decode(-75551530);
		GetDefaultInstance().names[ 179 ] = StringResolver.Decode(-75549094);
		GetDefaultInstance().names[ 180 ] = StringResolver.Decode(-75706686);
		GetDefaultInstance().names[ 181 ] = StringResolver.Decode(-75545066);
		GetDefaultInstance().names[ 182 ] = StringResolver.Decode(-75533943);
		GetDefaultInstance().names[ 183 ] = StringResolver.Decode(-75544374);
		GetDefaultInstance().names[ 184 ] = StringResolver.Decode(-75700650);
		GetDefaultInstance().names[ 185 ] = StringResolver.Decode(-75532866);
		GetDefaultInstance().names[ 186 ] = StringResolver.Decode(-75533569);
		GetDefaultInstance().names[ 187 ] = StringResolver.Decode(-75712462);
		GetDefaultInstance().names[ 188 ] = StringResolver.Decode(-75532898);
		GetDefaultInstance().names[ 189 ] = StringResolver.Decode(-75533229);
		GetDefaultInstance().names[ 190 ] = StringResolver.Decode(-75549029);
		GetDefaultInstance().names[ 191 ] = StringResolver.Decode(-75537504);
		GetDefaultInstance().names[ 192 ] = StringResolver.Decode(-75743237);
		GetDefaultInstance().names[ 193 ] = StringResolver.Decode(-75759126);
		GetDefaultInstance().names[ 194 ] = StringResolver.Decode(-75759337);
		GetDefaultInstance().names[ 195 ] = StringResolver.Decode(-75744044);
		GetDefaultInstance().names[ 196 ] = StringResolver.Decode(-75743625);
		GetDefaultInstance().names[ 197 ] = StringResolver.Decode(-75743464);
		GetDefaultInstance().names[ 198 ] = StringResolver.Decode(-75759578);
		GetDefaultInstance().names[ 199 ] = StringResolver.Decode(-75743868);
		GetDefaultInstance().names[ 200 ] = StringResolver.Decode(-75745761);
		GetDefaultInstance().names[ 201 ] = StringResolver.Decode(-75744794);
		GetDefaultInstance().names[ 202 ] = StringResolver.Decode(-75744941);
		GetDefaultInstance().names[ 203 ] = StringResolver.Decode(-75745607);
		GetDefaultInstance().names[ 204 ] = StringResolver.Decode(-75747821);
		GetDefaultInstance().names[ 205 ] = StringResolver.Decode(-75746977);
		GetDefaultInstance().names[ 206 ] = StringResolver.Decode(-75747050);
		GetDefaultInstance().names[ 207 ] = StringResolver.Decode(-75747601);
		GetDefaultInstance().names[ 208 ] = StringResolver.Decode(-75745855);
		// Slot 209 is skipped between 208 and 210 and keeps the filler. The page table does the
		// reverse: it writes 209 with the key used here for 210 and leaves 210 at the filler.
		GetDefaultInstance().names[ 210 ] = StringResolver.Decode(-75749035);
		GetDefaultInstance().names[ 211 ] = StringResolver.Decode(-75749100);
		GetDefaultInstance().names[ 212 ] = StringResolver.Decode(-75749724);
		GetDefaultInstance().names[ 213 ] = StringResolver.Decode(-75750092);
		GetDefaultInstance().names[ 214 ] = StringResolver.Decode(-75749493);
		GetDefaultInstance().names[ 215 ] = StringResolver.Decode(-75544752);
		GetDefaultInstance().names[ 216 ] = StringResolver.Decode(-75750058);
		GetDefaultInstance().names[ 217 ] = StringResolver.Decode(-75704143);
		GetDefaultInstance().names[ 218 ] = StringResolver.Decode(-75703353);
		GetDefaultInstance().names[ 219 ] = StringResolver.Decode(-75703394);
		GetDefaultInstance().names[ 220 ] = StringResolver.Decode(-75703538);
		GetDefaultInstance().names[ 221 ] = StringResolver.Decode(-75705279);
		GetDefaultInstance().names[ 222 ] = StringResolver.Decode(-75702977);
		GetDefaultInstance().names[ 223 ] = StringResolver.Decode(-75711270);
		GetDefaultInstance().names[ 224 ] = StringResolver.Decode(-75694496);
		GetDefaultInstance().names[ 225 ] = StringResolver.Decode(-75705581);
		GetDefaultInstance().names[ 226 ] = StringResolver.Decode(-75705930);
		GetDefaultInstance().names[ 227 ] = StringResolver.Decode(-75696844);
		GetDefaultInstance().names[ 228 ] = StringResolver.Decode(-75706762);
		GetDefaultInstance().names[ 229 ] = StringResolver.Decode(-75695647);
		GetDefaultInstance().names[ 230 ] = StringResolver.Decode(-75706415);
		GetDefaultInstance().names[ 231 ] = StringResolver.Decode(-75700504);
		GetDefaultInstance().names[ 232 ] = StringResolver.Decode(-75723043);
		GetDefaultInstance().names[ 233 ] = StringResolver.Decode(-75721956);
		GetDefaultInstance().names[ 234 ] = StringResolver.Decode(-75722722);
		GetDefaultInstance().names[ 235 ] = StringResolver.Decode(-75722391);
		GetDefaultInstance().names[ 236 ] = StringResolver.Decode(-75716748);
		GetDefaultInstance().names[ 237 ] = StringResolver.Decode(-75715393);
		GetDefaultInstance().names[ 238 ] = StringResolver.Decode(-75715568);
		GetDefaultInstance().names[ 239 ] = StringResolver.Decode(-75717102);
		// Slots 24 through 31 are written only in this table; the page, script and style tables
		// leave 0–31 at the filler. So GetCode on one of these strings succeeds only for the
		// default instance.
		GetDefaultInstance().names[ 24 ] = StringResolver.Decode(-75699380);
		GetDefaultInstance().names[ 240 ] = StringResolver.Decode(-75724408);
		GetDefaultInstance().names[ 241 ] = StringResolver.Decode(-75530937);
		GetDefaultInstance().names[ 242 ] = StringResolver.Decode(-75531966);
		GetDefaultInstance().names[ 243 ] = StringResolver.Decode(-75531386);
		GetDefaultInstance().names[ 244 ] = StringResolver.Decode(-75532135);
		GetDefaultInstance().names[ 245 ] = StringResolver.Decode(-75533355);
		GetDefaultInstance().names[ 246 ] = StringResolver.Decode(-75531823);
		GetDefaultInstance().names[ 247 ] = StringResolver.Decode(-75721659);
		GetDefaultInstance().names[ 248 ] = StringResolver.Decode(-75533746);
		GetDefaultInstance().names[ 249 ] = StringResolver.Decode(-75551479);
		GetDefaultInstance().names[ 25 ] = StringResolver.Decode(-75699957);
		GetDefaultInstance().names[ 250 ] = StringResolver.Decode(-75551610);
		GetDefaultInstance().names[ 251 ] = StringResolver.Decode(-75551647);
		GetDefaultInstance().names[ 252 ] = StringResolver.Decode(-75551253);
		GetDefaultInstance().names[ 253 ] = StringResolver.Decode(-75506603);
		GetDefaultInstance().names[ 254 ] = StringResolver.Decode(-75548460);
		GetDefaultInstance().names[ 255 ] = StringResolver.Decode(-75506420);
		GetDefaultInstance().names[ 26 ] = StringResolver.Decode(-75701599);
		GetDefaultInstance().names[ 27 ] = StringResolver.Decode(-75721419);
		GetDefaultInstance().names[ 28 ] = StringResolver.Decode(-75714786);
		GetDefaultInstance().names[ 29 ] = StringResolver.Decode(-75531871);
		GetDefaultInstance().names[ 30 ] = StringResolver.Decode(-75555853);
		GetDefaultInstance().names[ 31 ] = StringResolver.Decode(-75717140);
		// From slot 32 to 126 the four hand-built tables use the same key at the same index. A
		// code in that range therefore names a string from the same key in the default, page,
		// script and style tables.
		GetDefaultInstance().names[ 32 ] = StringResolver.Decode(-75561101);
		GetDefaultInstance().names[ 33 ] = StringResolver.Decode(-75725071);
		GetDefaultInstance().names[ 34 ] = StringResolver.Decode(-75537633);
		GetDefaultInstance().names[ 35 ] = StringResolver.Decode(-75531552);
		GetDefaultInstance().names[ 36 ] = StringResolver.Decode(-75721307);
		GetDefaultInstance().names[ 37 ] = StringResolver.Decode(-75534955);
		GetDefaultInstance().names[ 38 ] = StringResolver.Decode(-75695452);
		GetDefaultInstance().names[ 39 ] = StringResolver.Decode(-75538416);
		GetDefaultInstance().names[ 40 ] = StringResolver.Decode(-75533912);
		GetDefaultInstance().names[ 41 ] = StringResolver.Decode(-75534608);
		GetDefaultInstance().names[ 42 ] = StringResolver.Decode(-75696652);
		GetDefaultInstance().names[ 43 ] = StringResolver.Decode(-75535966);
		GetDefaultInstance().names[ 44 ] = StringResolver.Decode(-75702076);
		GetDefaultInstance().names[ 45 ] = StringResolver.Decode(-75715380);
		GetDefaultInstance().names[ 46 ] = StringResolver.Decode(-75535007);
		GetDefaultInstance().names[ 47 ] = StringResolver.Decode(-75561303);
		GetDefaultInstance().names[ 48 ] = StringResolver.Decode(-75509062);
		GetDefaultInstance().names[ 49 ] = StringResolver.Decode(-75532535);
		GetDefaultInstance().names[ 50 ] = StringResolver.Decode(-75551066);
		GetDefaultInstance().names[ 51 ] = StringResolver.Decode(-75548666);
		GetDefaultInstance().names[ 52 ] = StringResolver.Decode(-75726060);
		GetDefaultInstance().names[ 53 ] = StringResolver.Decode(-75725525);
		GetDefaultInstance().names[ 54 ] = StringResolver.Decode(-75560873);
		GetDefaultInstance().names[ 55 ] = StringResolver.Decode(-75558418);
		GetDefaultInstance().names[ 56 ] = StringResolver.Decode(-75723198);
		GetDefaultInstance().names[ 57 ] = StringResolver.Decode(-75546392);
		GetDefaultInstance().names[ 58 ] = StringResolver.Decode(-75701432);
		GetDefaultInstance().names[ 59 ] = StringResolver.Decode(-75558725);
		GetDefaultInstance().names[ 60 ] = StringResolver.Decode(-75541977);
		GetDefaultInstance().names[ 61 ] = StringResolver.Decode(-75723847);
		GetDefaultInstance().names[ 62 ] = StringResolver.Decode(-75712316);
		GetDefaultInstance().names[ 63 ] = StringResolver.Decode(-75537435);
		GetDefaultInstance().names[ 64 ] = StringResolver.Decode(-75696833);
		GetDefaultInstance().names[ 65 ] = StringResolver.Decode(-75685348);
		GetDefaultInstance().names[ 66 ] = StringResolver.Decode(-75685317);
		GetDefaultInstance().names[ 67 ] = StringResolver.Decode(-75684922);
		GetDefaultInstance().names[ 68 ] = StringResolver.Decode(-75684883);
		GetDefaultInstance().names[ 69 ] = StringResolver.Decode(-75684984);
		GetDefaultInstance().names[ 70 ] = StringResolver.Decode(-75684969);
		GetDefaultInstance().names[ 71 ] = StringResolver.Decode(-75684942);
		GetDefaultInstance().names[ 72 ] = StringResolver.Decode(-75685031);
		GetDefaultInstance().names[ 73 ] = StringResolver.Decode(-75685020);
		GetDefaultInstance().names[ 74 ] = StringResolver.Decode(-75661744);
		GetDefaultInstance().names[ 75 ] = StringResolver.Decode(-75685090);
		GetDefaultInstance().names[ 76 ] = StringResolver.Decode(-75685083);
		GetDefaultInstance().names[ 77 ] = StringResolver.Decode(-75685696);
		GetDefaultInstance().names[ 78 ] = StringResolver.Decode(-75685673);
		GetDefaultInstance().names[ 79 ] = StringResolver.Decode(-75685646);
		GetDefaultInstance().names[ 80 ] = StringResolver.Decode(-75685735);
		GetDefaultInstance().names[ 81 ] = StringResolver.Decode(-75685724);
		GetDefaultInstance().names[ 82 ] = StringResolver.Decode(-75685821);
		GetDefaultInstance().names[ 83 ] = StringResolver.Decode(-75685778);
		GetDefaultInstance().names[ 84 ] = StringResolver.Decode(-75685771);
		GetDefaultInstance().names[ 85 ] = StringResolver.Decode(-75685872);
		GetDefaultInstance().names[ 86 ] = StringResolver.Decode(-75685825);
		GetDefaultInstance().names[ 87 ] = StringResolver.Decode(-75685414);
		GetDefaultInstance().names[ 88 ] = StringResolver.Decode(-75685407);
		GetDefaultInstance().names[ 89 ] = StringResolver.Decode(-75685492);
		GetDefaultInstance().names[ 90 ] = StringResolver.Decode(-75685461);
		GetDefaultInstance().names[ 91 ] = StringResolver.Decode(-75699611);
		GetDefaultInstance().names[ 92 ] = StringResolver.Decode(-75697248);
		GetDefaultInstance().names[ 93 ] = StringResolver.Decode(-75699246);
		GetDefaultInstance().names[ 94 ] = StringResolver.Decode(-75696970);
		GetDefaultInstance().names[ 95 ] = StringResolver.Decode(-75551828);
		GetDefaultInstance().names[ 96 ] = StringResolver.Decode(-75711665);
		GetDefaultInstance().names[ 97 ] = StringResolver.Decode(-75685372);
		GetDefaultInstance().names[ 98 ] = StringResolver.Decode(-75685341);
		GetDefaultInstance().names[ 99 ] = StringResolver.Decode(-75684914);
		// Must stay last: BuildCodes returns at once when codes already exists. A slot written
		// after this call would change GetStringsCopy but never reach GetCode.
		GetDefaultInstance().BuildCodes();
	}
	/// <summary>
	/// Builds the page table with its own name. Slots 0–31, 127, 129, 141, 143, 144, 157 and 210
	/// are never written and keep the filler. If the filler equals no written string, GetCode on it
	/// returns 0, the lowest of those indices.
	/// </summary>
	private static void InitPageInstance()
	{
		SetPageInstance( new StringPool() );
		GetPageInstance().ResetNames();
		// The name comes from the key FindByName tests for the page branch, which makes the
		// name-to-instance round trip work for this table.
		GetPageInstance().SetName(StringResolver.Decode(-75517404));
		// Slot 173 gets the key also written to slot 45 below, and slot 160 gets the key written
		// to slot 32. When two slots hold equal strings, BuildCodes keeps the lower index. So
		// GetCode returns 45 and 32 for those strings, never 173 or 160.
		GetPageInstance().names[ 173 ] = StringResolver.Decode(-75715380);
		GetPageInstance().names[ 160 ] = StringResolver.Decode(-75561101);
		// Slot 135 here takes the key that the default table puts at 130. The same string
		// therefore decodes to 135 with the page table and 130 with the default table.
		GetPageInstance().names[ 135 ] = StringResolver.Decode(-75706810);
		GetPageInstance().names[ 100 ] = StringResolver.Decode(-75684907);
		GetPageInstance().names[ 101 ] = StringResolver.Decode(-75684880);
		GetPageInstance().names[ 102 ] = StringResolver.Decode(-75684961);
		GetPageInstance().names[ 103 ] = StringResolver.Decode(-75684934);
		GetPageInstance().names[ 104 ] = StringResolver.Decode(-75685055);
		GetPageInstance().names[ 105 ] = StringResolver.Decode(-75685012);
		GetPageInstance().names[ 106 ] = StringResolver.Decode(-75661736);
		GetPageInstance().names[ 107 ] = StringResolver.Decode(-75685114);
		GetPageInstance().names[ 108 ] = StringResolver.Decode(-75685075);
		GetPageInstance().names[ 109 ] = StringResolver.Decode(-75685688);
		GetPageInstance().names[ 110 ] = StringResolver.Decode(-75682949);
		GetPageInstance().names[ 111 ] = StringResolver.Decode(-75685638);
		GetPageInstance().names[ 112 ] = StringResolver.Decode(-75685759);
		GetPageInstance().names[ 113 ] = StringResolver.Decode(-75685716);
		GetPageInstance().names[ 114 ] = StringResolver.Decode(-75685813);
		GetPageInstance().names[ 115 ] = StringResolver.Decode(-75685802);
		GetPageInstance().names[ 116 ] = StringResolver.Decode(-75685763);
		GetPageInstance().names[ 117 ] = StringResolver.Decode(-75685864);
		GetPageInstance().names[ 118 ] = StringResolver.Decode(-75685849);
		GetPageInstance().names[ 119 ] = StringResolver.Decode(-75685438);
		GetPageInstance().names[ 120 ] = StringResolver.Decode(-75685399);
		GetPageInstance().names[ 121 ] = StringResolver.Decode(-75685388);
		GetPageInstance().names[ 122 ] = StringResolver.Decode(-75685485);
		GetPageInstance().names[ 123 ] = StringResolver.Decode(-75698876);
		GetPageInstance().names[ 124 ] = StringResolver.Decode(-75697351);
		GetPageInstance().names[ 125 ] = StringResolver.Decode(-75699503);
		GetPageInstance().names[ 126 ] = StringResolver.Decode(-75697053);
		// Slot 129 is skipped between 128 and 130 and keeps the filler.
		GetPageInstance().names[ 128 ] = StringResolver.Decode(-75745911);
		GetPageInstance().names[ 130 ] = StringResolver.Decode(-75538417);
		GetPageInstance().names[ 131 ] = StringResolver.Decode(-75725895);
		GetPageInstance().names[ 132 ] = StringResolver.Decode(-75537618);
		GetPageInstance().names[ 133 ] = StringResolver.Decode(-75723391);
		GetPageInstance().names[ 134 ] = StringResolver.Decode(-75719382);
		GetPageInstance().names[ 136 ] = StringResolver.Decode(-75701599);
		GetPageInstance().names[ 137 ] = StringResolver.Decode(-75535694);
		GetPageInstance().names[ 138 ] = StringResolver.Decode(-75702289);
		GetPageInstance().names[ 139 ] = StringResolver.Decode(-75712057);
		GetPageInstance().names[ 140 ] = StringResolver.Decode(-75749107);
		// Slots 141, 143 and 144 are never written here and keep the filler.
		GetPageInstance().names[ 142 ] = StringResolver.Decode(-75705688);
		GetPageInstance().names[ 145 ] = StringResolver.Decode(-75538260);
		GetPageInstance().names[ 146 ] = StringResolver.Decode(-75538328);
		GetPageInstance().names[ 147 ] = StringResolver.Decode(-75537603);
		GetPageInstance().names[ 148 ] = StringResolver.Decode(-75538280);
		GetPageInstance().names[ 149 ] = StringResolver.Decode(-75700129);
		GetPageInstance().names[ 150 ] = StringResolver.Decode(-75724033);
		GetPageInstance().names[ 151 ] = StringResolver.Decode(-75723396);
		GetPageInstance().names[ 152 ] = StringResolver.Decode(-75717140);
		GetPageInstance().names[ 153 ] = StringResolver.Decode(-75550193);
		GetPageInstance().names[ 154 ] = StringResolver.Decode(-75557572);
		GetPageInstance().names[ 155 ] = StringResolver.Decode(-75712021);
		GetPageInstance().names[ 156 ] = StringResolver.Decode(-75531879);
		// Slot 157 is skipped between 156 and 158 and keeps the filler.
		GetPageInstance().names[ 158 ] = StringResolver.Decode(-75508369);
		GetPageInstance().names[ 159 ] = StringResolver.Decode(-75705322);
		GetPageInstance().names[ 161 ] = StringResolver.Decode(-75725145);
		GetPageInstance().names[ 162 ] = StringResolver.Decode(-75700623);
		GetPageInstance().names[ 163 ] = StringResolver.Decode(-75562478);
		GetPageInstance().names[ 164 ] = StringResolver.Decode(-75719619);
		GetPageInstance().names[ 165 ] = StringResolver.Decode(-75506757);
		GetPageInstance().names[ 166 ] = StringResolver.Decode(-75699971);
		GetPageInstance().names[ 167 ] = StringResolver.Decode(-75557930);
		GetPageInstance().names[ 168 ] = StringResolver.Decode(-75720925);
		GetPageInstance().names[ 169 ] = StringResolver.Decode(-75718834);
		GetPageInstance().names[ 170 ] = StringResolver.Decode(-75533591);
		GetPageInstance().names[ 171 ] = StringResolver.Decode(-75712466);
		GetPageInstance().names[ 172 ] = StringResolver.Decode(-75542472);
		GetPageInstance().names[ 174 ] = StringResolver.Decode(-75554933);
		GetPageInstance().names[ 175 ] = StringResolver.Decode(-75542880);
		GetPageInstance().names[ 176 ] = StringResolver.Decode(-75721144);
		GetPageInstance().names[ 177 ] = StringResolver.Decode(-75536035);
		GetPageInstance().names[ 178 ] = StringResolver.Decode(-75551530);
		GetPageInstance().names[ 179 ] = StringResolver.Decode(-75549094);
		GetPageInstance().names[ 180 ] = StringResolver.Decode(-75706686);
		GetPageInstance().names[ 181 ] = StringResolver.Decode(-75545066);
		GetPageInstance().names[ 182 ] = StringResolver.Decode(-75533943);
		GetPageInstance().names[ 183 ] = StringResolver.Decode(-75544374);
		GetPageInstance().names[ 184 ] = StringResolver.Decode(-75700650);
		GetPageInstance().names[ 185 ] = StringResolver.Decode(-75532866);
		GetPageInstance().names[ 186 ] = StringResolver.Decode(-75533569);
		GetPageInstance().names[ 187 ] = StringResolver.Decode(-75712462);
		GetPageInstance().names[ 188 ] = StringResolver.Decode(-75532898);
		GetPageInstance().names[ 189 ] = StringResolver.Decode(-75533229);
		GetPageInstance().names[ 190 ] = StringResolver.Decode(-75549029);
		GetPageInstance().names[ 191 ] = StringResolver.Decode(-75537504);
		GetPageInstance().names[ 192 ] = StringResolver.Decode(-75743237);
		GetPageInstance().names[ 193 ] = StringResolver.Decode(-75759126);
		GetPageInstance().names[ 194 ] = StringResolver.Decode(-75759337);
		GetPageInstance().names[ 195 ] = StringResolver.Decode(-75744044);
		GetPageInstance().names[ 196 ] = StringResolver.Decode(-75743625);
		GetPageInstance().names[ 197 ] = StringResolver.Decode(-75743464);
		GetPageInstance().names[ 198 ] = StringResolver.Decode(-75759578);
		GetPageInstance().names[ 199 ] = StringResolver.Decode(-75743868);
		GetPageInstance().names[ 200 ] = StringResolver.Decode(-75745761);
		GetPageInstance().names[ 201 ] = StringResolver.Decode(-75744794);
		GetPageInstance().names[ 202 ] = StringResolver.Decode(-75744941);
		GetPageInstance().names[ 203 ] = StringResolver.Decode(-75745607);
		GetPageInstance().names[ 204 ] = StringResolver.Decode(-75747821);
		GetPageInstance().names[ 205 ] = StringResolver.Decode(-75746977);
		GetPageInstance().names[ 206 ] = StringResolver.Decode(-75747050);
		GetPageInstance().names[ 207 ] = StringResolver.Decode(-75747601);
		GetPageInstance().names[ 208 ] = StringResolver.Decode(-75745855);
		// Slot 209 takes the key that the default table uses for 210, and 210 is skipped below and
		// keeps the filler.
		GetPageInstance().names[ 209 ] = StringResolver.Decode(-75749035);
		GetPageInstance().names[ 211 ] = StringResolver.Decode(-75749100);
		GetPageInstance().names[ 212 ] = StringResolver.Decode(-75749724);
		GetPageInstance().names[ 213 ] = StringResolver.Decode(-75750092);
		GetPageInstance().names[ 214 ] = StringResolver.Decode(-75749493);
		GetPageInstance().names[ 215 ] = StringResolver.Decode(-75544752);
		GetPageInstance().names[ 216 ] = StringResolver.Decode(-75750058);
		GetPageInstance().names[ 217 ] = StringResolver.Decode(-75704143);
		GetPageInstance().names[ 218 ] = StringResolver.Decode(-75703353);
		GetPageInstance().names[ 219 ] = StringResolver.Decode(-75703394);
		GetPageInstance().names[ 220 ] = StringResolver.Decode(-75703538);
		GetPageInstance().names[ 221 ] = StringResolver.Decode(-75705279);
		GetPageInstance().names[ 222 ] = StringResolver.Decode(-75702977);
		GetPageInstance().names[ 223 ] = StringResolver.Decode(-75711270);
		GetPageInstance().names[ 224 ] = StringResolver.Decode(-75694496);
		GetPageInstance().names[ 225 ] = StringResolver.Decode(-75705581);
		GetPageInstance().names[ 226 ] = StringResolver.Decode(-75705930);
		GetPageInstance().names[ 227 ] = StringResolver.Decode(-75696844);
		GetPageInstance().names[ 228 ] = StringResolver.Decode(-75706762);
		GetPageInstance().names[ 229 ] = StringResolver.Decode(-75695647);
		GetPageInstance().names[ 230 ] = StringResolver.Decode(-75706415);
		GetPageInstance().names[ 231 ] = StringResolver.Decode(-75700504);
		GetPageInstance().names[ 232 ] = StringResolver.Decode(-75723043);
		GetPageInstance().names[ 233 ] = StringResolver.Decode(-75721956);
		GetPageInstance().names[ 234 ] = StringResolver.Decode(-75722722);
		GetPageInstance().names[ 235 ] = StringResolver.Decode(-75722391);
		GetPageInstance().names[ 236 ] = StringResolver.Decode(-75716748);
		GetPageInstance().names[ 237 ] = StringResolver.Decode(-75715393);
		GetPageInstance().names[ 238 ] = StringResolver.Decode(-75715568);
		GetPageInstance().names[ 239 ] = StringResolver.Decode(-75717102);
		GetPageInstance().names[ 240 ] = StringResolver.Decode(-75724408);
		GetPageInstance().names[ 241 ] = StringResolver.Decode(-75530937);
		GetPageInstance().names[ 242 ] = StringResolver.Decode(-75531966);
		GetPageInstance().names[ 243 ] = StringResolver.Decode(-75531386);
		GetPageInstance().names[ 244 ] = StringResolver.Decode(-75532135);
		GetPageInstance().names[ 245 ] = StringResolver.Decode(-75533355);
		GetPageInstance().names[ 246 ] = StringResolver.Decode(-75531823);
		GetPageInstance().names[ 247 ] = StringResolver.Decode(-75721659);
		GetPageInstance().names[ 248 ] = StringResolver.Decode(-75533746);
		GetPageInstance().names[ 249 ] = StringResolver.Decode(-75551479);
		GetPageInstance().names[ 250 ] = StringResolver.Decode(-75551610);
		GetPageInstance().names[ 251 ] = StringResolver.Decode(-75551647);
		GetPageInstance().names[ 252 ] = StringResolver.Decode(-75551253);
		GetPageInstance().names[ 253 ] = StringResolver.Decode(-75506603);
		GetPageInstance().names[ 254 ] = StringResolver.Decode(-75548460);
		GetPageInstance().names[ 255 ] = StringResolver.Decode(-75506420);
		// Repeats the key already written to slot 160. Since 32 is the lower index, BuildCodes
		// maps that string to 32 and no name maps back to 160.
		GetPageInstance().names[ 32 ] = StringResolver.Decode(-75561101);
		GetPageInstance().names[ 33 ] = StringResolver.Decode(-75725071);
		GetPageInstance().names[ 34 ] = StringResolver.Decode(-75537633);
		GetPageInstance().names[ 35 ] = StringResolver.Decode(-75531552);
		GetPageInstance().names[ 36 ] = StringResolver.Decode(-75721307);
		GetPageInstance().names[ 37 ] = StringResolver.Decode(-75534955);
		GetPageInstance().names[ 38 ] = StringResolver.Decode(-75695452);
		GetPageInstance().names[ 39 ] = StringResolver.Decode(-75538416);
		GetPageInstance().names[ 40 ] = StringResolver.Decode(-75533912);
		GetPageInstance().names[ 41 ] = StringResolver.Decode(-75534608);
		GetPageInstance().names[ 42 ] = StringResolver.Decode(-75696652);
		GetPageInstance().names[ 43 ] = StringResolver.Decode(-75535966);
		GetPageInstance().names[ 44 ] = StringResolver.Decode(-75702076);
		// Repeats the key written to slot 173 at the top, so GetCode for that string returns 45,
		// not 173.
		GetPageInstance().names[ 45 ] = StringResolver.Decode(-75715380);
		GetPageInstance().names[ 46 ] = StringResolver.Decode(-75535007);
		GetPageInstance().names[ 47 ] = StringResolver.Decode(-75561303);
		GetPageInstance().names[ 48 ] = StringResolver.Decode(-75509062);
		GetPageInstance().names[ 49 ] = StringResolver.Decode(-75532535);
		GetPageInstance().names[ 50 ] = StringResolver.Decode(-75551066);
		GetPageInstance().names[ 51 ] = StringResolver.Decode(-75548666);
		GetPageInstance().names[ 52 ] = StringResolver.Decode(-75726060);
		GetPageInstance().names[ 53 ] = StringResolver.Decode(-75725525);
		GetPageInstance().names[ 54 ] = StringResolver.Decode(-75560873);
		GetPageInstance().names[ 55 ] = StringResolver.Decode(-75558418);
		GetPageInstance().names[ 56 ] = StringResolver.Decode(-75723198);
		GetPageInstance().names[ 57 ] = StringResolver.Decode(-75546392);
		GetPageInstance().names[ 58 ] = StringResolver.Decode(-75701432);
		GetPageInstance().names[ 59 ] = StringResolver.Decode(-75558725);
		GetPageInstance().names[ 60 ] = StringResolver.Decode(-75541977);
		GetPageInstance().names[ 61 ] = StringResolver.Decode(-75723847);
		GetPageInstance().names[ 62 ] = StringResolver.Decode(-75712316);
		GetPageInstance().names[ 63 ] = StringResolver.Decode(-75537435);
		GetPageInstance().names[ 64 ] = StringResolver.Decode(-75696833);
		GetPageInstance().names[ 65 ] = StringResolver.Decode(-75685348);
		GetPageInstance().names[ 66 ] = StringResolver.Decode(-75685317);
		GetPageInstance().names[ 67 ] = StringResolver.Decode(-75684922);
		GetPageInstance().names[ 68 ] = StringResolver.Decode(-75684883);
		GetPageInstance().names[ 69 ] = StringResolver.Decode(-75684984);
		GetPageInstance().names[ 70 ] = StringResolver.Decode(-75684969);
		GetPageInstance().names[ 71 ] = StringResolver.Decode(-75684942);
		GetPageInstance().names[ 72 ] = StringResolver.Decode(-75685031);
		GetPageInstance().names[ 73 ] = StringResolver.Decode(-75685020);
		GetPageInstance().names[ 74 ] = StringResolver.Decode(-75661744);
		GetPageInstance().names[ 75 ] = StringResolver.Decode(-75685090);
		GetPageInstance().names[ 76 ] = StringResolver.Decode(-75685083);
		GetPageInstance().names[ 77 ] = StringResolver.Decode(-75685696);
		GetPageInstance().names[ 78 ] = StringResolver.Decode(-75685673);
		GetPageInstance().names[ 79 ] = StringResolver.Decode(-75685646);
		GetPageInstance().names[ 80 ] = StringResolver.Decode(-75685735);
		GetPageInstance().names[ 81 ] = StringResolver.Decode(-75685724);
		GetPageInstance().names[ 82 ] = StringResolver.Decode(-75685821);
		GetPageInstance().names[ 83 ] = StringResolver.Decode(-75685778);
		GetPageInstance().names[ 84 ] = StringResolver.Decode(-75685771);
		GetPageInstance().names[ 85 ] = StringResolver.Decode(-75685872);
		GetPageInstance().names[ 86 ] = StringResolver.Decode(-75685825);
		GetPageInstance().names[ 87 ] = StringResolver.Decode(-75685414);
		GetPageInstance().names[ 88 ] = StringResolver.Decode(-75685407);
		GetPageInstance().names[ 89 ] = StringResolver.Decode(-75685492);
		GetPageInstance().names[ 90 ] = StringResolver.Decode(-75685461);
		GetPageInstance().names[ 91 ] = StringResolver.Decode(-75699611);
		GetPageInstance().names[ 92 ] = StringResolver.Decode(-75697248);
		GetPageInstance().names[ 93 ] = StringResolver.Decode(-75699246);
		GetPageInstance().names[ 94 ] = StringResolver.Decode(-75696970);
		GetPageInstance().names[ 95 ] = StringResolver.Decode(-75551828);
		GetPageInstance().names[ 96 ] = StringResolver.Decode(-75711665);
		GetPageInstance().names[ 97 ] = StringResolver.Decode(-75685372);
		GetPageInstance().names[ 98 ] = StringResolver.Decode(-75685341);
		GetPageInstance().names[ 99 ] = StringResolver.Decode(-75684914);
		// Last step for the same reason as in the default table: any write after BuildCodes would
		// never show up in GetCode.
		GetPageInstance().BuildCodes();
	}
	/// <summary>
	/// Builds the script table. Slots 0–31, 127, 173, 176, 178, 179, 182–186, 189, 195, 197, 198,
	/// 215 and 240 keep the filler. If the filler equals no written string, GetCode on it returns
	/// 0, the lowest of those.
	/// </summary>
	private static void InitScriptInstance()
	{
		SetScriptInstance( new StringPool() );
		GetScriptInstance().ResetNames();
		// The key matches the script branch of FindByName and is also used by InitStyleInstance.
		// As a result, both the script and style instances report the same name.
		GetScriptInstance().SetName(StringResolver.Decode(-75517411));
		// Slot 202 takes the key that slot 32 takes below, so BuildCodes maps that string to 32,
		// the lower index.
		GetScriptInstance().names[ 202 ] = StringResolver.Decode(-75561101);
		// Slot 224 takes the key the default table puts at 130. The same string is code 130 in one
		// table and 224 in this one.
		GetScriptInstance().names[ 224 ] = StringResolver.Decode(-75706810);
		GetScriptInstance().names[ 100 ] = StringResolver.Decode(-75684907);
		GetScriptInstance().names[ 101 ] = StringResolver.Decode(-75684880);
		GetScriptInstance().names[ 102 ] = StringResolver.Decode(-75684961);
		GetScriptInstance().names[ 103 ] = StringResolver.Decode(-75684934);
		GetScriptInstance().names[ 104 ] = StringResolver.Decode(-75685055);
		GetScriptInstance().names[ 105 ] = StringResolver.Decode(-75685012);
		GetScriptInstance().names[ 106 ] = StringResolver.Decode(-75661736);
		GetScriptInstance().names[ 107 ] = StringResolver.Decode(-75685114);
		GetScriptInstance().names[ 108 ] = StringResolver.Decode(-75685075);
		GetScriptInstance().names[ 109 ] = StringResolver.Decode(-75685688);
		GetScriptInstance().names[ 110 ] = StringResolver.Decode(-75682949);
		GetScriptInstance().names[ 111 ] = StringResolver.Decode(-75685638);
		GetScriptInstance().names[ 112 ] = StringResolver.Decode(-75685759);
		GetScriptInstance().names[ 113 ] = StringResolver.Decode(-75685716);
		GetScriptInstance().names[ 114 ] = StringResolver.Decode(-75685813);
		GetScriptInstance().names[ 115 ] = StringResolver.Decode(-75685802);
		GetScriptInstance().names[ 116 ] = StringResolver.Decode(-75685763);
		GetScriptInstance().names[ 117 ] = StringResolver.Decode(-75685864);
		GetScriptInstance().names[ 118 ] = StringResolver.Decode(-75685849);
		GetScriptInstance().names[ 119 ] = StringResolver.Decode(-75685438);
		GetScriptInstance().names[ 120 ] = StringResolver.Decode(-75685399);
		GetScriptInstance().names[ 121 ] = StringResolver.Decode(-75685388);
		GetScriptInstance().names[ 122 ] = StringResolver.Decode(-75685485);
		GetScriptInstance().names[ 123 ] = StringResolver.Decode(-75698876);
		GetScriptInstance().names[ 124 ] = StringResolver.Decode(-75697351);
		GetScriptInstance().names[ 125 ] = StringResolver.Decode(-75699503);
		GetScriptInstance().names[ 126 ] = StringResolver.Decode(-75697053);
		// From 128 upward this table reuses keys from the default table's upper slots at other
		// positions. For example, the key at slot 128 here is the one the default table puts at
		// 196, so one string gives 128 with this table and 196 with the default table.
		GetScriptInstance().names[ 128 ] = StringResolver.Decode(-75743625);
		GetScriptInstance().names[ 129 ] = StringResolver.Decode(-75743464);
		GetScriptInstance().names[ 130 ] = StringResolver.Decode(-75743868);
		GetScriptInstance().names[ 131 ] = StringResolver.Decode(-75744794);
		GetScriptInstance().names[ 132 ] = StringResolver.Decode(-75749526);
		GetScriptInstance().names[ 133 ] = StringResolver.Decode(-75749493);
		GetScriptInstance().names[ 134 ] = StringResolver.Decode(-75703538);
		GetScriptInstance().names[ 135 ] = StringResolver.Decode(-75705581);
		// Slot 137 is written before 136. Each index is written once, so the swapped order leaves
		// the table unchanged.
		GetScriptInstance().names[ 137 ] = StringResolver.Decode(-75705930);
		GetScriptInstance().names[ 136 ] = StringResolver.Decode(-75694496);
		GetScriptInstance().names[ 138 ] = StringResolver.Decode(-75706762);
		GetScriptInstance().names[ 139 ] = StringResolver.Decode(-75696844);
		GetScriptInstance().names[ 140 ] = StringResolver.Decode(-75695647);
		GetScriptInstance().names[ 141 ] = StringResolver.Decode(-75700504);
		GetScriptInstance().names[ 142 ] = StringResolver.Decode(-75721956);
		GetScriptInstance().names[ 143 ] = StringResolver.Decode(-75723043);
		GetScriptInstance().names[ 144 ] = StringResolver.Decode(-75722722);
		GetScriptInstance().names[ 145 ] = StringResolver.Decode(-75722391);
		GetScriptInstance().names[ 146 ] = StringResolver.Decode(-75715393);
		GetScriptInstance().names[ 147 ] = StringResolver.Decode(-75716748);
		GetScriptInstance().names[ 148 ] = StringResolver.Decode(-75715568);
		GetScriptInstance().names[ 149 ] = StringResolver.Decode(-75717102);
		GetScriptInstance().names[ 150 ] = StringResolver.Decode(-75530937);
		GetScriptInstance().names[ 151 ] = StringResolver.Decode(-75531386);
		GetScriptInstance().names[ 152 ] = StringResolver.Decode(-75531966);
		GetScriptInstance().names[ 153 ] = StringResolver.Decode(-75532135);
		GetScriptInstance().names[ 154 ] = StringResolver.Decode(-75531823);
		GetScriptInstance().names[ 155 ] = StringResolver.Decode(-75533355);
		GetScriptInstance().names[ 156 ] = StringResolver.Decode(-75551610);
		GetScriptInstance().names[ 157 ] = StringResolver.Decode(-75551479);
		GetScriptInstance().names[ 158 ] = StringResolver.Decode(-75551647);
		GetScriptInstance().names[ 159 ] = StringResolver.Decode(-75551253);
		GetScriptInstance().names[ 160 ] = StringResolver.Decode(-75719382);
		GetScriptInstance().names[ 161 ] = StringResolver.Decode(-75721144);
		GetScriptInstance().names[ 162 ] = StringResolver.Decode(-75700623);
		GetScriptInstance().names[ 163 ] = StringResolver.Decode(-75562478);
		GetScriptInstance().names[ 164 ] = StringResolver.Decode(-75557930);
		GetScriptInstance().names[ 165 ] = StringResolver.Decode(-75700129);
		GetScriptInstance().names[ 166 ] = StringResolver.Decode(-75533943);
		GetScriptInstance().names[ 167 ] = StringResolver.Decode(-75711270);
		GetScriptInstance().names[ 168 ] = StringResolver.Decode(-75554933);
		GetScriptInstance().names[ 169 ] = StringResolver.Decode(-75718834);
		GetScriptInstance().names[ 170 ] = StringResolver.Decode(-75550193);
		GetScriptInstance().names[ 171 ] = StringResolver.Decode(-75706686);
		GetScriptInstance().names[ 172 ] = StringResolver.Decode(-75720925);
		// Slots 173 and 176 are skipped here, as are 178, 179, 182–186, 189, 195, 197 and 198
		// further on; all of them keep the filler.
		GetScriptInstance().names[ 174 ] = StringResolver.Decode(-75759578);
		GetScriptInstance().names[ 175 ] = StringResolver.Decode(-75750058);
		GetScriptInstance().names[ 177 ] = StringResolver.Decode(-75536035);
		GetScriptInstance().names[ 180 ] = StringResolver.Decode(-75506757);
		GetScriptInstance().names[ 181 ] = StringResolver.Decode(-75545066);
		GetScriptInstance().names[ 187 ] = StringResolver.Decode(-75533591);
		GetScriptInstance().names[ 188 ] = StringResolver.Decode(-75533569);
		GetScriptInstance().names[ 190 ] = StringResolver.Decode(-75706415);
		GetScriptInstance().names[ 191 ] = StringResolver.Decode(-75533746);
		GetScriptInstance().names[ 192 ] = StringResolver.Decode(-75537504);
		GetScriptInstance().names[ 193 ] = StringResolver.Decode(-75725145);
		GetScriptInstance().names[ 194 ] = StringResolver.Decode(-75542472);
		GetScriptInstance().names[ 196 ] = StringResolver.Decode(-75725895);
		GetScriptInstance().names[ 199 ] = StringResolver.Decode(-75712466);
		GetScriptInstance().names[ 200 ] = StringResolver.Decode(-75712462);
		GetScriptInstance().names[ 201 ] = StringResolver.Decode(-75723391);
		GetScriptInstance().names[ 203 ] = StringResolver.Decode(-75743237);
		GetScriptInstance().names[ 204 ] = StringResolver.Decode(-75744044);
		GetScriptInstance().names[ 205 ] = StringResolver.Decode(-75750092);
		GetScriptInstance().names[ 206 ] = StringResolver.Decode(-75749107);
		GetScriptInstance().names[ 207 ] = StringResolver.Decode(-75531879);
		GetScriptInstance().names[ 208 ] = StringResolver.Decode(-75724033);
		GetScriptInstance().names[ 209 ] = StringResolver.Decode(-75723396);
		GetScriptInstance().names[ 210 ] = StringResolver.Decode(-75537603);
		GetScriptInstance().names[ 211 ] = StringResolver.Decode(-75538280);
		GetScriptInstance().names[ 212 ] = StringResolver.Decode(-75538260);
		GetScriptInstance().names[ 213 ] = StringResolver.Decode(-75538328);
		GetScriptInstance().names[ 214 ] = StringResolver.Decode(-75721659);
		GetScriptInstance().names[ 216 ] = StringResolver.Decode(-75506420);
		GetScriptInstance().names[ 217 ] = StringResolver.Decode(-75705322);
		GetScriptInstance().names[ 218 ] = StringResolver.Decode(-75726567);
		// Slot 219 takes a key here that the style table does not use at 219, which is one of the
		// places the two tables differ.
		GetScriptInstance().names[ 219 ] = StringResolver.Decode(-75719619);
		GetScriptInstance().names[ 220 ] = StringResolver.Decode(-75712057);
		GetScriptInstance().names[ 221 ] = StringResolver.Decode(-75712021);
		GetScriptInstance().names[ 222 ] = StringResolver.Decode(-75725689);
		GetScriptInstance().names[ 223 ] = StringResolver.Decode(-75725920);
		GetScriptInstance().names[ 225 ] = StringResolver.Decode(-75544374);
		GetScriptInstance().names[ 226 ] = StringResolver.Decode(-75538417);
		GetScriptInstance().names[ 227 ] = StringResolver.Decode(-75537618);
		GetScriptInstance().names[ 228 ] = StringResolver.Decode(-75535694);
		GetScriptInstance().names[ 229 ] = StringResolver.Decode(-75759337);
		GetScriptInstance().names[ 230 ] = StringResolver.Decode(-75744941);
		GetScriptInstance().names[ 231 ] = StringResolver.Decode(-75759126);
		GetScriptInstance().names[ 232 ] = StringResolver.Decode(-75745607);
		GetScriptInstance().names[ 233 ] = StringResolver.Decode(-75745761);
		GetScriptInstance().names[ 234 ] = StringResolver.Decode(-75746977);
		GetScriptInstance().names[ 235 ] = StringResolver.Decode(-75747050);
		GetScriptInstance().names[ 236 ] = StringResolver.Decode(-75747601);
		GetScriptInstance().names[ 237 ] = StringResolver.Decode(-75747821);
		GetScriptInstance().names[ 238 ] = StringResolver.Decode(-75749100);
		GetScriptInstance().names[ 239 ] = StringResolver.Decode(-75749724);
		GetScriptInstance().names[ 241 ] = StringResolver.Decode(-75749035);
		GetScriptInstance().names[ 242 ] = StringResolver.Decode(-75703353);
		GetScriptInstance().names[ 243 ] = StringResolver.Decode(-75703394);
		GetScriptInstance().names[ 244 ] = StringResolver.Decode(-75704143);
		GetScriptInstance().names[ 245 ] = StringResolver.Decode(-75722093);
		GetScriptInstance().names[ 246 ] = StringResolver.Decode(-75701599);
		GetScriptInstance().names[ 247 ] = StringResolver.Decode(-75717140);
		GetScriptInstance().names[ 248 ] = StringResolver.Decode(-75542880);
		GetScriptInstance().names[ 249 ] = StringResolver.Decode(-75699380);
		GetScriptInstance().names[ 250 ] = StringResolver.Decode(-75721419);
		GetScriptInstance().names[ 251 ] = StringResolver.Decode(-75555853);
		GetScriptInstance().names[ 252 ] = StringResolver.Decode(-75700650);
		GetScriptInstance().names[ 253 ] = StringResolver.Decode(-75714786);
		GetScriptInstance().names[ 254 ] = StringResolver.Decode(-75531871);
		GetScriptInstance().names[ 255 ] = StringResolver.Decode(-75699957);
		// Repeats the key of slot 202, so no string maps back to 202 in this table.
		GetScriptInstance().names[ 32 ] = StringResolver.Decode(-75561101);
		GetScriptInstance().names[ 33 ] = StringResolver.Decode(-75725071);
		GetScriptInstance().names[ 34 ] = StringResolver.Decode(-75537633);
		GetScriptInstance().names[ 35 ] = StringResolver.Decode(-75531552);
		GetScriptInstance().names[ 36 ] = StringResolver.Decode(-75721307);
		GetScriptInstance().names[ 37 ] = StringResolver.Decode(-75534955);
		GetScriptInstance().names[ 38 ] = StringResolver.Decode(-75695452);
		GetScriptInstance().names[ 39 ] = StringResolver.Decode(-75538416);
		GetScriptInstance().names[ 40 ] = StringResolver.Decode(-75533912);
		GetScriptInstance().names[ 41 ] = StringResolver.Decode(-75534608);
		GetScriptInstance().names[ 42 ] = StringResolver.Decode(-75696652);
		GetScriptInstance().names[ 43 ] = StringResolver.Decode(-75535966);
		GetScriptInstance().names[ 44 ] = StringResolver.Decode(-75702076);
		GetScriptInstance().names[ 45 ] = StringResolver.Decode(-75715380);
		GetScriptInstance().names[ 46 ] = StringResolver.Decode(-75535007);
		GetScriptInstance().names[ 47 ] = StringResolver.Decode(-75561303);
		GetScriptInstance().names[ 48 ] = StringResolver.Decode(-75509062);
		GetScriptInstance().names[ 49 ] = StringResolver.Decode(-75532535);
		GetScriptInstance().names[ 50 ] = StringResolver.Decode(-75551066);
		GetScriptInstance().names[ 51 ] = StringResolver.Decode(-75548666);
		GetScriptInstance().names[ 52 ] = StringResolver.Decode(-75726060);
		GetScriptInstance().names[ 53 ] = StringResolver.Decode(-75725525);
		GetScriptInstance().names[ 54 ] = StringResolver.Decode(-75560873);
		GetScriptInstance().names[ 55 ] = StringResolver.Decode(-75558418);
		GetScriptInstance().names[ 56 ] = StringResolver.Decode(-75723198);
		GetScriptInstance().names[ 57 ] = StringResolver.Decode(-75546392);
		GetScriptInstance().names[ 58 ] = StringResolver.Decode(-75701432);
		GetScriptInstance().names[ 59 ] = StringResolver.Decode(-75558725);
		GetScriptInstance().names[ 60 ] = StringResolver.Decode(-75541977);
		GetScriptInstance().names[ 61 ] = StringResolver.Decode(-75723847);
		GetScriptInstance().names[ 62 ] = StringResolver.Decode(-75712316);
		GetScriptInstance().names[ 63 ] = StringResolver.Decode(-75537435);
		GetScriptInstance().names[ 64 ] = StringResolver.Decode(-75696833);
		GetScriptInstance().names[ 65 ] = StringResolver.Decode(-75685348);
		GetScriptInstance().names[ 66 ] = StringResolver.Decode(-75685317);
		GetScriptInstance().names[ 67 ] = StringResolver.Decode(-75684922);
		GetScriptInstance().names[ 68 ] = StringResolver.Decode(-75684883);
		GetScriptInstance().names[ 69 ] = StringResolver.Decode(-75684984);
		GetScriptInstance().names[ 70 ] = StringResolver.Decode(-75684969);
		GetScriptInstance().names[ 71 ] = StringResolver.Decode(-75684942);
		GetScriptInstance().names[ 72 ] = StringResolver.Decode(-75685031);
		GetScriptInstance().names[ 73 ] = StringResolver.Decode(-75685020);
		GetScriptInstance().names[ 74 ] = StringResolver.Decode(-75661744);
		GetScriptInstance().names[ 75 ] = StringResolver.Decode(-75685090);
		GetScriptInstance().names[ 76 ] = StringResolver.Decode(-75685083);
		GetScriptInstance().names[ 77 ] = StringResolver.Decode(-75685696);
		GetScriptInstance().names[ 78 ] = StringResolver.Decode(-75685673);
		GetScriptInstance().names[ 79 ] = StringResolver.Decode(-75685646);
		GetScriptInstance().names[ 80 ] = StringResolver.Decode(-75685735);
		GetScriptInstance().names[ 81 ] = StringResolver.Decode(-75685724);
		GetScriptInstance().names[ 82 ] = StringResolver.Decode(-75685821);
		GetScriptInstance().names[ 83 ] = StringResolver.Decode(-75685778);
		GetScriptInstance().names[ 84 ] = StringResolver.Decode(-75685771);
		GetScriptInstance().names[ 85 ] = StringResolver.Decode(-75685872);
		GetScriptInstance().names[ 86 ] = StringResolver.Decode(-75685825);
		GetScriptInstance().names[ 87 ] = StringResolver.Decode(-75685414);
		GetScriptInstance().names[ 88 ] = StringResolver.Decode(-75685407);
		GetScriptInstance().names[ 89 ] = StringResolver.Decode(-75685492);
		GetScriptInstance().names[ 90 ] = StringResolver.Decode(-75685461);
		GetScriptInstance().names[ 91 ] = StringResolver.Decode(-75699611);
		GetScriptInstance().names[ 92 ] = StringResolver.Decode(-75697248);
		GetScriptInstance().names[ 93 ] = StringResolver.Decode(-75699246);
		GetScriptInstance().names[ 94 ] = StringResolver.Decode(-75696970);
		GetScriptInstance().names[ 95 ] = StringResolver.Decode(-75551828);
		GetScriptInstance().names[ 96 ] = StringResolver.Decode(-75711665);
		GetScriptInstance().names[ 97 ] = StringResolver.Decode(-75685372);
		GetScriptInstance().names[ 98 ] = StringResolver.Decode(-75685341);
		GetScriptInstance().names[ 99 ] = StringResolver.Decode(-75684914);
		// Last step, so every slot write above is included in the reverse map.
		GetScriptInstance().BuildCodes();
	}
	/// <summary>
	/// Builds the style table. Up to the block near the end, it writes the same keys at the same
	/// slots as the script table, except that it leaves 202 and 219 unwritten there. The closing
	/// block then fills the script table's unwritten upper slots. That leaves only 0–31, 127 and
	/// 202 at the filler, so GetCode on the filler returns 0 if it equals no written string.
	/// </summary>
	private static void InitStyleInstance()
	{
		SetStyleInstance( new StringPool() );
		GetStyleInstance().ResetNames();
		// The key is the one InitScriptInstance passes to SetName. FindByName returns the script
		// instance for it, so this instance cannot be found by its own name.
		GetStyleInstance().SetName(StringResolver.Decode(-75517411));
		// Unlike the script table, no write to slot 202 comes before this, so 202 stays at the
		// filler and slot 32 alone carries that key.
		GetStyleInstance().names[ 224 ] = StringResolver.Decode(-75706810);
		GetStyleInstance().names[ 100 ] = StringResolver.Decode(-75684907);
		GetStyleInstance().names[ 101 ] = StringResolver.Decode(-75684880);
		GetStyleInstance().names[ 102 ] = StringResolver.Decode(-75684961);
		GetStyleInstance().names[ 103 ] = StringResolver.Decode(-75684934);
		GetStyleInstance().names[ 104 ] = StringResolver.Decode(-75685055);
		GetStyleInstance().names[ 105 ] = StringResolver.Decode(-75685012);
		GetStyleInstance().names[ 106 ] = StringResolver.Decode(-75661736);
		GetStyleInstance().names[ 107 ] = StringResolver.Decode(-75685114);
		GetStyleInstance().names[ 108 ] = StringResolver.Decode(-75685075);
		GetStyleInstance().names[ 109 ] = StringResolver.Decode(-75685688);
		GetStyleInstance().names[ 110 ] = StringResolver.Decode(-75682949);
		GetStyleInstance().names[ 111 ] = StringResolver.Decode(-75685638);
		GetStyleInstance().names[ 112 ] = StringResolver.Decode(-75685759);
		GetStyleInstance().names[ 113 ] = StringResolver.Decode(-75685716);
		GetStyleInstance().names[ 114 ] = StringResolver.Decode(-75685813);
		GetStyleInstance().names[ 115 ] = StringResolver.Decode(-75685802);
		GetStyleInstance().names[ 116 ] = StringResolver.Decode(-75685763);
		GetStyleInstance().names[ 117 ] = StringResolver.Decode(-75685864);
		GetStyleInstance().names[ 118 ] = StringResolver.Decode(-75685849);
		GetStyleInstance().names[ 119 ] = StringResolver.Decode(-75685438);
		GetStyleInstance().names[ 120 ] = StringResolver.Decode(-75685399);
		GetStyleInstance().names[ 121 ] = StringResolver.Decode(-75685388);
		GetStyleInstance().names[ 122 ] = StringResolver.Decode(-75685485);
		GetStyleInstance().names[ 123 ] = StringResolver.Decode(-75698876);
		GetStyleInstance().names[ 124 ] = StringResolver.Decode(-75697351);
		GetStyleInstance().names[ 125 ] = StringResolver.Decode(-75699503);
		GetStyleInstance().names[ 126 ] = StringResolver.Decode(-75697053);
		// This block repeats the script table's keys for 128 to 172 slot for slot, so codes in
		// that range agree between the two tables.
		GetStyleInstance().names[ 128 ] = StringResolver.Decode(-75743625);
		GetStyleInstance().names[ 129 ] = StringResolver.Decode(-75743464);
		GetStyleInstance().names[ 130 ] = StringResolver.Decode(-75743868);
		GetStyleInstance().names[ 131 ] = StringResolver.Decode(-75744794);
		GetStyleInstance().names[ 132 ] = StringResolver.Decode(-75749526);
		GetStyleInstance().names[ 133 ] = StringResolver.Decode(-75749493);
		GetStyleInstance().names[ 134 ] = StringResolver.Decode(-75703538);
		GetStyleInstance().names[ 135 ] = StringResolver.Decode(-75705581);
		GetStyleInstance().names[ 137 ] = StringResolver.Decode(-75705930);
		GetStyleInstance().names[ 136 ] = StringResolver.Decode(-75694496);
		GetStyleInstance().names[ 138 ] = StringResolver.Decode(-75706762);
		GetStyleInstance().names[ 139 ] = StringResolver.Decode(-75696844);
		GetStyleInstance().names[ 140 ] = StringResolver.Decode(-75695647);
		GetStyleInstance().names[ 141 ] = StringResolver.Decode(-75700504);
		GetStyleInstance().names[ 142 ] = StringResolver.Decode(-75721956);
		GetStyleInstance().names[ 143 ] = StringResolver.Decode(-75723043);
		GetStyleInstance().names[ 144 ] = StringResolver.Decode(-75722722);
		GetStyleInstance().names[ 145 ] = StringResolver.Decode(-75722391);
		GetStyleInstance().names[ 146 ] = StringResolver.Decode(-75715393);
		GetStyleInstance().names[ 147 ] = StringResolver.Decode(-75716748);
		GetStyleInstance().names[ 148 ] = StringResolver.Decode(-75715568);
		GetStyleInstance().names[ 149 ] = StringResolver.Decode(-75717102);
		GetStyleInstance().names[ 150 ] = StringResolver.Decode(-75530937);
		GetStyleInstance().names[ 151 ] = StringResolver.Decode(-75531386);
		GetStyleInstance().names[ 152 ] = StringResolver.Decode(-75531966);
		GetStyleInstance().names[ 153 ] = StringResolver.Decode(-75532135);
		GetStyleInstance().names[ 154 ] = StringResolver.Decode(-75531823);
		GetStyleInstance().names[ 155 ] = StringResolver.Decode(-75533355);
		GetStyleInstance().names[ 156 ] = StringResolver.Decode(-75551610);
		GetStyleInstance().names[ 157 ] = StringResolver.Decode(-75551479);
		GetStyleInstance().names[ 158 ] = StringResolver.Decode(-75551647);
		GetStyleInstance().names[ 159 ] = StringResolver.Decode(-75551253);
		GetStyleInstance().names[ 160 ] = StringResolver.Decode(-75719382);
		GetStyleInstance().names[ 161 ] = StringResolver.Decode(-75721144);
		GetStyleInstance().names[ 162 ] = StringResolver.Decode(-75700623);
		GetStyleInstance().names[ 163 ] = StringResolver.Decode(-75562478);
		GetStyleInstance().names[ 164 ] = StringResolver.Decode(-75557930);
		GetStyleInstance().names[ 165 ] = StringResolver.Decode(-75700129);
		GetStyleInstance().names[ 166 ] = StringResolver.Decode(-75533943);
		GetStyleInstance().names[ 167 ] = StringResolver.Decode(-75711270);
		GetStyleInstance().names[ 168 ] = StringResolver.Decode(-75554933);
		GetStyleInstance().names[ 169 ] = StringResolver.Decode(-75718834);
		GetStyleInstance().names[ 170 ] = StringResolver.Decode(-75550193);
		GetStyleInstance().names[ 171 ] = StringResolver.Decode(-75706686);
		GetStyleInstance().names[ 172 ] = StringResolver.Decode(-75720925);
		GetStyleInstance().names[ 174 ] = StringResolver.Decode(-75759578);
		GetStyleInstance().names[ 175 ] = StringResolver.Decode(-75750058);
		GetStyleInstance().names[ 177 ] = StringResolver.Decode(-75536035);
		GetStyleInstance().names[ 180 ] = StringResolver.Decode(-75506757);
		GetStyleInstance().names[ 181 ] = StringResolver.Decode(-75545066);
		GetStyleInstance().names[ 187 ] = StringResolver.Decode(-75533591);
		GetStyleInstance().names[ 188 ] = StringResolver.Decode(-75533569);
		GetStyleInstance().names[ 190 ] = StringResolver.Decode(-75706415);
		GetStyleInstance().names[ 191 ] = StringResolver.Decode(-75533746);
		GetStyleInstance().names[ 192 ] = StringResolver.Decode(-75537504);
		GetStyleInstance().names[ 193 ] = StringResolver.Decode(-75725145);
		GetStyleInstance().names[ 194 ] = StringResolver.Decode(-75542472);
		GetStyleInstance().names[ 196 ] = StringResolver.Decode(-75725895);
		GetStyleInstance().names[ 199 ] = StringResolver.Decode(-75712466);
		GetStyleInstance().names[ 200 ] = StringResolver.Decode(-75712462);
		GetStyleInstance().names[ 201 ] = StringResolver.Decode(-75723391);
		GetStyleInstance().names[ 203 ] = StringResolver.Decode(-75743237);
		GetStyleInstance().names[ 204 ] = StringResolver.Decode(-75744044);
		GetStyleInstance().names[ 205 ] = StringResolver.Decode(-75750092);
		GetStyleInstance().names[ 206 ] = StringResolver.Decode(-75749107);
		GetStyleInstance().names[ 207 ] = StringResolver.Decode(-75531879);
		GetStyleInstance().names[ 208 ] = StringResolver.Decode(-75724033);
		GetStyleInstance().names[ 209 ] = StringResolver.Decode(-75723396);
		GetStyleInstance().names[ 210 ] = StringResolver.Decode(-75537603);
		GetStyleInstance().names[ 211 ] = StringResolver.Decode(-75538280);
		GetStyleInstance().names[ 212 ] = StringResolver.Decode(-75538260);
		GetStyleInstance().names[ 213 ] = StringResolver.Decode(-75538328);
		GetStyleInstance().names[ 214 ] = StringResolver.Decode(-75721659);
		GetStyleInstance().names[ 216 ] = StringResolver.Decode(-75506420);
		GetStyleInstance().names[ 217 ] = StringResolver.Decode(-75705322);
		GetStyleInstance().names[ 218 ] = StringResolver.Decode(-75726567);
		// Slot 219 is skipped in this run and filled later in the closing block with a key the
		// script table does not use there.
		GetStyleInstance().names[ 220 ] = StringResolver.Decode(-75712057);
		GetStyleInstance().names[ 221 ] = StringResolver.Decode(-75712021);
		GetStyleInstance().names[ 222 ] = StringResolver.Decode(-75725689);
		GetStyleInstance().names[ 223 ] = StringResolver.Decode(-75725920);
		GetStyleInstance().names[ 225 ] = StringResolver.Decode(-75544374);
		GetStyleInstance().names[ 226 ] = StringResolver.Decode(-75538417);
		GetStyleInstance().names[ 227 ] = StringResolver.Decode(-75537618);
		GetStyleInstance().names[ 228 ] = StringResolver.Decode(-75535694);
		GetStyleInstance().names[ 229 ] = StringResolver.Decode(-75759337);
		GetStyleInstance().names[ 230 ] = StringResolver.Decode(-75744941);
		GetStyleInstance().names[ 231 ] = StringResolver.Decode(-75759126);
		GetStyleInstance().names[ 232 ] = StringResolver.Decode(-75745607);
		GetStyleInstance().names[ 233 ] = StringResolver.Decode(-75745761);
		GetStyleInstance().names[ 234 ] = StringResolver.Decode(-75746977);
		GetStyleInstance().names[ 235 ] = StringResolver.Decode(-75747050);
		GetStyleInstance().names[ 236 ] = StringResolver.Decode(-75747601);
		GetStyleInstance().names[ 237 ] = StringResolver.Decode(-75747821);
		GetStyleInstance().names[ 238 ] = StringResolver.Decode(-75749100);
		GetStyleInstance().names[ 239 ] = StringResolver.Decode(-75749724);
		GetStyleInstance().names[ 241 ] = StringResolver.Decode(-75749035);
		GetStyleInstance().names[ 242 ] = StringResolver.Decode(-75703353);
		GetStyleInstance().names[ 243 ] = StringResolver.Decode(-75703394);
		GetStyleInstance().names[ 244 ] = StringResolver.Decode(-75704143);
		GetStyleInstance().names[ 245 ] = StringResolver.Decode(-75722093);
		GetStyleInstance().names[ 246 ] = StringResolver.Decode(-75701599);
		GetStyleInstance().names[ 247 ] = StringResolver.Decode(-75717140);
		GetStyleInstance().names[ 248 ] = StringResolver.Decode(-75542880);
		GetStyleInstance().names[ 249 ] = StringResolver.Decode(-75699380);
		GetStyleInstance().names[ 250 ] = StringResolver.Decode(-75721419);
		GetStyleInstance().names[ 251 ] = StringResolver.Decode(-75555853);
		GetStyleInstance().names[ 252 ] = StringResolver.Decode(-75700650);
		GetStyleInstance().names[ 253 ] = StringResolver.Decode(-75714786);
		GetStyleInstance().names[ 254 ] = StringResolver.Decode(-75531871);
		GetStyleInstance().names[ 255 ] = StringResolver.Decode(-75699957);
		GetStyleInstance().names[ 32 ] = StringResolver.Decode(-75561101);
		GetStyleInstance().names[ 33 ] = StringResolver.Decode(-75725071);
		GetStyleInstance().names[ 34 ] = StringResolver.Decode(-75537633);
		GetStyleInstance().names[ 35 ] = StringResolver.Decode(-75531552);
		GetStyleInstance().names[ 36 ] = StringResolver.Decode(-75721307);
		GetStyleInstance().names[ 37 ] = StringResolver.Decode(-75534955);
		GetStyleInstance().names[ 38 ] = StringResolver.Decode(-75695452);
		GetStyleInstance().names[ 39 ] = StringResolver.Decode(-75538416);
		GetStyleInstance().names[ 40 ] = StringResolver.Decode(-75533912);
		GetStyleInstance().names[ 41 ] = StringResolver.Decode(-75534608);
		GetStyleInstance().names[ 42 ] = StringResolver.Decode(-75696652);
		GetStyleInstance().names[ 43 ] = StringResolver.Decode(-75535966);
		GetStyleInstance().names[ 44 ] = StringResolver.Decode(-75702076);
		GetStyleInstance().names[ 45 ] = StringResolver.Decode(-75715380);
		GetStyleInstance().names[ 46 ] = StringResolver.Decode(-75535007);
		GetStyleInstance().names[ 47 ] = StringResolver.Decode(-75561303);
		GetStyleInstance().names[ 48 ] = StringResolver.Decode(-75509062);
		GetStyleInstance().names[ 49 ] = StringResolver.Decode(-75532535);
		GetStyleInstance().names[ 50 ] = StringResolver.Decode(-75551066);
		GetStyleInstance().names[ 51 ] = StringResolver.Decode(-75548666);
		GetStyleInstance().names[ 52 ] = StringResolver.Decode(-75726060);
		GetStyleInstance().names[ 53 ] = StringResolver.Decode(-75725525);
		GetStyleInstance().names[ 54 ] = StringResolver.Decode(-75560873);
		GetStyleInstance().names[ 55 ] = StringResolver.Decode(-75558418);
		GetStyleInstance().names[ 56 ] = StringResolver.Decode(-75723198);
		GetStyleInstance().names[ 57 ] = StringResolver.Decode(-75546392);
		GetStyleInstance().names[ 58 ] = StringResolver.Decode(-75701432);
		GetStyleInstance().names[ 59 ] = StringResolver.Decode(-75558725);
		GetStyleInstance().names[ 60 ] = StringResolver.Decode(-75541977);
		GetStyleInstance().names[ 61 ] = StringResolver.Decode(-75723847);
		GetStyleInstance().names[ 62 ] = StringResolver.Decode(-75712316);
		GetStyleInstance().names[ 63 ] = StringResolver.Decode(-75537435);
		GetStyleInstance().names[ 64 ] = StringResolver.Decode(-75696833);
		GetStyleInstance().names[ 65 ] = StringResolver.Decode(-75685348);
		GetStyleInstance().names[ 66 ] = StringResolver.Decode(-75685317);
		GetStyleInstance().names[ 67 ] = StringResolver.Decode(-75684922);
		GetStyleInstance().names[ 68 ] = StringResolver.Decode(-75684883);
		GetStyleInstance().names[ 69 ] = StringResolver.Decode(-75684984);
		GetStyleInstance().names[ 70 ] = StringResolver.Decode(-75684969);
		GetStyleInstance().names[ 71 ] = StringResolver.Decode(-75684942);
		GetStyleInstance().names[ 72 ] = StringResolver.Decode(-75685031);
		GetStyleInstance().names[ 73 ] = StringResolver.Decode(-75685020);
		GetStyleInstance().names[ 74 ] = StringResolver.Decode(-75661744);
		GetStyleInstance().names[ 75 ] = StringResolver.Decode(-75685090);
		GetStyleInstance().names[ 76 ] = StringResolver.Decode(-75685083);
		GetStyleInstance().names[ 77 ] = StringResolver.Decode(-75685696);
		GetStyleInstance().names[ 78 ] = StringResolver.Decode(-75685673);
		GetStyleInstance().names[ 79 ] = StringResolver.Decode(-75685646);
		GetStyleInstance().names[ 80 ] = StringResolver.Decode(-75685735);
		GetStyleInstance().names[ 81 ] = StringResolver.Decode(-75685724);
		GetStyleInstance().names[ 82 ] = StringResolver.Decode(-75685821);
		GetStyleInstance().names[ 83 ] = StringResolver.Decode(-75685778);
		GetStyleInstance().names[ 84 ] = StringResolver.Decode(-75685771);
		GetStyleInstance().names[ 85 ] = StringResolver.Decode(-75685872);
		GetStyleInstance().names[ 86 ] = StringResolver.Decode(-75685825);
		GetStyleInstance().names[ 87 ] = StringResolver.Decode(-75685414);
		GetStyleInstance().names[ 88 ] = StringResolver.Decode(-75685407);
		GetStyleInstance().names[ 89 ] = StringResolver.Decode(-75685492);
		GetStyleInstance().names[ 90 ] = StringResolver.Decode(-75685461);
		GetStyleInstance().names[ 91 ] = StringResolver.Decode(-75699611);
		GetStyleInstance().names[ 92 ] = StringResolver.Decode(-75697248);
		GetStyleInstance().names[ 93 ] = StringResolver.Decode(-75699246);
		GetStyleInstance().names[ 94 ] = StringResolver.Decode(-75696970);
		GetStyleInstance().names[ 95 ] = StringResolver.Decode(-75551828);
		GetStyleInstance().names[ 96 ] = StringResolver.Decode(-75711665);
		GetStyleInstance().names[ 97 ] = StringResolver.Decode(-75685372);
		GetStyleInstance().names[ 98 ] = StringResolver.Decode(-75685341);
		GetStyleInstance().names[ 99 ] = StringResolver.Decode(-75684914);
		// This block writes exactly the upper slots the script table leaves at the filler, plus
		// 219. Because it runs before BuildCodes, these strings get codes like any other. Moving
		// the block after BuildCodes would leave them out of GetCode.
		GetStyleInstance().names[ 173 ] = StringResolver.Decode(-75531099);
		GetStyleInstance().names[ 176 ] = StringResolver.Decode(-75717258);
		GetStyleInstance().names[ 178 ] = StringResolver.Decode(-75541966);
		GetStyleInstance().names[ 179 ] = StringResolver.Decode(-75712298);
		GetStyleInstance().names[ 182 ] = StringResolver.Decode(-75534378);
		GetStyleInstance().names[ 183 ] = StringResolver.Decode(-75562222);
		GetStyleInstance().names[ 184 ] = StringResolver.Decode(-75536413);
		GetStyleInstance().names[ 185 ] = StringResolver.Decode(-75535556);
		GetStyleInstance().names[ 186 ] = StringResolver.Decode(-75717353);
		GetStyleInstance().names[ 189 ] = StringResolver.Decode(-75750285);
		GetStyleInstance().names[ 195 ] = StringResolver.Decode(-75538040);
		GetStyleInstance().names[ 197 ] = StringResolver.Decode(-75696023);
		GetStyleInstance().names[ 198 ] = StringResolver.Decode(-75744489);
		GetStyleInstance().names[ 215 ] = StringResolver.Decode(-75542196);
		// Slot 219 takes the key the default table puts at 160 and the page table at 128. The same
		// string therefore maps to 219 here, 160 in the default table and 128 in the page table.
		GetStyleInstance().names[ 219 ] = StringResolver.Decode(-75745911);
		GetStyleInstance().names[ 240 ] = StringResolver.Decode(-75696052);
		// Runs after the closing block so that the extra upper slots are in the map.
		GetStyleInstance().BuildCodes();
	}
	/// <summary>
	/// Builds the image table from another class's array rather than by slot writes, so all of its
	/// contents and its length come from KeyNameTable.GetKeyNames.
	/// </summary>
	private static void InitImageInstance()
	{
		SetImageInstance( new StringPool() );
		// The 256-slot filler array made here is replaced on the next line before anything reads
		// it, so the filler never reaches this table.
		GetImageInstance().ResetNames();
		// Clone gives this pool its own array, so later writes to the array GetKeyNames returned
		// do not change this table, and the reverse is also true. The strings inside are shared,
		// which has no effect because strings cannot change. A null from GetKeyNames would throw
		// NullReferenceException here and fail the static constructor.
		GetImageInstance().names = (string[])(KeyNameTable.GetKeyNames().Clone());
		// BuildCodes loops over names.Length, so it follows whatever length the cloned array has
		// and leaves out any null slot it holds.
		GetImageInstance().BuildCodes();
	}
	/// <summary>
	/// Maps a name to one of four shared instances using ordinal, case-sensitive string equality.
	/// Only the default, script, page and image instances can come back; the style instance never
	/// does. An unknown name returns null instead of throwing, so callers must check the result.
	/// </summary>
	public static StringPool FindByName( string value )
	{
		// A null argument skips every comparison and returns null. The == comparisons would be
		// false for null anyway, so this check only avoids the Decode calls.
		if ( value != null )
		{
			// Every comparison calls Decode again, on each lookup. The branches are tested in
			// order and the first equal one wins, so if two keys ever gave equal strings, the
			// later branch could not be reached.
			if ( value == StringResolver.Decode(-75588812) )
			{
				return GetDefaultInstance();
			}
			// The style instance's name comes from this same key, so this branch answers for the
			// style name too and returns the script instance.
			if ( value == StringResolver.Decode(-75517411) )
			{
				return GetScriptInstance();
			}
			// Same key as InitPageInstance's SetName, so the page instance's own name finds it.
			if ( value == StringResolver.Decode(-75517404) )
			{
				return GetPageInstance();
			}
			// The image instance has no name of its own, so only a caller that already holds the
			// string from this key can reach it here.
			if ( value == StringResolver.Decode(-75588881) )
			{
				return GetImageInstance();
			}
		}
		// Reached for null and for any string matching none of the four branches, including the
		// default and image instances' null names.
		return null;
	}
	/// <summary>
	/// Allocates a fresh 256-slot array on every call and drops the old one; codes is not touched.
	/// Callers run it once, before writing slots and before BuildCodes.
	/// </summary>
	private void ResetNames()
	{
		names = new string[256];
		int i = 0;
		// The bound is fixed at 256 and does not follow names.Length, which is safe to rely on
		// only because the array was just created with that size.
		for ( ; i < 256; i++ )
		{
			// Every slot receives the string from the same key, with one Decode call per slot, 256
			// in all. Because BuildCodes walks upward and keeps the first index, the filler ends up
			// mapped to the lowest slot the Init method did not write: 0 for default, page, script
			// and style.
			names[ i ] = StringResolver.Decode(-75514211);
		}
	}
	/// <summary>
	/// Walks names from index 0 upward and sets codes[name] = index. A key already in the map is
	/// skipped rather than replaced, so when equal strings fill several
	/// slots, the lowest index wins. For example, page slots 45 and 173 share a key, index 45 is
	/// written first and 173 is then skipped, so GetCode returns 45.
	/// </summary>
	private void BuildCodes()
	{
		// Once codes exists, later calls do nothing. The map is therefore a one-time snapshot and
		// would not pick up changes made to names afterwards.
		if ( codes != null )
		{
			return;
		}
		// The capacity equals the number of slots, the most keys the map can receive, so filling
		// it does not force a resize.
		codes = new System.Collections.Generic.Dictionary<string,byte>(names.Length);
		int i = 0;
		for ( ; i < names.Length; i++ )
		{
			// Dictionary keys cannot be null, so a null slot is left out. GetCode can never return
			// such an index, and GetStringsCopy still shows it as null.
			if ( names[ i ] != null && !codes.ContainsKey( names[ i ] ) )
			{
				// (byte)i is exact for 0–255. A longer array from KeyNameTable would wrap in an
				// unchecked context, 256 to 0 and 300 to 44, and would throw OverflowException in
				// a checked one.
				codes[ names[ i ] ] = (byte)i;
			}
		}
	}
	/// <summary>
	/// Returns a new array of the same length on every call. A caller that changes it leaves names
	/// and codes untouched; only the string references are shared.
	/// </summary>
	public string[] GetStringsCopy()
	{
		return (string[])(names.Clone());
	}
	/// <summary>
	/// Reads the map built by BuildCodes using the dictionary's default ordinal, case-sensitive
	/// comparison. A string that is not in the table throws KeyNotFoundException and null throws
	/// ArgumentNullException; neither case returns a default code. For a string held in several
	/// slots, the result is the lowest of those slots.
	/// </summary>
	public byte GetCode( string value )
	{
		return codes[ value ];
	}
}
