/*
 * Reads the values of a single EntryHeader. The constructor takes the next payload from the
 * ByteSource through ljo() and keeps it, and each Read method returns one of its values. Nothing
 * is read from the source after construction, and GetStream simply forwards to OpenStream.
 */
using System;

internal sealed class RecordReader : BaseBinding {
	private readonly EntryHeader m_indirect;

	public RecordReader(ByteSource stream) {
		Payload joStream = stream.ljo();
		// Any other payload type stops construction with an IOException, and the payload is
		// appended to its message.
		if (!(joStream is EntryHeader)) {
			throw new System.IO.IOException(StringTable.qdu(-1703238249) + joStream);
		}
		m_indirect = (EntryHeader) joStream;
	}

	public int ReadInt() {
		return m_indirect.GetVersion();
	}

	public string ReadString() {
		return m_indirect.GetName();
	}

	public byte[] ReadBytes() {
		return m_indirect.GetNameBytes();
	}

	public DateTime ReadDate() {
		return RandomSource.nyp(m_indirect.GetDurationMs());
	}

	public System.IO.Stream OpenStream() {
		return m_indirect.adfq();
	}

	public System.IO.Stream GetStream() {
		return OpenStream();
	}
}
