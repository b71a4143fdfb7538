/*
 * Gathers objects into one compressed payload with an index in front. WriteEntry records the
 * writer's position against the object's number and writes the object into dataStream; WriteTo
 * then writes the number and position pairs in position order, stores the index length, appends
 * the object bytes, and sets the entry count and a type entry before the base class writes the
 * payload.
 */
using System;
using System.Collections;
using System.IO;

internal sealed class IndexedStreamWriter : BufferedPayload
{
	private sealed class PendingEntry
	{
		internal PdfObject entry;

		internal int number;

		internal PendingEntry(PdfObject val)
		{
			entry = val;
			number = 0;
		}
	}

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private SortedList2 offsets = null;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private MemoryStream dataStream = null;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private StreamWriter indexWriter = null;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private CompressingWriter writer = null;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Document2 document = null;

	internal IndexedStreamWriter(Document2 xlate)
	{
		if (xlate == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		document = xlate;
		dataStream = new MemoryStream(1000);
		writer = new CompressingWriter(dataStream);
		writer.SetCurrentSink(document);
		offsets = new SortedList2(16);
	}

	internal int EntryCount()
	{
		return offsets.Count;
	}

	public void WriteEntry(PdfObject o, RevisionKey header)
	{
		long num = writer.GetPosition();
		// Keys are writer positions and values are object numbers; a second object at the same
		// position replaces the first.
		offsets[num] = header.Number();
		ContentSource obj = document.GetAcroForm() as ContentSource;
		obj.Suspend();
		o.WriteTo(writer);
		obj.Resume();
	}

	/// <summary>
	/// Searches the stored object numbers, not positions, so the result is the object's place in
	/// position order, the same order WriteIndex uses.
	/// </summary>
	public int IndexOf(long offset)
	{
		return offsets.IndexOfValue(offset);
	}

	public override void WriteTo(CompressingWriter stream)
	{
		MemoryStream memoryStream = new MemoryStream((int)dataStream.Length + 100);
		try
		{
			indexWriter = new StreamWriter(memoryStream);
			try
			{
				WriteIndex();
				// Flushing first makes BaseStream.Position include the buffered index text, so the
				// stored value is the byte length of the index, where the data begins.
				indexWriter.Flush();
				this[StringResolver.Decode(-75618437)] = new FixedValue(indexWriter.BaseStream.Position);
				CopyData();
				indexWriter.Flush();
				LoadBytes(memoryStream.ToArray());
			}
			finally
			{
				indexWriter?.Dispose();
			}
		}
		finally
		{
			memoryStream.Dispose();
		}
		this[StringResolver.Decode(-75685673)] = new FixedValue((long)offsets.Count);
		this[StringResolver.Decode(-75527449)] = new ObjectUri(StringResolver.Decode(-75618558));
		base.WriteTo(stream);
	}

	private void CopyData()
	{
		writer.Flush();
		byte[] array = dataStream.ToArray();
		// The data goes straight to BaseStream, bypassing indexWriter, so the index must already
		// be flushed or it would land after the data.
		indexWriter.BaseStream.Write(array, 0, array.Length);
	}

	private void WriteIndex()
	{
		IEnumerator enumerator = offsets.Keys.GetEnumerator();
		try
		{
			while (enumerator.MoveNext())
			{
				long num = (long)enumerator.Current;
				indexWriter.Write(offsets[num]);
				indexWriter.Write(StringResolver.Decode(-75665965));
				indexWriter.Write(num);
				indexWriter.Write(StringResolver.Decode(-75751888));
			}
		}
		finally
		{
			IDisposable disposable = enumerator as IDisposable;
			if (disposable != null)
			{
				disposable.Dispose();
			}
		}
	}
}
