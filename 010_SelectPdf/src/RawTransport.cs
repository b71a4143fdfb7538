/*
 * Runs the record layer of a datagram secure channel over an inner datagram stream, where each
 * record has a 13-byte header (type, version, 16-bit epoch, 48-bit sequence, 16-bit length) before
 * the encoded fragment. Outgoing data flows from Send to SendRecord, which encodes under the write
 * epoch. Incoming data flows from Receive through ReceiveRecord, which splits coalesced records
 * via a queue, to ProcessRecord, which validates and decodes. Epochs advance in order:
 * BeginPendingState creates the pending epoch, change-cipher records move read or write onto it,
 * and StartRekey promotes it while keeping the old epoch for late handshake records.
 */
using System;

internal sealed class RawTransport : IDigestStream, IReleasable
{
	private readonly IDigestStream transport;

	private readonly IObjectCodec context;

	private readonly ICommandSink peer;

	/// <summary>
	/// Set only by CloseTransport; every closing path checks it first, so the closing alert goes
	/// out at most once.
	/// </summary>
	private volatile bool closed;

	private volatile bool failed;

	private volatile ProtocolVersion readVersion;

	private volatile ProtocolVersion writeVersion;

	/// <summary>
	/// True until StartRekey; while set, outgoing data goes as handshake records and incoming
	/// application data is dropped.
	/// </summary>
	private volatile bool inHandshake;

	private volatile int plaintextLimit;

	/// <summary>
	/// The established epoch; readEpoch and writeEpoch point either to it or to pendingEpoch during
	/// a switch.
	/// </summary>
	private SequenceCounter currentEpoch;

	private SequenceCounter pendingEpoch;

	private SequenceCounter readEpoch;

	private SequenceCounter writeEpoch;

	/// <summary>
	/// Handler for handshake records arriving after the handshake; kept with retransmitEpoch until
	/// the timer runs out or application data arrives.
	/// </summary>
	private IBlockWriter retransmit;

	private SequenceCounter retransmitEpoch;

	private WaitTimer retransmitTimer;

	private readonly RecordQueue recordQueue = new RecordQueue();

	internal RawTransport(IDigestStream inner, IObjectCodec codec, ICommandSink sink, byte mode)
	{
		transport = inner;
		context = codec;
		peer = sink;
		inHandshake = true;
		// Epoch 0 starts with a null cipher, so the first records travel unprotected.
		currentEpoch = new SequenceCounter(0, new NullCipher(codec));
		pendingEpoch = null;
		readEpoch = currentEpoch;
		writeEpoch = currentEpoch;
		SetMaxPayload(16384);
	}

	private static void SendRaw(IDigestStream target, byte[] buffer, int offset, int length)
	{
		target.Send(buffer, offset, length);
	}

	internal bool IsDisposed()
	{
		return closed;
	}

	internal void SetMaxPayload(int limit)
	{
		plaintextLimit = limit;
	}

	internal int GetReadSequence()
	{
		return readEpoch.GetCapacity();
	}

	internal ProtocolVersion GetRemoteKey()
	{
		return readVersion;
	}

	internal void SetRemoteKey(ProtocolVersion version)
	{
		readVersion = version;
	}

	internal void SetLocalKey(ProtocolVersion version)
	{
		writeVersion = version;
	}

	internal void BeginPendingState(ISequenceEncoder cipher)
	{
		if (pendingEpoch != null)
		{
			throw new System.InvalidOperationException();
		}
		// The pending epoch is numbered one above the write epoch, and only one may exist at a
		// time.
		pendingEpoch = new SequenceCounter(writeEpoch.GetCapacity() + 1, cipher);
	}

	internal void StartRekey(IBlockWriter writer)
	{
		// Both directions must already have left the current epoch, which happens when
		// change-cipher records move them to the pending one.
		if (readEpoch == currentEpoch || writeEpoch == currentEpoch)
		{
			throw new System.InvalidOperationException();
		}
		if (writer != null)
		{
			retransmit = writer;
			retransmitEpoch = currentEpoch;
			retransmitTimer = new WaitTimer(240000L);
		}
		inHandshake = false;
		currentEpoch = pendingEpoch;
		pendingEpoch = null;
	}

	internal void CommitWriteState()
	{
		// While a retransmit epoch is held, writes go back to it so retransmitted handshake
		// messages use the old keys.
		if (retransmitEpoch != null)
		{
			writeEpoch = retransmitEpoch;
			return;
		}
		writeEpoch = currentEpoch;
	}

	public int AvailableBytes()
	{
		// The 13 header bytes are removed from the transport's size before the cipher's plaintext
		// limit is applied, and the result is capped by plaintextLimit.
		return System.Math.Min(plaintextLimit, readEpoch.GetSettings().GetPlaintextLimit(transport.AvailableBytes() - 13));
	}

	public int MaxPacketSize()
	{
		return System.Math.Min(plaintextLimit, writeEpoch.GetSettings().GetPlaintextLimit(transport.MaxPacketSize() - 13));
	}

	public int Receive(byte[] buffer, int offset, int length, int waitMillis)
	{
		long now = RandomSource.Now();
		WaitTimer timer = WaitTimer.Create(waitMillis, now);
		byte[] record = null;
		while (waitMillis >= 0)
		{
			// Expired retransmit state is dropped at the top of each pass.
			if (retransmitTimer != null && retransmitTimer.RemainingMillis(now) < 1L)
			{
				retransmit = null;
				retransmitEpoch = null;
				retransmitTimer = null;
			}
			// Room for one record: the caller's length capped by AvailableBytes, plus the header;
			// the buffer is reused while large enough.
			int receiveLimit = System.Math.Min(length, AvailableBytes()) + 13;
			if (record == null || record.Length < receiveLimit)
			{
				record = new byte[receiveLimit];
			}
			int received = ReceiveRecord(record, 0, receiveLimit, waitMillis);
			int processed = ProcessRecord(received, record, buffer, offset);
			// A negative result means the record was dropped, so the loop waits again until
			// WaitTimer yields a negative wait.
			if (processed >= 0)
			{
				return processed;
			}
			now = RandomSource.Now();
			waitMillis = WaitTimer.GetWaitMillis(timer, now);
		}
		return -1;
	}

	public void Send(byte[] buffer, int offset, int length)
	{
		byte contentType = 23;
		// During the handshake, or while writing under the retransmit epoch, data goes as type 22;
		// a message starting with byte 20 is preceded by a change-cipher record (type 20, body 1),
		// and then the write epoch switches.
		if (inHandshake || writeEpoch == retransmitEpoch)
		{
			contentType = 22;
			if (BinaryIO.ReadUInt8(buffer, offset) == 20)
			{
				SequenceCounter nextEpoch = null;
				if (inHandshake)
				{
					nextEpoch = pendingEpoch;
				}
				else if (writeEpoch == retransmitEpoch)
				{
					nextEpoch = currentEpoch;
				}
				if (nextEpoch == null)
				{
					throw new System.InvalidOperationException();
				}
				byte[] data = new byte[]
				{
					1
				};
				SendRecord(20, data, 0, data.Length);
				writeEpoch = nextEpoch;
			}
		}
		SendRecord(contentType, buffer, offset, length);
	}

	public void Flush()
	{
		if (!closed)
		{
			// Closing mid-handshake first sends warning alert 90.
			if (inHandshake)
			{
				SendAlert(90, StringTable.GetString(-1703178964));
			}
			CloseTransport();
		}
	}

	internal void Fault()
	{
		if (!closed)
		{
			failed = true;
			CloseTransport();
		}
	}

	internal void Abort(byte description)
	{
		if (!closed)
		{
			try
			{
				// The fatal alert (level 2) is best effort; any error is swallowed and the
				// transport still closes.
				RaiseAlert(2, description, null, null);
			}
			catch (System.Exception)
			{
			}
			failed = true;
			CloseTransport();
		}
	}

	internal void SendAlert(byte description, string message)
	{
		RaiseAlert(1, description, message, null);
	}

	private void CloseTransport()
	{
		if (closed)
		{
			return;
		}
		try
		{
			// Description 0 is sent only when not failed; errors from sending or flushing are
			// ignored, and closed is always set.
			if (!failed)
			{
				SendAlert(0, null);
			}
			transport.Flush();
		}
		catch (System.Exception)
		{
		}
		closed = true;
	}

	private void RaiseAlert(byte level, byte description, string message, System.Exception cause)
	{
		// The peer is told before the alert record is sent.
		peer.OnAlertRaised(level, description, message, cause);
		byte[] alert = new byte[2];
		alert[0] = level;
		alert[1] = description;
		SendRecord(21, alert, 0, 2);
	}

	private int ReceiveRaw(byte[] buffer, int offset, int length, int waitMillis)
	{
		try
		{
			return transport.Receive(buffer, offset, length, waitMillis);
		}
		catch (System.Net.Sockets.SocketException ex)
		{
			// Timeouts become -1 so Receive keeps looping; other socket errors propagate.
			if (BinaryIO.IsTimeout(ex))
			{
				return -1;
			}
			throw;
		}
	}

	private int ProcessRecord(int received, byte[] record, byte[] buffer, int offset)
	{
		// Each failed check returns -1, silently dropping the record.
		if (received < 13)
		{
			return -1;
		}
		int length = BinaryIO.ReadUInt16(record, 11);
		if (received != length + 13)
		{
			return -1;
		}
		byte type = BinaryIO.ReadUInt8(record, 0);
		// Unsigned wraparound keeps only types 20 to 24; type 19 becomes a huge uint and is
		// rejected.
		if ((uint)(type - 20) > 4u)
		{
			return -1;
		}
		int epoch = BinaryIO.ReadUInt16(record, 3);
		SequenceCounter recordEpoch = null;
		// Records match the read epoch, or the retransmit epoch only when they are handshake
		// records.
		if (epoch == readEpoch.GetCapacity())
		{
			recordEpoch = readEpoch;
		}
		else if (type == 22 && retransmitEpoch != null && epoch == retransmitEpoch.GetCapacity())
		{
			recordEpoch = retransmitEpoch;
		}
		if (recordEpoch == null)
		{
			return -1;
		}
		long sequence = BinaryIO.ReadUInt48(record, 5);
		// The replay check runs before decoding.
		if (recordEpoch.GetState().ShouldDiscard(sequence))
		{
			return -1;
		}
		ProtocolVersion version = BinaryIO.ReadVersion(record, 1);
		if (!version.IsDatagram())
		{
			return -1;
		}
		// The version locks to the first accepted record's version.
		if (readVersion != null && !readVersion.IsEqualTo(version))
		{
			return -1;
		}
		byte[] plaintext = recordEpoch.GetSettings().Decode(CombineSequence(recordEpoch.GetCapacity(), sequence), type, record, 13, received - 13);
		// Marked received only after Decode returns, so a throwing decode leaves the sequence
		// unmarked.
		recordEpoch.GetState().MarkReceived(sequence);
		if (plaintext.Length > plaintextLimit)
		{
			return -1;
		}
		if (readVersion == null)
		{
			readVersion = version;
		}
		switch (type)
		{
			case 21:
			{
				// A fatal alert (level 2) faults the channel and throws; description 0 closes it;
				// alerts of other sizes are ignored.
				if (plaintext.Length == 2)
				{
					byte level = plaintext[0];
					byte description = plaintext[1];
					peer.OnAlertReceived(level, description);
					if (level == 2)
					{
						Fault();
						throw new AlertException(description);
					}
					if (description == 0)
					{
						CloseTransport();
					}
				}
				return -1;
			}
			case 23:
			{
				if (inHandshake)
				{
					return -1;
				}
				break;
			}
			case 20:
			{
				// Any byte equal to 1 moves reading to the pending epoch, if one exists.
				for (int i = 0; i < plaintext.Length; i++)
				{
					if (BinaryIO.ReadUInt8(plaintext, i) == 1 && pendingEpoch != null)
					{
						readEpoch = pendingEpoch;
					}
				}
				return -1;
			}
			case 22:
			{
				// After the handshake, handshake records go to the retransmit handler and never
				// reach the caller.
				if (!inHandshake)
				{
					if (retransmit != null)
					{
						retransmit.HandleRecord(epoch, plaintext, 0, plaintext.Length);
					}
					return -1;
				}
				break;
			}
			case 24:
			{
				return -1;
			}
		}
		// Only application data reaches here after the handshake, which shows the peer uses the
		// new epoch, so the retransmit state is released.
		if (!inHandshake && retransmit != null)
		{
			retransmit = null;
			retransmitEpoch = null;
			retransmitTimer = null;
		}
		System.Array.Copy(plaintext, 0, buffer, offset, plaintext.Length);
		return plaintext.Length;
	}

	private int ReceiveRecord(byte[] buffer, int offset, int length, int waitMillis)
	{
		// Queued records are served first; the length at offset 11 is read only when a full header
		// is queued, otherwise the short remainder is returned and later rejected.
		if (recordQueue.Available() > 0)
		{
			int recordLength = 0;
			if (recordQueue.Available() >= 13)
			{
				byte[] header = new byte[2];
				recordQueue.Peek(header, 0, 2, 11);
				recordLength = BinaryIO.ReadUInt16(header, 0);
			}
			int count = System.Math.Min(recordQueue.Available(), 13 + recordLength);
			recordQueue.Read(buffer, offset, count, 0);
			return count;
		}
		int received = ReceiveRaw(buffer, offset, length, waitMillis);
		if (received >= 13)
		{
			int fragmentLength = BinaryIO.ReadUInt16(buffer, offset + 11);
			int recordSize = 13 + fragmentLength;
			// Extra bytes after the first record are queued; a 100-byte datagram with fragment
			// length 40 gives recordSize 53 and queues 47 bytes.
			if (received > recordSize)
			{
				recordQueue.Add(buffer, offset + recordSize, received - recordSize);
				received = recordSize;
			}
		}
		return received;
	}

	private void SendRecord(byte contentType, byte[] buffer, int offset, int length)
	{
		// Nothing is sent until a write version is set.
		if (writeVersion == null)
		{
			return;
		}
		if (length > plaintextLimit)
		{
			throw new AlertException(80);
		}
		// Alert 80 is raised for oversized fragments and for empty fragments of any type other
		// than 23.
		if (length < 1 && contentType != 23)
		{
			throw new AlertException(80);
		}
		int epoch = writeEpoch.GetCapacity();
		long sequence = writeEpoch.NextValue();
		byte[] ciphertext = writeEpoch.GetSettings().Encode(CombineSequence(epoch, sequence), contentType, buffer, offset, length);
		byte[] record = new byte[ciphertext.Length + 13];
		BinaryIO.WriteUInt8(contentType, record, 0);
		BinaryIO.WriteVersion(writeVersion, record, 1);
		BinaryIO.WriteUInt16(epoch, record, 3);
		BinaryIO.WriteUInt48(sequence, record, 5);
		BinaryIO.WriteUInt16(ciphertext.Length, record, 11);
		System.Array.Copy(ciphertext, 0, record, 13, ciphertext.Length);
		SendRaw(transport, record, 0, record.Length);
	}

	private static long CombineSequence(int epoch, long sequence)
	{
		// The epoch goes in the top 16 bits and the sequence in the low 48; epoch 1 with sequence
		// 5 gives 0x0001000000000005.
		return ((epoch & 4294967295L) << 48) | sequence;
	}
}
