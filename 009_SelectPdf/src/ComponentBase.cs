/*
 * Keeps five named sub-entries in this table: four NamedObjectTable bags and one
 * NamedItemCollection, each stored under its own key and mirrored in a field. The constructors
 * build these fields in one of three ways: by reading an existing table, by passing each entry
 * through a PdfWriter, or by deep-copying another instance. The Add*Entry methods fetch or create
 * the needed bag, skip names it already holds, and store each value wrapped in a WrappedSource.
 * ApplyToAll then hands the five entries to the writer in a fixed order.
 */
using System;

/// <summary>
/// Each private field caches the object stored in the base table under its key, so the field and
/// the entry must refer to the same object; the Get*Bag methods and SetOwner are where that link is
/// kept.
/// </summary>
internal sealed class ComponentBase : NamedObjectTable {
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private NamedObjectTable primaryBag;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private NamedObjectTable secondaryBag;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private NamedObjectTable tertiaryBag;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private NamedObjectTable defaultBag;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private BlockWriter2 owner;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private NamedItemCollection modelHolder;

	/// <summary>
	/// Only the model holder is created up front; the bags stay null until the first Get*Bag call
	/// creates them.
	/// </summary>
	public ComponentBase() {
		modelHolder = new NamedItemCollection();
		AddNamedItem(StringResolver.Decode(-75579662), modelHolder);
	}

	/// <summary>
	/// Unwrap strips a WrappedSource before the as-cast. A missing entry, or one of another type,
	/// leaves the field null, so the unguarded lookups are harmless on absent keys.
	/// </summary>
	internal ComponentBase(NamedObjectTable table) : base(table) {
		PdfObject item = GetItem(StringResolver.Decode(-75596960));
		secondaryBag = Unwrap(item) as NamedObjectTable;
		item = GetItem(StringResolver.Decode(-75517593));
		primaryBag = Unwrap(item) as NamedObjectTable;
		item = GetItem(StringResolver.Decode(-75579662));
		if (item != null) {
			modelHolder = new NamedItemCollection(Unwrap(item) as PdfArray);
		}
		item = GetItem(StringResolver.Decode(-75622437));
		if (item != null) {
			owner = new BlockWriter2(Unwrap(item) as NamedObjectTable);
		}
		item = GetItem(StringResolver.Decode(-75622588));
		defaultBag = Unwrap(item) as NamedObjectTable;
	}

	/// <summary>
	/// Resolve(writer) runs before any lookup. Each entry then goes through writer.WriteObject, and
	/// the result is cast, so a result of an unexpected type leaves that field null.
	/// </summary>
	internal ComponentBase(NamedObjectTable table, PdfWriter writer) : base(table) {
		Resolve(writer);
		PdfObject item = GetItem(StringResolver.Decode(-75596960));
		secondaryBag = writer.WriteObject(item) as NamedObjectTable;
		item = GetItem(StringResolver.Decode(-75517593));
		primaryBag = writer.WriteObject(item) as NamedObjectTable;
		item = GetItem(StringResolver.Decode(-75579662));
		if (item != null) {
			modelHolder = new NamedItemCollection(writer.WriteObject(item) as PdfArray);
		}
		item = GetItem(StringResolver.Decode(-75622437));
		if (item != null) {
			owner = new BlockWriter2(writer.WriteObject(item) as NamedObjectTable);
		}
		item = GetItem(StringResolver.Decode(-75622588));
		defaultBag = writer.WriteObject(item) as NamedObjectTable;
	}

	/// <summary>
	/// Each bag present in source is copied into a new instance and stored back under its key,
	/// replacing the entry the base constructor copied, so the copy never shares a bag with source.
	/// </summary>
	public ComponentBase(ComponentBase source) : base((NamedObjectTable)source) {
		if (source == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		if (source.primaryBag != null) {
			primaryBag = new NamedObjectTable(source.primaryBag);
			base[StringResolver.Decode(-75517593)] = primaryBag;
		}
		if (source.secondaryBag != null) {
			secondaryBag = new NamedObjectTable(source.secondaryBag);
			base[StringResolver.Decode(-75596960)] = secondaryBag;
		}
		if (source.defaultBag != null) {
			defaultBag = new NamedObjectTable(source.defaultBag);
			base[StringResolver.Decode(-75622588)] = defaultBag;
		}
		if (source.owner != null) {
			owner = new BlockWriter2((NamedObjectTable)source.owner);
			base[StringResolver.Decode(-75622437)] = owner;
		}
		if (source.modelHolder != null) {
			modelHolder = new NamedItemCollection((PdfArray)source.modelHolder);
			base[StringResolver.Decode(-75579662)] = modelHolder;
		}
	}

	public BlockWriter2 GetOwner() {
		return owner;
	}

	/// <summary>
	/// The reference check skips the merge when the same instance is set again. A null value
	/// reaches SetBagByName and throws. If the key already exists, value's entries are merged with
	/// the stored table's into value, which then replaces the stored table, and the field refers to it.
	/// </summary>
	public void SetOwner(BlockWriter2 value) {
		if (!ReferenceEquals(owner, value)) {
			string name = StringResolver.Decode(-75622437);
			SetBagByName(name, value);
			NamedObjectTable existing = GetItem(name) as NamedObjectTable;
			if (existing != null && !ReferenceEquals(existing, value)) {
				foreach (FormEntry entry in existing) {
					value[entry.GetKey()] = entry.GetValue();
				}
				base[name] = value;
				tertiaryBag = null;
			}
			owner = value;
		}
	}

	/// <summary>
	/// Created on first use. If the key already holds something that was not a NamedObjectTable,
	/// the new bag is not added to the table, and later additions land only in the field.
	/// </summary>
	protected internal NamedObjectTable GetPrimaryBag() {
		if (primaryBag == null) {
			primaryBag = new NamedObjectTable();
			if (!ContainsName(StringResolver.Decode(-75517593))) {
				ObjectUri key = ToKey(StringResolver.Decode(-75517593));
				AddItem(key, primaryBag);
			}
		}
		return primaryBag;
	}

	protected internal NamedObjectTable GetSecondaryBag() {
		if (secondaryBag == null) {
			secondaryBag = new NamedObjectTable();
			if (!ContainsName(StringResolver.Decode(-75596960))) {
				ObjectUri key = ToKey(StringResolver.Decode(-75596960));
				AddItem(key, secondaryBag);
			}
		}
		return secondaryBag;
	}

	protected internal NamedObjectTable GetTertiaryBag() {
		if (tertiaryBag == null) {
			tertiaryBag = new NamedObjectTable();
			if (!ContainsName(StringResolver.Decode(-75622437))) {
				ObjectUri key = ToKey(StringResolver.Decode(-75622437));
				AddItem(key, tertiaryBag);
			}
			else {
				tertiaryBag = Unwrap(GetItem(StringResolver.Decode(-75622437))) as NamedObjectTable ?? tertiaryBag;
			}
		}
		return tertiaryBag;
	}

	/// <summary>
	/// EnsureDefaultBag assigns the field only when the key is absent, so this returns null if the
	/// key exists with a value that is not a NamedObjectTable.
	/// </summary>
	protected internal NamedObjectTable GetDefaultBag() {
		if (defaultBag == null) {
			EnsureDefaultBag();
		}
		return defaultBag;
	}

	protected internal NamedItemCollection GetModelHolder() {
		if (modelHolder == null) {
			modelHolder = new NamedItemCollection();
			AddNamedItem(StringResolver.Decode(-75579662), modelHolder);
		}
		return modelHolder;
	}

	/// <summary>
	/// Returns true only when the name is new. For a duplicate name, the first stored entry stays
	/// and this returns false. A null source throws.
	/// </summary>
	public bool AddCqfEntry(SourceWrapper source) {
		if (source == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		bool added = false;
		if (!GetPrimaryBag().ContainsName(source.GetText())) {
			WrappedSource wrapped = new WrappedSource(source.GetInnerVp());
			GetPrimaryBag().AddNamedItem(source.GetText(), wrapped);
			added = true;
		}
		return added;
	}

	/// <summary>
	/// The name comes from GetDisplayText, but the stored value is the proxy's drawing source, not
	/// the proxy.
	/// </summary>
	public bool AddErpEntry(TextMetricsProxy proxy) {
		if (proxy == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		bool added = false;
		string name = proxy.GetDisplayText();
		if (!GetSecondaryBag().ContainsName(name)) {
			WrappedSource wrapped = new WrappedSource(proxy.GetDrawingSource());
			GetSecondaryBag().AddNamedItem(name, wrapped);
			added = true;
		}
		return added;
	}

	/// <summary>
	/// The item itself is wrapped and stored, keyed by its id; an id already present is left
	/// untouched.
	/// </summary>
	public bool AddEpvEntry(IIdentified item) {
		if (item == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		bool added = false;
		if (!GetTertiaryBag().ContainsName(item.GetId())) {
			WrappedSource wrapped = new WrappedSource(item);
			GetTertiaryBag().AddNamedItem(item.GetId(), wrapped);
			added = true;
		}
		return added;
	}

	/// <summary>
	/// Shares the primary bag with AddCqfEntry, so element names and source texts compete for one
	/// set of keys, and whichever is added first wins.
	/// </summary>
	public bool AddFlcEntry(DrawingElement element) {
		if (element == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		bool added = false;
		if (!GetPrimaryBag().ContainsName(element.GetName())) {
			WrappedSource wrapped = new WrappedSource(element);
			GetPrimaryBag().AddNamedItem(element.GetName(), wrapped);
			added = true;
		}
		return added;
	}

	/// <summary>
	/// The document is used only when the state has no export name, so it may be null otherwise.
	/// The generated name stays on the state even if the add is then skipped.
	/// </summary>
	public bool AddEmsEntry(Document2 document, GraphicsState2 state) {
		if (state == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		if (state.GetExportName() == null) {
			state.SetExportName(document.GenerateUniqueId());
		}
		bool added = false;
		if (!GetDefaultBag().ContainsName(state.GetExportName())) {
			WrappedSource wrapped = new WrappedSource(state);
			GetDefaultBag().AddNamedItem(state.GetExportName(), wrapped);
			added = true;
		}
		return added;
	}

	/// <summary>
	/// Entries are written in this fixed order; an absent key yields null, which WriteEntry
	/// ignores.
	/// </summary>
	internal void ApplyToAll(PdfWriter writer) {
		WriteEntry(GetItem(StringResolver.Decode(-75596960)), writer);
		WriteEntry(GetItem(StringResolver.Decode(-75517593)), writer);
		WriteEntry(GetItem(StringResolver.Decode(-75579662)), writer);
		WriteEntry(GetItem(StringResolver.Decode(-75622437)), writer);
		WriteEntry(GetItem(StringResolver.Decode(-75622588)), writer);
	}

	/// <summary>
	/// When the name already exists, each entry of bag overwrites or adds the same key in the
	/// stored table, rather than replacing the table. An empty name throws with a message distinct
	/// from the null cases.
	/// </summary>
	protected void SetBagByName(string name, NamedObjectTable bag) {
		if (name == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		if (name.Length == 0) {
			throw new System.Exception(StringResolver.Decode(-75891585));
		}
		if (bag == null) {
			throw new System.Exception(StringResolver.Decode(-75901179));
		}
		if (ContainsName(name)) {
			NamedObjectTable existing = GetItem(name) as NamedObjectTable;
			foreach (FormEntry entry in bag) {
				existing[entry.GetKey()] = entry.GetValue();
			}
		}
		else {
			ObjectUri key = ToKey(name);
			AddItem(key, bag);
		}
	}

	private void EnsureDefaultBag() {
		if (!ContainsName(StringResolver.Decode(-75622588))) {
			defaultBag = new NamedObjectTable();
			AddNamedItem(StringResolver.Decode(-75622588), defaultBag);
		}
	}

	private PdfObject Unwrap(PdfObject item) {
		WrappedSource wrapped = item as WrappedSource;
		if (wrapped != null) {
			item = wrapped.Inner();
		}
		return item;
	}

	/// <summary>
	/// A WrappedSource contributes its inner object directly, and a RevisionKey is first passed
	/// through WriteObject; any other value, including null, adds nothing.
	/// </summary>
	private void WriteEntry(PdfObject item, PdfWriter writer) {
		WrappedSource wrapped = item as WrappedSource;
		if (wrapped != null) {
			writer.AppendToContent(wrapped.Inner());
		}
		RevisionKey revision = item as RevisionKey;
		if (revision != null) {
			writer.AppendToContent(writer.WriteObject(revision));
		}
	}
}
