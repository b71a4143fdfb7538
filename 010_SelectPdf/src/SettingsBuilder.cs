/*
 * Builds the lookup tables that decode deflate's canonical Huffman codes, and offers a fluent
 * builder that stores typed entries in a dictionary. BuildCodeLengthTree and BuildDynamicTrees
 * clear the shared scratch arrays, call BuildTable, and turn its -3 and -5 results into a message
 * on the stream. BuildTable counts code lengths, checks them, sorts the symbols by length, then
 * writes three-int entries into one or more nested tables. Results come back through one-element
 * arrays. In SettingsBuilder each Read/With pair works on one fixed key, and every write goes
 * through SetSetting, which returns the builder so calls can be chained.
 */
using System;

/// <summary>
/// The scratch arrays are instance state reused by each build, so one instance serves one build at
/// a time.
/// </summary>
internal sealed class HuffmanTreeBuilder {
	/// <summary>
	/// Prebuilt tables that CreateFixedTrees hands out by reference to every caller.
	/// </summary>
	private static readonly int[] fixedLiteralTable;
	private static readonly int[] fixedDistanceTable;
	/// <summary>
	/// Indexed by symbol minus simpleCount, these give the base value and extra-bit count for
	/// length and distance symbols.
	/// </summary>
	private static readonly int[] lengthBase;
	private static readonly int[] lengthExtraBits;
	private static readonly int[] distanceBase;
	private static readonly int[] distanceExtraBits;
	/// <summary>
	/// Stays null until the first ResetBuffers, which uses it as the "not yet allocated" sign. Its
	/// single slot holds the running count of entries used in the tables array.
	/// </summary>
	private int[] tableCount = null;
	private int[] workValues;
	/// <summary>
	/// Slot n counts the symbols whose code length is n, for n from 0 to 15.
	/// </summary>
	private int[] bitLengthCounts;
	private int[] entry;
	private int[] tableStack;
	/// <summary>
	/// First holds where each length's symbols start in the sorted values array. Later, slot n
	/// holds the code prefix that owns the sub-table at level n.
	/// </summary>
	private int[] offsets;
	/// <summary>
	/// Returns 0 on success, -3 if the lengths oversubscribe the code space or the tables outgrow
	/// 1440 entries, and -5 if the code set is incomplete. tableBits[0] carries the requested
	/// lookup width in and the width actually used out. Each table entry is three ints: op, bit
	/// count, value.
	/// </summary>
	private int BuildTable(int[] codeLengths, int offset, int count, int simpleCount, int[] baseValues, int[] extraBits, int[] tableStart, int[] tableBits, int[] tables, int[] usedCount, int[] values) {
		int bits, code;
		int pos = 0;
		code = count;
		do {
			bitLengthCounts[codeLengths[offset + pos]]++;
			pos++;
			code--;
		} while (code != 0);
		// When every length is zero there are no codes. tableStart becomes -1 with width 0, and
		// the call still succeeds.
		if (bitLengthCounts[0] == count) {
			tableStart[0] = -1;
			tableBits[0] = 0;
			return 0;
		}
		// The lookup width is clamped between the shortest and longest lengths in use. For
		// example, a request of 9 with lengths 3 to 7 becomes 7.
		int lookupBits = tableBits[0];
		for (bits=1; bits<=15; bits++)
			if (bitLengthCounts[bits] != 0) break;
		int length = bits;
		if (lookupBits < bits) {
			lookupBits = bits;
		}
		for (code=15; code!=0; code--) {
			if (bitLengthCounts[code] != 0) break;
		}
		int maxLength = code;
		if (lookupBits > code) {
			lookupBits = code;
		}
		tableBits[0] = lookupBits;
		// Kraft check: start with 2^minLength free codes, subtract each length's count, then
		// double. For lengths {1,2,2}: 2-1=1, doubled to 2, 2-2=0, so the set is complete. A
		// negative value means too many codes.
		int dummyCodes = 1 << bits;
		while (bits < code) {
			if ((dummyCodes -= bitLengthCounts[bits]) < 0) {
				return -3;
			}
			bits++;
			dummyCodes <<= 1;
		}
		if ((dummyCodes -= bitLengthCounts[code]) < 0) {
			return -3;
		}
		// Any unused codes are counted at the longest length so the tables get filled completely.
		// They become the op-192 entries further down.
		bitLengthCounts[code] += dummyCodes;
		// offsets[l] becomes the number of symbols with a shorter length. For lengths {1,2,2},
		// offsets[1]=0 and offsets[2]=1.
		offsets[1] = bits = 0;
		pos = 1;
		int index = 2;
		while (--code != 0) {
			offsets[index] = bits += bitLengthCounts[pos];
			index++;
			pos++;
		}
		code = 0;
		pos = 0;
		// A stable sort by length that keeps symbol order within each length. This is the
		// canonical code order.
		do {
			if ((bits = codeLengths[offset + pos]) != 0) {
				values[offsets[bits]++] = code;
			}
			pos++;
		} while (++code < count);
		// The number of real codes. Dummy codes never enter values, so when pos reaches this count
		// the remaining slots are dummies.
		count = offsets[maxLength];
		offsets[0] = code = 0;
		pos = 0;
		// Level -1 means no table is open yet. shift is the number of bits already consumed by the
		// enclosing tables.
		int level = -1;
		int shift = -lookupBits;
		tableStack[0] = 0;
		int tableIndex = 0;
		int entries = 0;
		for (; length <= maxLength; length++) {
			int remaining = bitLengthCounts[length];
			while (remaining-- != 0) {
				// If the current code is longer than the open tables can resolve, a deeper
				// sub-table is opened.
				while (length > shift + lookupBits) {
					level++;
					shift += lookupBits;
					entries = maxLength - shift;
					entries = (entries > lookupBits) ? lookupBits : entries;
					int fill;
					// The sub-table starts wide enough for this length. It keeps widening while
					// the free slots left after this length's codes outnumber the codes of the
					// next length.
					if ((fill = 1 << (bits = length - shift)) > remaining + 1) {
						fill -= remaining + 1;
						index = length;
						if (bits < entries) {
							while (++bits < entries) {
								if ((fill <<= 1) <= bitLengthCounts[++index]) {
									break;
								}
								fill -= bitLengthCounts[index];
							}
						}
					}
					entries = 1 << bits;
					if (usedCount[0] + entries > 1440) {
						return -3;
					}
					tableStack[level] = tableIndex = usedCount[0];
					usedCount[0] += entries;
					// Links the new sub-table from its parent. The parent slot is chosen by the
					// next lookupBits of code, and its value is the sub-table's offset relative to
					// that slot.
					if (level != 0) {
						offsets[level] = code;
						entry[0] = (byte)bits;
						entry[1] = (byte)lookupBits;
						bits = code >> (shift - lookupBits);
						entry[2] = tableIndex - tableStack[level - 1] - bits;
						Array.Copy(entry, 0, tables, (tableStack[level - 1] + bits) * 3, 3);
					}
					else {
						tableStart[0] = tableIndex;
					}
				}
				// Leaf op: 192 marks a dummy code, 0 a literal below 256, 96 symbol 256 (deflate's
				// end of block), and 80 plus the extra-bit count a base-plus-extra symbol. The
				// code-length tree passes simpleCount 19, so all its leaves get op 0.
				entry[1] = (byte)(length - shift);
				if (pos >= count) {
					entry[0] = 192;
				} else if (values[pos] < simpleCount) {
					entry[0] = (byte)(values[pos] < 256 ? 0 : 96);
					entry[2] = values[pos++];
				}
				else {
					entry[0] = (byte)(extraBits[values[pos] - simpleCount] + 16 + 64);
					entry[2] = baseValues[values[pos++] - simpleCount];
				}
				// codes are kept bit-reversed, so the entry is copied into every slot sharing the
				// same low bits. With 3 bits and 16 slots, the entry at b goes to both b and b+8.
				int step = 1 << (length - shift);
				bits = code >> shift;
				while (bits < entries) {
					Array.Copy(entry, 0, tables, (tableIndex + bits) * 3, 3);
					bits += step;
				}
				// Reversed increment: carry from the top bit downward. For length 3, code 4
				// (reversed 001) becomes 2 (reversed 010).
				bits = 1 << (length - 1);
				while ((code & bits) != 0) {
					code ^= bits;
					bits >>= 1;
				}
				code ^= bits;
				// Closes sub-tables whose prefix no longer matches the next code.
				int mask = (1 << shift) - 1;
				while ((code & mask) != offsets[level]) {
					level--;
					shift -= lookupBits;
					mask = (1 << shift) - 1;
				}
			}
		}
		// An incomplete set is accepted only when the longest length is 1, so a single one-bit
		// code is allowed.
		return dummyCodes != 0 && maxLength != 1 ? -5 : 0;
	}
	/// <summary>
	/// Code-length alphabet: 19 symbols, all treated as plain values. An incomplete set or a zero
	/// width is reported as -3.
	/// </summary>
	internal int BuildCodeLengthTree(int[] codeLengths, int[] tableBits, int[] tableStart, int[] tables, DeflateStream stream) {
		ResetBuffers(19);
		tableCount[0]=0;
		int result = BuildTable(codeLengths, 0, 19, 19, null, null, tableStart, tableBits, tables, tableCount, workValues);
		if (result == -3) {
			stream.Message = StringTable.qdu(-1703400264);
		}
		else if (result==-5 || tableBits[0] == 0) {
			stream.Message = StringTable.qdu(-1703400342);
			result = -3;
		}
		return result;
	}
	/// <summary>
	/// Literal/length lengths fill the first literalCount slots of codeLengths and distance lengths
	/// follow them. Both builds share tables and tableCount, so the distance tables are placed
	/// after the literal ones.
	/// </summary>
	internal int BuildDynamicTrees(int literalCount, int distanceCount, int[] codeLengths, int[] literalBits, int[] distanceBits, int[] literalTable, int[] distanceTable, int[] tables, DeflateStream stream) {
		ResetBuffers(288);
		tableCount[0] = 0;
		int result = BuildTable(codeLengths, 0, literalCount, 257, lengthBase, lengthExtraBits, literalTable, literalBits, tables, tableCount, workValues);
		if (result == 0 && literalBits[0] != 0) {
			// Clears the counts again but leaves tableCount alone, so table space keeps
			// accumulating.
			ResetBuffers(288);
			result = BuildTable(codeLengths, literalCount, distanceCount, 0, distanceBase, distanceExtraBits, distanceTable, distanceBits, tables, tableCount, workValues);
			// A distance table of width 0 is accepted only when there are no length symbols, since
			// then no distances can be needed.
			if (result == 0 && (distanceBits[0] != 0 || literalCount <= 257)) {
				return 0;
			}
			if (result == -3) {
				stream.Message = StringTable.qdu(-1703357486);
			}
			else if (result == -5) {
				stream.Message = StringTable.qdu(-1703357449);
				result = -3;
			}
			else if (result != -4) {
				stream.Message = StringTable.qdu(-1703357552);
				result = -3;
			}
			return result;
		}
		if (result == -3) {
			stream.Message = StringTable.qdu(-1703400448);
		}
		else if (result != -4) {
			stream.Message = StringTable.qdu(-1703400385);
			result = -3;
		}
		return result;
	}
	/// <summary>
	/// Allocates the arrays on the first call and grows workValues when a larger alphabet is
	/// needed. It then zeroes the first size entries.
	/// </summary>
	private void ResetBuffers(int size) {
		if (tableCount==null) {
			tableCount=new int[1];
			workValues=new int[size];
			bitLengthCounts=new int[16];
			entry=new int[3];
			tableStack=new int[15];
			offsets=new int[16];
		}
		if (workValues.Length < size) {
			workValues=new int[size];
		}
		for (int i=0; i<size; i++) {
			workValues[i]=0;
		}
		for (int i=0; i<16; i++) {
			bitLengthCounts[i]=0;
		}
		for (int i=0; i<3; i++) {
			entry[i]=0;
		}
		// Copies the freshly zeroed counts into tableStack and offsets to clear them.
		Array.Copy(bitLengthCounts, 0, tableStack, 0, 15);
		Array.Copy(bitLengthCounts, 0, offsets, 0, 16);
	}
	/// <summary>
	/// Never fails. The shared static tables are handed over by reference with widths 9 and 5, so
	/// writing into them would change them for every later caller.
	/// </summary>
	internal static int CreateFixedTrees(int[] literalBits, int[] distanceBits, int[][] literalTable, int[][] distanceTable, DeflateStream stream) {
		literalBits[0] = 9;
		distanceBits[0] = 5;
		literalTable[0] = fixedLiteralTable;
		distanceTable[0] = fixedDistanceTable;
		return 0;
	}
}
public sealed class SettingsBuilder : NodeBase3<AttributeSet> {
	/// <summary>
	/// Public keys; no method in this class reads them.
	/// </summary>
	public static AttributeKey SettingKey01 = AttributeKey.afbk;
	public static AttributeKey SettingKey02 = AttributeKey.afas;
	public static AttributeKey SettingKey03 = AttributeKey.afhw;
	public static AttributeKey SettingKey04 = AttributeKey.afdb;
	public static AttributeKey SettingKey05 = AttributeKey.aepm;
	public static AttributeKey SettingKey06 = AttributeKey.aeyp;
	public static AttributeKey SettingKey07 = AttributeKey.aeon;
	public static AttributeKey SettingKey08 = AttributeKey.aeom;
	public static AttributeKey SettingKey09 = AttributeKey.aevz;
	public static AttributeKey SettingKey10 = AttributeKey.afit;
	public static AttributeKey SettingKey11 = AttributeKey.aeqn;
	public static AttributeKey SettingKey12 = AttributeKey.aeso;
	public static AttributeKey SettingKey13 = AttributeKey.aewm;
	public static AttributeKey SettingKey14 = AttributeKey.afht;
	public static AttributeKey SettingKey15 = AttributeKey.aeol;
	public static AttributeKey SettingKey16 = AttributeKey.aezj;
	public float? ReadFloatOne() {
		return base.lqq().aahb(AttributeKey.aezk);
	}
	/// <summary>
	/// Each With method wraps its argument and routes it through SetSetting, so calls chain, for
	/// example WithFloatOne(1).WithIntOne(2).
	/// </summary>
	public SettingsBuilder WithFloatOne(float value) {
		return SetSetting(AttributeKey.aezk, new NumberValue(value));
	}
	public int? ReadIntOne() {
		return base.lqq().aahc(AttributeKey.aeyj);
	}
	public SettingsBuilder WithIntOne(int value) {
		return SetSetting(AttributeKey.aeyj, new NumberValue(value));
	}
	public int? ReadIntTwo() {
		return base.lqq().aahc(AttributeKey.aeza);
	}
	public SettingsBuilder WithIntTwo(int value) {
		return SetSetting(AttributeKey.aeza, new NumberValue(value));
	}
	public float? ReadFloatTwo() {
		return base.lqq().aahb(AttributeKey.afal);
	}
	public SettingsBuilder WithFloatTwo(float value) {
		return SetSetting(AttributeKey.afal, new NumberValue(value));
	}
	public NodeList ReadListOne() {
		return base.lqq().aags(AttributeKey.aepk);
	}
	public SettingsBuilder WithListOne(NodeList value) {
		return SetSetting(AttributeKey.aepk, value);
	}
	public AttributeKey ReadSettingKey() {
		return base.lqq().aagx(AttributeKey.afgx);
	}
	public SettingsBuilder WithSettingKey(AttributeKey value) {
		return SetSetting(AttributeKey.afgx, value);
	}
	public bool? ReadBoolOne() {
		return base.lqq().aahd(AttributeKey.afci);
	}
	public SettingsBuilder WithBoolOne(bool value) {
		return SetSetting(AttributeKey.afci, BooleanValue.pku(value));
	}
	public bool? ReadBoolTwo() {
		return base.lqq().aahd(AttributeKey.afcj);
	}
	public SettingsBuilder WithBoolTwo(bool value) {
		return SetSetting(AttributeKey.afcj, BooleanValue.pku(value));
	}
	public int? ReadIntThree() {
		return base.lqq().aahc(AttributeKey.afcp);
	}
	public SettingsBuilder WithIntThree(int value) {
		return SetSetting(AttributeKey.afcp, new NumberValue(value));
	}
	public NodeList ReadListTwo() {
		return base.lqq().aags(AttributeKey.aeud);
	}
	public SettingsBuilder WithListTwo(NodeList value) {
		return SetSetting(AttributeKey.aeud, value);
	}
	public Value ReadValueOne() {
		return base.lqq().tja(AttributeKey.aelx);
	}
	public SettingsBuilder WithValueOne(Value value) {
		return SetSetting(AttributeKey.aelx, value);
	}
	public Value ReadValueTwo() {
		return base.lqq().tja(AttributeKey.aely);
	}
	public SettingsBuilder WithValueTwo(Value value) {
		return SetSetting(AttributeKey.aely, value);
	}
	public Value ReadValueThree() {
		return base.lqq().tja(AttributeKey.afmr);
	}
	public SettingsBuilder WithValueThree(Value value) {
		return SetSetting(AttributeKey.afmr, value);
	}
	public Value ReadValueFour() {
		return base.lqq().tja(AttributeKey.afmt);
	}
	public SettingsBuilder WithValueFour(Value value) {
		return SetSetting(AttributeKey.afmt, value);
	}
	public Value ReadValueFive() {
		return base.lqq().tja(AttributeKey.aflu);
	}
	public SettingsBuilder WithValueFive(Value value) {
		return SetSetting(AttributeKey.aflu, value);
	}
	public Value ReadValueSix() {
		return base.lqq().tja(AttributeKey.aflv);
	}
	public SettingsBuilder WithValueSix(Value value) {
		return SetSetting(AttributeKey.aflv, value);
	}
	public Value ReadValueSeven() {
		return base.lqq().tja(AttributeKey.aewj);
	}
	public SettingsBuilder WithValueSeven(Value value) {
		return SetSetting(AttributeKey.aewj, value);
	}
	public float? ReadFloatThree() {
		return base.lqq().aahb(AttributeKey.aetz);
	}
	public SettingsBuilder WithFloatThree(float value) {
		return SetSetting(AttributeKey.aetz, new NumberValue(value));
	}
	public float? ReadFloatFour() {
		return base.lqq().aahb(AttributeKey.afiq);
	}
	public SettingsBuilder WithFloatFour(float value) {
		return SetSetting(AttributeKey.afiq, new NumberValue(value));
	}
	public bool? ReadBoolThree() {
		return base.lqq().aahd(AttributeKey.afhs);
	}
	public SettingsBuilder WithBoolThree(bool value) {
		return SetSetting(AttributeKey.afhs, BooleanValue.pku(value));
	}
	public Value ReadValueEight() {
		return base.lqq().tja(AttributeKey.aeml);
	}
	public SettingsBuilder WithValueEight(Value value) {
		return SetSetting(AttributeKey.aeml, value);
	}
	public Value ReadValueNine() {
		return base.lqq().tja(AttributeKey.afir);
	}
	public SettingsBuilder WithValueNine(Value value) {
		return SetSetting(AttributeKey.afir, value);
	}
	public float? ReadFloatFive() {
		return base.lqq().aahb(AttributeKey.aena);
	}
	public SettingsBuilder WithFloatFive(float value) {
		return SetSetting(AttributeKey.aena, new NumberValue(value));
	}
	public float? ReadFloatSix() {
		return base.lqq().aahb(AttributeKey.aenb);
	}
	public SettingsBuilder WithFloatSix(float value) {
		return SetSetting(AttributeKey.aenb, new NumberValue(value));
	}
	public bool? ReadBoolFour() {
		return base.lqq().aahd(AttributeKey.aekb);
	}
	public SettingsBuilder WithBoolFour(bool value) {
		return SetSetting(AttributeKey.aekb, BooleanValue.pku(value));
	}
	public bool? ReadBoolFive() {
		return base.lqq().aahd(AttributeKey.afll);
	}
	public SettingsBuilder WithBoolFive(bool value) {
		return SetSetting(AttributeKey.afll, BooleanValue.pku(value));
	}
	/// <summary>
	/// Stores one of two keys instead of a boolean. ReadFlag maps them back.
	/// </summary>
	public SettingsBuilder WithBoolSix(bool value) {
		return SetSetting(AttributeKey.afng, value? AttributeKey.afcg : AttributeKey.afcf);
	}
	/// <summary>
	/// Returns null for a missing entry or any key other than the two that WithBoolSix writes.
	/// </summary>
	public bool? ReadFlag() {
		AttributeKey name = base.lqq().aagx(AttributeKey.afng);
		if (AttributeKey.afcg.Equals(name))
			return true;
		if (AttributeKey.afcf.Equals(name))
			return false;
		return null;
	}
	/// <summary>
	/// Stored as a two-item list with x first.
	/// </summary>
	public SettingsBuilder WithPoint(float x, float y) {
		NodeList list = new NodeList();
		list.piq(new NumberValue(x));
		list.piq(new NumberValue(y));
		return SetSetting(AttributeKey.aewk, list);
	}
	/// <summary>
	/// Returns {x, y} only when the list exists, has exactly two items and both pass adqq. Any
	/// other stored shape reads as null.
	/// </summary>
	public float[] ReadPoint() {
		NodeList list = base.lqq().aags(AttributeKey.aewk);
		if (list != null) {
			if (list.wlb() == 2 && list.piq(0).adqq() && list.piq(1).adqq()) {
				return new float[] { list.wlf(0).ida(), list.wlf(1).ida() };
			}
		}
		return null;
	}
	/// <summary>
	/// Every write goes through here. It stores the value under key, calls ujm, and returns this
	/// for chaining.
	/// </summary>
	public SettingsBuilder SetSetting(AttributeKey key, Value value) {
		base.lqq().aagt(key, value);
		this.ujm();
		return this;
	}
	public override void Clear() {
		base.Clear();
	}
	protected internal override bool IsFixed() {
		return true;
	}
}
