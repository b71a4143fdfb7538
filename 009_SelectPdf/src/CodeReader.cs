/*
 * Reads the fixed header of a font's glyph-name table and builds a reader for it, chosen by the
 * table's version number. It also keeps two static tables that map 258 names to the codes 0 to 257
 * and back. Create reads the version, builds one of three subclasses around the font, and then
 * lets that object consume the rest of the header through ReadFrom. The static constructor fills
 * both tables once, before Create or any instance member can run, so every reader sees them
 * complete. GetCode is left to the subclasses, and the shared tables are the data they can draw
 * on.
 */
using System.Collections.Generic;

/// <summary>
/// Abstract base for readers that differ by table version. In this code, instances come from Create
/// rather than from direct construction, and each one is built with the font object passed to
/// Create. All instances share CodeMap and CodeNames, which are static, so no reader owns them.
/// GetHandle is fixed here, so every subclass reports the same handle value.
/// </summary>
internal abstract class CodeReader : NativeHandleBase
{
	/// <summary>
	/// Each subclass decides how a glyph name becomes a 16-bit code, and this base only fixes the
	/// signature. What happens for a name that is absent from the font or from CodeMap is up to the
	/// subclass.
	/// </summary>
	public abstract ushort GetCode(string name);

	/// <summary>
	/// Factory method. a is the font handed to the new reader, and c must be positioned at the
	/// first byte of the table. The first four bytes, read as a fixed-point number converted to
	/// float, select the subclass. The new object then reads the remaining header from the same
	/// stream, so nothing may move c between these steps. Returns null when the version is not
	/// exactly 1, 2 or 3, and in that case only the four version bytes have been consumed.
	/// </summary>
	public static CodeReader Create(FontBase2 a, BinaryPacketReader c)
	{
		// Exact float comparison works here because 1, 2 and 3 are exactly representable, so a
		// stored version of exactly 1.0 gives num == 1f. A fractional version such as 2.5 matches
		// none of the branches below and reaches the null return.
		float num = c.ReadFixed32();
		// Declared without a value. Every path that reaches the ReadFrom call assigns it, and the
		// only other path returns early.
		CodeReader result;
		if (num == 1f)
		{
			// Version 1 case. The subclass receives only the font here, and all stream reading
			// happens afterwards in ReadFrom.
			result = new GlyphIndexLookup(a);
		}
		else if (num == 2f)
		{
			// Version 2 case, built the same way with the font as its only argument.
			result = new StringIndexMap(a);
		}
		else
		{
			// Written as an early return rather than a final else. Any version other than 1, 2 or
			// 3 leaves with null before an object is built and before ReadFrom runs, so callers
			// must check the result for null.
			if (num != 3f)
			{
				// Nothing has been allocated at this point, so a rejected version leaves no partly
				// built reader behind.
				return null;
			}
			// Version 3 case, reached only when num is exactly 3f.
			result = new NullVisitor2(a);
		}
		// Virtual call: if the chosen subclass overrides ReadFrom, its version runs; otherwise the
		// base version below skips the fixed header. Reading continues right after the four
		// version bytes taken at the top of this method.
		result.ReadFrom(c);
		// The returned object has already read its header, and this method keeps no reference to
		// it.
		return result;
	}

	/// <summary>
	/// Consumes the fixed header fields that follow the version number: one fixed-point value, two
	/// signed 16-bit values and five unsigned 32-bit values. That is 4 + 2 + 2 + 5 × 4 = 28 bytes.
	/// Every value is discarded, so the only effect is moving the reader forward. With the 4
	/// version bytes read in Create, the reader ends 32 bytes past the start of the table.
	/// </summary>
	public override void ReadFrom(BinaryPacketReader a)
	{
		// Discarded fixed-point value of 4 bytes. Create has already read the version, so this is
		// the field that comes after it.
		a.ReadFixed32();
		// First of two signed 16-bit values, 2 bytes each, read only to keep the position in step
		// with the layout.
		a.ReadInt16();
		// Second 16-bit value. After it, the reader is 8 bytes into this method's 28.
		a.ReadInt16();
		// Five unsigned 32-bit values, 20 bytes in total. Removing or reordering any of these
		// reads would shift every later read by that many bytes.
		a.ReadUInt32();
		a.ReadUInt32();
		a.ReadUInt32();
		a.ReadUInt32();
		// Last of the five. The reader now sits on the first byte after the fixed header, 32 bytes
		// from the table start.
		a.ReadUInt32();
	}

	/// <summary>
	/// Static constructor. The runtime runs it once, before the first static member access or
	/// instance creation, so CodeMap and CodeNames are filled before Create can return a reader. If
	/// InitializeCodeTables throws, the type stays uninitialized, and every later use of CodeReader
	/// fails with TypeInitializationException.
	/// </summary>
	static CodeReader()
	{
		// Both tables are built in one call, so code running after the static constructor never
		// sees one table filled and the other empty. The runtime also makes other threads wait for
		// this to finish before they use the type.
		CodeReader.InitializeCodeTables();
	}

	/// <summary>
	/// Returns the same KeyTable constant for every instance, whatever subclass and version Create
	/// picked.
	/// </summary>
	internal override uint GetHandle()
	{
		return KeyTable.HashKey014;
	}

	/// <summary>
	/// Fills both lookup directions from one sequence of StringResolver.Decode arguments. Each
	/// argument is passed once to add a key to CodeMap and once to fill CodeNames, and both uses
	/// carry the same code. For example, the argument for code 3 in the map is also the one stored
	/// at CodeNames[3], so CodeMap[CodeNames[3]] is 3. Any edit must keep that pairing: if the name
	/// for a code changes in one half, the same code must change in the other.
	/// </summary>
	private static void InitializeCodeTables()
	{
		// Uses the default string comparer, so keys match by ordinal, case-sensitive value, and a
		// name that differs only in case is a different key. Decode is called separately for each
		// table, and value equality is what makes the two results line up. The dictionary has no
		// preset capacity and grows as entries arrive, which happens only during this
		// initialization.
		CodeReader.CodeMap = new Dictionary<string, ushort>();
		// The indexer assigns rather than adds. If two arguments ever decoded to the same string,
		// the later code would replace the earlier one without an exception, whereas Add would
		// throw.
		CodeReader.CodeMap[StringResolver.Decode(-75514211)] = 0;
		CodeReader.CodeMap[StringResolver.Decode(-75589040)] = 1;
		CodeReader.CodeMap[StringResolver.Decode(-75589012)] = 2;
		CodeReader.CodeMap[StringResolver.Decode(-75561101)] = 3;
		CodeReader.CodeMap[StringResolver.Decode(-75725071)] = 4;
		CodeReader.CodeMap[StringResolver.Decode(-75537633)] = 5;
		CodeReader.CodeMap[StringResolver.Decode(-75531552)] = 6;
		CodeReader.CodeMap[StringResolver.Decode(-75721307)] = 7;
		CodeReader.CodeMap[StringResolver.Decode(-75534955)] = 8;
		CodeReader.CodeMap[StringResolver.Decode(-75695452)] = 9;
		CodeReader.CodeMap[StringResolver.Decode(-75538416)] = 10;
		CodeReader.CodeMap[StringResolver.Decode(-75533912)] = 11;
		CodeReader.CodeMap[StringResolver.Decode(-75534608)] = 12;
		CodeReader.CodeMap[StringResolver.Decode(-75696652)] = 13;
		CodeReader.CodeMap[StringResolver.Decode(-75535966)] = 14;
		CodeReader.CodeMap[StringResolver.Decode(-75702076)] = 15;
		CodeReader.CodeMap[StringResolver.Decode(-75715380)] = 16;
		CodeReader.CodeMap[StringResolver.Decode(-75535007)] = 17;
		CodeReader.CodeMap[StringResolver.Decode(-75561303)] = 18;
		CodeReader.CodeMap[StringResolver.Decode(-75509062)] = 19;
		CodeReader.CodeMap[StringResolver.Decode(-75532535)] = 20;
		CodeReader.CodeMap[StringResolver.Decode(-75551066)] = 21;
		CodeReader.CodeMap[StringResolver.Decode(-75548666)] = 22;
		CodeReader.CodeMap[StringResolver.Decode(-75726060)] = 23;
		CodeReader.CodeMap[StringResolver.Decode(-75725525)] = 24;
		CodeReader.CodeMap[StringResolver.Decode(-75560873)] = 25;
		CodeReader.CodeMap[StringResolver.Decode(-75558418)] = 26;
		CodeReader.CodeMap[StringResolver.Decode(-75723198)] = 27;
		CodeReader.CodeMap[StringResolver.Decode(-75546392)] = 28;
		CodeReader.CodeMap[StringResolver.Decode(-75701432)] = 29;
		CodeReader.CodeMap[StringResolver.Decode(-75558725)] = 30;
		CodeReader.CodeMap[StringResolver.Decode(-75541977)] = 31;
		CodeReader.CodeMap[StringResolver.Decode(-75723847)] = 32;
		CodeReader.CodeMap[StringResolver.Decode(-75712316)] = 33;
		CodeReader.CodeMap[StringResolver.Decode(-75537435)] = 34;
		CodeReader.CodeMap[StringResolver.Decode(-75696833)] = 35;
		CodeReader.CodeMap[StringResolver.Decode(-75685348)] = 36;
		CodeReader.CodeMap[StringResolver.Decode(-75685317)] = 37;
		CodeReader.CodeMap[StringResolver.Decode(-75684922)] = 38;
		CodeReader.CodeMap[StringResolver.Decode(-75684883)] = 39;
		CodeReader.CodeMap[StringResolver.Decode(-75684984)] = 40;
		CodeReader.CodeMap[StringResolver.Decode(-75684969)] = 41;
		CodeReader.CodeMap[StringResolver.Decode(-75684942)] = 42;
		CodeReader.CodeMap[StringResolver.Decode(-75685031)] = 43;
		CodeReader.CodeMap[StringResolver.Decode(-75685020)] = 44;
		CodeReader.CodeMap[StringResolver.Decode(-75661744)] = 45;
		CodeReader.CodeMap[StringResolver.Decode(-75685090)] = 46;
		CodeReader.CodeMap[StringResolver.Decode(-75685083)] = 47;
		CodeReader.CodeMap[StringResolver.Decode(-75685696)] = 48;
		CodeReader.CodeMap[StringResolver.Decode(-75685673)] = 49;
		CodeReader.CodeMap[StringResolver.Decode(-75685646)] = 50;
		CodeReader.CodeMap[StringResolver.Decode(-75685735)] = 51;
		CodeReader.CodeMap[StringResolver.Decode(-75685724)] = 52;
		CodeReader.CodeMap[StringResolver.Decode(-75685821)] = 53;
		CodeReader.CodeMap[StringResolver.Decode(-75685778)] = 54;
		CodeReader.CodeMap[StringResolver.Decode(-75685771)] = 55;
		CodeReader.CodeMap[StringResolver.Decode(-75685872)] = 56;
		CodeReader.CodeMap[StringResolver.Decode(-75685825)] = 57;
		CodeReader.CodeMap[StringResolver.Decode(-75685414)] = 58;
		CodeReader.CodeMap[StringResolver.Decode(-75685407)] = 59;
		CodeReader.CodeMap[StringResolver.Decode(-75685492)] = 60;
		CodeReader.CodeMap[StringResolver.Decode(-75685461)] = 61;
		CodeReader.CodeMap[StringResolver.Decode(-75699611)] = 62;
		CodeReader.CodeMap[StringResolver.Decode(-75697248)] = 63;
		CodeReader.CodeMap[StringResolver.Decode(-75699246)] = 64;
		CodeReader.CodeMap[StringResolver.Decode(-75696970)] = 65;
		CodeReader.CodeMap[StringResolver.Decode(-75551828)] = 66;
		CodeReader.CodeMap[StringResolver.Decode(-75711665)] = 67;
		CodeReader.CodeMap[StringResolver.Decode(-75685372)] = 68;
		CodeReader.CodeMap[StringResolver.Decode(-75685341)] = 69;
		CodeReader.CodeMap[StringResolver.Decode(-75684914)] = 70;
		CodeReader.CodeMap[StringResolver.Decode(-75684907)] = 71;
		CodeReader.CodeMap[StringResolver.Decode(-75684880)] = 72;
		CodeReader.CodeMap[StringResolver.Decode(-75684961)] = 73;
		CodeReader.CodeMap[StringResolver.Decode(-75684934)] = 74;
		CodeReader.CodeMap[StringResolver.Decode(-75685055)] = 75;
		CodeReader.CodeMap[StringResolver.Decode(-75685012)] = 76;
		CodeReader.CodeMap[StringResolver.Decode(-75661736)] = 77;
		CodeReader.CodeMap[StringResolver.Decode(-75685114)] = 78;
		CodeReader.CodeMap[StringResolver.Decode(-75685075)] = 79;
		CodeReader.CodeMap[StringResolver.Decode(-75685688)] = 80;
		CodeReader.CodeMap[StringResolver.Decode(-75682949)] = 81;
		CodeReader.CodeMap[StringResolver.Decode(-75685638)] = 82;
		CodeReader.CodeMap[StringResolver.Decode(-75685759)] = 83;
		CodeReader.CodeMap[StringResolver.Decode(-75685716)] = 84;
		CodeReader.CodeMap[StringResolver.Decode(-75685813)] = 85;
		CodeReader.CodeMap[StringResolver.Decode(-75685802)] = 86;
		CodeReader.CodeMap[StringResolver.Decode(-75685763)] = 87;
		CodeReader.CodeMap[StringResolver.Decode(-75685864)] = 88;
		CodeReader.CodeMap[StringResolver.Decode(-75685849)] = 89;
		CodeReader.CodeMap[StringResolver.Decode(-75685438)] = 90;
		CodeReader.CodeMap[StringResolver.Decode(-75685399)] = 91;
		CodeReader.CodeMap[StringResolver.Decode(-75685388)] = 92;
		CodeReader.CodeMap[StringResolver.Decode(-75685485)] = 93;
		CodeReader.CodeMap[StringResolver.Decode(-75698876)] = 94;
		CodeReader.CodeMap[StringResolver.Decode(-75697351)] = 95;
		CodeReader.CodeMap[StringResolver.Decode(-75699503)] = 96;
		CodeReader.CodeMap[StringResolver.Decode(-75697053)] = 97;
		CodeReader.CodeMap[StringResolver.Decode(-75743625)] = 98;
		CodeReader.CodeMap[StringResolver.Decode(-75743464)] = 99;
		CodeReader.CodeMap[StringResolver.Decode(-75743868)] = 100;
		CodeReader.CodeMap[StringResolver.Decode(-75744794)] = 101;
		CodeReader.CodeMap[StringResolver.Decode(-75749035)] = 102;
		CodeReader.CodeMap[StringResolver.Decode(-75749493)] = 103;
		CodeReader.CodeMap[StringResolver.Decode(-75703538)] = 104;
		CodeReader.CodeMap[StringResolver.Decode(-75705581)] = 105;
		CodeReader.CodeMap[StringResolver.Decode(-75694496)] = 106;
		CodeReader.CodeMap[StringResolver.Decode(-75705930)] = 107;
		CodeReader.CodeMap[StringResolver.Decode(-75706762)] = 108;
		CodeReader.CodeMap[StringResolver.Decode(-75696844)] = 109;
		CodeReader.CodeMap[StringResolver.Decode(-75695647)] = 110;
		CodeReader.CodeMap[StringResolver.Decode(-75700504)] = 111;
		CodeReader.CodeMap[StringResolver.Decode(-75721956)] = 112;
		CodeReader.CodeMap[StringResolver.Decode(-75723043)] = 113;
		CodeReader.CodeMap[StringResolver.Decode(-75722722)] = 114;
		CodeReader.CodeMap[StringResolver.Decode(-75722391)] = 115;
		CodeReader.CodeMap[StringResolver.Decode(-75715393)] = 116;
		CodeReader.CodeMap[StringResolver.Decode(-75716748)] = 117;
		CodeReader.CodeMap[StringResolver.Decode(-75715568)] = 118;
		CodeReader.CodeMap[StringResolver.Decode(-75717102)] = 119;
		CodeReader.CodeMap[StringResolver.Decode(-75530937)] = 120;
		CodeReader.CodeMap[StringResolver.Decode(-75531386)] = 121;
		CodeReader.CodeMap[StringResolver.Decode(-75531966)] = 122;
		CodeReader.CodeMap[StringResolver.Decode(-75532135)] = 123;
		CodeReader.CodeMap[StringResolver.Decode(-75531823)] = 124;
		CodeReader.CodeMap[StringResolver.Decode(-75533355)] = 125;
		CodeReader.CodeMap[StringResolver.Decode(-75551610)] = 126;
		CodeReader.CodeMap[StringResolver.Decode(-75551479)] = 127;
		// Codes are assigned in increasing order with no gaps, from 0 up to 257. The map therefore
		// ends with 258 keys, provided all decoded names differ.
		CodeReader.CodeMap[StringResolver.Decode(-75551647)] = 128;
		CodeReader.CodeMap[StringResolver.Decode(-75551253)] = 129;
		CodeReader.CodeMap[StringResolver.Decode(-75719382)] = 130;
		CodeReader.CodeMap[StringResolver.Decode(-75721144)] = 131;
		CodeReader.CodeMap[StringResolver.Decode(-75700623)] = 132;
		CodeReader.CodeMap[StringResolver.Decode(-75562478)] = 133;
		CodeReader.CodeMap[StringResolver.Decode(-75557930)] = 134;
		CodeReader.CodeMap[StringResolver.Decode(-75700129)] = 135;
		CodeReader.CodeMap[StringResolver.Decode(-75533943)] = 136;
		CodeReader.CodeMap[StringResolver.Decode(-75711270)] = 137;
		CodeReader.CodeMap[StringResolver.Decode(-75554933)] = 138;
		CodeReader.CodeMap[StringResolver.Decode(-75718834)] = 139;
		CodeReader.CodeMap[StringResolver.Decode(-75550193)] = 140;
		CodeReader.CodeMap[StringResolver.Decode(-75706686)] = 141;
		CodeReader.CodeMap[StringResolver.Decode(-75720925)] = 142;
		CodeReader.CodeMap[StringResolver.Decode(-75531099)] = 143;
		CodeReader.CodeMap[StringResolver.Decode(-75759578)] = 144;
		CodeReader.CodeMap[StringResolver.Decode(-75750058)] = 145;
		CodeReader.CodeMap[StringResolver.Decode(-75717258)] = 146;
		CodeReader.CodeMap[StringResolver.Decode(-75536035)] = 147;
		CodeReader.CodeMap[StringResolver.Decode(-75541966)] = 148;
		CodeReader.CodeMap[StringResolver.Decode(-75712298)] = 149;
		CodeReader.CodeMap[StringResolver.Decode(-75506757)] = 150;
		CodeReader.CodeMap[StringResolver.Decode(-75545066)] = 151;
		CodeReader.CodeMap[StringResolver.Decode(-75534378)] = 152;
		CodeReader.CodeMap[StringResolver.Decode(-75562222)] = 153;
		CodeReader.CodeMap[StringResolver.Decode(-75536413)] = 154;
		CodeReader.CodeMap[StringResolver.Decode(-75535556)] = 155;
		CodeReader.CodeMap[StringResolver.Decode(-75717353)] = 156;
		CodeReader.CodeMap[StringResolver.Decode(-75533591)] = 157;
		CodeReader.CodeMap[StringResolver.Decode(-75533569)] = 158;
		CodeReader.CodeMap[StringResolver.Decode(-75750285)] = 159;
		CodeReader.CodeMap[StringResolver.Decode(-75706415)] = 160;
		CodeReader.CodeMap[StringResolver.Decode(-75533746)] = 161;
		CodeReader.CodeMap[StringResolver.Decode(-75537504)] = 162;
		CodeReader.CodeMap[StringResolver.Decode(-75725145)] = 163;
		CodeReader.CodeMap[StringResolver.Decode(-75542472)] = 164;
		CodeReader.CodeMap[StringResolver.Decode(-75538040)] = 165;
		CodeReader.CodeMap[StringResolver.Decode(-75725895)] = 166;
		CodeReader.CodeMap[StringResolver.Decode(-75696023)] = 167;
		CodeReader.CodeMap[StringResolver.Decode(-75744489)] = 168;
		CodeReader.CodeMap[StringResolver.Decode(-75712466)] = 169;
		CodeReader.CodeMap[StringResolver.Decode(-75712462)] = 170;
		CodeReader.CodeMap[StringResolver.Decode(-75723391)] = 171;
		CodeReader.CodeMap[StringResolver.Decode(-75530716)] = 172;
		CodeReader.CodeMap[StringResolver.Decode(-75743237)] = 173;
		CodeReader.CodeMap[StringResolver.Decode(-75744044)] = 174;
		CodeReader.CodeMap[StringResolver.Decode(-75750092)] = 175;
		CodeReader.CodeMap[StringResolver.Decode(-75749107)] = 176;
		CodeReader.CodeMap[StringResolver.Decode(-75531879)] = 177;
		CodeReader.CodeMap[StringResolver.Decode(-75724033)] = 178;
		CodeReader.CodeMap[StringResolver.Decode(-75723396)] = 179;
		CodeReader.CodeMap[StringResolver.Decode(-75537603)] = 180;
		CodeReader.CodeMap[StringResolver.Decode(-75538280)] = 181;
		CodeReader.CodeMap[StringResolver.Decode(-75538260)] = 182;
		CodeReader.CodeMap[StringResolver.Decode(-75538328)] = 183;
		CodeReader.CodeMap[StringResolver.Decode(-75721659)] = 184;
		CodeReader.CodeMap[StringResolver.Decode(-75542196)] = 185;
		CodeReader.CodeMap[StringResolver.Decode(-75506420)] = 186;
		CodeReader.CodeMap[StringResolver.Decode(-75705322)] = 187;
		CodeReader.CodeMap[StringResolver.Decode(-75726567)] = 188;
		CodeReader.CodeMap[StringResolver.Decode(-75719619)] = 189;
		CodeReader.CodeMap[StringResolver.Decode(-75712057)] = 190;
		CodeReader.CodeMap[StringResolver.Decode(-75712021)] = 191;
		CodeReader.CodeMap[StringResolver.Decode(-75725689)] = 192;
		CodeReader.CodeMap[StringResolver.Decode(-75725920)] = 193;
		CodeReader.CodeMap[StringResolver.Decode(-75719385)] = 194;
		CodeReader.CodeMap[StringResolver.Decode(-75535097)] = 195;
		CodeReader.CodeMap[StringResolver.Decode(-75538417)] = 196;
		CodeReader.CodeMap[StringResolver.Decode(-75537618)] = 197;
		CodeReader.CodeMap[StringResolver.Decode(-75535694)] = 198;
		CodeReader.CodeMap[StringResolver.Decode(-75759337)] = 199;
		CodeReader.CodeMap[StringResolver.Decode(-75744941)] = 200;
		CodeReader.CodeMap[StringResolver.Decode(-75759126)] = 201;
		CodeReader.CodeMap[StringResolver.Decode(-75745607)] = 202;
		CodeReader.CodeMap[StringResolver.Decode(-75745761)] = 203;
		CodeReader.CodeMap[StringResolver.Decode(-75746977)] = 204;
		CodeReader.CodeMap[StringResolver.Decode(-75747050)] = 205;
		CodeReader.CodeMap[StringResolver.Decode(-75747601)] = 206;
		CodeReader.CodeMap[StringResolver.Decode(-75747821)] = 207;
		CodeReader.CodeMap[StringResolver.Decode(-75749100)] = 208;
		CodeReader.CodeMap[StringResolver.Decode(-75749724)] = 209;
		CodeReader.CodeMap[StringResolver.Decode(-75696052)] = 210;
		CodeReader.CodeMap[StringResolver.Decode(-75749526)] = 211;
		CodeReader.CodeMap[StringResolver.Decode(-75703353)] = 212;
		CodeReader.CodeMap[StringResolver.Decode(-75703394)] = 213;
		CodeReader.CodeMap[StringResolver.Decode(-75704143)] = 214;
		CodeReader.CodeMap[StringResolver.Decode(-75722093)] = 215;
		CodeReader.CodeMap[StringResolver.Decode(-75701599)] = 216;
		CodeReader.CodeMap[StringResolver.Decode(-75548739)] = 217;
		CodeReader.CodeMap[StringResolver.Decode(-75542880)] = 218;
		CodeReader.CodeMap[StringResolver.Decode(-75699380)] = 219;
		CodeReader.CodeMap[StringResolver.Decode(-75721419)] = 220;
		CodeReader.CodeMap[StringResolver.Decode(-75555853)] = 221;
		CodeReader.CodeMap[StringResolver.Decode(-75700650)] = 222;
		CodeReader.CodeMap[StringResolver.Decode(-75714786)] = 223;
		CodeReader.CodeMap[StringResolver.Decode(-75531871)] = 224;
		CodeReader.CodeMap[StringResolver.Decode(-75699957)] = 225;
		CodeReader.CodeMap[StringResolver.Decode(-75748495)] = 226;
		CodeReader.CodeMap[StringResolver.Decode(-75542165)] = 227;
		CodeReader.CodeMap[StringResolver.Decode(-75702289)] = 228;
		CodeReader.CodeMap[StringResolver.Decode(-75557572)] = 229;
		CodeReader.CodeMap[StringResolver.Decode(-75705688)] = 230;
		CodeReader.CodeMap[StringResolver.Decode(-75508369)] = 231;
		CodeReader.CodeMap[StringResolver.Decode(-75699971)] = 232;
		CodeReader.CodeMap[StringResolver.Decode(-75745855)] = 233;
		CodeReader.CodeMap[StringResolver.Decode(-75724408)] = 234;
		CodeReader.CodeMap[StringResolver.Decode(-75705279)] = 235;
		CodeReader.CodeMap[StringResolver.Decode(-75506603)] = 236;
		CodeReader.CodeMap[StringResolver.Decode(-75702977)] = 237;
		CodeReader.CodeMap[StringResolver.Decode(-75548460)] = 238;
		CodeReader.CodeMap[StringResolver.Decode(-75544097)] = 239;
		CodeReader.CodeMap[StringResolver.Decode(-75544752)] = 240;
		CodeReader.CodeMap[StringResolver.Decode(-75532866)] = 241;
		CodeReader.CodeMap[StringResolver.Decode(-75551530)] = 242;
		CodeReader.CodeMap[StringResolver.Decode(-75549094)] = 243;
		CodeReader.CodeMap[StringResolver.Decode(-75533229)] = 244;
		CodeReader.CodeMap[StringResolver.Decode(-75532898)] = 245;
		CodeReader.CodeMap[StringResolver.Decode(-75549029)] = 246;
		CodeReader.CodeMap[StringResolver.Decode(-75726552)] = 247;
		CodeReader.CodeMap[StringResolver.Decode(-75746641)] = 248;
		CodeReader.CodeMap[StringResolver.Decode(-75710515)] = 249;
		CodeReader.CodeMap[StringResolver.Decode(-75747768)] = 250;
		CodeReader.CodeMap[StringResolver.Decode(-75702384)] = 251;
		CodeReader.CodeMap[StringResolver.Decode(-75558189)] = 252;
		CodeReader.CodeMap[StringResolver.Decode(-75743779)] = 253;
		CodeReader.CodeMap[StringResolver.Decode(-75700175)] = 254;
		CodeReader.CodeMap[StringResolver.Decode(-75743861)] = 255;
		CodeReader.CodeMap[StringResolver.Decode(-75700513)] = 256;
		// Last map entry, code 257. The highest code stays well inside the ushort range of 0 to
		// 65535.
		CodeReader.CodeMap[StringResolver.Decode(-75720307)] = 257;
		// Sized 258 so that indexes 0 to 257 match the codes given to CodeMap above. Reading index
		// 258 or higher throws IndexOutOfRangeException, so only codes 0 to 257 can be turned back
		// into names this way.
		CodeReader.CodeNames = new string[258];
		// Uses the same Decode argument as the code 0 entry in CodeMap, which keeps the round trip
		// from CodeNames[0] through CodeMap back to 0.
		CodeReader.CodeNames[0] = StringResolver.Decode(-75514211);
		CodeReader.CodeNames[1] = StringResolver.Decode(-75589040);
		CodeReader.CodeNames[2] = StringResolver.Decode(-75589012);
		CodeReader.CodeNames[3] = StringResolver.Decode(-75561101);
		CodeReader.CodeNames[4] = StringResolver.Decode(-75725071);
		CodeReader.CodeNames[5] = StringResolver.Decode(-75537633);
		CodeReader.CodeNames[6] = StringResolver.Decode(-75531552);
		CodeReader.CodeNames[7] = StringResolver.Decode(-75721307);
		CodeReader.CodeNames[8] = StringResolver.Decode(-75534955);
		CodeReader.CodeNames[9] = StringResolver.Decode(-75695452);
		CodeReader.CodeNames[10] = StringResolver.Decode(-75538416);
		CodeReader.CodeNames[11] = StringResolver.Decode(-75533912);
		CodeReader.CodeNames[12] = StringResolver.Decode(-75534608);
		CodeReader.CodeNames[13] = StringResolver.Decode(-75696652);
		CodeReader.CodeNames[14] = StringResolver.Decode(-75535966);
		CodeReader.CodeNames[15] = StringResolver.Decode(-75702076);
		CodeReader.CodeNames[16] = StringResolver.Decode(-75715380);
		CodeReader.CodeNames[17] = StringResolver.Decode(-75535007);
		CodeReader.CodeNames[18] = StringResolver.Decode(-75561303);
		CodeReader.CodeNames[19] = StringResolver.Decode(-75509062);
		CodeReader.CodeNames[20] = StringResolver.Decode(-75532535);
		CodeReader.CodeNames[21] = StringResolver.Decode(-75551066);
		CodeReader.CodeNames[22] = StringResolver.Decode(-75548666);
		CodeReader.CodeNames[23] = StringResolver.Decode(-75726060);
		CodeReader.CodeNames[24] = StringResolver.Decode(-75725525);
		CodeReader.CodeNames[25] = StringResolver.Decode(-75560873);
		CodeReader.CodeNames[26] = StringResolver.Decode(-75558418);
		CodeReader.CodeNames[27] = StringResolver.Decode(-75723198);
		CodeReader.CodeNames[28] = StringResolver.Decode(-75546392);
		CodeReader.CodeNames[29] = StringResolver.Decode(-75701432);
		CodeReader.CodeNames[30] = StringResolver.Decode(-75558725);
		CodeReader.CodeNames[31] = StringResolver.Decode(-75541977);
		CodeReader.CodeNames[32] = StringResolver.Decode(-75723847);
		CodeReader.CodeNames[33] = StringResolver.Decode(-75712316);
		CodeReader.CodeNames[34] = StringResolver.Decode(-75537435);
		CodeReader.CodeNames[35] = StringResolver.Decode(-75696833);
		CodeReader.CodeNames[36] = StringResolver.Decode(-75685348);
		CodeReader.CodeNames[37] = StringResolver.Decode(-75685317);
		CodeReader.CodeNames[38] = StringResolver.Decode(-75684922);
		CodeReader.CodeNames[39] = StringResolver.Decode(-75684883);
		CodeReader.CodeNames[40] = StringResolver.Decode(-75684984);
		CodeReader.CodeNames[41] = StringResolver.Decode(-75684969);
		CodeReader.CodeNames[42] = StringResolver.Decode(-75684942);
		CodeReader.CodeNames[43] = StringResolver.Decode(-75685031);
		CodeReader.CodeNames[44] = StringResolver.Decode(-75685020);
		CodeReader.CodeNames[45] = StringResolver.Decode(-75661744);
		CodeReader.CodeNames[46] = StringResolver.Decode(-75685090);
		CodeReader.CodeNames[47] = StringResolver.Decode(-75685083);
		CodeReader.CodeNames[48] = StringResolver.Decode(-75685696);
		CodeReader.CodeNames[49] = StringResolver.Decode(-75685673);
		CodeReader.CodeNames[50] = StringResolver.Decode(-75685646);
		CodeReader.CodeNames[51] = StringResolver.Decode(-75685735);
		CodeReader.CodeNames[52] = StringResolver.Decode(-75685724);
		CodeReader.CodeNames[53] = StringResolver.Decode(-75685821);
		CodeReader.CodeNames[54] = StringResolver.Decode(-75685778);
		CodeReader.CodeNames[55] = StringResolver.Decode(-75685771);
		CodeReader.CodeNames[56] = StringResolver.Decode(-75685872);
		CodeReader.CodeNames[57] = StringResolver.Decode(-75685825);
		CodeReader.CodeNames[58] = StringResolver.Decode(-75685414);
		CodeReader.CodeNames[59] = StringResolver.Decode(-75685407);
		CodeReader.CodeNames[60] = StringResolver.Decode(-75685492);
		CodeReader.CodeNames[61] = StringResolver.Decode(-75685461);
		CodeReader.CodeNames[62] = StringResolver.Decode(-75699611);
		CodeReader.CodeNames[63] = StringResolver.Decode(-75697248);
		CodeReader.CodeNames[64] = StringResolver.Decode(-75699246);
		CodeReader.CodeNames[65] = StringResolver.Decode(-75696970);
		CodeReader.CodeNames[66] = StringResolver.Decode(-75551828);
		CodeReader.CodeNames[67] = StringResolver.Decode(-75711665);
		CodeReader.CodeNames[68] = StringResolver.Decode(-75685372);
		CodeReader.CodeNames[69] = StringResolver.Decode(-75685341);
		CodeReader.CodeNames[70] = StringResolver.Decode(-75684914);
		CodeReader.CodeNames[71] = StringResolver.Decode(-75684907);
		CodeReader.CodeNames[72] = StringResolver.Decode(-75684880);
		CodeReader.CodeNames[73] = StringResolver.Decode(-75684961);
		CodeReader.CodeNames[74] = StringResolver.Decode(-75684934);
		CodeReader.CodeNames[75] = StringResolver.Decode(-75685055);
		CodeReader.CodeNames[76] = StringResolver.Decode(-75685012);
		CodeReader.CodeNames[77] = StringResolver.Decode(-75661736);
		CodeReader.CodeNames[78] = StringResolver.Decode(-75685114);
		CodeReader.CodeNames[79] = StringResolver.Decode(-75685075);
		CodeReader.CodeNames[80] = StringResolver.Decode(-75685688);
		CodeReader.CodeNames[81] = StringResolver.Decode(-75682949);
		CodeReader.CodeNames[82] = StringResolver.Decode(-75685638);
		CodeReader.CodeNames[83] = StringResolver.Decode(-75685759);
		CodeReader.CodeNames[84] = StringResolver.Decode(-75685716);
		CodeReader.CodeNames[85] = StringResolver.Decode(-75685813);
		CodeReader.CodeNames[86] = StringResolver.Decode(-75685802);
		CodeReader.CodeNames[87] = StringResolver.Decode(-75685763);
		CodeReader.CodeNames[88] = StringResolver.Decode(-75685864);
		CodeReader.CodeNames[89] = StringResolver.Decode(-75685849);
		CodeReader.CodeNames[90] = StringResolver.Decode(-75685438);
		CodeReader.CodeNames[91] = StringResolver.Decode(-75685399);
		CodeReader.CodeNames[92] = StringResolver.Decode(-75685388);
		CodeReader.CodeNames[93] = StringResolver.Decode(-75685485);
		CodeReader.CodeNames[94] = StringResolver.Decode(-75698876);
		CodeReader.CodeNames[95] = StringResolver.Decode(-75697351);
		CodeReader.CodeNames[96] = StringResolver.Decode(-75699503);
		CodeReader.CodeNames[97] = StringResolver.Decode(-75697053);
		CodeReader.CodeNames[98] = StringResolver.Decode(-75743625);
		CodeReader.CodeNames[99] = StringResolver.Decode(-75743464);
		CodeReader.CodeNames[100] = StringResolver.Decode(-75743868);
		CodeReader.CodeNames[101] = StringResolver.Decode(-75744794);
		CodeReader.CodeNames[102] = StringResolver.Decode(-75749035);
		CodeReader.CodeNames[103] = StringResolver.Decode(-75749493);
		CodeReader.CodeNames[104] = StringResolver.Decode(-75703538);
		CodeReader.CodeNames[105] = StringResolver.Decode(-75705581);
		CodeReader.CodeNames[106] = StringResolver.Decode(-75694496);
		CodeReader.CodeNames[107] = StringResolver.Decode(-75705930);
		CodeReader.CodeNames[108] = StringResolver.Decode(-75706762);
		CodeReader.CodeNames[109] = StringResolver.Decode(-75696844);
		CodeReader.CodeNames[110] = StringResolver.Decode(-75695647);
		CodeReader.CodeNames[111] = StringResolver.Decode(-75700504);
		CodeReader.CodeNames[112] = StringResolver.Decode(-75721956);
		CodeReader.CodeNames[113] = StringResolver.Decode(-75723043);
		CodeReader.CodeNames[114] = StringResolver.Decode(-75722722);
		CodeReader.CodeNames[115] = StringResolver.Decode(-75722391);
		CodeReader.CodeNames[116] = StringResolver.Decode(-75715393);
		CodeReader.CodeNames[117] = StringResolver.Decode(-75716748);
		CodeReader.CodeNames[118] = StringResolver.Decode(-75715568);
		CodeReader.CodeNames[119] = StringResolver.Decode(-75717102);
		CodeReader.CodeNames[120] = StringResolver.Decode(-75530937);
		CodeReader.CodeNames[121] = StringResolver.Decode(-75531386);
		CodeReader.CodeNames[122] = StringResolver.Decode(-75531966);
		CodeReader.CodeNames[123] = StringResolver.Decode(-75532135);
		CodeReader.CodeNames[124] = StringResolver.Decode(-75531823);
		CodeReader.CodeNames[125] = StringResolver.Decode(-75533355);
		CodeReader.CodeNames[126] = StringResolver.Decode(-75551610);
		// Each slot here receives the same argument as the map entry with that value. For example,
		// slot 127 and the map entry for 127 share one argument.
		CodeReader.CodeNames[127] = StringResolver.Decode(-75551479);
		CodeReader.CodeNames[128] = StringResolver.Decode(-75551647);
		CodeReader.CodeNames[129] = StringResolver.Decode(-75551253);
		CodeReader.CodeNames[130] = StringResolver.Decode(-75719382);
		CodeReader.CodeNames[131] = StringResolver.Decode(-75721144);
		CodeReader.CodeNames[132] = StringResolver.Decode(-75700623);
		CodeReader.CodeNames[133] = StringResolver.Decode(-75562478);
		CodeReader.CodeNames[134] = StringResolver.Decode(-75557930);
		CodeReader.CodeNames[135] = StringResolver.Decode(-75700129);
		CodeReader.CodeNames[136] = StringResolver.Decode(-75533943);
		CodeReader.CodeNames[137] = StringResolver.Decode(-75711270);
		CodeReader.CodeNames[138] = StringResolver.Decode(-75554933);
		CodeReader.CodeNames[139] = StringResolver.Decode(-75718834);
		CodeReader.CodeNames[140] = StringResolver.Decode(-75550193);
		CodeReader.CodeNames[141] = StringResolver.Decode(-75706686);
		CodeReader.CodeNames[142] = StringResolver.Decode(-75720925);
		CodeReader.CodeNames[143] = StringResolver.Decode(-75531099);
		CodeReader.CodeNames[144] = StringResolver.Decode(-75759578);
		CodeReader.CodeNames[145] = StringResolver.Decode(-75750058);
		CodeReader.CodeNames[146] = StringResolver.Decode(-75717258);
		CodeReader.CodeNames[147] = StringResolver.Decode(-75536035);
		CodeReader.CodeNames[148] = StringResolver.Decode(-75541966);
		CodeReader.CodeNames[149] = StringResolver.Decode(-75712298);
		CodeReader.CodeNames[150] = StringResolver.Decode(-75506757);
		CodeReader.CodeNames[151] = StringResolver.Decode(-75545066);
		CodeReader.CodeNames[152] = StringResolver.Decode(-75534378);
		CodeReader.CodeNames[153] = StringResolver.Decode(-75562222);
		CodeReader.CodeNames[154] = StringResolver.Decode(-75536413);
		CodeReader.CodeNames[155] = StringResolver.Decode(-75535556);
		CodeReader.CodeNames[156] = StringResolver.Decode(-75717353);
		CodeReader.CodeNames[157] = StringResolver.Decode(-75533591);
		CodeReader.CodeNames[158] = StringResolver.Decode(-75533569);
		CodeReader.CodeNames[159] = StringResolver.Decode(-75750285);
		CodeReader.CodeNames[160] = StringResolver.Decode(-75706415);
		CodeReader.CodeNames[161] = StringResolver.Decode(-75533746);
		CodeReader.CodeNames[162] = StringResolver.Decode(-75537504);
		CodeReader.CodeNames[163] = StringResolver.Decode(-75725145);
		CodeReader.CodeNames[164] = StringResolver.Decode(-75542472);
		CodeReader.CodeNames[165] = StringResolver.Decode(-75538040);
		CodeReader.CodeNames[166] = StringResolver.Decode(-75725895);
		CodeReader.CodeNames[167] = StringResolver.Decode(-75696023);
		CodeReader.CodeNames[168] = StringResolver.Decode(-75744489);
		CodeReader.CodeNames[169] = StringResolver.Decode(-75712466);
		CodeReader.CodeNames[170] = StringResolver.Decode(-75712462);
		CodeReader.CodeNames[171] = StringResolver.Decode(-75723391);
		CodeReader.CodeNames[172] = StringResolver.Decode(-75530716);
		CodeReader.CodeNames[173] = StringResolver.Decode(-75743237);
		CodeReader.CodeNames[174] = StringResolver.Decode(-75744044);
		CodeReader.CodeNames[175] = StringResolver.Decode(-75750092);
		CodeReader.CodeNames[176] = StringResolver.Decode(-75749107);
		CodeReader.CodeNames[177] = StringResolver.Decode(-75531879);
		CodeReader.CodeNames[178] = StringResolver.Decode(-75724033);
		CodeReader.CodeNames[179] = StringResolver.Decode(-75723396);
		CodeReader.CodeNames[180] = StringResolver.Decode(-75537603);
		CodeReader.CodeNames[181] = StringResolver.Decode(-75538280);
		CodeReader.CodeNames[182] = StringResolver.Decode(-75538260);
		CodeReader.CodeNames[183] = StringResolver.Decode(-75538328);
		CodeReader.CodeNames[184] = StringResolver.Decode(-75721659);
		CodeReader.CodeNames[185] = StringResolver.Decode(-75542196);
		CodeReader.CodeNames[186] = StringResolver.Decode(-75506420);
		CodeReader.CodeNames[187] = StringResolver.Decode(-75705322);
		CodeReader.CodeNames[188] = StringResolver.Decode(-75726567);
		CodeReader.CodeNames[189] = StringResolver.Decode(-75719619);
		CodeReader.CodeNames[190] = StringResolver.Decode(-75712057);
		CodeReader.CodeNames[191] = StringResolver.Decode(-75712021);
		CodeReader.CodeNames[192] = StringResolver.Decode(-75725689);
		CodeReader.CodeNames[193] = StringResolver.Decode(-75725920);
		CodeReader.CodeNames[194] = StringResolver.Decode(-75719385);
		CodeReader.CodeNames[195] = StringResolver.Decode(-75535097);
		CodeReader.CodeNames[196] = StringResolver.Decode(-75538417);
		CodeReader.CodeNames[197] = StringResolver.Decode(-75537618);
		CodeReader.CodeNames[198] = StringResolver.Decode(-75535694);
		CodeReader.CodeNames[199] = StringResolver.Decode(-75759337);
		CodeReader.CodeNames[200] = StringResolver.Decode(-75744941);
		CodeReader.CodeNames[201] = StringResolver.Decode(-75759126);
		CodeReader.CodeNames[202] = StringResolver.Decode(-75745607);
		CodeReader.CodeNames[203] = StringResolver.Decode(-75745761);
		CodeReader.CodeNames[204] = StringResolver.Decode(-75746977);
		CodeReader.CodeNames[205] = StringResolver.Decode(-75747050);
		CodeReader.CodeNames[206] = StringResolver.Decode(-75747601);
		CodeReader.CodeNames[207] = StringResolver.Decode(-75747821);
		CodeReader.CodeNames[208] = StringResolver.Decode(-75749100);
		CodeReader.CodeNames[209] = StringResolver.Decode(-75749724);
		CodeReader.CodeNames[210] = StringResolver.Decode(-75696052);
		CodeReader.CodeNames[211] = StringResolver.Decode(-75749526);
		CodeReader.CodeNames[212] = StringResolver.Decode(-75703353);
		CodeReader.CodeNames[213] = StringResolver.Decode(-75703394);
		CodeReader.CodeNames[214] = StringResolver.Decode(-75704143);
		CodeReader.CodeNames[215] = StringResolver.Decode(-75722093);
		CodeReader.CodeNames[216] = StringResolver.Decode(-75701599);
		CodeReader.CodeNames[217] = StringResolver.Decode(-75548739);
		CodeReader.CodeNames[218] = StringResolver.Decode(-75542880);
		CodeReader.CodeNames[219] = StringResolver.Decode(-75699380);
		CodeReader.CodeNames[220] = StringResolver.Decode(-75721419);
		CodeReader.CodeNames[221] = StringResolver.Decode(-75555853);
		CodeReader.CodeNames[222] = StringResolver.Decode(-75700650);
		CodeReader.CodeNames[223] = StringResolver.Decode(-75714786);
		CodeReader.CodeNames[224] = StringResolver.Decode(-75531871);
		CodeReader.CodeNames[225] = StringResolver.Decode(-75699957);
		CodeReader.CodeNames[226] = StringResolver.Decode(-75748495);
		CodeReader.CodeNames[227] = StringResolver.Decode(-75542165);
		CodeReader.CodeNames[228] = StringResolver.Decode(-75702289);
		CodeReader.CodeNames[229] = StringResolver.Decode(-75557572);
		CodeReader.CodeNames[230] = StringResolver.Decode(-75705688);
		CodeReader.CodeNames[231] = StringResolver.Decode(-75508369);
		CodeReader.CodeNames[232] = StringResolver.Decode(-75699971);
		CodeReader.CodeNames[233] = StringResolver.Decode(-75745855);
		CodeReader.CodeNames[234] = StringResolver.Decode(-75724408);
		CodeReader.CodeNames[235] = StringResolver.Decode(-75705279);
		CodeReader.CodeNames[236] = StringResolver.Decode(-75506603);
		CodeReader.CodeNames[237] = StringResolver.Decode(-75702977);
		CodeReader.CodeNames[238] = StringResolver.Decode(-75548460);
		CodeReader.CodeNames[239] = StringResolver.Decode(-75544097);
		CodeReader.CodeNames[240] = StringResolver.Decode(-75544752);
		CodeReader.CodeNames[241] = StringResolver.Decode(-75532866);
		CodeReader.CodeNames[242] = StringResolver.Decode(-75551530);
		CodeReader.CodeNames[243] = StringResolver.Decode(-75549094);
		CodeReader.CodeNames[244] = StringResolver.Decode(-75533229);
		CodeReader.CodeNames[245] = StringResolver.Decode(-75532898);
		CodeReader.CodeNames[246] = StringResolver.Decode(-75549029);
		CodeReader.CodeNames[247] = StringResolver.Decode(-75726552);
		CodeReader.CodeNames[248] = StringResolver.Decode(-75746641);
		CodeReader.CodeNames[249] = StringResolver.Decode(-75710515);
		CodeReader.CodeNames[250] = StringResolver.Decode(-75747768);
		CodeReader.CodeNames[251] = StringResolver.Decode(-75702384);
		CodeReader.CodeNames[252] = StringResolver.Decode(-75558189);
		CodeReader.CodeNames[253] = StringResolver.Decode(-75743779);
		CodeReader.CodeNames[254] = StringResolver.Decode(-75700175);
		CodeReader.CodeNames[255] = StringResolver.Decode(-75743861);
		CodeReader.CodeNames[256] = StringResolver.Decode(-75700513);
		// Final slot, index 257. After this line every element of the array has been assigned.
		CodeReader.CodeNames[257] = StringResolver.Decode(-75720307);
	}

	/// <summary>
	/// Name-to-code table shared by all subclasses, filled once by the static constructor with
	/// values 0 to 257. It is protected and not readonly, so it is one object for every reader, and
	/// a write to it would be seen by all of them.
	/// </summary>
	protected static Dictionary<string, ushort> CodeMap;

	/// <summary>
	/// Code-to-name array, the inverse of CodeMap: CodeNames[k] is the name whose CodeMap value is
	/// k. Its length is 258 after initialization, one slot per code.
	/// </summary>
	protected static string[] CodeNames;
}
