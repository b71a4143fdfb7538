/// <summary>
/// Holds a byte array as given; GetData returns that same array.
/// </summary>
internal sealed class BinaryPayload : dsp {
	private byte[] m_data;

	public BinaryPayload(byte[] data) {
		m_data = data;
	}

	public byte[] GetData() {
		return m_data;
	}
}
