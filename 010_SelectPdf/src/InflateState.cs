/// <summary>
/// Runs the header and trailer stages of a zlib stream around a window buffer that decodes the
/// compressed blocks. Progress is kept in Mode, so Decompress can return whenever input runs out
/// and resume on the next call. Modes 0–1 read the header, 2–5 a dictionary checksum, 7 hands off
/// to the window, 8–11 read the trailing checksum, 12 means finished and 13 is the error state that
/// Sync can leave. Initialize must run first.
/// </summary>
internal sealed class InflateState
{
	internal int Mode;

	internal int LastByte;

	internal long Checksum;

	/// <summary>
	/// Counts pattern bytes matched during Sync. The value 5 exceeds the four pattern bytes, so
	/// Sync's scan loop never runs and it returns -3.
	/// </summary>
	internal int SyncMatched;

	/// <summary>
	/// Nonzero for raw streams, which have no header or trailer and start directly at mode 7.
	/// </summary>
	internal int RawMode;

	internal int WindowBits;

	internal WindowBuffer Window;

	/// <summary>
	/// One-element array that the window fills with the computed checksum when block data ends, for
	/// comparison with the trailer.
	/// </summary>
	internal long[] ExpectedCheck = new long[1];

	private static readonly byte[] SyncPattern = new byte[4] { 0, 0, 255, 255 };

	/// <summary>
	/// Works on stream.InflateState rather than on this, and resets the byte counters, the message
	/// and the window.
	/// </summary>
	internal int ResetState(DeflateStream stream)
	{
		if (stream == null || stream.InflateState == null)
		{
			return -2;
		}
		stream.TotalInBytes = stream.TotalOutBytes = 0L;
		stream.Message = null;
		stream.InflateState.Mode = stream.InflateState.RawMode != 0 ? 7 : 0;
		stream.InflateState.Window.adwg(stream, (long[])null);
		return 0;
	}

	internal int Release(DeflateStream stream)
	{
		if (Window != null)
		{
			Window.adwg(stream);
		}
		Window = null;
		return 0;
	}

	/// <summary>
	/// A negative windowBits selects raw mode; for example, -15 becomes 15 with RawMode 1. Values
	/// outside 8–15 return -2.
	/// </summary>
	internal int Initialize(DeflateStream stream, int windowBits)
	{
		stream.Message = null;
		Window = null;
		RawMode = 0;
		if (windowBits < 0)
		{
			windowBits = -windowBits;
			RawMode = 1;
		}
		if (windowBits < 8 || windowBits > 15)
		{
			Release(stream);
			return -2;
		}
		WindowBits = windowBits;
		// The window size is 1 << windowBits, which is 32768 for 15. The window is reached through
		// stream.InflateState, so this object must already be the stream's state.
		stream.InflateState.Window = new WindowBuffer(stream, (stream.InflateState.RawMode != 0) ? null : this, 1 << windowBits);
		ResetState(stream);
		return 0;
	}

	internal int Decompress(DeflateStream stream, int flush)
	{
		if (stream == null || stream.InflateState == null || stream.InputBuffer == null)
		{
			return -2;
		}
		// With flush 4, later running out of input reports -5 even after progress; otherwise any
		// consumed byte changes the result to 0.
		flush = flush == 4 ? -5 : 0;
		int result = -5;
		InflateState state = stream.InflateState;
		while (true)
		{
			int value;
			switch (state.Mode)
			{
			case 0:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.LastByte = stream.InputBuffer[stream.InputOffset++];
				// The low nibble must be 8, and the high nibble plus 8 must not exceed WindowBits.
				// For example, 0x78 gives 8 and 7 + 8 = 15.
				if ((state.LastByte & 15) != 8)
				{
					state.Mode = 13;
					stream.Message = StringTable.qdu(-1703357623);
					state.SyncMatched = 5;
					continue;
				}
				if ((state.LastByte >> 4) + 8 > state.WindowBits)
				{
					state.Mode = 13;
					stream.Message = StringTable.qdu(-1703357592);
					state.SyncMatched = 5;
					continue;
				}
				state.Mode = 1;
				continue;
			case 1:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				value = stream.InputBuffer[stream.InputOffset++] & 255;
				// The two header bytes read as a 16-bit number must divide by 31; 0x78,0x9C gives
				// 30876 = 31 × 996. Bit 32 of the second byte announces a dictionary checksum.
				if (((state.LastByte << 8) + value) % 31 != 0)
				{
					state.Mode = 13;
					stream.Message = StringTable.qdu(-1703357578);
					state.SyncMatched = 5;
					continue;
				}
				if ((value & 32) == 0)
				{
					state.Mode = 7;
					continue;
				}
				state.Mode = 2;
				continue;
			case 2:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum = (stream.InputBuffer[stream.InputOffset++] & 255) << 24 & 4278190080L;
				state.Mode = 3;
				continue;
			case 3:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum += (stream.InputBuffer[stream.InputOffset++] & 255) << 16 & 16711680L;
				state.Mode = 4;
				continue;
			case 4:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum += (stream.InputBuffer[stream.InputOffset++] & 255) << 8 & 65280L;
				state.Mode = 5;
				continue;
			case 5:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum += stream.InputBuffer[stream.InputOffset++] & 255L;
				// Exposes the four big-endian bytes as ChecksumValue and returns 2. Mode 6 then
				// waits for SetDictionary, and calling Decompress again there returns -2.
				stream.ChecksumValue = state.Checksum;
				state.Mode = 6;
				return 2;
			case 6:
				state.Mode = 13;
				stream.Message = StringTable.qdu(-1703400000);
				state.SyncMatched = 0;
				return -2;
			case 7:
				result = state.Window.adwg(stream, result);
				// On -3 from the window, SyncMatched is set to 0 so that Sync can scan for the
				// pattern.
				if (result == -3)
				{
					state.Mode = 13;
					state.SyncMatched = 0;
					continue;
				}
				if (result == 0)
				{
					result = flush;
				}
				if (result != 1)
				{
					return result;
				}
				// Result 1 means the block data is finished. The window reset then writes the
				// computed checksum into ExpectedCheck, and raw streams skip the trailer.
				result = flush;
				state.Window.adwg(stream, state.ExpectedCheck);
				if (state.RawMode != 0)
				{
					state.Mode = 12;
					continue;
				}
				state.Mode = 8;
				continue;
			case 8:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum = (stream.InputBuffer[stream.InputOffset++] & 255) << 24 & 4278190080L;
				state.Mode = 9;
				continue;
			case 9:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum += (stream.InputBuffer[stream.InputOffset++] & 255) << 16 & 16711680L;
				state.Mode = 10;
				continue;
			case 10:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum += (stream.InputBuffer[stream.InputOffset++] & 255) << 8 & 65280L;
				state.Mode = 11;
				continue;
			case 11:
				if (stream.AvailableInput == 0)
				{
					return result;
				}
				result = flush;
				stream.AvailableInput--;
				stream.TotalInBytes++;
				state.Checksum += stream.InputBuffer[stream.InputOffset++] & 255L;
				// Only the low 32 bits are compared.
				if ((int)state.ExpectedCheck[0] != (int)state.Checksum)
				{
					state.Mode = 13;
					stream.Message = StringTable.qdu(-1703357679);
					state.SyncMatched = 5;
					continue;
				}
				state.Mode = 12;
				return 1;
			// Once finished, each further call returns 1 without reading input.
			case 12:
				return 1;
			case 13:
				return -3;
			default:
				return -2;
			}
		}
	}

	internal int SetDictionary(DeflateStream stream, byte[] dictionary, int length)
	{
		int index = 0;
		int count = length;
		// Accepted only while Decompress is waiting in mode 6.
		if (stream == null || stream.InflateState == null || stream.InflateState.Mode != 6)
		{
			return -2;
		}
		// Starting from 1, the dictionary's checksum must equal the value read from the header;
		// otherwise -3 is returned and the mode stays 6.
		if (stream.Checksum.hth(1L, dictionary, 0, length) != stream.ChecksumValue)
		{
			return -3;
		}
		stream.ChecksumValue = stream.Checksum.hth(0L, null, 0, 0);
		// Only the last window-size-minus-one bytes are kept. With WindowBits 8 and a 300-byte
		// dictionary, count becomes 255 and index 45.
		if (count >= 1 << stream.InflateState.WindowBits)
		{
			count = (1 << stream.InflateState.WindowBits) - 1;
			index = length - count;
		}
		stream.InflateState.Window.adwg(dictionary, index, count);
		stream.InflateState.Mode = 7;
		return 0;
	}

	internal int Sync(DeflateStream stream)
	{
		if (stream == null || stream.InflateState == null)
		{
			return -2;
		}
		if (stream.InflateState.Mode != 13)
		{
			stream.InflateState.Mode = 13;
			stream.InflateState.SyncMatched = 0;
		}
		int available = stream.AvailableInput;
		if (available == 0)
		{
			return -5;
		}
		int offset = stream.InputOffset;
		int matched = stream.InflateState.SyncMatched;
		// A match advances the count and a nonzero mismatch resets it. A zero mismatch sets it to
		// 4 − matched, so that 0,0,255,0 leaves the final 0 as a one-byte prefix.
		for (; available != 0 && matched < 4; available--)
		{
			if (stream.InputBuffer[offset] == SyncPattern[matched])
			{
				matched++;
			}
			else if (stream.InputBuffer[offset] != 0)
			{
				matched = 0;
			}
			else
			{
				matched = 4 - matched;
			}
			offset++;
		}
		// Consumed bytes are recorded, and the partial count carries over to the next call.
		stream.TotalInBytes += offset - stream.InputOffset;
		stream.InputOffset = offset;
		stream.AvailableInput = available;
		stream.InflateState.SyncMatched = matched;
		if (matched != 4)
		{
			return -3;
		}
		long totalIn = stream.TotalInBytes;
		long totalOut = stream.TotalOutBytes;
		// The reset would clear the byte totals, so they are saved and restored. Decoding then
		// resumes with block data just after the pattern.
		ResetState(stream);
		stream.TotalInBytes = totalIn;
		stream.TotalOutBytes = totalOut;
		stream.InflateState.Mode = 7;
		return 0;
	}

	internal int GetWindowStatus(DeflateStream stream)
	{
		if (stream == null || stream.InflateState == null || stream.InflateState.Window == null)
		{
			return -2;
		}
		// Returns the window's own status and reports -2 when there is no window.
		return stream.InflateState.Window.adwg();
	}
}
