/*
 * Read-only window that starts at a fixed offset inside a StreamBackedBuffer. Each read adds the
 * offset to the position before it reaches the wrapped buffer. Offset builds a new view whose
 * offset is the sum of both, so for a view at 10, Offset(5) gives a view at 15, and ReadByte(2) on
 * it reads byte 17.
 */
using System;

internal sealed class OffsetView : BinaryReaderBase
{
	private readonly StreamBackedBuffer wrapped;
	private readonly int offset;

	/// <summary>
	/// Returns the same instance when the endianness already matches, and a new view over the same
	/// buffer and offset otherwise.
	/// </summary>
	internal override BinaryReaderBase WithEndian(bool littleEndian) => littleEndian == IsLittleEndian() ? this : new OffsetView(this.wrapped, this.offset, littleEndian);
	internal override BinaryReaderBase Offset(int distance) => distance == 0 ? this : new OffsetView(this.wrapped, this.offset + distance, IsLittleEndian());
	internal override int Tell(int distance) => distance + this.offset;
	internal override byte ReadByte(int position) => this.wrapped.ReadByte(this.offset + position);
	internal override byte[] ReadBytes(int position, int count) => this.wrapped.ReadBytes(this.offset + position, count);
	internal override bool Contains(int position, int count) => this.wrapped.Contains(position + this.offset, count);

	internal OffsetView(StreamBackedBuffer buffer, int start, bool littleEndian) : base(littleEndian)
	{
		// A negative start is rejected, but the constructor does not check that start lies within
		// the buffer.
		if (start < 0) throw new Exception(StringResolver.Decode(-75627407));
		wrapped = buffer; this.offset = start;
	}
	/// <summary>
	/// The length that remains after the offset: a 100-byte buffer viewed from 30 reports 70.
	/// </summary>
	internal override long Size() => this.wrapped.Size() - this.offset;
}
