/*
 * Indirect reference that holds either a direct value or a key into a writer's cross-reference
 * table, loading the value on demand. Bind writes the reference at the accessor's position, using
 * a key obtained from the writer. Resolve copies the referenced value into another writer,
 * checking the source writer's object cache first and returning ParameterSlot where nothing is
 * copied. Equality compares keys when both sides have one, and otherwise compares the referenced
 * values by identity.
 */
using System;

internal sealed class ValueReference : PdfObject2
{
	private PdfObject2 value;

	private DocumentWriter2 writer;

	private IKey key;

	private Holder observer;

	private bool isDirty;

	private int version;

	/// <summary>
	/// Index in the xref table, -1 until EnsureSlot finds or adds the key.
	/// </summary>
	private int slot = -1;

	private int depth = -1;

	/// <summary>
	/// Static lock shared by all instances, serialising the write-then-count step in EnsureSlot.
	/// </summary>
	private static object syncRoot = new object();

	public ValueReference(PdfObject2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582258));
		}
		this.value = value;
	}

	internal ValueReference(IKey key, DocumentWriter2 writer)
	{
		if (writer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582267));
		}
		if (key == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582256));
		}
		this.writer = writer;
		this.key = key;
	}

	public PdfObject2 GetValue()
	{
		// A key-based reference reloads from the table on every call; a direct value is returned
		// as stored.
		if (this.key != null || this.value == null)
		{
			this.value = this.LoadValue();
		}
		return this.value;
	}

	internal int EnsureSlot()
	{
		ObjectList3 table = this.writer.GetXrefTable();
		this.slot = table.IndexOfKey(this.key);
		// A missing key is written, and the write is taken to append it, so its slot is the last
		// index: a table that now has 5 items gives slot 4.
		if (this.slot < 0)
		{
			lock (syncRoot)
			{
				this.writer.WriteObject((PdfObject2)this.key);
				this.slot = table.GetCount() - 1;
			}
		}
		return this.slot;
	}

	public IKey GetKey()
	{
		return this.key;
	}

	public Holder Observer
	{
		get
		{
			return this.observer;
		}
		set
		{
			this.observer = value;
		}
	}

	public bool IsDirty
	{
		get
		{
			return this.isDirty;
		}
		set
		{
			this.isDirty = value;
		}
	}

	public int Version
	{
		get
		{
			return this.version;
		}
		set
		{
			this.version = value;
		}
	}

	public int Depth
	{
		get
		{
			return this.depth;
		}
		set
		{
			this.depth = value;
		}
	}

	public PdfObject2 ParentValue
	{
		get
		{
			return null;
		}
	}

	public void Bind(IValueAccessor accessor)
	{
		if (accessor == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75582225));
		}
		// The position is saved because obtaining a reference can move the accessor, and it is
		// restored before the reference binds itself.
		long position = accessor.GetPosition();
		DocumentWriter2 documentWriter = accessor.GetPayload().GetWriter();
		if ((object)documentWriter.GetDocument() is PdfDocument2)
		{
			this.GetValue().IsDirty = true;
		}
		IKey reference = null;
		// The stored key is reused only for incremental saves with ReuseReferences; in every other
		// case the writer supplies a key for the current value.
		if (accessor.GetPayload().GetSaveOptions().IsIncremental() && accessor.GetPayload().ReuseReferences)
		{
			if (this.key == null)
			{
				reference = documentWriter.GetReference(this.GetValue());
			}
			else
			{
				reference = this.key;
			}
		}
		else
		{
			reference = documentWriter.GetReference(this.GetValue());
		}
		if (accessor.GetPosition() != position)
		{
			accessor.SetPosition(position);
		}
		reference.Bind(accessor);
	}

	public PdfObject2 Resolve(DocumentWriter2 target)
	{
		PdfObject2 result = null;
		if (this.GetKey() != null)
		{
			// A key already mapped in the source writer's cache becomes a new reference in target
			// without copying the value.
			if (this.writer != null && this.writer.GetObjectCache().ContainsKey((PdfObject2)this.GetKey()))
			{
				return new ValueReference(this.writer.GetObjectCache()[(PdfObject2)this.GetKey()] as IKey, target);
			}
		}
		if (this.writer != null && this.writer.GetObjectCache().ContainsKey(this.GetValue()))
		{
			DocumentCanvas canvas = this.writer.GetObjectCache()[this.GetValue()] as DocumentCanvas;
			// A cached value that does not map to a canvas with a document node yields
			// ParameterSlot.
			if (canvas == null || canvas.GetDocumentNode() == null)
			{
				return new ParameterSlot();
			}
			result = canvas.GetDocumentNode();
		}
		else
		{
			// Numbers and names are copied as plain values rather than references, and numbers
			// pass through FloatValue.
			if ((object)this.GetValue() is NumericValue)
			{
				return new NumericValue(((object)this.GetValue() as NumericValue).FloatValue());
			}
			if ((object)this.GetValue() is PropertyBag3)
			{
				PdfName typeName = new PdfName(StringResolver.Decode(-75527449));
				PropertyBag3 dictionary = (object)this.GetValue() as PropertyBag3;
				// A dictionary whose type entry equals the encoded name is not copied and yields
				// ParameterSlot.
				if (dictionary.ContainsKey3(typeName))
				{
					PdfName type = (object)dictionary[typeName] as PdfName;
					if (type != null && type.GetName() == StringResolver.Decode(-75619295))
					{
						return new ParameterSlot();
					}
				}
			}
			if ((object)this.GetValue() is PdfName)
			{
				return ((object)this.GetValue() as PdfName).Duplicate(target);
			}
			// A key already pending in target is written from the source writer instead of being
			// resolved again. When target has no document or a detached one, the written object's
			// ParentValue is used instead.
			if (target.GetPendingRefs() != null && target.GetPendingRefs().Contains(this.GetKey()))
			{
				PdfObject2 written = null;
				if (target.GetDocument() != null && !target.GetDocument().IsDetached())
				{
					written = this.writer.WriteObject((PdfObject2)this.GetKey());
				}
				else
				{
					written = this.writer.WriteObject((PdfObject2)this.GetKey()).ParentValue;
				}
				if (written != null)
				{
					return new ValueReference(target.GetReference(written), target);
				}
				return new ParameterSlot();
			}
			if (this.GetKey() != null)
			{
				// The key is recorded before recursing, so nested references back to it take the
				// pending branch above.
				target.GetPendingRefs().Add(this.GetKey());
			}
			// Annotation objects are not copied; the new reference points at target's catalog.
			if (!((object)this.GetValue() is AnnotationObject))
			{
				result = this.GetValue().Resolve(target);
			}
			else
			{
				result = target.GetDocument().GetCatalog();
			}
		}
		return new ValueReference(target.GetReference(result), target);
	}

	public override bool Equals(object obj)
	{
		ValueReference other = obj as ValueReference;
		bool flag = other != null;
		if (flag)
		{
			// When both sides have keys, the keys are compared by reference; otherwise the loaded
			// values are compared by identity, even if one side has a key.
			if (this.key != null && other.key != null)
			{
				flag &= (other.key == this.key);
			}
			else
			{
				flag &= ((object)other.GetValue() == (object)this.GetValue());
			}
		}
		return flag;
	}

	public override int GetHashCode()
	{
		// Key-based instances load their value in order to hash it.
		return this.GetValue().GetHashCode();
	}

	public static bool operator ==(ValueReference left, ValueReference right)
	{
		// Casting to object keeps the null checks from recursing into this operator.
		object obj = left;
		object obj2 = right;
		if (obj == null || obj2 == null)
		{
			return obj == obj2;
		}
		return left.Equals((object)right);
	}

	public static bool operator !=(ValueReference left, ValueReference right)
	{
		return !(left == right);
	}

	private PdfObject2 LoadValue()
	{
		PdfObject2 result = null;
		// With a key, the value is looked up in the writer's xref table after EnsureSlot has made
		// sure the key is present; otherwise the stored value is returned.
		if (this.key != null)
		{
			if (this.EnsureSlot() >= 0)
			{
				result = this.writer.GetXrefTable().FindItemByKey(this.key);
			}
		}
		else if (this.value != null)
		{
			result = this.value;
		}
		return result;
	}
}
