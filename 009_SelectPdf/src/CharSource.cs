/// <summary>
/// Byte reader: end check, peek at an index, sequential read.
/// </summary>
internal interface CharSource {
    bool IsAtEnd();

    byte PeekByteAt(int index);

    byte ReadByte();
}
