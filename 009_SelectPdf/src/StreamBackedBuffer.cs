/*
 * Gives random access by offset to a Stream by reading it on demand into 2048-byte chunks that are
 * kept for the object's lifetime. Contains is the only place that reads the stream. ReadByte and
 * ReadBytes call it first and then copy out of the chunk list. Offset and WithEndian return this
 * instance when nothing changes and otherwise wrap it in an OffsetView.
 */
#pragma warning disable

using System;
using System.Collections.Generic;
using System.IO;


	internal sealed class StreamBackedBuffer : BinaryReaderBase
	{
		private readonly Stream stream;

		private readonly List<byte[]> chunks = new List<byte[]>();

		private readonly int chunkSize;

		private bool endReached;

		private int totalLength;

		internal StreamBackedBuffer(Stream stream) : base(true)
		{
			if (stream == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75608908));
			}
			this.chunkSize = 2048;
			this.stream = stream;
		}

		internal StreamBackedBuffer(Stream stream, bool littleEndian) : base(littleEndian)
		{
			if (stream == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75609021));
			}
			this.chunkSize = 2048;
			this.stream = stream;
		}

		internal override long Size()
		{
			// A positive Length of a seekable stream is used as is. Otherwise, asking for the byte at
			// int.MaxValue forces the whole stream to be read, so totalLength becomes known.
			if (this.stream.CanSeek && this.stream.Length > 0L)
			{
				return this.stream.Length;
			}
			this.Contains(int.MaxValue, 1);
			return (long)this.totalLength;
		}

		internal override bool Contains(int A_0, int A_1)
		{
			if (A_0 < 0 || A_1 < 0)
			{
				return false;
			}
			// This is the index of the last requested byte, computed in long so a large offset
			// plus count cannot overflow. For example, offset 5000 with count 100 gives 5099,
			// which falls in chunk 2, so chunks are read until three are held.
			long num = (long)A_0 + (long)A_1 - 1L;
			if (num > 2147483647L)
			{
				return false;
			}
			int num2 = (int)num;
			if (this.endReached)
			{
				return num2 < this.totalLength;
			}
			int num3 = num2 / this.chunkSize;
			while (num3 >= this.chunks.Count)
			{
				byte[] array = new byte[this.chunkSize];
				int num4 = 0;
				while (!this.endReached && num4 != this.chunkSize)
				{
					int num5 = this.stream.Read(array, num4, this.chunkSize - num4);
					if (num5 == 0)
					{
						this.endReached = true;
						// The partial chunk is still stored, so later offsets below totalLength
						// stay readable.
						this.totalLength = this.chunks.Count * this.chunkSize + num4;
						if (num2 >= this.totalLength)
						{
							this.chunks.Add(array);
							return false;
						}
					}
					else
					{
						num4 += num5;
					}
				}
				this.chunks.Add(array);
			}
			return true;
		}

		internal override int Tell(int A_0)
		{
			return A_0;
		}

		internal override byte ReadByte(int A_0)
		{
			if (this.Contains(A_0, 1))
			{
				int num = A_0 / this.chunkSize;
				int num2 = A_0 % this.chunkSize;
				return this.chunks[num][num2];
			}
			throw new Exception(StringResolver.Decode(-75608994));
		}

		internal override byte[] ReadBytes(int A_0, int A_1)
		{
			// If the range is not available, the zero-filled array is returned instead of
			// throwing, unlike ReadByte.
			byte[] array = new byte[A_1];
			if (this.Contains(A_0, A_1))
			{
				int num = A_1;
				int i = A_0;
				int num2 = 0;
				while (num > 0)
				{
					int num3 = i / this.chunkSize;
					int num4 = i % this.chunkSize;
					int num5 = Math.Min(num, this.chunkSize - num4);
					Array.Copy(this.chunks[num3], num4, array, num2, num5);
					num -= num5;
					i += num5;
					num2 += num5;
				}
			}
			return array;
		}

		internal override BinaryReaderBase Offset(int A_0)
		{
			if (A_0 == 0)
			{
				return this;
			}
			return new OffsetView(this, A_0, this.IsLittleEndian());
		}

		internal override BinaryReaderBase WithEndian(bool A_0)
		{
			if (A_0 == this.IsLittleEndian())
			{
				return this;
			}
			return new OffsetView(this, 0, A_0);
		}
	}
