/*
 * Expands deflate-coded literal, length and distance symbols into a circular output window. A
 * resumable state machine does this work and hands it to a faster loop whenever enough input and
 * window space remain. The state machine copies the input position, bit buffer and window position
 * into locals. It writes them back to the DataStream and Inflater2 before every return or
 * hand-off, so both loops always see the same shared state. Static helpers pack and unpack bytes
 * and two-bit and four-bit fields in uint words, and build state objects with default sizes when a
 * non-positive size is requested. Plain holders keep per-channel and per-component settings, and a
 * reader feeds a seekable stream to the decoder in 4096-byte chunks.
 */
using System;

		#region File
/// <summary>
/// Holds a level, offset, mode and sample list, each read and written through a getter and setter
/// pair with the same name. A new instance starts at offset 0, mode 1 and an empty sample list,
/// with only the level taken from the caller.
/// </summary>
internal sealed class ChannelState {
   private int level;
   public ChannelState(int initialLevel) {
   		Level(initialLevel);
   		Offset(0);
   		Mode(1);
   		baseValue=0;
   		scale=1;
   		Samples(new System.Collections.Generic.List<float>());
   }
   internal int Level() {
   		return level;
   }
   internal void Level(int value) {
   		level = value;
   }
   private int offset;
   internal int Offset() {
   		return offset;
   }
   internal void Offset(int value) {
   		offset = value;
   }
   private int mode;
   internal int Mode() {
   		return mode;
   }
   internal void Mode(int value) {
   		mode = value;
   }
   private System.Collections.Generic.List<float> samples;
   internal System.Collections.Generic.List<float> Samples() {
   		return samples;
   }
   internal void Samples(System.Collections.Generic.List<float> value) {
   		samples = value;
   }
private float baseValue;
private float scale;
}
		#endregion
		#region File
/// <summary>
/// Decodes one deflate block's symbols against a literal/length table and a distance table. Each
/// table is a flat int array of triples (operation, bits to drop, value). The mode field and the
/// length, distance, need and table fields survive between calls, so a call that runs out of input
/// or window space resumes exactly where it stopped.
/// </summary>
internal sealed class InflateCodes {
	/// <summary>
	/// bitMasks[n] equals (1 &lt;&lt; n) - 1 for n from 0 to 16 and keeps the low n bits, e.g.
	/// bitMasks[5] is 31.
	/// </summary>
	private static readonly int[] bitMasks = {0, 1, 3, 7, 15, 31, 63, 127, 255, 511, 1023, 2047, 4095, 8191, 16383, 32767, 65535};

	internal int mode;
	internal int length; //剩余或更多的值
	internal int[] table; //表格值
	internal int tableIndex; // 表指数
	internal int need; //bit计数
	internal int literal; //压缩字节
	internal int extraBits; //更多的位
	internal int distance; //复制源的距离
	internal byte lookupBits;
	internal byte distanceBits;
	internal int[] literalTree;
	internal int literalTreeIndex;
	internal int[] distanceTree;
	internal int distanceOffset;
	/// <summary>
	/// Stores both trees with explicit start offsets into their arrays; the other constructor is
	/// the same with both offsets fixed at 0.
	/// </summary>
	internal InflateCodes(int literalBitCount, int distanceBitCount, int[] literalCodes, int literalIndex, int[] distanceCodes, int distanceIndex, DataStream stream) {
		mode=0;
		lookupBits=(byte)literalBitCount;
		distanceBits=(byte)distanceBitCount;
		literalTree=literalCodes;
		literalTreeIndex=literalIndex;
		distanceTree=distanceCodes;
		distanceOffset=distanceIndex;
	}
	internal InflateCodes(int literalBitCount, int distanceBitCount, int[] literalCodes, int[] distanceCodes, DataStream stream) {
		mode=0;
		lookupBits=(byte)literalBitCount;
		distanceBits=(byte)distanceBitCount;
		literalTree=literalCodes;
		literalTreeIndex=0;
		distanceTree=distanceCodes;
		distanceOffset=0;
	}
/// <summary>
/// Each pass of the loop dispatches on mode. Leaving the switch by break re-enters the loop under
/// the new mode, and every return first writes the locals back and passes the result through
/// inflater.Flush.
/// </summary>
internal int Process(Inflater2 inflater, DataStream stream, int result) {
		int writeIndex,  bitCount,  inputIndex;
		int bitBuffer = 0;
		bitCount = 0; inputIndex = 0;
		// 本地副本
		inputIndex = stream.ygh; int available = stream.ygi; //输入指针，可用的输入
		bitBuffer = inflater.BitBuffer; bitCount = inflater.apcy;//持有者和它持有的比特
		// Free window space: if writeIndex is below apdd it is apdd - writeIndex - 1, otherwise
		// WindowSize - writeIndex, e.g. WindowSize 32768, writeIndex 100, apdd 50 gives 32668,
		// while writeIndex 10, apdd 50 gives 39.
		writeIndex = inflater.apde; int space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex); // 输出指针,保持空间
		while (true) {
			switch (mode) {
				case 0:
					// 258 is the longest match deflate can emit, so any single copy fits, and 10
					// input bytes cover the longest code with its extra bits; ProcessFast reads
					// input without checking availability and depends on this check.
					if ((space >= 258 && (available >= 10))) {
						//还原变量到持有者
						inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
						stream.ygi = available;
						// Adds the number of bytes consumed since the last write-back to ygj
						// before moving ygh forward, so ygj keeps a running total.
						stream.ygj += (inputIndex - stream.ygh);
						stream.ygh = inputIndex;
						inflater.apde = writeIndex;
						result = ProcessFast(lookupBits, distanceBits, literalTree, literalTreeIndex, distanceTree, distanceOffset, inflater, stream);
						inputIndex = stream.ygh;
						available = stream.ygi;
						bitBuffer = inflater.BitBuffer; bitCount = inflater.apcy;
						writeIndex = inflater.apde; space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);

						if ((result != 0))
						{
							// ProcessFast returns 1 at the end-of-block code and -3 on a bad code;
							// either stops the fast path, otherwise decoding falls through to the
							// slow path for the next symbol.
							mode = (result == 1 ? 7 : 9);
							break;
						}
					}

					need = lookupBits;

					table = literalTree;
					tableIndex = literalTreeIndex;
					mode=1;
					goto case 1;
				case 1:
					// 得到bit
					for (;!(bitCount >= need); bitCount += 8) {
						// When a byte is available the result is reset to 0; when none is, state
						// is saved with mode unchanged so the next call re-enters this same case
						// and keeps collecting bits.
						if (available != 0) {
							result = 0;
						}
						else {
							inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
							stream.ygi = available;
							stream.ygj += (inputIndex - stream.ygh);
							stream.ygh = inputIndex;
							inflater.apde = writeIndex;
							return inflater.Flush(stream, result);
						}

						available--;
						bitBuffer |= ((int)(stream.ygg[inputIndex++] & 255) << bitCount);
					}

					// Picks the triple for the low need bits, e.g. tableIndex 0, need 9 and low
					// bits 419 give index 1257, so the operation is at 1257, the bit count at 1258
					// and the value at 1259.
					int index = (tableIndex + (bitBuffer & bitMasks[need])) * 3;

					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, table[index + 1]);
					bitCount -= table[index + 1];
					int entry = table[index];
					// Operation 0 is a literal byte, bit 16 a length base whose low four bits give
					// the extra-bit count, bit 64 clear a link to a subtable, bit 32 the end of
					// the block, and anything else an invalid code.
					if ((entry == 0)) {
						literal=table[index + 2];
						mode=6;
						break;
					}

					if (((entry & 16) != 0))
					{
						extraBits=entry & 15;
						length=table[index + 2];
						mode=2;
						break;
					}

					if (((entry & 64) == 0)) {
						// 接下来的表
						need = entry;
						// The subtable is indexed relative to the current triple; need now holds
						// the operation value as the number of bits for the next lookup, and the
						// loop re-enters this case.
						tableIndex = index / 3 + table[index + 2];
						break;
					}

					if (((entry & 32) != 0))
					{
						mode=7;
						goto case 7;
					}

					mode=9;
					stream.ygo = StringResolver.Decode(-75523906);
					result = -3;
					inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
					stream.ygi = available;
					stream.ygj += (inputIndex - stream.ygh);
					stream.ygh = inputIndex;
					inflater.apde = writeIndex;
					return inflater.Flush(stream, result);
				case 2:
					for (; !(bitCount >= extraBits); bitCount += 8) {
						if (available != 0) {
							result = 0;
						}
						else {
							inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
							stream.ygi = available;
							stream.ygj += (inputIndex - stream.ygh);
							stream.ygh = inputIndex;
							inflater.apde = writeIndex;
							return inflater.Flush(stream, result);
						}

						available--;
						bitBuffer |= ((int)(stream.ygg[inputIndex++] & 255) << bitCount);
					}

					// Adds the extra bits to the length base, e.g. base 13 with one extra bit set
					// gives 14.
					length += (bitBuffer & bitMasks[extraBits]);
					bitBuffer >>= extraBits;
					bitCount -= extraBits;
					need=distanceBits;
					table=distanceTree;
					tableIndex=distanceOffset;
					mode=3;
					goto case 3;
				case 3:
					for (; !(bitCount >= need); bitCount += 8) {
						if (available != 0) {
							result = 0;
						}
						else {
							inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
							stream.ygi = available;
							stream.ygj += (inputIndex - stream.ygh);
							stream.ygh = inputIndex;
							inflater.apde = writeIndex;
							return inflater.Flush(stream, result);
						}

						available--;
						bitBuffer |= ((int)(stream.ygg[inputIndex++] & 255) << bitCount);
					}

					// Same triple lookup as the literal case, but against the distance tree; here
					// end-of-block and literal codes are not valid and fall to the error branch.
					index = (tableIndex + (bitBuffer & bitMasks[need])) * 3;
					bitBuffer >>= table[index + 1];
					bitCount -= table[index + 1];
					entry = table[index];
					if (((entry & 16) != 0))
					{
						extraBits=entry & 15;
						distance=table[index + 2];
						mode=4;
						break;
					}

					if (((entry & 64) == 0)) {
						// 接下来的表
						need = entry;
						tableIndex = index / 3 + table[index + 2];
						break;
					}

					mode=9;
					stream.ygo = StringResolver.Decode(-75524004);//无效的距离代码
					result = -3;
					inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
					stream.ygi = available;
					stream.ygj += (inputIndex - stream.ygh);
					stream.ygh = inputIndex;
					inflater.apde = writeIndex;
					return inflater.Flush(stream, result);
				case 4:
					for (; !(bitCount >= extraBits); bitCount += 8) {
						if (available != 0) {
							result = 0;
						}
						else {
							inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
							stream.ygi = available;
							stream.ygj += inputIndex - stream.ygh;
							stream.ygh = inputIndex;
							inflater.apde = writeIndex;
							return inflater.Flush(stream, result);
						}

						available--;
						bitBuffer |= (stream.ygg[inputIndex++] & 255) << bitCount;
					}

					// distance is the base plus the extra bits, measured backwards from writeIndex
					// in the circular window.
					distance += (bitBuffer & bitMasks[extraBits]);
					bitBuffer >>= extraBits;
					bitCount -= extraBits;
					mode=5;
					goto case 5;
				case 5:
					// A distance larger than writeIndex wraps to the window end, e.g. writeIndex
					// 5, distance 10, WindowSize 32768 gives copyFrom 32763.
					int copyFrom = writeIndex - distance;
// 如果 need copy 来自缓冲区前面
					while (copyFrom < 0)
					{
						copyFrom += inflater.WindowSize;
					}

					while (length != 0)
					{
						// When the window is full, writing first wraps to 0 if it stands at the
						// end and apdd is non-zero; otherwise Flush is called to free space, and
						// if none appears the method saves state and returns with length still
						// pending.
						if ((space == 0)) {
							if (((writeIndex == inflater.WindowSize) && (inflater.apdd != 0)))
							{
								writeIndex = 0;
								space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);
							}

							if ((space == 0)) {
								inflater.apde = writeIndex;
								result = inflater.Flush(stream, result);
								writeIndex = inflater.apde; space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);
								if (((writeIndex == inflater.WindowSize) && (inflater.apdd != 0)))
								{
									writeIndex = 0;
									space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);
								}

								if ((space == 0)) {
									inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
									stream.ygi = available;
									stream.ygj += inputIndex - stream.ygh;
									stream.ygh = inputIndex;
									inflater.apde = writeIndex;
									return inflater.Flush(stream, result);
								}
							}
						}

						// The copy is byte by byte so that a distance shorter than the length
						// repeats bytes just written; copyFrom wraps to 0 at the window end.
						inflater.Window[writeIndex++] = inflater.Window[copyFrom++];
						space--;
						if ((copyFrom == inflater.WindowSize))
						{
							copyFrom = 0;
						}

						length--;
					}
					mode=0;
					continue;
				case 6:
					// A literal needs one free byte and uses the same wrap-then-flush sequence as
					// the copy case before writing.
					if ((space == 0)) {
						if (((writeIndex == inflater.WindowSize) && (inflater.apdd != 0)))
						{
							writeIndex = 0;
							space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);
						}

						if ((space == 0)) {
							inflater.apde = writeIndex;
							result = inflater.Flush(stream, result);
							writeIndex = inflater.apde; space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);
							if (((writeIndex == inflater.WindowSize) && (inflater.apdd != 0)))
							{
								writeIndex = 0;
								space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);
							}

							if ((space == 0)) {
								inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
								stream.ygi = available;
								stream.ygj += inputIndex - stream.ygh;
								stream.ygh = inputIndex;
								inflater.apde = writeIndex;
								return inflater.Flush(stream, result);
							}
						}
					}

					result = 0;
					inflater.Window[writeIndex++] = (byte)literal;
					space--;
					mode=0;
					goto case 0;

					case 7:
						// More than seven buffered bits means a whole byte was read ahead past the
						// end code, so it is handed back to the input.
						if ((bitCount > 7))
						{
							bitCount -= 8;
							available++;
							inputIndex--;
						}

						inflater.apde = writeIndex;
						result = inflater.Flush(stream, result);
						writeIndex = inflater.apde; space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex);
						// If Flush leaves apdd and apde different, output is still pending; the
						// method returns and the next call repeats this case before reporting 1.
						if ((inflater.apdd != inflater.apde))
						{
							inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
							stream.ygi = available;
							stream.ygj += inputIndex - stream.ygh;
							stream.ygh = inputIndex;
							inflater.apde = writeIndex;
							return inflater.Flush(stream, result);
						}

						mode=8;
						goto case 8;
						case 8:
							result = 1;
							inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
							stream.ygi = available;
							stream.ygj += inputIndex - stream.ygh;
							stream.ygh = inputIndex;
							inflater.apde = writeIndex;
							return inflater.Flush(stream, result);
							case 9:
								result = -3;
								inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
								stream.ygi = available;
								stream.ygj += inputIndex - stream.ygh;
								stream.ygh = inputIndex;
								inflater.apde = writeIndex;
								return inflater.Flush(stream, result);
								default:
									result = -2;
									inflater.BitBuffer = bitBuffer; inflater.apcy = bitCount;
									stream.ygi = available;
									stream.ygj += inputIndex - stream.ygh;
									stream.ygh = inputIndex;
									inflater.apde = writeIndex;
									return inflater.Flush(stream, result);
							}
						}
		}

		/// <summary>
		/// Has no body, so calling it changes no state.
		/// </summary>
		internal void Reset(DataStream stream) {
		}

		/// <summary>
		/// Decodes symbols until window space drops below 258 or input below 10 bytes, returning 0
		/// for that case, 1 at the end-of-block code and -3 on an invalid code. Before every return
		/// it hands unused whole bytes back to the input.
		/// </summary>
		internal int ProcessFast(int literalBitCount, int distanceBitCount, int[] literalCodes, int literalIndex, int[] distanceCodes, int distanceIndex, Inflater2 inflater, DataStream stream) {
			int count,  bitCount,  writeIndex,  entry,  copyFrom,  bitBuffer,  lookup,  available;
			int inputIndex = stream.ygh; available = stream.ygi; //输入指针，可用的输入
			bitBuffer = inflater.BitBuffer; bitCount = inflater.apcy; //持有者和它持有的比特
			writeIndex = inflater.apde; int[] tree; int treeIndex; int space = (writeIndex < inflater.apdd ? inflater.apdd - writeIndex - 1 : inflater.WindowSize - writeIndex) //输出指针，空间可用
			; int distance; int literalMask = bitMasks[literalBitCount]; int distanceMask = bitMasks[distanceBitCount];
			while (true) {
				// Tops the bit buffer up to at least 20 bits without checking available, relying
				// on the caller's guarantee of at least 10 input bytes.
				while (!(bitCount >= 20))
				{
					available--;
					bitBuffer |= (stream.ygg[inputIndex++] & 255) << bitCount;
					bitCount += 8;
				}

				lookup = bitBuffer & literalMask;
				tree = literalCodes; treeIndex = literalIndex;
				// A zero operation from the first lookup is a literal, written straight to the
				// window without entering the inner loop.
				if ((entry = tree[(treeIndex + lookup) * 3])==0) {
					bitBuffer >>= tree[((treeIndex + lookup) * 3) + 1];
					bitCount -= tree[((treeIndex + lookup) * 3) + 1];
					inflater.Window[writeIndex++] = (byte)tree[((treeIndex + lookup) * 3) + 2];
					space--;
				}
				else {
					do {
						bitBuffer >>= tree[((treeIndex + lookup) * 3) + 1];
						bitCount -= tree[((treeIndex + lookup) * 3) + 1];
						if (((entry & 16) != 0)) {
							entry &= 15;
							// count is the length base plus entry extra bits, after which at least
							// 15 bits are loaded for the distance code.
							count = (tree[((treeIndex + lookup) * 3) + 2] + (bitBuffer & bitMasks[entry]));
							bitBuffer >>= entry;
							bitCount -= entry;
							for (; bitCount < 15; bitCount += 8) {
								available--;
								bitBuffer |= (stream.ygg[inputIndex++] & 255) << bitCount;
							}

							lookup = bitBuffer & distanceMask;
							tree = distanceCodes; treeIndex = distanceIndex;
							entry = tree[(treeIndex + lookup) * 3];
							while (true) {
								bitBuffer >>= tree[((treeIndex + lookup) * 3) + 1];
								bitCount -= tree[((treeIndex + lookup) * 3) + 1];
								if (((entry & 16) != 0)) {
									entry &= 15;
									for (; bitCount < entry; bitCount += 8) {
										available--;
										bitBuffer |= (stream.ygg[inputIndex++] & 255) << bitCount;
									}

									// Extra distance bits are loaded only when fewer than entry
									// remain, then added to the distance base.
									distance = tree[((treeIndex + lookup) * 3) + 2] + (bitBuffer & bitMasks[entry]);
									bitBuffer >>= entry;
									bitCount -= entry;
									// Space is reduced by the whole length up front, since the
									// caller's 258-byte margin guarantees the copy fits.
									space -= count;
									if ((writeIndex >= distance))
									{
										copyFrom = writeIndex - distance;
										// The first two bytes are copied separately; with distance
										// 1 they must go one at a time, since the second byte
										// reads the first.
										if (((writeIndex - copyFrom > 0) && (2 > (writeIndex - copyFrom))))
										{
											inflater.Window[writeIndex++] = inflater.Window[copyFrom++];
											inflater.Window[writeIndex++] = inflater.Window[copyFrom++];
											count -= 2;
										}
										else {
											System.Buffer.BlockCopy(inflater.Window, copyFrom, inflater.Window, writeIndex, 2);
											writeIndex += 2;
											copyFrom += 2;
											count -= 2;
										}
									}
									else {
										copyFrom = writeIndex - distance;
										// The source lies before the window start, so it wraps to
										// the end, and entry becomes the number of bytes up to the
										// end, e.g. writeIndex 3, distance 8, WindowSize 32768
										// gives copyFrom 32763 and entry 5.
										do { copyFrom += inflater.WindowSize; } while (copyFrom < 0);
										entry = inflater.WindowSize - copyFrom;
										if ((count > entry))
										{
											count -= entry;
											if (((writeIndex - copyFrom > 0) && (entry > (writeIndex - copyFrom))))
											{
												do { inflater.Window[writeIndex++] = inflater.Window[copyFrom++]; } while (--entry != 0);
											}
											else {
												System.Buffer.BlockCopy(inflater.Window, copyFrom, inflater.Window, writeIndex, entry);
												writeIndex += entry;
												copyFrom += entry; entry = 0;
											}

											copyFrom = 0;
										}
									}

									// When the source is behind the write position by less than
									// count, the regions overlap and the copy goes byte by byte so
									// a short pattern repeats, e.g. distance 1 and count 5 writes
									// one byte five times; otherwise Buffer.BlockCopy copies the
									// whole run.
									if (((writeIndex - copyFrom > 0) && (count > (writeIndex - copyFrom))))
									{
										do { inflater.Window[writeIndex++] = inflater.Window[copyFrom++]; } while (--count != 0);
										break;
									}

									System.Buffer.BlockCopy(inflater.Window, copyFrom, inflater.Window, writeIndex, count);
									writeIndex += count;
									copyFrom += count;
									count = 0;
									break;
								}

								if (((entry & 64) != 0))
								{
									stream.ygo = StringResolver.Decode(-75524004);//无效的距离代码
									//释放输入和输出
									count = stream.ygi - available;
									count = ((bitCount >> 3) < count ? bitCount >> 3 : count);
									available += count;
									inputIndex -= count;
									bitCount -= count << 3;
									inflater.BitBuffer = bitBuffer;
									inflater.apcy = bitCount;
									stream.ygi = available;
									stream.ygj += (inputIndex - stream.ygh);
									stream.ygh = inputIndex;
									inflater.apde = writeIndex;
									return -3;
								}

								// A distance subtable link: the next lookup adds the link value
								// and the next entry bits to the current position.
								lookup += tree[((treeIndex + lookup) * 3) + 2];
								lookup += (bitBuffer & bitMasks[entry]);
								entry = tree[(treeIndex + lookup) * 3];
							}

							break;
						}

						if (((entry & 64) != 0))
						{
							if ((((entry & 32) != 0)))
							{
								// Bytes consumed by this call, capped at the whole bytes still in
								// the bit buffer, go back to the input, e.g. 21 bits held and 12
								// bytes consumed return 2 bytes and leave 5 bits.
								count = stream.ygi - available;
								count = ((bitCount >> 3) < count ? bitCount >> 3 : count);
								available += count;
								inputIndex -= count;
								bitCount -= count << 3;
								inflater.BitBuffer = bitBuffer;
								inflater.apcy = bitCount;
								stream.ygi = available;
								stream.ygj += (inputIndex - stream.ygh);
								stream.ygh = inputIndex;
								inflater.apde = writeIndex;
								return 1;
							}

							stream.ygo = StringResolver.Decode(-75523906);
							//Release输入和输出
							count = stream.ygi - available;
							count = ((bitCount >> 3) < count ? bitCount >> 3 : count);
							available += count;
							inputIndex -= count;
							bitCount -= count << 3;
							inflater.BitBuffer = bitBuffer;
							inflater.apcy = bitCount;
							stream.ygi = available;
							stream.ygj += (inputIndex - stream.ygh);
							stream.ygh = inputIndex;
							inflater.apde = writeIndex;
							return -3;
						}

						// A literal/length subtable link, followed the same way; a literal found
						// there ends this symbol.
						lookup += tree[((treeIndex + lookup) * 3) + 2];
						lookup += (bitBuffer & bitMasks[entry]);
						entry = tree[(treeIndex + lookup) * 3];
						if (entry == 0)
						{
							bitBuffer >>= tree[((treeIndex + lookup) * 3) + 1];
							bitCount -= tree[((treeIndex + lookup) * 3) + 1];
							inflater.Window[writeIndex++] = (byte)tree[((treeIndex + lookup) * 3) + 2];
							space--;
							break;
						}
					} while (true);
				}

				// Checked after each symbol, so the loop stops while the caller's guarantees for a
				// full symbol still hold.
				if (space < 258 || available < 10)
				{
					break;
				}
			}

			// 释放输入Bit
			count = stream.ygi - available;
			// Whole bytes left in the bit buffer are given back, so that the slow path or the next
			// block reads them again.
			count = ((bitCount >> 3) < count ? bitCount >> 3 : count);
			available += count;
			inputIndex -= count;
			bitCount -= count << 3;
			inflater.BitBuffer = bitBuffer;
			inflater.apcy = bitCount;
			stream.ygi = available;
			stream.ygj += (inputIndex - stream.ygh);
			stream.ygh = inputIndex;
			inflater.apde = writeIndex;
			return 0;
		}
}
	#endregion
	#region File
internal static class BitHelpers {
	internal static int[] bitLengths;
	internal static int literalCount;
	internal static int distanceCount;
	internal static int codeLengthCount;
	internal static int tableBits;
	internal static int maxBits;
	internal static int minBits;
	internal static int stepSize;
	internal static int shiftBits;
	internal static int codeCount;
	internal static int windowBits;
	internal static int lookupMask;
	internal static int hashShift;
	internal static int blockSize;
	internal static int matchLength;
	internal static int matchStart;
	internal static int lookAhead;
	internal static int chainLength;
	internal static int niceLength;
	internal static uint[] prevTable;
	internal static uint[] hashTable;
	/// <summary>
	/// An int, uint or float gives its four bytes reversed on little-endian hosts before being read
	/// back, so the result is the byte-swapped value, e.g. int 1 gives 0x01000000.
	/// </summary>
	internal static uint ToBits(object value) {
		byte[] bytes = null;
		if ((value is int))
		{
			bytes = System.BitConverter.GetBytes((int)(value));
		}

		if ((value is uint))
		{
			bytes = System.BitConverter.GetBytes((uint)(value));
		}

		if ((value is char))
		{
			bytes = System.BitConverter.GetBytes((uint)(char)(value));
		}

		if ((value is float))
		{
			bytes = System.BitConverter.GetBytes((float)(value));
		}

		if (System.BitConverter.IsLittleEndian)
		{
			System.Array.Reverse(bytes);
		}

		return System.BitConverter.ToUInt32(bytes, 0);
	}

	/// <summary>
	/// Returns the bytes most significant first on little-endian hosts, e.g. 0x11223344 gives 11,
	/// 22, 33, 44.
	/// </summary>
	internal static byte[] ToBytes(uint value) {
		byte[] bytes = System.BitConverter.GetBytes(value);
		if (System.BitConverter.IsLittleEndian)
		{
			System.Array.Reverse(bytes);
		}

		return bytes;
	}

	/// <summary>
	/// XOR with 30 flips bits 1 to 4 and undoes itself, e.g. 5 gives 27 and 27 gives 5.
	/// </summary>
	internal static int Scramble(int value) {
		return value ^ 30;
	}

	internal static void SetBitString(ref uint[] values, int index, int bit) {
		// A bit above 31 moves to a later word, e.g. bit 40 at index 2 becomes bit 8 of word 3.
		if (bit > 31)
		{
			index += (bit / 32);
			bit = bit % 32;
		}

		string text = System.Convert.ToString((long)(values[index]), 2);
		for (; text.Length < 32; text = StringResolver.Decode(-75684773) + text) ;
		char[] chars = text.ToCharArray();
		chars[bit] = '0';
		text = new string(chars);
		uint result = System.Convert.ToUInt32(text, 2);
		values[index] = result;
	}

	internal static void SetBit(ref uint value, int bit) {
		if (bit > 31)
		{
			return;
		}

		string text = System.Convert.ToString((long)(value), 2);
		for (; text.Length < 32; text = StringResolver.Decode(-75684773) + text) ;
		char[] chars = text.ToCharArray();
		chars[bit] = '0';
		text = new string(chars);
		uint result = System.Convert.ToUInt32(text, 2);
		value = result;
	}

	internal static uint GetBitChar(uint[] values, int index, int bit) {
		// Splits the bit into a word and a position within the binary text, e.g. index 0 and bit
		// 33 read word 1 at position 1.
		int position = bit % 32;
		int word = index + (bit / 32);
		string text = System.Convert.ToString((long)(values[word]), 2);
		for (; text.Length < 32; text = StringResolver.Decode(-75684773) + text) ;
		return uint.Parse((text.Substring(position, 1)));
	}

	internal static uint GetPair(uint value, int index) {
		// Two-bit fields count from the top, e.g. index 0 reads bits 31 and 30, so 0xC0000000
		// gives 3; only the low four index bits are used.
		return (value >> (2 * (15 - (index & 15)))) & 3u;
	}

	internal static uint GetNibble(uint value, int index) {
		// Four-bit fields count from the top, e.g. 0x12345678 with index 1 gives 2; only the low
		// three index bits are used.
		return (value >> (4 * (7 - (index & 7)))) & 15u;
	}

	internal static void SetTopBit(ref uint value, int bit) {
		// The bit counts from the top and only its low five bits are used, e.g. bit 0 sets
		// 0x80000000 and bit 33 sets 0x40000000.
		value |= (0x80000000u >> (bit & 31));
	}

	internal static void SetNibble(ref uint[] values, int index, uint value) {
		uint word = values[index] >> 3;
		word |= ((uint)(value & 15) << (28 - (4 * (index & 7))));
		values[index] = word;
	}

	internal static void SetPair(ref uint[] values, int index, uint value) {
		uint word = values[index] >> 4;
		word |= ((uint)(value & 3) << (30 - (2 * (index & 15))));
		values[index] = word;
	}

	internal static uint GetWord(uint[] values, int index) {
		return values[index];
	}

	internal static uint GetByte(uint value, int index) {
		// Uses host byte order, so on little-endian hosts index 0 is the lowest byte, e.g.
		// 0x11223344 with index 0 gives 0x44.
		return System.BitConverter.GetBytes(value)[index];
	}

	internal static void SetByte(ref uint[] values, int index, uint value) {
		byte b0,  b1,  b2,  b3;
		// Byte index 5 selects word 1 and slot 1. Slot 0 replaces bytes[3], so on little-endian
		// hosts slots count from the most significant byte, and only the low eight bits of value
		// are stored.
		int slot = index % 4; int word = index / 4;
		byte[] bytes = System.BitConverter.GetBytes(values[word]);
		b3 = bytes[3];
		b2 = bytes[2]; b1 = bytes[1]; b0 = bytes[0];
		switch (slot)
		{
			case 0:
				b3 = (byte)value;
				break;
			case 1:
				b2 = (byte)value;
				break;
			case 2:
				b1 = (byte)value;
				break;
			case 3:
				b0 = (byte)value;
				break;
		}

		byte[] result = new byte[] { b0, b1, b2, b3 };
		values[word] = System.BitConverter.ToUInt32(result, 0);
	}

	internal static void SetShort(ref uint[] values, int index, short value) {
		byte b0,  b1,  b2,  b3;
		// Uses the same word and slot layout as SetByte, and the cast keeps only the low byte of
		// the short.
		int slot = index % 4; int word = index / 4;
		byte[] bytes = System.BitConverter.GetBytes(values[word]);
		b3 = bytes[3];
		b2 = bytes[2]; b1 = bytes[1]; b0 = bytes[0];
		switch (slot)
		{
			case 0:
				b3 = (byte)value;
				break;
			case 1:
				b2 = (byte)value;
				break;
			case 2:
				b1 = (byte)value;
				break;
			case 3:
				b0 = (byte)value;
				break;
		}

		byte[] result = new byte[] { b0, b1, b2, b3 };
		values[word] = System.BitConverter.ToUInt32(result, 0);
	}

	internal static short GetShort(uint[] values, int index) {
		return (short)(values[index] ^ 2u);
	}

	internal static FrameState CreateStream(int size) {
		// A non-positive size becomes 20 for both the frame and its owner table. The exception is
		// thrown only if CreateTable yields null.
		if (size <= 0)
		{
			size = 20;
		}

		FrameState state = new FrameState(size);
		state.Owner(CreateTable(size));
		if (state.Owner() == null) {
			throw new System.Exception();
		}

		return state;
	}

	/// <summary>
	/// A non-positive size becomes 50; the other factories below apply the same rule with their own
	/// default.
	/// </summary>
	internal static BufferState CreateTable(int size) {
		if (size <= 0)
		{
			size = 50;
		}

		return new BufferState(size);
	}

	internal static ChannelState CreateState(int size) {
		int defaultSize = 50;
		if (size <= 0)
		{
			size = defaultSize;
		}

		return new ChannelState(size);
	}

	internal static exk CreateBuffer(int size) {
		int defaultSize = 20;
		if (size <= 0)
		{
			size = defaultSize;
		}

		return new exk(size);
	}

	internal static SampleBuffer CreateCodec(int size) {
		int defaultSize = 20;
		if (size <= 0)
		{
			size = defaultSize;
		}

		SampleBuffer buffer = new SampleBuffer(size);
		buffer.SetStart(0);
		buffer.SetLength(size);
		// The marker is raised by one from the value the SampleBuffer constructor left.
		buffer.SetMarker(buffer.GetMarker() + 1);
		return buffer;
	}

	internal static FrameState2 CreateTree(int bits) {
		FrameState2 tree = new FrameState2();
		// Allocates 1 << bits entries, e.g. bits 9 gives 512 Triplet2 slots, passing 9 to
		// SetEntryCount and 512 to SetDepth. The slots stay null until filled.
		int size = 1 << bits;
		tree.SetEntryCount(bits);
		tree.SetDepth(1 << bits);
		tree.SetEntries(new Triplet2[size]);
		tree.SetStride(0);
		return tree;
	}

	internal static LayoutInfo CreateModel(int rows, int columns, string label) {
		LayoutInfo info = new LayoutInfo();
		info.SetMinimum(rows);
		info.SetMaximum(columns);
		info.SetLabel(label);
		// Builds rows zero-filled arrays of columns ints each; a negative rows value makes the
		// List constructor throw ArgumentOutOfRangeException.
		System.Collections.Generic.List<int[]> offsets = new System.Collections.Generic.List<int[]>(rows);
		for (int row = 0; row < rows; row++) {
			offsets.Add(new int[columns]);
		}

		info.SetOffsets(offsets);
		return info;
	}
}
	#endregion
	#region File
/// <summary>
/// Holds one image component's settings: size, stride, channels, table indexes, sampling factors,
/// block counts and predictor, plus its coefficient block.
/// </summary>
internal sealed class CodecSettings {
	private int width;
	private int height;
	private int depth;
	private int stride;
	private int pitch;
	private int channels;
	private int bias;
	private int gain;
	internal int id;
	internal int tableIndex;
	internal int slot;
	internal int dcIndex;
	internal bool active;
	internal int acIndex;
	internal int horizontal;
	internal int vertical;
	internal int blocksWide;
	internal int blocksHigh;
	internal int predictor;
	internal CoefficientBlock coefficients;
	/// <summary>
	/// Copies every field. The CoefficientBlock is copied as a reference, so both instances then
	/// share one block.
	/// </summary>
	internal void CopyFrom(CodecSettings other) {
		width = other.width;
		height = other.height;
		depth = other.depth;
		stride = other.stride;
		pitch = other.pitch;
		channels = other.channels;
		bias = other.bias;
		gain = other.gain;
		id = other.id;
		tableIndex = other.tableIndex;
		slot = other.slot;
		dcIndex = other.dcIndex;
		active = other.active;
		acIndex = other.acIndex;
		horizontal = other.horizontal;
		vertical = other.vertical;
		blocksWide = other.blocksWide;
		blocksHigh = other.blocksHigh;
		predictor = other.predictor;
		coefficients = other.coefficients;
	}

	public int Width() {
		return width;
	}

	public void Width(int value) {
		width = value;
	}

	public int Height() {
		return height;
	}

	public void Height(int value) {
		height = value;
	}

	public int Depth() {
		return depth;
	}

	public void Depth(int value) {
		depth = value;
	}

	public int Stride() {
		return stride;
	}

	public void Stride(int value) {
		stride = value;
	}

	public int Pitch() {
		return pitch;
	}

	public void Pitch(int value) {
		pitch = value;
	}

	public int Channels() {
		return channels;
	}

	public void Channels(int value) {
		channels = value;
	}

	public int Bias() {
		return bias;
	}

	public void Bias(int value) {
		bias = value;
	}

	public int Gain() {
		return gain;
	}

	public void Gain(int value) {
		gain = value;
	}

	public int Slot()
	{
		return slot;
	}

	/// <summary>
	/// Every slot gets its own new instance, so no two components share settings; a count of 0
	/// gives an empty array and a negative count throws.
	/// </summary>
	internal static CodecSettings[] CreateArray(int count) {
		if (count < 0)
		{
			throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75501569));
		}

		CodecSettings[] settings = new CodecSettings[count];
		for (int i = 0; i < settings.Length; i++) {
			settings[i] = new CodecSettings();
		}

		return settings;
	}
}
	#endregion
	#region File
internal sealed class ByteBuffer {
	private byte tag;
	private int length;
	private byte[] data;
	/// <summary>
	/// The data array is sized by size alone; length is stored as given and need not match it.
	/// </summary>
	internal ByteBuffer(byte tagValue, int lengthValue, int size) {
		tag = tagValue;
		length = lengthValue;
		data = new byte[size];
	}

	public byte Tag() {
		return tag;
	}

	public int Length() {
		return length;
	}

	public byte[] Data() {
		return data;
	}
}
	#endregion
	#region File
/// <summary>
/// Supplies a decoder with 4096-byte chunks of a stream, and after the stream ends it keeps
/// supplying an end marker instead of failing.
/// </summary>
internal sealed class StreamReader2 : InputBuffer {
	private DecoderContext context;
	private System.IO.Stream stream;
	private byte[] buffer;
	private bool endReached;
	public StreamReader2(DecoderContext decoderContext) {
		context = decoderContext;
		buffer = new byte[4096];
	}

	/// <summary>
	/// The stream must support Seek; decoding restarts from position 0 with nothing buffered, so
	/// the first read goes through TryRefill.
	/// </summary>
	public void Open(System.IO.Stream input) {
		stream = input;
		stream.Seek(0L, System.IO.SeekOrigin.Begin);
		SetBuffer((byte[])null, 0);
	}

	public override void Refill() {
		endReached = true;
	}

	public override bool TryRefill() {
		// The same array is handed out on every call, so each refill overwrites the bytes of the
		// previous one.
		int read = stream.Read(buffer, 0, 4096);
		if (read <= 0)
		{
			// At end of stream the two bytes FF D9, the JPEG end-of-image marker, are supplied
			// instead, and true is still returned. A decoder reading past the end keeps receiving
			// that marker.
			buffer[0] = 255;
			buffer[1] = 217;
			read = 2;
		}

		SetBuffer(buffer, read);
		endReached = false;
		return true;
	}
}
	#endregion
