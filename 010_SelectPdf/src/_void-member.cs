/// <summary>
/// Audits page contents and rewrites their references only when they pass every check; the rest of
/// the file holds helpers used beside it. A DocumentWalker maps each FontCache to a NodeState. Two
/// key sets are then built once: keys found under the root's resource entries, and keys that more
/// than one content carries. Each content runs four checks that log to the ErrorLog before
/// UpdateReferences dispatches on its runtime type. ByteHeader and SectionHeader read small fixed
/// binary fields, PackageRegistry collects ModuleIds without duplicates, ItemEnumerator wraps a
/// flat or nested sequence over a ModuleSource, and TypeIndex fills a lookup once, on first
/// request.
/// </summary>
internal sealed class DependencyAuditor : BuilderBase
{
	/// <summary>
	/// Follows context.hwb().lqq() through aejj, aerh and aeud, and adds each aeud entry's non-null
	/// adqh() key. If any level is missing it returns an empty set, never null, and the HashSet
	/// merges duplicate keys.
	/// </summary>
	private System.Collections.Generic.ICollection<OrderedEntry> CollectResourceKeys(Context context)
	{
		AttributeSet resources;
		AttributeSet entry;
		System.Collections.Generic.ICollection<OrderedEntry> collection = new System.Collections.Generic.HashSet<OrderedEntry>();
		AttributeSet root = context.hwb().lqq().aagu(AttributeKey.aejj);
		if (root != null)
		{
			resources = root.aagu(AttributeKey.aerh);
			if (resources != null)
			{
				if (resources.aagu(AttributeKey.aeud) != null)
				{
					foreach (AttributeKey item in resources.aagu(AttributeKey.aeud).aagu())
					{
						entry = resources.aagu(AttributeKey.aeud).aagu(item);
						if (entry != null && entry.adqh() != null)
						{
							collection.Add(entry.adqh());
						}
					}
				}
			}
		}
		return collection;
	}

	/// <summary>
	/// Returns only the aeuf keys seen on two or more contents. For keys A, B, A, A the first set
	/// ends as {A, B} and the returned set as {A}, and A appears once because it is a HashSet.
	/// Contents without aeuf, or whose adqh() is null, are ignored.
	/// </summary>
	private System.Collections.Generic.ICollection<OrderedEntry> CollectRepeatedKeys(System.Collections.Generic.ICollection<FontCache> pageDependentContents)
	{
		System.Collections.Generic.ICollection<OrderedEntry> collection = new System.Collections.Generic.HashSet<OrderedEntry>();
		System.Collections.Generic.ICollection<OrderedEntry> collection2 = new System.Collections.Generic.HashSet<OrderedEntry>();
		foreach (FontCache item in pageDependentContents)
		{
			AttributeSet attributes = item.lqq().aagu(AttributeKey.aeuf);
			if (attributes != null && attributes.adqh() != null)
			{
				// The first sighting goes into collection and every later one into collection2,
				// which is the only set returned.
				if (!collection.Contains(attributes.adqh()))
				{
					collection.Add(attributes.adqh());
				}
				else
				{
					collection2.Add(attributes.adqh());
				}
			}
		}
		return collection2;
	}

	/// <summary>
	/// Fails, and logs the path at Standard level, when hnc() is true for the walker's state.
	/// </summary>
	private bool ValidateState(DocumentWalker.NodeState pavedContent, ErrorLog ctx, string path)
	{
		if (pavedContent.hnc())
		{
			ctx.wlt(AccessLevel.Standard, StringTable.qdu(-1702918092), path);
			return false;
		}
		return true;
	}

	/// <summary>
	/// Fails when the content's own adqh() key is among the keys that CollectResourceKeys gathered.
	/// It logs at Basic level with the path between two table strings.
	/// </summary>
	private bool ValidateNotShared(System.Collections.Generic.ICollection<OrderedEntry> object2KeysWithoutRepetition, FontCache sourceObject, ErrorLog ctx, string path)
	{
		if (object2KeysWithoutRepetition.Contains(sourceObject.lqq().adqh()))
		{
			ctx.wlt(AccessLevel.Basic, StringTable.qdu(-1702916224), path, StringTable.qdu(-1702916171));
			return false;
		}
		return true;
	}

	/// <summary>
	/// A content without aeuf passes. One whose aeuf key is null also passes, because null is never
	/// added to the repeated set.
	/// </summary>
	private bool ValidateNotRepeated(System.Collections.Generic.ICollection<OrderedEntry> object2KeysWithoutRepetitionAndAnnots, FontCache sourceObject, ErrorLog ctx, string path)
	{
		AttributeSet attributes = sourceObject.lqq().aagu(AttributeKey.aeuf);
		if (attributes == null || !object2KeysWithoutRepetitionAndAnnots.Contains(attributes.adqh()))
		{
			return true;
		}
		ctx.wlt(AccessLevel.Standard, StringTable.qdu(-1702916229), path);
		return false;
	}

	/// <summary>
	/// Fails when Checks.yjy&lt;Bit&gt; is true for the state's hnb() collection. That same
	/// collection is later passed to UpdateReferences.
	/// </summary>
	private bool ValidateNodeType(DocumentWalker.NodeState pavedContent, ErrorLog ctx, string path)
	{
		if (Checks.yjy<Bit>(pavedContent.hnb()))
		{
			ctx.wlt(AccessLevel.Standard, StringTable.qdu(-1702916415), path);
			return false;
		}
		return true;
	}

	/// <summary>
	/// The walk must come first, because both key sets are computed once from its result and then
	/// shared by every page's checks.
	/// </summary>
	protected internal override void Execute(Context pdfPageFinder, ErrorLog ctx)
	{
		try
		{
			System.Collections.Generic.IDictionary<FontCache, DocumentWalker.NodeState> pagedContents = new DocumentWalker().hmx(pdfPageFinder, ctx);
			System.Collections.Generic.ICollection<OrderedEntry> collection = CollectResourceKeys(pdfPageFinder);
			System.Collections.Generic.ICollection<OrderedEntry> collection2 = CollectRepeatedKeys(pagedContents.Keys);
			foreach (System.Collections.Generic.KeyValuePair<FontCache, DocumentWalker.NodeState> current in pagedContents)
			{
				DocumentWalker.NodeState value = current.Value;
				string pathKey = current.Key.gsi().sep().ywk();
				// The non-short-circuit & runs all four checks, so every failing check logs its
				// own message. With && the first failure would hide the rest. UpdateReferences
				// runs only when all four return true.
				if (ValidateState(value, ctx, pathKey) & ValidateNodeType(value, ctx, pathKey) & ValidateNotRepeated(collection2, current.Key, ctx, pathKey) & ValidateNotShared(collection, current.Key, ctx, pathKey))
				{
					UpdateReferences(current.Key, current.Value.hnb(), ctx);
				}
			}
		}
		catch (System.Exception)
		{
			// Any exception, including one from the walker, stops the remaining pages and logs a
			// single Premium-level entry. Pages already updated keep their changes.
			ctx.wlt(AccessLevel.Premium, StringTable.qdu(-1702916476));
		}
	}

	/// <summary>
	/// Dispatches on runtime type. PackageReference is tested first and goes to SignerKeyUpdater,
	/// ProjectReferenceItem goes to ReferenceWriter.qab, and any other type is logged and left
	/// unchanged. Exceptions are caught here, so one failing page does not end Execute's loop.
	/// </summary>
	private void UpdateReferences(FontCache pageObject, System.Collections.Generic.ICollection<Bit> cosList, ErrorLog ctx)
	{
		try
		{
			if (pageObject is PackageReference)
			{
				SignerKeyUpdater.UpdateKeyBlock((PackageReference)pageObject, cosList);
				return;
			}
			if (!(pageObject is ProjectReferenceItem))
			{
				ctx.wlt(AccessLevel.Standard, StringTable.qdu(-1702916224), StringTable.qdu(-1702916418));
				return;
			}
			ReferenceWriter.qab((ProjectReferenceItem)pageObject, cosList);
		}
		catch (System.Exception)
		{
			ctx.wlt(AccessLevel.Standard, StringTable.qdu(-1702916518), pageObject.gsi().sep());
		}
	}
}
internal sealed class ByteHeader : Packet
{
	/// <summary>
	/// Casting to byte keeps only the low eight bits, so 300 is stored as 44.
	/// </summary>
	private static byte[] CreateBody(int first, int second)
	{
		byte[] array = new byte[2];
		array[0] = (byte)first;
		array[1] = (byte)second;
		return array;
	}

	public int FirstByte()
	{
		// Masking with 0xFF keeps the result between 0 and 255.
		return Body[0] & 0xFF;
	}

	public int SecondByte()
	{
		return Body[1] & 0xFF;
	}
}
internal sealed class SectionHeader : IntegerHolder
{
	internal int Version;

	/// <summary>
	/// Holds 1 until ReadFrom overwrites it.
	/// </summary>
	internal int Flags = 1;

	internal ColorValue2 Payload = Defaults2.zha;

	public SectionHeader()
		: base(1)
	{
	}

	/// <summary>
	/// Reads an unsigned 16-bit Version, a signed 16-bit Flags, skips one 16-bit field, then reads
	/// Payload, and this order must match the stream. Because Flags is signed, 0xFFFF reads as -1.
	/// </summary>
	public void ReadFrom(BinaryStreamReader reader)
	{
		Version = reader.ReadUInt16();
		Flags = reader.ReadInt16();
		reader.ReadUInt16();
		Payload = reader.ReadHeader();
	}

	public int GetVersion()
	{
		return Version;
	}

	public int GetFlags()
	{
		return Flags;
	}

	public ColorValue2 GetPayload()
	{
		return Payload;
	}
}
internal sealed partial class PackageRegistry
{
	private readonly long id;

	private readonly System.Collections.Generic.ICollection<ModuleId> items = new ItemList2<ModuleId>();

	private readonly System.Collections.Generic.IDictionary<ModuleId, RenderNodeBase> modules = new System.Collections.Generic.Dictionary<ModuleId, RenderNodeBase>();
	static readonly IdGenerator idGenerator = new IdGenerator();
	public PackageRegistry()
	{
		// Each registry takes its id from one static generator shared by all instances.
		id = idGenerator.noh();
	}

	/// <summary>
	/// Counts files actually added. It returns 0 when the listing is null and swallows each file's
	/// exception, so one bad file does not stop the rest. Two of the endings are added only when a
	/// companion file with the same base name exists, and three others are added directly.
	/// </summary>
	public int LoadFolder(string path, bool recursive)
	{
		int num = 0;
		string text;
		string[] array = FileUtil.ListFilePaths(path, recursive);
		if (array == null)
		{
			return 0;
		}
		foreach (string text2 in array)
		{
			try
			{
				// Lowercases the last four characters. A ten-character path gives Substring(6),
				// and paths shorter than four characters give null, which matches no ending.
				text = (text2.Length < 4 ? null : text2.Substring(text2.Length - 4).ToLowerInvariant());
				if (StringTable.qdu(-1703006837).Equals(text) || StringTable.qdu(-1703006848).Equals(text))
				{
					// Drops the four-character ending and appends another table suffix, so the
					// file counts only if that companion exists.
					if (FileUtil.FileExists(GeneralExtensions.SubstringRange(text2, 0, text2.Length - 4) + StringTable.qdu(-1703007214)) && AddFile(text2))
					{
						// AddFile returns false for a duplicate, so reloading a folder does not
						// count files again.
						num++;
					}
				}
				else if (StringTable.qdu(-1703006819).Equals(text) || StringTable.qdu(-1703006806).Equals(text) || StringTable.qdu(-1703007155).Equals(text))
				{
					if (AddFile(text2))
					{
						num++;
					}
				}
			}
			catch (System.Exception)
			{
			}
		}
		return num;
	}

	public int LoadPath(string path)
	{
		return LoadFolder(path, false);
	}

	public bool AddModule(RenderNodeBase documentData, string userPassword, string ownerPassword)
	{
		return pvl(documentData, userPassword, ownerPassword, null);
	}

	public bool AddModuleNamed(RenderNodeBase documentData, string userPassword)
	{
		return AddModule(documentData, userPassword, null);
	}

	/// <summary>
	/// These overloads all build a ModuleId with ModuleId.too and pass it to Add, passing null for
	/// any password or LoadOptions they omit.
	/// </summary>
	public bool AddFromNameWithOptions(string fileName, string userPassword, string ownerPassword, LoadOptions provider)
	{
		return Add(ModuleId.too(fileName, userPassword, ownerPassword, provider));
	}

	public bool AddByName(string fileName, string userPassword, string ownerPassword)
	{
		return AddFromNameWithOptions(fileName, userPassword, ownerPassword, null);
	}

	public bool AddByNameOnly(string fileName, string userPassword)
	{
		return Add(ModuleId.too(fileName, userPassword, null, null));
	}

	public bool AddFromBytesWithOptions(byte[] data, string userPassword, string ownerPassword, LoadOptions provider)
	{
		return Add(ModuleId.too(data, userPassword, ownerPassword, provider));
	}

	public bool AddFromBytesNamed(byte[] data, string userPassword, string ownerPassword)
	{
		return AddFromBytesWithOptions(data, userPassword, ownerPassword, null);
	}

	public bool AddFromBytesOnly(byte[] data, string userPassword)
	{
		return Add(ModuleId.too(data, userPassword, null, null));
	}

	public bool AddFile(string fileName)
	{
		return AddByName(fileName, null, null);
	}

	public bool AddFromBytesDefault(byte[] data)
	{
		return AddFromBytesNamed(data, null, null);
	}

	public bool AddIdentified(ModuleId document, string tag, LoadOptions provider)
	{
		return Add(ModuleId.too(document, tag, provider));
	}

	public bool AddIdentifiedNamed(ModuleId document, string tag)
	{
		return AddIdentified(document, tag, null);
	}

	/// <summary>
	/// Returns false for null, and for a document that items.Contains already reports, so each
	/// ModuleId is kept once.
	/// </summary>
	public bool Add(ModuleId document)
	{
		if (document == null)
		{
			return false;
		}
		if (items.Contains(document))
		{
			return false;
		}
		items.Add(document);
		return true;
	}

	/// <summary>
	/// Only the query is lowercased, so kfz() and kga() must already be lowercase for a match. A
	/// null or empty name returns false without scanning.
	/// </summary>
	public bool ContainsName(string pdfPath)
	{
		if (pdfPath == null || pdfPath.Length == 0)
		{
			return false;
		}
		pdfPath = pdfPath.ToLowerInvariant();
		foreach (ModuleId item in GetItems())
		{
			if (pdfPath.Equals(item.too().kfz()) || pdfPath.Equals(item.too().kga()))
			{
				return true;
			}
		}
		return false;
	}

	public System.Collections.Generic.ICollection<ModuleId> GetItems()
	{
		return GetItemsWith(null);
	}

	/// <summary>
	/// Builds a PairView over this registry's items and the other registry's items, passing null as
	/// the second part when no registry is given.
	/// </summary>
	public System.Collections.Generic.ICollection<ModuleId> GetItemsWith(PackageRegistry documents)
	{
		System.Collections.Generic.ICollection<ModuleId> collection = null;
		if (documents != null)
		{
			collection = documents.items;
		}
		return new PairView(items, collection);
	}

	public bool IsEmpty()
	{
		return Count() == 0;
	}

	public int Count()
	{
		return items.Count;
	}

	internal long GetId()
	{
		return id;
	}
}
internal sealed partial class ItemEnumerator : IEnumeratorCursor, System.Collections.IEnumerator
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private readonly EnumerationOptions options;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string currentName;

	/// <summary>
	/// Set only by Reset2, after which NestedItemSequence.MoveNext always returns false.
	/// </summary>
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected internal bool finished;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	protected internal bool cancelled;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private readonly System.Collections.IEnumerator inner;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private static readonly System.Collections.IList EmptyItems;
	/// <summary>
	/// Picks the source from which arguments are present. With neither, it uses the whole wru()
	/// source. With both, it parses the path and records a parent path. With pattern only, it
	/// filters by pattern. With resultPath alone, it throws RecordException with code 101.
	/// </summary>
	public ItemEnumerator(ProjectRoot pageFinder, string pattern, string resultPath, EnumerationOptions query)
	{
		options = query ?? new EnumerationOptions();
		ModuleSource source;
		int num;
		string parentXpath = null;
		bool flag = !string.IsNullOrEmpty(pattern);
		bool flag2 = !string.IsNullOrEmpty(resultPath);
		if (!flag && !flag2)
		{
			source = pageFinder.wru();
		}
		else if (flag && flag2)
		{
			PathBuilder path = PathParser.Parse(pattern, resultPath);
			PathBuilder parentPath = new PathBuilder();
			// Copies every segment but the last, so three segments give a two-segment parent and
			// one segment gives an empty parent.
			for (num = 0; num < path.syk() - 1; num++)
			{
				parentPath.syk(path.syk(num));
			}
			source = ItemFilter.ppm(pageFinder.wru(), path, false, null);
			currentName = pattern;
			parentXpath = parentPath.ToString();
		}
		else if (flag && !flag2)
		{
			source = ItemFilter.ppm(pageFinder.wru(), pattern, false);
		}
		else
		{
			throw new RecordException(StringTable.qdu(-1702903307), 101);
		}
		if (source != null)
		{
			// options.pld() chooses the nested sequence over the flat one, which is built in mode
			// 1. A null source gets the shared empty list's enumerator, so MoveNext returns false
			// at once.
			inner = !options.pld() ? new ItemSequence(this, source, parentXpath, 1) : new NestedItemSequence(this, source, parentXpath);
		}
		else
		{
			inner = EmptyItems.GetEnumerator();
		}
	}

	public void MoveNext2()
	{
		cancelled = true;
	}

	/// <summary>
	/// Sets cancelled through MoveNext2 and then finished, which stops a nested sequence.
	/// </summary>
	public void Reset2()
	{
		MoveNext2();
		finished = true;
	}

	public bool MoveNext()
	{
		return inner.MoveNext();
	}

	public object Current
	{
		get
		{
			return inner.Current;
		}
	}

	/// <summary>
	/// Both sequence types throw NotSupportedException on Reset, so this call does too whenever the
	/// source was non-null.
	/// </summary>
	public void Reset()
	{
		inner.Reset();
	}

	protected internal EnumerationOptions GetOptions()
	{
		return options;
	}

	protected internal string GetCurrentName()
	{
		return currentName;
	}

	protected internal void SetCurrentName(string p)
	{
		currentName = p;
	}

	static ItemEnumerator()
	{
		EmptyItems = new System.Collections.ArrayList();
	}

	private partial class ItemSequence : System.Collections.IEnumerator
	{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly ItemEnumerator owner;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly string path;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly ModuleSource source;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.Collections.IEnumerator children;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int position;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private IFontElement current;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int stage;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.Collections.IEnumerator empty;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private static readonly System.Collections.IList EmptySequence;
		public ItemSequence(ItemEnumerator inst, ModuleSource pageObject, string parentXpath, int mode)
		{
			owner = inst;
			source = pageObject;
			stage = 0;
			if (pageObject.mda().FlagSignBit())
			{
				inst.SetCurrentName(pageObject.mcy());
			}
			path = ftg(pageObject, parentXpath, mode);
			empty = EmptySequence.GetEnumerator();
		}

		public virtual object Current
		{
			get
			{
				return current;
			}
		}

		/// <summary>
		/// Stage 0 returns fth(). Stage 1 reads mct() children. When they run out, mcu() is true
		/// and plg() is false, it moves to stage 2 and recurses once to read mcv() children.
		/// </summary>
		public virtual bool MoveNext()
		{
			if (stage == 0)
			{
				return fth();
			}
			if (stage == 1)
			{
				if (children == null)
				{
					children = source.mct();
				}
				bool flag = pwg(children);
				if (!flag && source.mcu() && !owner.GetOptions().plg())
				{
					stage = 2;
					// Clearing children makes the stage-2 branch fetch mcv() instead of reusing
					// the exhausted enumerator.
					children = null;
					flag = MoveNext();
				}
				return flag;
			}
			if (children == null)
			{
				children = source.mcv();
			}
			return pwg(children);
		}

		public virtual void Reset()
		{
			throw new System.NotSupportedException();
		}

		static ItemSequence()
		{
			EmptySequence = new System.Collections.ArrayList();
		}

		internal sealed class Descriptor : IFontElement, IDocumentElement
		{
			private readonly string name;

			private readonly ModuleSource source;

			private readonly string parentPath;

			private readonly string text;

			/// <summary>
			/// Stores the source, name, parent path and text, and none of them change after
			/// construction.
			/// </summary>
			public Descriptor(ModuleSource source, string name, string parentPath, string text)
			{
				this.source = source;
				this.name = name;
				this.parentPath = parentPath;
				this.text = text;
			}
		}
	}

	private sealed class NestedItemSequence : ItemSequence
	{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly System.Collections.IEnumerator childItems;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly ItemEnumerator parentEnumerator;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly string parentPath;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private int childIndex;

		/// <summary>
		/// The base is built in mode 0, while this sequence keeps its own parent path built in mode
		/// 1. The mct() children are taken once here, so the sequence cannot restart.
		/// </summary>
		public NestedItemSequence(ItemEnumerator inst, ModuleSource pageObject, string parentXpath)
			: base(inst, pageObject, parentXpath, 0)
		{
			parentEnumerator = inst;
			if (pageObject.mda().FlagSignBit())
			{
				inst.SetCurrentName(pageObject.mcy());
			}
			parentPath = ftg(pageObject, parentXpath, 1);
			childItems = pageObject.mct();
		}

		/// <summary>
		/// Null children are skipped, and so are children whose mcs() is true when plf() is set.
		/// Each skip recurses, so a long run of skipped children deepens the stack. childIndex also
		/// counts skipped non-null children.
		/// </summary>
		public override bool MoveNext()
		{
			if (parentEnumerator.finished)
			{
				return false;
			}
			if (childItems.MoveNext())
			{
				ModuleSource child = (ModuleSource)childItems.Current;
				if (child != null)
				{
					childIndex++;
					string text = null;
					// A child with the sign flag only updates the current name and keeps text
					// null, and ftg then receives that null text.
					if (child.mda().FlagSignBit())
					{
						parentEnumerator.SetCurrentName(child.mcy());
					}
					else if (child.mcm() != null)
					{
						text = ftg(child, parentPath, childIndex);
					}
					if (!parentEnumerator.GetOptions().plf() || !child.mcs())
					{
						ftg(ftg(child, parentEnumerator.GetCurrentName(), text));
						return true;
					}
				}
				return MoveNext();
			}
			return false;
		}
	}
}
public sealed partial class TypeIndex
{
	private AnalysisHost host;

	private System.Collections.Generic.IDictionary<int?, Value> index = new System.Collections.Generic.Dictionary<int?, Value>();

	private AttributeKey indexKey;

	public TypeIndex(AnalysisHost obj, AttributeKey key)
	{
		indexKey = key;
		host = obj;
	}

	/// <summary>
	/// The cache test is Count &gt; 0, so if the build finds nothing, later calls retry it. afdi is
	/// read straight from host.lqq(), afdt is read under afjz, and any other key leaves the index
	/// empty.
	/// </summary>
	public System.Collections.Generic.IDictionary<int?, Value> GetIndex()
	{
		if (index.Count > 0)
		{
			return index;
		}
		AttributeSet attributes = null;
		if (indexKey.Equals(AttributeKey.afdi))
		{
			attributes = host.lqq().aagu(AttributeKey.afdi);
		}
		else if (indexKey.Equals(AttributeKey.afdt))
		{
			AttributeSet parentAttributes = host.lqq().aagu(AttributeKey.afjz);
			if (parentAttributes != null)
			{
				attributes = parentAttributes.aagu(AttributeKey.afdt);
			}
		}
		if (attributes != null)
		{
			FillIndex(attributes);
		}
		return index;
	}

	private void FillIndex(AttributeSet parent)
	{
		// A null parent leaves the index unchanged.
		if (parent != null)
		{
			pww(parent, null);
		}
	}
}
