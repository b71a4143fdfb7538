/// <summary>
/// Byte encoding contract built from many Encode and Decode overloads. They cover single values,
/// whole arrays, and ranges given by offset and count, and some variants write into a
/// caller-supplied output array starting at outputOffset. SetFlag takes a flag and a ByteSource2,
/// Reset is separate, and GetBuffer exposes a byte array.
/// </summary>
internal interface Transform2 {
    string ReadToken();

    void SetFlag(bool flag, ByteSource2 source);

	int Decode();

	int Encode(int value);
    int Decode(int value);
    byte[] EncodeByte(byte value);
    int EncodeInto(byte value, byte[] output, int outputOffset);
	byte[] EncodeBytes(byte[] buffer);
	byte[] EncodeRange(byte[] input, int offset, int count);
    int EncodeIntoBuffer(byte[] input, byte[] output, int outputOffset);
    int EncodeIntoBufferRange(byte[] input, int offset, int count, byte[] output, int outputOffset);
    byte[] GetBuffer();
    byte[] Decode(byte[] input);

    byte[] Decode(byte[] input, int offset, int count);

    int EncodeAt(byte[] output, int outputOffset);
    int Decode(byte[] input, byte[] output, int outputOffset);
    int Decode(byte[] input, int offset, int count, byte[] output, int outputOffset);
    void Reset();
}
