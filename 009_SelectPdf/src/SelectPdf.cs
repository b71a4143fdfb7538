/*
 * Builds and writes array values for a document. PdfArray holds non-null PdfObject elements, which
 * it fills from collections, number arrays or space-separated text. Resolve replaces those
 * elements with the results of a writer, and WriteTo emits them with a marker before, a separator
 * between and a marker after the elements. Resolve runs at most once per instance, so elements
 * added after its first call are never handed to the writer. ItemCollection10 keeps DocumentModel
 * items in insertion order and finds the first one matching a key, name or tag by linear scan. The
 * remaining classes are a two-byte number decoder, small holders for a rectangle, a size and two
 * transformable points, and a content command that turns two table indexes into symbol names.
 */
using System;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Diagnostics;
using System.Drawing;

/// <summary>
/// Describes a PdfArray object.
/// </summary>
[Serializable]
internal class PdfArray : CollectionBase, IList, ICloneable, PdfObject, IObjectContainer
{
	/// <summary>
	/// This item was already resolved.
	/// </summary>
	 [DebuggerBrowsable(DebuggerBrowsableState.Never)]private bool  _ignore = false;
	/// <summary>
	/// The conformance group.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private PdfConformance2 _group;
	/// <summary>
	/// The color mode tag.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private ColorMode2 _tag;
	/// <summary>
	/// The enabled flag.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool _enabled = true;
	/// <summary>
	/// Creates a PdfArray.
	/// </summary>
    public PdfArray()
	{
	}
	/// <summary>
	/// Creates a PdfArray.
	/// </summary>
	/// <param name="elements">The array elements.</param>
	public PdfArray(ImageFrameCollection elements)
	{
		if (elements == null)
			throw new Exception(StringResolver.Decode(-75898808));

		// Walks the source through its typed enumerator, checking each element and appending it in
		// enumeration order. The first null element throws, and the elements before it stay added.
		CollectionEnumerator enumerator = elements.GetTypedEnumerator();
		try
		{
			PdfObject item = null;
			while (enumerator.MoveNext())
			{
				PdfObject element = enumerator.GetCurrentItem();
				item = element;
				if (item == null)
					throw new Exception(StringResolver.Decode(-75898779));
				List.Add(item);
			}
		}
		finally
		{
			// The finally block disposes the enumerator only when it implements IDisposable, and
			// it runs whether the loop ends normally or through the null-element exception.
			IDisposable disposable = enumerator as IDisposable;
			if (disposable != null)
				disposable.Dispose();
		}
	}
	/// <summary>
	/// Creates a PdfArray.
	/// </summary>
	/// <param name="numbers">The array elements.</param>
	public PdfArray(int[] numbers)
	{
		// Each int is widened to long and wrapped in a FixedValue, so the array holds integer
		// objects; an empty input gives an empty array.
		for (int i = 0, c = numbers.Length; i < c; ++i)
			List.Add(new FixedValue((long)numbers[i]));
	}
	/// <summary>
	/// Creates a PdfArray.
	/// </summary>
	/// <param name="numbers">The array elements.</param>
	public PdfArray(float[] numbers)
	{
		if (numbers == null)
			throw new Exception(StringResolver.Decode(-75901179));
		// Each float is widened to double and wrapped in a DoubleOperand; null input throws before
		// anything is added.
		for (int i = 0, c = numbers.Length; i < c; ++i)
			List.Add(new DoubleOperand((double)numbers[i]));
	}
	/// <summary>
	/// Creates a PdfArray.
	/// </summary>
	/// <param name="array">The base array object.</param>
	internal PdfArray(PdfArray array)
	{
		// Goes through AddItem, so the new array gets the same element references as the source,
		// not copies, and any null element throws.
		for (int i = 0; i < array.Count; ++i)
			this.AddItem(array[i]);
	}
	/// <summary>
	/// Gets or sets the conformance group.
	/// </summary>
	public PdfConformance2 Group
	{
		get { return _group; }
		set { _group = value; }
	}
	/// <summary>
	/// Gets or sets the color mode tag.
	/// </summary>
	public ColorMode2 Tag
	{
		get { return _tag; }
		set { _tag = value; }
	}
	/// <summary>
	/// Gets or sets the enabled flag.
	/// </summary>
	public bool Enabled
	{
		get { return _enabled; }
		set { _enabled = value; }
	}
	/// <summary>
	/// Gets whether the elements were already resolved.
	/// </summary>
	public bool IsResolved
	{
		// Reports the flag that Resolve sets on its first call; once it is true, later Resolve
		// calls return at once.
		get { return _ignore; }
	}
	/// <summary>
	/// Gets the element at the specified index.
	/// </summary>
	[System.Runtime.CompilerServices.IndexerName("Item")]
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public PdfObject this[int index]
	{
		get 
		{ 
			// Both accessors reject indexes below zero or at or past Count with an exception of
			// their own; for Count 3, indexes 0 to 2 pass and 3 throws.
			if (IsIndexNotValid(index))
				throw new Exception(StringResolver.Decode(-75893046));
			return List[index] as PdfObject; 
		}
		set 
		{ 
			if (IsIndexNotValid(index))
				throw new Exception(StringResolver.Decode(-75893046));
			PdfObject val = value;
			// A null replacement throws, which keeps every stored element non-null for WriteTo and
			// Resolve.
			if (val == null)
				throw new Exception(StringResolver.Decode(-75891963));
			List[index] = value; 
		}
	}
	/// <summary>
	/// Adds a PdfObject to the collection.
	/// </summary>
	/// <param name="value">The PdfObject to add.</param>
	public void AddItem(PdfObject value)
	{
		PdfObject val = value;
		if (val == null)
			throw new Exception(StringResolver.Decode(-75901179));
		List.Add(value);
	}
	/// <summary>
	/// Inserts a PdfObject into the collection.
	/// </summary>
	/// <param name="index">The index.</param>
	/// <param name="value">The PdfObject to add.</param>
    public void InsertItem(int index, PdfObject value)
    {
		PdfObject val = value;
		if (val == null)
			throw new Exception(StringResolver.Decode(-75901179));
		((IList)List).Insert(index, value);
    }
	/// <summary>
	/// Adds a PdfObject collection to the current collection.
	/// </summary>
	/// <param name="value">The collection to add.</param>
	public void AddRange(PdfObject[] value)
	{
		if (value == null)
			throw new Exception(StringResolver.Decode(-75901179));
		// Elements are appended one at a time, so a null at position k throws after the first k
		// elements have already been added.
		foreach (PdfObject p in value)
		{
			if (p == null)
				throw new Exception(StringResolver.Decode(-75901179));
			else
				List.Add(p);
		}
	}
	/// <summary>
	/// Removes a PdfObject from the collection.
	/// </summary>
	/// <param name="value">The PdfObject to remove.</param>
	public void RemoveItem(PdfObject value)
	{
		// Null throws; IList.Remove then takes out only the first equal occurrence.
		PdfObject val = value;
		if (val == null)
			throw new Exception(StringResolver.Decode(-75901179));
		((IList)List).Remove(value);
	}
	/// <summary>
	/// Returns true if a specific PdfObject is in the collection.
	/// </summary>
	/// <param name="value">The PdfObject.</param>
	/// <returns>True or False.</returns>
	public bool ContainsItem(PdfObject value)
	{
		// Unlike the add, insert and remove methods, this does not reject null; IList.Contains
		// alone decides membership.
		return ((IList)List).Contains(value);
	}
	/// <summary>
	/// Gets the index of a PdfObject.
	/// </summary>
	/// <param name="value">The PdfObject.</param>
	/// <returns>The index of the specified PdfObject if found; 
	/// otherwise, -1.</returns>
	public int IndexOfItem(PdfObject value)
	{
		return ((IList)List).IndexOf(value);
	}
	/// <summary>
	/// Registers the elements with the writer and replaces them with the returned objects.
	/// </summary>
	/// <param name="writer">The writer that receives the elements.</param>
	public void Resolve(PdfWriter writer)
	{
		// The flag is set before the loop, so each array is resolved at most once, even if the
		// loop throws partway.
		if (_ignore)
			return;
		
		_ignore = true;
		for (int i = 0; i < Count; ++i)
		{
			PdfObject element = this[i];
			// Elements already wrapped as WrappedSource are left as they are; every other element
			// goes to the writer and is replaced in place by the object it returns.
			if (!(element is WrappedSource))
			{
				PdfObject reference = writer.WriteObject(element);
				// When the original element is a RevisionKey, the returned object is wrapped in a
				// WrappedSource before it is stored, so the array keeps the wrapper rather than
				// the writer's result.
				if (element is RevisionKey)
					reference = new WrappedSource(reference);
				this[i] = reference;
			}
		}
	}
	/// <summary>
	/// Creates an array from real numbers.
	/// </summary>
	/// <param name="numbers">The array elements.</param>
	/// <returns>The new array.</returns>
	public static PdfArray FromFloats(float[] numbers)
	{
		return new PdfArray(numbers);
	}
	/// <summary>
	/// Creates an array from a blank separated list of integers.
	/// </summary>
	/// <param name="str">The text to parse.</param>
	/// <returns>The new array.</returns>
	public static PdfArray Parse(string str)
	{
		if (str == null)
			throw new Exception(StringResolver.Decode(-75901179));
		PdfArray array = new PdfArray();
		// Splits on single spaces only, so two adjacent spaces produce an empty token, which
		// FromStringHelper rejects with an exception.
		string[] elements = str.Split(new char[] { ' ' });
		foreach (string s in elements)
		{
			// A token containing the same marker WriteTo writes before the elements becomes a
			// nested array. Both markers are removed and the remaining text is parsed as one
			// integer, so each such token yields a one-element sub-array.
			if (s.IndexOf(StringResolver.Decode(-75684667)) == -1)
				PdfArray.FromStringHelper(array, s);
			else
			{
				string elem = s.Replace(StringResolver.Decode(-75684667), String.Empty);
				elem = elem.Replace(StringResolver.Decode(-75684651), String.Empty);
				PdfArray subArray = new PdfArray();
				PdfArray.FromStringHelper(subArray, elem);
				array.AddItem(subArray);
			}
		}
		return array;
	}
	/// <summary>
	/// Parses an integer and adds it to the array.
	/// </summary>
	/// <param name="array">The target array.</param>
	/// <param name="s">The text to parse.</param>
	private static void FromStringHelper(PdfArray array, string s)
	{
		if (array == null)
			throw new Exception(StringResolver.Decode(-75901179));
		if (s == null)
			throw new Exception(StringResolver.Decode(-75901179));
		// Empty text throws here; any other text goes to DrawingHelpers.ParseIntInvariant, and its
		// int result is widened to long for the FixedValue.
		if (s.Length == 0)
			throw new Exception(StringResolver.Decode(-75891585));
		FixedValue i = new FixedValue((long)DrawingHelpers.ParseIntInvariant(s));
		array.AddItem(i);
    }
	/// <summary>
	/// Writes the array data.
	/// </summary>
	/// <param name="writer">The writer object.</param>
	public virtual void WriteTo(CompressingWriter writer)
	{
		if (writer == null)
			throw new Exception(StringResolver.Decode(-75901133));
		// Writes the opening marker, each element through its own WriteTo, the separator only
		// between neighbours and then the closing marker. Three elements give one opener, two
		// separators and one closer, and an empty array writes just the two markers.
		writer.WriteString(StringResolver.Decode(-75684667));
		for (int i = 0, c = Count; i < c; ++i)
		{
			(List[i] as PdfObject).WriteTo(writer);
			if (i + 1 != c)
				writer.WriteString(StringResolver.Decode(-75665965));
			else
				continue;
		}
		writer.WriteString(StringResolver.Decode(-75684651));
	}
	/// <summary>
	/// Checks if the specified index  is valid.
	/// </summary>
	/// <param name="index">The index to check.</param>
	/// <returns>True of False.</returns>
	private bool IsIndexNotValid(int index)
	{
		// True for any negative index or any index at or beyond the current count.
		if (index < 0)
			return true;
		return (index >= List.Count);
	}
	/// <summary>
	/// Creates a copy of this instance.
	/// </summary>
	/// <returns>The cloned object.</returns>
	public object Clone()
	{
		// A derived array keeps MemberwiseClone, so its type and own fields carry over and it
		// still shares the element list. A plain array's copy gets its own element list holding
		// the same element references, and the same field values.
		if (GetType() != typeof(PdfArray))
			return MemberwiseClone();
		PdfArray copy = new PdfArray(this);
		copy._ignore = _ignore;
		copy._group = _group;
		copy._tag = _tag;
		copy._enabled = _enabled;
		return copy;
	}
}
/// <summary>
/// Decodes a number stored in two bytes, which it reads in order from the data source.
/// </summary>
internal sealed class ShortNumberDecoder : ValidatorBase
{
	public override object Evaluate( ResolvedObject data )
	{
		Byte singl = data.ReadByte();
		Byte dbl = data.ReadByte();

		// The result is -(first - 251) * 256 - second - 108, cast to short. First 251 and second 0
		// give -108; first 252 and second 10 give -256 - 10 - 108 = -374; first 254 and second 255
		// give -768 - 255 - 108 = -1131.
		return (short)(-(singl - 251) * 256 - dbl - 108);
	}

}
/// <summary>
/// Describes a named entry with search options.
/// </summary>
public sealed class NamedEntry
{
	/// <summary>
	/// The entry name.
	/// </summary>
    private string _name;
	/// <summary>
	/// The search options.
	/// </summary>
    private SearchOptions _options;

	/// <summary>
	/// Initializes a new instance of the NamedEntry class.
	/// </summary>
	/// <param name="name">The entry name.</param>
	/// <param name="options">The search options.</param>
	public NamedEntry(string name, SearchOptions options)
	{
		// set fields
		this.SetName(name);
		// Both values are stored through the setters without checks, so a null name or default
		// options are kept as given.
		this.SetOptions(options);
	}

	/// <summary>
	/// Gets the entry name.
	/// </summary>
	internal string GetName()
	{
		return this._name;
	}

	/// <summary>
	/// Sets the entry name.
	/// </summary>
	internal void SetName(string value)
	{
		this._name = value;
	}

	/// <summary>
	/// Gets the search options.
	/// </summary>
	internal SearchOptions GetOptions()
	{
		return this._options;
	}

	/// <summary>
	/// Sets the search options.
	/// </summary>
	internal void SetOptions(SearchOptions value)
	{
		this._options = value;
	}
}
/// <summary>
/// Describes a DocumentModel objects list.
/// </summary>
internal sealed class ItemCollection10 : CollectionBase
{
	/// <summary>
	/// Gets the DocumentModel object with specified index.
	/// </summary>
	[System.Runtime.CompilerServices.IndexerName("Item")]
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public DocumentModel this[int index]
	{
		get { return List[index] as DocumentModel; }
	}
	/// <summary>
	/// Adds a DocumentModel object to the collection.
	/// </summary>
	/// <param name="value">The DocumentModel object to add.</param>
	public int AddUnique(DocumentModel value)
	{
		// Null throws; the item is appended with no duplicate check, and the returned value is its
		// index from List.Add.
		DocumentModel val = value;
		if (val == null)
			throw new Exception(StringResolver.Decode(-75901179));
        return List.Add(value);
	}
	/// <summary>
	/// Inserts a DocumentModel object into the collection.
	/// </summary>
	/// <param name="index">The index.</param>
	/// <param name="value">The DocumentModel object to insert.</param>
	public void InsertItem(int index, DocumentModel value)
	{
		DocumentModel val = value;
		if (val == null)
			throw new Exception(StringResolver.Decode(-75901179));
		((IList)List).Insert(index, value);
	}
	/// <summary>
	/// Removes a DocumentModel object from the collection.
	/// </summary>
	/// <param name="value">The DocumentModel object to remove.</param>
	public void RemoveItem(DocumentModel value)
	{
		DocumentModel val = value;
		if (val == null)
			throw new Exception(StringResolver.Decode(-75901179));
		((IList)List).Remove(value);
	}
	/// <summary>
	/// Returns true if a specific DocumentModel object is in the collection.
	/// </summary>
	/// <param name="value">The DocumentModel object.</param>
	/// <returns>True or False.</returns>
	public bool ContainsItem(DocumentModel value)
	{
		// Null throws here rather than yielding false.
		DocumentModel val = value;
		if (val == null)
			throw new Exception(StringResolver.Decode(-75901179));
		return ((IList)List).Contains(value);
	}
	/// <summary>
	/// Finds the first object with the specified key.
	/// </summary>
	/// <param name="key">The key to look for.</param>
	/// <returns>The found object or null.</returns>
	public DocumentModel FindByKey(byte[] key)
	{
		if (key == null)
			throw new Exception(StringResolver.Decode(-75901179));
		// FindByKey, FindByName and FindByTag all scan from index 0 and return the first match, so
		// among duplicates the earliest added item wins; no match gives null.
		DocumentModel found = null;
		for (int i = 0, c = Count; i < c; ++i)
		{
			DocumentModel item = this[i];
			// BytesEqual throws when an item's Key is null, so one such item ends the search even
			// if a later item would match.
			if (BytesEqual(item.Key, key))
			{
				found = item;
				break;
			}
		}
		return found;
	}
	/// <summary>
	/// Finds the first object with the specified name.
	/// </summary>
	/// <param name="name">The name to look for.</param>
	/// <returns>The found object or null.</returns>
	public DocumentModel FindByName(string name)
	{
		if (name == null)
			throw new Exception(StringResolver.Decode(-75902555));
		DocumentModel found = null;
		for (int i = 0, c = Count; i < c; ++i)
		{
			DocumentModel item = this[i];
			// String == compares ordinally and is case-sensitive, so a name differing only in case
			// does not match; an item with a null Name never matches.
			if (item.Name == name)
			{
				found = item;
				break;
			}
		}
		return found;
	}
	/// <summary>
	/// Finds the first object with the specified tag.
	/// </summary>
	/// <param name="tag">The tag to look for.</param>
	/// <returns>The found object or null.</returns>
	public DocumentModel FindByTag(string tag)
	{
		if (tag == null)
			throw new Exception(StringResolver.Decode(-75902555));
		DocumentModel found = null;
		for (int i = 0, c = Count; i < c; ++i)
		{
			DocumentModel item = this[i];
			// Since a null tag argument was rejected above, an item whose Tag is null simply fails
			// the comparison.
			if (item.Tag == tag)
			{
				found = item;
				break;
			}
		}
		return found;
	}
	/// <summary>
	/// Compares two byte arrays.
	/// </summary>
	/// <param name="first">The first array.</param>
	/// <param name="second">The second array.</param>
	/// <returns>True if both arrays hold the same bytes.</returns>
	private bool BytesEqual(byte[] first, byte[] second)
	{
		if (first == null)
			throw new Exception(StringResolver.Decode(-75901179));
		if (second == null)
			throw new Exception(StringResolver.Decode(-75901179));
		// Arrays of different length are unequal at once. Otherwise bytes are compared in order
		// and the loop stops at the first difference, so {1,2} against {1,3} fails at index 1, and
		// two empty arrays compare equal.
		bool equal = first.Length == second.Length;
		if (equal)
		{
			for (int i = 0; i < first.Length; ++i)
			{
				if (first[i] != second[i])
				{
					equal = false;
					break;
				}
			}
		}
		return equal;
	}
}
/// <summary>
/// Holds a rectangle.
/// </summary>
internal sealed class BoundsHolder
{
	/// <summary>
	/// The rectangle.
	/// </summary>
	private RectangleF _rectangle;

	/// <summary>
	/// Creates a BoundsHolder object.
	/// </summary>
	/// <param name="rectangle">The base Rectangle object.</param>
    public BoundsHolder(RectangleF rectangle)
    {
        // RectangleF is a value type, so the holder keeps its own copy of the rectangle it is
        // given.
        this._rectangle = rectangle;
    }

	/// <summary>
	/// Gets the base Rectangle object.
	/// </summary>
	/// <returns>The base Rectangle object.</returns>
	public RectangleF GetRectangle()
	{
		return this._rectangle;
	}

	/// <summary>
	/// Sets the base Rectangle object.
	/// </summary>
	/// <param name="rectangle">The base Rectangle object.</param>
	public void SetRectangle(RectangleF rectangle)
	{
		this._rectangle = rectangle;
	}
}
/// <summary>
/// Holds a width and a height.
/// </summary>
internal sealed class SizeInfo : ImageDescriptor
{
	/// <summary>
	/// The width.
	/// </summary>
	private int _width;
	/// <summary>
	/// The height.
	/// </summary>
	private int _height;

	/// <summary>
	/// Gets the width.
	/// </summary>
	public int GetWidth()
	{
		return this._width;
	}

	/// <summary>
	/// Sets the width.
	/// </summary>
	public void SetWidth(int value)
	{
		this._width = value;
	}

	/// <summary>
	/// Gets the height.
	/// </summary>
	public int GetHeight()
	{
		return this._height;
	}

	/// <summary>
	/// Sets the height.
	/// </summary>
	public void SetHeight(int value)
	{
		// Negative heights throw ArgumentOutOfRangeException and leave the old value in place;
		// zero is accepted.
		if (value < 0)
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75949216));
		this._height = value;
	}
}
/// <summary>
/// Holds a pair of points.
/// </summary>
internal sealed class LinkPair : ExpressionNode
{
	/// <summary>
	/// The start point.
	/// </summary>
	private PointD _start;
	/// <summary>
	/// The end point.
	/// </summary>
	private PointD _end;

	/// <summary>
	/// Gets the start point.
	/// </summary>
	public PointD GetStart()
	{
		return this._start;
	}

	/// <summary>
	/// Sets the start point.
	/// </summary>
	public void SetStart(PointD point)
	{
		this._start = point;
	}

	/// <summary>
	/// Gets the end point.
	/// </summary>
	public PointD GetEnd()
	{
		return this._end;
	}

	/// <summary>
	/// Sets the end point.
	/// </summary>
	public void SetEnd(PointD point)
	{
		this._end = point;
	}

	/// <summary>
	/// Creates a copy of this instance.
	/// </summary>
	/// <returns>The cloned object.</returns>
	public override ExpressionNode Clone()
	{
		// The copy gets the same start and end values through the setters; later setter or Accept
		// calls on either instance replace only that instance's fields.
		LinkPair copy = new LinkPair();
		copy.SetStart(GetStart());
		copy.SetEnd(GetEnd());
		return copy;
	}

	/// <summary>
	/// Transforms both points.
	/// </summary>
	/// <param name="transform">The transform to apply.</param>
	public override void Accept(AffineTransform transform)
	{
		// Each point is replaced by the transform's result, start first and then end.
		SetStart(transform.TransformPoint(GetStart()));
		SetEnd(transform.TransformPoint(GetEnd()));
	}
}
/// <summary>
/// Content command that takes two symbol names and two numbers from the operand stack.
/// </summary>
internal sealed class NamePairCommand : PathBuilder3
{
	public override void Execute(ContentParser2 parser)
	{
		// Operands are popped only when at least four are present; with fewer, nothing is
		// appended, but the state restore and the stack clear below still run.
		if (parser.GetOperandStack().GetCount() >= 4)
		{
			// The first pop takes the topmost operand: for pushes a, b, c, d the values are first
			// d, second c, third b and fourth a.
			int first = parser.GetOperandStack().PopInt();
			int second = parser.GetOperandStack().PopInt();
			int third = parser.GetOperandStack().PopInt();
			int fourth = parser.GetOperandStack().PopInt();
			string firstName = SymbolNames.GetTable()[first];
			string secondName = SymbolNames.GetTable()[second];
			// The two table names come first, and the numbers are passed as fourth then third,
			// which puts them back in push order: a, then b.
			parser.AppendTranslated(firstName, secondName, fourth, third);
		}
		PathBuilder3.RestoreState(parser, 0);
		// Clearing the stack drops any leftover operands, including all of them when fewer than
		// four were present, so none carry into the next command.
		parser.GetOperandStack().Clear();
	}
}
