/*
 * Stores PDF name keys mapped to document objects and writes them to an output writer. Typed
 * setters reuse an existing value of the matching type in place and mark the container dirty;
 * otherwise they insert a new value through the indexer. Lookups unwrap indirect values and can
 * climb a chain of parent entries named by the caller. CreateCopy copies every entry for a given
 * writer and caches the result unless the object is a PdfStream2. Writing runs Apply, then
 * ApplyRequest, then Process, with changing and changed handlers fired around the entries and one
 * static lock held while entries are emitted and events raised.
 */
using System;
using System.Collections.Generic;

public class PropertyBag3 : PdfObject2, IModifiable
{
	// dictionary container
	// key pdf names with values of objects
	private Dictionary<PdfName, PdfObject2> _items;

	private bool _visible = true;

	/// <summary>
	/// When false, ApplyRequest turns the writer's metadata encryption flag off while entries are
	/// written and restores it afterwards. It does not stop the changing/changed events; the
	/// raiseEvents argument of ApplyRequest controls those.
	/// </summary>
	private bool _raiseEvents;

	private bool _readOnly;

	/// <summary>
	/// Set by MarkDirty on any mutation. Dirty() can also latch it true from a dirty child value,
	/// and only ResetDirty clears it.
	/// </summary>
	private bool _dirty;

	private Holder _context;

	private bool _enabled;

	private int _priority;

	private int _position = -1;

	private DocumentWriter2 _source;

	/// <summary>
	/// Last copy made by CreateCopy. It is reused while its source writer matches and the cache is
	/// not bypassed.
	/// </summary>
	internal PropertyBag3 copyCache;

	private bool _cacheBypassed;

	private event FrameHandler _changing;

	private event FrameHandler _changed;

	/// <summary>
	/// Static, so one lock serializes Process and event raising across every instance.
	/// </summary>
	private static object _syncLock = new object();


	#region Public methods

	internal PropertyBag3()
	{
		_items = new Dictionary<PdfName, PdfObject2>();
		_raiseEvents = true;
	}

	/// <summary>
	/// Copy constructor
	/// </summary>
	/// <param name="dictionary">Source dictionary</param>
	internal PropertyBag3(PropertyBag3 dictionary)
	{
		// Values are shared, not copied. The new instance starts clean because ResetDirty is given
		// a PropertyBag3 owner.
		if (dictionary == null)
			throw new ArgumentNullException(StringResolver.Decode(-75581707));

		_items = new Dictionary<PdfName, PdfObject2>();
		foreach (KeyValuePair<PdfName, PdfObject2> entry in dictionary._items)
			_items[entry.Key] = entry.Value;

		Context(dictionary.Context());
		ResetDirty(this);
		_raiseEvents = true;
	}

	/// <summary>
	/// Gets or sets the value for a name key
	/// </summary>
	/// <param name="name">Name key</param>
	/// <returns>The pdf object as value for the name, or null</returns>
	public PdfObject2 this[PdfName name]
	{
		get
		{
			if (name == null)
				throw new ArgumentNullException(StringResolver.Decode(-75581824));

			// A missing key yields null instead of throwing.
			if (_items.ContainsKey(name))
				return _items[name];

			return null;
		}
		set
		{
			// Null values are rejected here; SetEntry and PutValue accept null to mean removing
			// the key.
			if (value == null)
				throw new ArgumentNullException(StringResolver.Decode(-75581793));

			if (name == null)
				throw new ArgumentNullException(StringResolver.Decode(-75581782));

			// Overwrites any existing entry for the key.
			_items[name] = value;

			// set modified
			MarkDirty();
		}
	}

	/// <summary>
	/// Return the value for a name if the name key is found, or null otherwise
	/// </summary>
	/// <param name="name">Name key as string</param>
	/// <returns>The pdf object for the specified name, o null</returns>
	public PdfObject2 GetValue(string name)
	{
		if (name == null)
			throw new ArgumentNullException(StringResolver.Decode(-75581791));

		// An empty name is rejected as well as null.
		if (name == string.Empty)
			throw new ArgumentNullException(StringResolver.Decode(-75581791));

		return this[new PdfName(name)];
	}

	/// <summary>
	/// Sets the value for a key from a specific string
	/// </summary>
	/// <param name="name">Name key as string</param>
	/// <param name="value">Pdf object value</param>
	public void SetValue(string name, PdfObject2 value)
	{
		if (name == null || name == string.Empty)
			throw new ArgumentNullException(StringResolver.Decode(-75581764));

		PdfName key = ToKey(name);

		// A null value throws inside the indexer.
		this[key] = value;

		// set modified
		MarkDirty();
	}

	/// <summary>
	/// The number of items from this dictionary
	/// </summary>
	public int CountEntries()
	{
		return _items.Count;
	}

	/// <summary>
	/// Gets the collection of values in this dictionary
	/// </summary>
	public Dictionary<PdfName, PdfObject2>.ValueCollection GetValues()
	{
		return _items.Values;
	}

	internal bool IsVisible()
	{
		return _visible;
	}

	internal void SetVisible(bool visible)
	{
		_visible = visible;
	}

	internal bool IsRaisingEvents()
	{
		return _raiseEvents;
	}

	internal void SetRaiseEvents(bool raiseEvents)
	{
		_raiseEvents = raiseEvents;
		MarkDirty();
	}

	internal bool IsReadOnly()
	{
		return _readOnly;
	}

	internal void SetReadOnly(bool readOnly)
	{
		_readOnly = readOnly;
	}

	internal Dictionary<PdfName, PdfObject2>.KeyCollection GetKeys()
	{
		return _items.Keys;
	}

	internal Dictionary<PdfName, PdfObject2> GetEntries()
	{
		return _items;
	}

	public Holder Context()
	{
		return _context;
	}

	public void Context(Holder context)
	{
		_context = context;
	}

	public bool Enabled()
	{
		return _enabled;
	}

	public void Enabled(bool enabled)
	{
		_enabled = enabled;
	}

	public int Priority()
	{
		return _priority;
	}

	public void Priority(int priority)
	{
		_priority = priority;
	}

	public int Position()
	{
		return _position;
	}

	public void Position(int position)
	{
		_position = position;
	}

	internal DocumentWriter2 GetSource()
	{
		return _source;
	}

	public virtual PdfObject2 CachedCopy()
	{
		return copyCache;
	}

	internal bool IsCacheBypassed()
	{
		return _cacheBypassed;
	}

	internal void SetCacheBypassed(bool bypassed)
	{
		_cacheBypassed = bypassed;
	}

	internal void AddChangingHandler(FrameHandler handler)
	{
		_changing += handler;
	}

	internal void RemoveChangingHandler(FrameHandler handler)
	{
		_changing -= handler;
	}

	internal void AddChangedHandler(FrameHandler handler)
	{
		_changed += handler;
	}

	internal void RemoveChangedHandler(FrameHandler handler)
	{
		_changed -= handler;
	}

	public bool ContainsKey2(string name)
	{
		return ContainsKey3(new PdfName(name));
	}

	public bool ContainsKey3(PdfName name)
	{
		return _items.ContainsKey(name);
	}

	public void Remove(PdfName name)
	{
		// Removing a key that is absent is not an error, yet the container is still marked dirty.
		if (name == null)
			throw new ArgumentNullException(StringResolver.Decode(-75581877));

		_items.Remove(name);

		// set modified
		MarkDirty();
	}

	public void Remove(string name)
	{
		if (name == null)
			throw new ArgumentNullException(StringResolver.Decode(-75581882));

		Remove(new PdfName(name));
	}

	internal void Clear5()
	{
		_items.Clear();

		// set modified
		MarkDirty();
	}

	/// <summary>
	/// Copy the object for the given writer, reusing the cached copy when possible
	/// </summary>
	/// <returns>A copy of this dictionary</returns>
	public virtual PdfObject2 CreateCopy(DocumentWriter2 writer)
	{
		// Streams are never served from or stored in copyCache, so every call makes a fresh copy
		// for them. The copy is a plain PropertyBag3 whatever the runtime type of this.
		if (!(this is PdfStream2))
		{
			// A cached copy is reused only when it was made for the same writer and the bypass
			// flag is off; otherwise the stale cache is dropped.
			if (copyCache != null && copyCache.GetSource() == writer && !IsCacheBypassed())
				return copyCache;

			copyCache = null;
		}

		PropertyBag3 copy = new PropertyBag3();
		foreach (KeyValuePair<PdfName, PdfObject2> entry in _items)
		{
			PdfName key = entry.Key;
			// Each value is copied for the same writer, and values whose copy is a ParameterSlot
			// are left out of the result.
			PdfObject2 value = entry.Value.CreateCopy(writer);
			if (!(value is ParameterSlot))
				copy[key] = value;
		}

		copy.SetVisible(_visible);
		copy.SetReadOnly(_readOnly);
		copy.Context(_context);
		copy.SetRaiseEvents(_raiseEvents);
		// Runs after SetRaiseEvents and the indexer writes, which both mark the copy dirty, so the
		// copy ends up clean.
		copy.ResetDirty(this);
		// Tags the copy with its writer so the cache check above can match it next time.
		copy._source = writer;

		if (!(this is PdfStream2))
			copyCache = copy;

		return copy;
	}

	/// <summary>
	/// Looks up name here, then follows parentName links upward until a value is found or a link is
	/// missing or is not a PropertyBag3. Example: A lacks name, A's parentName entry leads to B,
	/// and B has name = 5, so the result is 5. The writer argument is not used, and both names must
	/// be non-empty because GetValue throws otherwise.
	/// </summary>
	public PdfObject2 Resolve(DocumentWriter2 writer, string name, string parentName)
	{
		PdfObject2 result = null;
		PropertyBag3 current = this;

		result = DocumentWriter2.UnwrapIndirect(current.GetValue(name));
		while (result == null && current != null)
		{
			current = DocumentWriter2.UnwrapIndirect(current.GetValue(parentName)) as PropertyBag3;
			if (current != null)
				result = DocumentWriter2.UnwrapIndirect(current.GetValue(name));
		}

		return result;
	}

	/// <summary>
	/// Same upward climb as Resolve, ending by break when a parent link fails.
	/// </summary>
	public PdfObject2 ResolveWithFallback(string name, string parentName)
	{
		PdfObject2 result = null;
		PropertyBag3 current = this;

		result = DocumentWriter2.UnwrapIndirect(current.GetValue(name));
		while (result == null)
		{
			current = DocumentWriter2.UnwrapIndirect(current.GetValue(parentName)) as PropertyBag3;
			if (current == null)
				break;

			result = DocumentWriter2.UnwrapIndirect(current.GetValue(name));
		}

		return result;
	}

	internal TextValue GetText(string name)
	{
		return DocumentWriter2.UnwrapIndirect(GetValue(name)) as TextValue;
	}

	internal int GetInt(string name)
	{
		// A missing or non-numeric entry yields 0.
		NumericValue number = DocumentWriter2.UnwrapIndirect(GetValue(name)) as NumericValue;

		int result = 0;
		if (number != null)
			result = number.IntValue();

		return result;
	}

	internal virtual void Process(IValueAccessor writer)
	{
		lock (_syncLock)
		{
			// For a PdfDocument2 payload whose settings target version 2.0, one specific entry is
			// dropped before writing.
			if (writer.GetPayload() != null)
			{
				if (writer.GetPayload() is PdfDocument2 && writer.GetPayload().GetSettings().GetVersion() == PdfVersion2.Version2_0 && ContainsKey2(StringResolver.Decode(-75579662)))
					Remove(StringResolver.Decode(-75579662));
			}

			// While a BufferedWriter2 is flushing, the separator labels around entries are
			// suppressed.
			bool flushing = false;
			BufferedWriter2 bufferedWriter = writer as BufferedWriter2;
			if (bufferedWriter != null && bufferedWriter.isFlushing)
				flushing = true;
			else
				writer.SetLabel(StringResolver.Decode(-75751888));

			// With OptimizeOutput on, when one key holds a specific name value, a different entry
			// is removed before writing.
			if (writer.GetPayload() != null && writer.GetPayload().OptimizeOutput && ContainsKey2(StringResolver.Decode(-75527449)))
			{
				PdfName typeName = GetValue(StringResolver.Decode(-75527449)) as PdfName;
				if (typeName != null && typeName.GetName() == StringResolver.Decode(-75581859))
					Remove(new PdfName(StringResolver.Decode(-75576503)));
			}

			// Each entry is written as key, label, value, label. During a flush, the label after
			// the key is kept only when the value is not a PdfName, and the trailing label is
			// skipped.
			foreach (KeyValuePair<PdfName, PdfObject2> entry in _items)
			{
				PdfName key = entry.Key;
				key.WriteTo(writer);

				if (!flushing || !(entry.Value is PdfName))
					writer.SetLabel(StringResolver.Decode(-75665965));

				PdfObject2 value = entry.Value;

				// For one particular key holding an array, each referenced child dictionary is
				// examined before the array is written.
				if (key.GetName() == StringResolver.Decode(-75577849))
				{
					ObjectArray2 array = value as ObjectArray2;
					if (array != null)
					{
						for (int i = 0; i < array.GetCount(); i++)
						{
							ValueReference reference = array.GetChildren()[i] as ValueReference;
							if (reference == null)
								continue;

							PropertyBag3 child = reference.GetValue() as PropertyBag3;
							if (child == null)
								continue;

							PdfName parentKey = new PdfName(StringResolver.Decode(-75619268));
							// Raises the child's changing handlers directly, not through
							// OnChanging, and no changed event follows for the child.
							if (child._changing != null)
								child._changing(child, new ContextEventArgs2(writer));

							// A child that lacks the parent key and whose other key holds a
							// specific name is removed from the array when some other element has
							// equal text under a shared key.
							if (!child.ContainsKey3(parentKey) && child.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75618882))) && (child.GetEntries()[new PdfName(StringResolver.Decode(-75618882))] as PdfName).ToString() == StringResolver.Decode(-75581842))
							{
								for (int j = 0; j < array.GetCount(); j++)
								{
									if (j == i)
										continue;

									// Like the outer loop, this loop skips other elements that are
									// not a ValueReference to a PropertyBag3, and expects their entry
									// under that key to be a TextValue.
									ValueReference otherReference = array.GetChildren()[j] as ValueReference;
									PropertyBag3 other = otherReference == null ? null : otherReference.GetValue() as PropertyBag3;
									if (other == null)
										continue;
									if (other.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75685771))) && child.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75685771))))
									{
										TextValue otherTitle = other.GetEntries()[new PdfName(StringResolver.Decode(-75685771))] as TextValue;
										TextValue childTitle = child.GetEntries()[new PdfName(StringResolver.Decode(-75685771))] as TextValue;
										if (otherTitle.GetText() == childTitle.GetText())
										{
											array.Remove(reference);
											i--;
											break;
										}
									}
								}
							}
						}
					}
				}

				// The value writes itself to the same writer after its key.
				value.Apply(writer);

				if (!flushing)
					writer.SetLabel(StringResolver.Decode(-75751888));
			}
		}
	}

	protected internal PdfName ToKey(string name)
	{
		if (name == null)
			throw new ArgumentNullException(StringResolver.Decode(-75581851));

		return new PdfName(name);
	}

	/// <summary>
	/// Handlers run under the shared static lock, so a handler that waits on another thread writing
	/// a dictionary would block.
	/// </summary>
	protected virtual void OnChanging(ContextEventArgs2 e)
	{
		lock (_syncLock)
		{
			if (_changing != null)
				_changing(this, e);
		}
	}

	protected virtual void OnChanged(ContextEventArgs2 e)
	{
		lock (_syncLock)
		{
			if (_changed != null)
				_changed(this, e);
		}
	}

	public virtual void Apply(IValueAccessor writer)
	{
		object syncRoot = new object();
		lock (syncRoot)
		{
			// Rejects a null writer, then writes with events raised.
			if (writer == null)
				throw new ArgumentNullException(StringResolver.Decode(-75581840));

			ApplyRequest(writer, true);
		}
	}

	/// <summary>
	/// Writes an opening label, the entries and closing labels, wrapped by changing/changed events
	/// when raiseEvents is true.
	/// </summary>
	internal void ApplyRequest(IValueAccessor writer, bool raiseEvents)
	{
		writer.SetLabel(StringResolver.Decode(-75578629));

		long position = 0L;
		if (writer.GetPayload().PreservePosition)
			position = writer.GetPosition();

		if (raiseEvents)
			OnChanging(new ContextEventArgs2(writer));

		// Restores the saved position only when a changing handler moved it backward. Example:
		// saved 100 and now 80, so it is reset to 100; at 120 it is left alone.
		if (writer.GetPayload().PreservePosition && position != writer.GetPosition() && position > writer.GetPosition())
			writer.SetPosition(position);

		// An empty container skips Process and emits only the delimiters.
		if (CountEntries() > 0)
		{
			EncryptionSettings encryption = writer.GetPayload().GetEncryption();
			bool encryptMetadata = encryption.GetEncryptMetadata();
			if (!_raiseEvents)
				encryption.SetEncryptMetadata(false);

			// Reads the flag before Process and restores it after, so later objects see the
			// original setting.
			Process(writer);

			if (!_raiseEvents)
				encryption.SetEncryptMetadata(encryptMetadata);
		}

		writer.SetLabel(StringResolver.Decode(-75578640));

		BufferedWriter2 bufferedWriter = writer as BufferedWriter2;
		// The trailing label is left out while a BufferedWriter2 is flushing.
		if (bufferedWriter == null || !bufferedWriter.isFlushing)
			writer.SetLabel(StringResolver.Decode(-75751888));

		if (raiseEvents)
			OnChanged(new ContextEventArgs2(writer));
	}

	public void SetEntry(string name, PdfObject2 value)
	{
		// A null value removes the key without marking the container dirty; a non-null value goes
		// through the indexer.
		if (value == null)
		{
			_items.Remove(new PdfName(name));
			return;
		}

		this[name] = value;
	}

	public void SetEntry(PdfName name, PdfObject2 value)
	{
		if (value == null)
		{
			_items.Remove(name);
			return;
		}

		this[name] = value;
	}

	public void SetWrapped(string name, ISource source)
	{
		if (source == null)
		{
			_items.Remove(new PdfName(name));
			return;
		}

		SetEntry(name, source.Provide());
	}

	public static void PutWrapped(PropertyBag3 dictionary, string name, ISource source)
	{
		// Unlike SetWrapped, a null source here removes through Remove, which marks the container
		// dirty.
		if (source == null)
		{
			dictionary.Remove(new PdfName(name));
			return;
		}

		PutValue(dictionary, name, source.Provide());
	}

	public static void PutValue(PropertyBag3 dictionary, string name, PdfObject2 value)
	{
		if (value == null)
		{
			dictionary.Remove(new PdfName(name));
			return;
		}

		dictionary[name] = value;
	}

	internal void SetBool(string name, bool value)
	{
		// An existing AnnotationItem is updated in place through SetHidden, so other holders of
		// that object see the change.
		AnnotationItem existing = GetValue(name) as AnnotationItem;
		if (existing != null)
		{
			existing.SetHidden(value);
			MarkDirty();
			return;
		}

		this[name] = new AnnotationItem(value);
	}

	internal void SetInt(string name, int value)
	{
		NumericValue existing = GetValue(name) as NumericValue;
		if (existing != null)
		{
			existing.SetValue(value);
			MarkDirty();
			return;
		}

		this[name] = new NumericValue(value);
	}

	internal void SetFloat(string name, float value)
	{
		NumericValue existing = GetValue(name) as NumericValue;
		if (existing != null)
		{
			existing.SetValue(value);
			MarkDirty();
			return;
		}

		this[name] = new NumericValue(value);
	}

	internal void SetArray(string name, PdfObject2[] values)
	{
		// An existing array is cleared and refilled in place, so references held elsewhere see the
		// new contents. A null values array throws in the foreach.
		ObjectArray2 array = GetValue(name) as ObjectArray2;
		if (array != null)
		{
			array.Clear();
			MarkDirty();
		}
		else
		{
			array = new ObjectArray2();
			this[name] = array;
		}

		foreach (PdfObject2 value in values)
			array.Add(value);
	}

	internal void SetDate(string name, DateTime value)
	{
		// The reuse path stores only the FormatDate text, while a new entry also gets an offset
		// suffix built from the lines below.
		TextValue existing = GetValue(name) as TextValue;
		if (existing != null)
		{
			existing.SetText(TextValue.FormatDate(value));
			MarkDirty();
			return;
		}

		// Offset.Minutes is just the minutes part of the local offset. Example: +01:05 gives 5,
		// which gets a prefix; +05:30 gives 30, which does not. Negative offsets give negative
		// minutes and are not prefixed.
		int minutes = new DateTimeOffset(value).Offset.Minutes;
		string minutesText = minutes.ToString();
		if (minutes >= 0 && minutes <= 9)
			minutesText = StringResolver.Decode(-75684773) + minutes.ToString();

		this[name] = new TextValue(TextValue.FormatDate(value) + value.ToString(StringResolver.Decode(-75581937)) + StringResolver.Decode(-75668445) + minutesText + StringResolver.Decode(-75668445));
	}

	internal void SetText(string name, string text)
	{
		TextValue existing = GetValue(name) as TextValue;
		if (existing != null)
		{
			existing.SetText(text);
			MarkDirty();
			return;
		}

		this[name] = new TextValue(text);
	}

	internal static void SetKey(PropertyBag3 dictionary, string name, string keyName)
	{
		PdfName existing = dictionary.GetValue(name) as PdfName;
		if (existing != null)
		{
			existing.SetName(keyName);
			dictionary.MarkDirty();
			return;
		}

		dictionary[name] = new PdfName(keyName);
	}

	internal void SetKeyText(string name, string keyName)
	{
		PdfName existing = GetValue(name) as PdfName;
		if (existing != null)
		{
			existing.SetName(keyName);
			MarkDirty();
			return;
		}

		this[name] = new PdfName(keyName);
	}

	internal void SetSanitizedKey(string name, string keyName, bool flag)
	{
		PdfName existing = GetValue(name) as PdfName;
		// Three replacements run in sequence, so text produced by one step can be changed by a
		// later one. The flag argument is not used.
		string sanitized = keyName.Replace(StringResolver.Decode(-75684154), StringResolver.Decode(-75576827)).Replace(StringResolver.Decode(-75665965), StringResolver.Decode(-75526424)).Replace(StringResolver.Decode(-75671065), StringResolver.Decode(-75601263));
		if (existing != null)
		{
			existing.SetName(sanitized);
			MarkDirty();
			return;
		}

		this[name] = new PdfName(sanitized);
	}

	/// <summary>
	/// Gets if this dictionary or one of its values was modified
	/// </summary>
	public bool Dirty()
	{
		// Once a child reports dirty, the flag latches true here even if that child is later
		// reset.
		if (!_dirty)
			_dirty = CheckValuesDirty();

		return _dirty;
	}

	private bool CheckValuesDirty()
	{
		bool result = false;
		// Only values implementing IModifiable are checked, and the first dirty one ends the scan.
		foreach (PdfObject2 value in GetValues())
		{
			IModifiable modifiable = value as IModifiable;
			if (modifiable == null || !modifiable.Dirty())
				continue;

			result = true;
			break;
		}

		return result;
	}

	public void ResetDirty(object owner)
	{
		// Other owner types leave the flag unchanged.
		if (owner is PdfObjectParser || owner is PropertyBag3)
			_dirty = false;
	}

	internal void MarkDirty()
	{
		_dirty = true;
	}

	#endregion
}
