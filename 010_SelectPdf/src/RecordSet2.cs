/*
 * Holds a fixed array of CosObject values and serializes it as a total byte length followed by one
 * block per object. ReadFrom reverses this by reading exactly that many bytes and parsing blocks
 * until they are used up. ToArray hands out copies, and the stored array itself is never replaced.
 */
using System;
using System.IO;
using System.Collections;

/// <summary>
/// An immutable list of <see cref="CosObject"/>s.
/// </summary>
internal sealed class RecordSet2
{
	/// <summary>
	/// The array holding the items of this list.
	/// </summary>
	/// <seealso cref="CloneItems"/>
	protected readonly CosObject[] Items;

	/// <summary>
	/// Creates a list holding the given <paramref name="objects"/>.
	/// </summary>
	/// <param name="objects">the objects to be contained in this list</param>
	/// <exception cref="ArgumentNullException">if <paramref name="objects"/> is
	/// <see langword="null"/></exception>
	public RecordSet2(CosObject[] objects)
	{
		if(objects == null)
			throw new ArgumentNullException(StringTable.Get(-1703180016));
		// The array is kept as passed, not copied, so a caller that still holds it shares it with
		// this list.
		this.Items = objects;
	}

	/// <summary>
	/// An immutable empty list.
	/// </summary>
	public static readonly RecordSet2 Empty = new RecordSet2(new CosObject[0]);

	/// <summary>
	/// Returns a clone of the internal array of objects in this list.
	/// </summary>
	/// <returns>a clone of the internal array of objects in this list</returns>
	public CosObject[] ToArray()
	{
		return this.CloneItems();
	}

	/// <summary>
	/// Returns the <see cref="CosObject"/> at position <paramref name="pos"/> in this list.
	/// </summary>
	/// <param name="pos">index of element to return</param>
	/// <returns>the element at index <paramref name="pos"/> in this list</returns>
	/// <exception cref="IndexOutOfRangeException">if <paramref name="pos"/> is less
	/// 	than <c>0</c> or not less than the <see cref="GetCount"/></exception>
	public CosObject GetItem(int pos)
	{
		return this.Items[pos];
	}

	/// <summary>
	/// Returns the number of <see cref="CosObject"/>s in this array.
	/// </summary>
	public int GetCount()
	{
		return this.Items.Length;
	}

	/// <summary>
	/// Checks whether this array is empty.
	/// </summary>
	/// <returns>whether this array is empty</returns>
	public bool IsEmpty()
	{
		return this.Items.Length == 0;
	}

	/// <summary>
	/// Writes this list to the given <paramref name="output"/> stream with length.
	/// </summary>
	/// <param name="output">the stream to write to</param>
	public void WriteTo(Stream output)
	{
		int l;

		IList b = ListFactory.CreateList(this.Items.Length);

		//write bytes
		l = 0;
		foreach(CosObject obj in this.Items)
		{
			// Each object is turned into bytes first, so the total length is known before anything
			// is written.
			byte[] sb = obj.ToBytes(StringTable.Get(-1703257625));
			b.Add(sb);
			// Each object counts as its byte length plus 3; for example, objects of 5 and 10 bytes
			// give 8 + 13 = 21 as the written length.
			l += sb.Length + 3;
		}
		BinaryIO.SizeOf(l);
		// The length goes first because ReadFrom reads exactly that many bytes before parsing any
		// object.
		BinaryIO.WriteInt(l, output);

		//write object strings
		foreach(byte[] sb in b)
			BinaryIO.WriteBlock(sb, output);
	}

	/// <summary>
	/// Reads a list of objects from the given <paramref name="input"/> stream with length.
	/// </summary>
	/// <param name="input">the stream to read from</param>
	/// <returns>the list read from <paramref name="input"/></returns>
	public static RecordSet2 ReadFrom(Stream input)
	{
		//list length
		int l = BinaryIO.ReadInt(input);
		//array might be empty
		if(l == 0)
			return RecordSet2.Empty;

		//contained objects
		MemoryStream mstream = new MemoryStream(BinaryIO.ReadBytes(l, input), false);
		// A zero length returns the shared Empty instance; otherwise objects are parsed from an
		// in-memory copy of the read bytes until its position reaches the end.
		IList tmpobjs = ListFactory.CreateList();
		while(mstream.Position < mstream.Length)
		{
			Asn1Object2 obj = BinaryIO.ParseObject(BinaryIO.ReadBlock(mstream));
			tmpobjs.Add(CosObject.FromObject(obj));
		}

		//object array
		CosObject[] objs = new CosObject[tmpobjs.Count];
		// The untyped list is copied into a typed array that becomes the new list's storage.
		for(int i = 0; i < tmpobjs.Count; i++)
			objs[i] = (CosObject)tmpobjs[i];
		return new RecordSet2(objs);
	}

	/// <summary>
	/// Returns a copy of the array of the objects contained in this list.
	/// </summary>
	/// <returns>a copy of <see cref="Items"/></returns>
	/// <seealso cref="ToArray()"/>
	protected CosObject[] CloneItems()
	{
		// Array.Clone is shallow, so the copy holds the same CosObject instances.
		return (CosObject[])this.Items.Clone();
	}
}
