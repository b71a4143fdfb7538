/// <summary>
/// Forward-only, read-only stream base over an inner stream. Seeking, Length, Position, SetLength
/// and Write all throw NotSupportedException, and Flush does nothing. Close only marks the wrapper
/// closed, which turns CanRead false; it never closes the inner stream. Read gathers bytes one at a
/// time through ReadByte.
/// </summary>
abstract class StreamWrapper : System.IO.Stream
{

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		protected readonly System.IO.Stream inner;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int bufferSize;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private bool closed = false;

		internal StreamWrapper(System.IO.Stream stream, int size)
		{

				this.inner = stream;
				this.bufferSize = size;
		}

		internal int GetBufferSize()
		{
				var result = this.bufferSize;
				return result;
		}

		/// <summary>
		/// The flag is passed to SetPassThrough only when the inner stream is a PrefixedStream; any
		/// other inner stream is left untouched.
		/// </summary>
		protected virtual void ReleaseResources(bool value)
		{
			if (this.inner is PrefixedStream)
			{
				var prefixed = (PrefixedStream)this.inner;
				prefixed.SetPassThrough(value);
			}
		}

		public sealed override bool CanRead
		{

				get
				{
						var result = !this.closed;
						return result;
				}
		}

		public sealed override bool CanSeek
		{

				get
				{
						return false;
				}
		}

		public sealed override bool CanWrite
		{

				get
				{
						return false;
				}
		}

		public override void Close()
		{

				this.closed = true;
		}

		public sealed override void Flush()
		{
		}

		public sealed override long Length
		{

				get
				{

						throw new System.NotSupportedException();
				}
		}

		public sealed override long Position
		{

				get
				{

						throw new System.NotSupportedException();
				}
				set
				{

						throw new System.NotSupportedException();
				}
		}

		public override int Read(byte[] buffer, int offset, int count)
		{
			var position = offset;
			try
			{

					// Reading stops when count bytes are stored or ReadByte returns -1, so a count
					// of 0 returns 0 at once.
					for (var end = offset + count; position < end;)
					{

							int value = this.ReadByte();

							if (value == -1)
							{

									break;
							}

							buffer[position++] = (byte)value;
					}
			}
			catch (System.IO.IOException)
			{

					// An IOException is rethrown only if no byte was read yet. Otherwise it is
					// swallowed and the partial count is returned, for example 3 when the failure
					// hits the fourth byte.
					if (position == offset)
					{

							throw;
					}
			}

			return position - offset;
		}

		public sealed override long Seek(long offset, System.IO.SeekOrigin origin)
		{

				throw new System.NotSupportedException();
		}

		public sealed override void SetLength(long value)
		{
				throw new System.NotSupportedException();
		}

		public sealed override void Write(byte[] buffer, int offset, int count)
		{

				throw new System.NotSupportedException();
		}
}
