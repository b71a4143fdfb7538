/*
 * Holds one byte payload built by joining several PayloadWriter pieces, and keeps those pieces so
 * they can be written back one by one. A DerEncoder receives the piecewise form: two fixed opening
 * bytes, each piece as its own value, then two zero bytes. Any other writer receives the joined
 * bytes as a single payload.
 */
using System;
using System.Collections;
using System.IO;

internal sealed class ChunkedBytes : PayloadWriter, System.Collections.IEnumerable
{

	[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private global::System.Collections.IEnumerable chunks;

	/// <summary>
	/// The base payload is built from the joined bytes before the pieces are stored, so GetOctets
	/// returns everything at once while enumeration still yields the original pieces.
	/// </summary>
	public ChunkedBytes(global::System.Collections.IEnumerable a)
		: base(Concatenate(a))
	{
		chunks = a;
	}

	internal override byte[] GetOctets()
	{
		return Octets;
	}

	private global::System.Collections.IList SplitIntoChunks()
	{
		global::System.Collections.IList list = new global::System.Collections.ArrayList();
		// Splits into pieces of at most 1000 bytes, so 2500 bytes give pieces of 1000, 1000 and
		// 500.
		for (int num = 0; num < Octets.Length; num += 1000)
		{
			byte[] array = new byte[global::System.Math.Min(Octets.Length, num + 1000) - num];
			global::System.Array.Copy(Octets, num, array, 0, array.Length);
			list.Add(new PayloadWriter(array));
		}
		return list;
	}

	internal override void WriteTo(TlvWriter a)
	{
		if (a is DerEncoder encoder)
		{
			encoder.Output.WriteByte(36);
			encoder.Output.WriteByte(128);
			global::System.Collections.IEnumerator enumerator = GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					PayloadWriter chunk = (PayloadWriter)enumerator.Current;
					encoder.WriteValue(chunk);
				}
			}
			finally
			{
				if (enumerator is global::System.IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			encoder.Output.WriteByte(0);
			encoder.Output.WriteByte(0);
		}
		else
		{
			base.WriteTo(a);
		}
	}

	internal static ChunkedBytes FromSource(EncodableSequence a)
	{
		global::System.Collections.IList list = new global::System.Collections.ArrayList();
		// Items are only cast to DerEncodableBase here, but Concatenate later casts each one to
		// PayloadWriter, so every item must be one.
		foreach (DerEncodableBase obj in a)
		{
			list.Add(obj);
		}
		return new ChunkedBytes(list);
	}

	private static byte[] Concatenate(global::System.Collections.IEnumerable a)
	{
		global::System.IO.MemoryStream memoryStream = new global::System.IO.MemoryStream();
		foreach (object obj in a)
		{
			byte[] array = ((PayloadWriter)obj).GetOctets();
			memoryStream.Write(array, 0, array.Length);
		}
		return memoryStream.ToArray();
	}

	public global::System.Collections.IEnumerator GetEnumerator()
	{
		if (chunks == null)
		{
			return this.SplitIntoChunks().GetEnumerator();
		}
		return chunks.GetEnumerator();
	}
}
