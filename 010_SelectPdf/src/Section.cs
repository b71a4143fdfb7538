/*
 * Represents one page whose state lives entirely in entries of its attribute set: the content
 * entry (a single node or a list), the page boxes, rotation, style, links, title and attached
 * items. Values a page does not hold itself are looked up through templateSource, a chunk node
 * resolved from the document, by walking up its parent chain and accepting only values of the
 * expected type code. The box getters fall back in a chain: bleed, trim and offset fall back to
 * the default bounds, and the default bounds fall back to the computed frame bounds. Setters route
 * through SetValue, so ujm follows every write. Detaching writes the cached layout frame back,
 * optionally releases resources, processes links, the title and the children, and then clears the
 * cached frame and template source.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;



public sealed partial class Section : NodeBase3<AttributeSet>
{
  /// <summary>
  /// Cached wrapper around the style set. GetOrCreateStyle creates it lazily, SetLayoutFrame
  /// replaces it and ClearCaches drops it.
  /// </summary>
  private LayoutFrame layoutFrame;
	/// <summary>
	/// Root for inherited lookups. GetInheritedValue resolves it on first use and ClearCaches
	/// resets it.
	/// </summary>
	internal ChunkNode templateSource;
	private static readonly System.Collections.Generic.IList<AttributeKey> reservedKeys;
	/// <summary>
	/// Keys that CloneFor skips when copying entries into the clone.
	/// </summary>
	private static readonly System.Collections.Generic.IList<AttributeKey> nonCopiedKeys;
	private bool hidden;
	private bool isSealed;
	/// <summary>
	/// -1 means the index has not yet been fetched from the document's factory.
	/// </summary>
	private int documentIndex = -1;

	
	protected internal Section(AttributeSet dictionary): base(dictionary)
	{
		ujp();
		NodeBase3<AttributeSet>.ujt(dictionary);
	}

	
	protected internal Section(Context context, wu bounds): this(new AttributeSet().idk(context))
	{
		// A new page starts with exactly one content node. Both the afad and aflk boxes get the
		// same bounds.
		AttributeNode content = new AttributeNode().idk(context);
		lqq().aagt(AttributeKey.aeox, content);
		lqq().aagt(AttributeKey.afmm, AttributeKey.afdg);
		lqq().aagt(AttributeKey.afad, new NodeList(bounds));
		lqq().aagt(AttributeKey.aflk, new NodeList(bounds));
		if (context.hwe())
		{
			SetBodyKey(AttributeKey.afhr);
		}
	}

	
	public ElementContext ResolveBounds()
	{
		ElementContext bounds = this.ComputeBounds();
		return bounds;
	}

	
	/// <summary>
	/// Applies jhs once for each started 90 degrees of rotation: 270 gives three calls, 90 gives
	/// one and 0 gives none.
	/// </summary>
	public ElementContext GetRotatedBounds()
	{
		wu bounds = new wu(ResolveBounds());
		int rotation = GetRotation();
		while (rotation > 0)
		{
			bounds = bounds.jhs();
			rotation -= 90;
		}
		return bounds;
	}

	
	public int GetRotation()
	{
		// Checks the page's own entry first, then an inherited value of type code 8. With neither,
		// the result is 0.
		int rotation = 0;
		NumberValue value = lqq().aagw(AttributeKey.afhf);
		if (value == null)
		{
			value = (NumberValue)this.GetInheritedValue(AttributeKey.afhf, 8);
		}
		if (value != null)
		{
			rotation = value.idc();
		}
		// Normalises into 0..359. For example, -90 % 360 is -90, and adding 360 gives 270; 450
		// becomes 90.
		rotation %= 360;
		if (rotation >= 0)
		{
			return rotation;
		}
		return rotation + 360;
	}

	
	/// <summary>
	/// Stores the value exactly as given; normalisation only happens in GetRotation.
	/// </summary>
	public Section WithRotation(int rotation)
	{
		this.SetValue(AttributeKey.afhf, new NumberValue(rotation));
		return this;
	}

	
	public AttributeNode GetChildAt(int index)
	{
		// The index is checked against GetChildCount first, so a single content node can only be
		// reached with index 0.
		int count = this.GetChildCount();
		if (index >= count || index < 0)
		{
			throw new IndexOutOfRangeException(MessageFormatter.abzr(StringTable.qdu(-1702966227), new object[]
			{
				index,
				count
			}));
		}
		Value content = lqq().tja(AttributeKey.aeox);
		if (content is AttributeNode)
		{
			return (AttributeNode)content;
		}
		if (content is NodeList)
		{
			return ((NodeList)content).wle(index);
		}
		return null;
	}

	
	/// <summary>
	/// The content entry counts as 1 when it is a single node, as the list length when it is a
	/// list, and as 0 otherwise.
	/// </summary>
	public int GetChildCount()
	{
		Value content = lqq().tja(AttributeKey.aeox);
		if (content is AttributeNode)
		{
			return 1;
		}
		if (content is NodeList)
		{
			return ((NodeList)content).wlb();
		}
		return 0;
	}

	
	public AttributeNode GetFirstChild()
	{
		if (this.GetChildCount() > 0)
		{
			return this.GetChildAt(0);
		}
		return null;
	}

	
	public AttributeNode GetLastChild()
	{
		int count = this.GetChildCount();
		if (count > 0)
		{
			return this.GetChildAt(count - 1);
		}
		return null;
	}

	
	public AttributeNode InsertChildFirst()
	{
		return this.InsertChild(true);
	}

	
	public AttributeNode AppendChild()
	{
		return this.InsertChild(false);
	}

	
	public LayoutFrame GetLayoutFrame()
	{
		return this.EnsureLayoutFrame(true);
	}

	
	/// <summary>
	/// With create false, returns the cached frame as is, which may be null.
	/// </summary>
	internal LayoutFrame EnsureLayoutFrame(bool create)
	{
		if (this.layoutFrame == null & create)
		{
			this.GetOrCreateStyle(true);
		}
		return this.layoutFrame;
	}

	
	internal AttributeSet GetOrCreateStyle(bool createFrame)
	{
		bool inherited = false;
		// Resolution order is the page's own style, then an inherited style of type code 3, then a
		// new empty set stored on this page. An inherited set is not copied onto the page here;
		// the frame only records that it was inherited through zxx.
		AttributeSet style = lqq().aagu(AttributeKey.afgs);
		if (style == null)
		{
			style = (AttributeSet)this.GetInheritedValue(AttributeKey.afgs, 3);
			if (style != null)
			{
				inherited = true;
			}
		}
		if (style == null)
		{
			style = new AttributeSet();
			lqq().aagt(AttributeKey.afgs, style);
		}
		// Each call with createFrame replaces the cached frame with a new one over the resolved
		// set.
		if (createFrame)
		{
			layoutFrame = new LayoutFrame(style);
			layoutFrame.zxx(inherited);
		}
		return style;
	}

	
	public Section SetLayoutFrame(LayoutFrame frame)
	{
		// Stores the frame's set as the style entry and caches the frame itself, so GetLayoutFrame
		// returns this instance.
		SetValue(AttributeKey.afgs, frame.lqq());
		this.layoutFrame = frame;
		return this;
	}

	
	public Section SetContentBytes(byte[] data)
	{
		// Builds a fresh node holding the bytes and stores it under afaf through SetValue.
		AttributeNode body = new AttributeNode().idk(this.GetDocument());
		body.tiv().jtm(data);
		body.aagt(AttributeKey.afmm, AttributeKey.afaf);
		body.aagt(AttributeKey.afkg, AttributeKey.afov);
		SetValue(AttributeKey.afaf, body);
		return this;
	}

	
	public Section SetBorder(IDataStore store, StreamOptions options)
	{
		return this.SetContentBytes(SharedProvider.ToBytes(store, options));
	}

	
	public Section SetBorderDefault(IDataStore store)
	{
		StreamOptions options = new StreamOptions();
		// Uses a fixed buffer size of 2000 for the conversion.
		options.WithBufferSize(2000);
		return this.SetBorder(store, options);
	}

	
	public AttributeNode GetBodyElement()
	{
		return this.lqq().aagv(AttributeKey.afaf);
	}

	
	public Section SetDocument(Context context)
	{
		return this.ppx(context, (IWorldObserver)null);
	}

	
	public GradientContent CloneFor(Context context)
	{
		// The clone is sized from the default bounds, so it also works when the page only has an
		// inherited box.
		GradientContent clone = new GradientContent(this.GetDefaultBounds());
		foreach (AttributeKey key in this.lqq().aagu())
		{
			if (!nonCopiedKeys.Contains(key))
			{
				Value value = this.lqq().tja(key);
				// Keys already present on the clone are left as the clone set them.
				if (!clone.lqq().aagt(key))
				{
					Value copy = value.idk(context, false);
					clone.lqq().aagt(key, copy);
				}
			}
		}
		// The clone's content is the concatenation of all children produced by SerializeContent,
		// not copies of the child nodes.
		clone.lqq().tiv().jtm(this.SerializeContent());
		// Covers the case of an inherited style: GetLayoutFrame resolves or creates it, and a copy
		// is stored on the clone.
		if (!clone.lqq().aagt(AttributeKey.afgs))
		{
			Value value = this.GetLayoutFrame().lqq().idk(context, true);
			clone.lqq().aagt(AttributeKey.afgs, value);
		}
		return clone;
	}

	
	public Context GetDocument()
	{
		if (this.lqq().adqh() != null)
		{
			return this.lqq().adqh().iji();
		}
		return null;
	}

	
	public override void OnDetaching()
	{
		this.DetachFromDocument(false);
	}

	
	public void DetachFromDocument(bool releaseResources)
	{
		if (this.ujn())
		{
			return;
		}
		// The steps run in a fixed order: event, registration, frame write-back, optional release,
		// links, title, children, and finally ClearCaches. ClearCaches must come last, because
		// earlier steps call GetLayoutFrame and GetInheritedValue, which fill the caches again.
		this.GetDocument().fpg(new ccc(StringTable.qdu(-1702928579), this));
		if (this.GetDocument().hwe() && !this.GetDocument().hwg().ujn())
		{
			this.RegisterWithDocument();
		}
		// Without a cached frame, this only makes sure a style entry resolves. With one, the
		// frame's set is written back when zxy holds and zxx does not.
		if (this.layoutFrame == null)
		{
			this.GetOrCreateStyle(false);
		}
		else if (this.layoutFrame.zxy() && !this.layoutFrame.zxx())
		{
			this.SetValue(AttributeKey.afgs, this.layoutFrame.lqq());
		}
		if (releaseResources)
		{
			this.GetDocument().hvl(this, h.PAGE);
			this.ReleaseResources();
		}
		// Passing false avoids creating an empty links list on a page that has none.
		NodeList links = this.GetLinksArray(false);
		if (links != null)
		{
			if (!links.adqj())
			{
				for (int i = 0; i < links.wlb(); i++)
				{
					Value link = links.piq(i);
					if (link != null)
					{
						link.idk(this.GetDocument()).adqg();
					}
				}
			}
		}
		AttributeNode title = this.lqq().aagv(AttributeKey.aflf);
		if (title != null)
		{
			title.adqg();
		}
		// Children are reached through GetChildAt, so this handles both the single-node and the
		// list form of the content entry.
		Value content = this.lqq().tja(AttributeKey.aeox);
		if (content != null && !content.adqj())
		{
			int count = this.GetChildCount();
			for (int j = 0; j < count; j++)
			{
				AttributeNode child = this.GetChildAt(j);
				if (child != null)
				{
					child.adqg(false);
				}
			}
		}
		this.ClearCaches();
		base.OnDetaching();
	}

	
	public ElementContext ComputeBounds()
	{
		// Uses the page's own afad box, else an inherited one of type code 1. A missing box
		// throws.
		NodeList box = this.lqq().aags(AttributeKey.afad);
		if (box == null)
		{
			box = (NodeList)this.GetInheritedValue(AttributeKey.afad, 1);
		}
		if (box == null)
		{
			throw new CryptoException4(StringTable.qdu(-1702945713));
		}
		int count = box.wlb();
		// Extra entries beyond four are logged and ignored; fewer than four throw.
		if (count != 4)
		{
			if (count > 4)
			{
				ILogWriter log = LogFactory.pee(typeof(Section));
				if (log.hgj())
				{
					log.hgh(MessageFormatter.abzr(StringTable.qdu(-1702945765), new object[]
					{
						count
					}));
				}
			}
			if (count < 4)
			{
				throw new CryptoException4(StringTable.qdu(-1702951979)).jqt(new object[]
				{
					box.wlb()
				});
			}
		}
		NumberValue left = box.wlf(0);
		NumberValue bottom = box.wlf(1);
		NumberValue right = box.wlf(2);
		NumberValue top = box.wlf(3);
		if (left == null || bottom == null || right == null || top == null)
		{
			throw new CryptoException4(StringTable.qdu(-1702952046));
		}
		// Normalises corners given in any order. For example, [612, 792, 0, 0] yields x 0, y 0,
		// width 612, height 792.
		return new ElementContext(Math.Min(left.ida(), right.ida()), Math.Min(bottom.ida(), top.ida()), Math.Abs(right.ida() - left.ida()), Math.Abs(top.ida() - bottom.ida()));
	}

	
	public Section SetFrameBounds(ElementContext bounds)
	{
		this.SetValue(AttributeKey.afad, new NodeList(bounds));
		return this;
	}

	
	public ElementContext GetDefaultBounds()
	{
		// Uses the page's own aepg box, then an inherited one, then ComputeBounds.
		NodeList box = lqq().aags(AttributeKey.aepg);
		if (box == null)
		{
			box = (NodeList)this.GetInheritedValue(AttributeKey.aepg, 1);
			if (box == null)
			{
				return this.ComputeBounds();
			}
		}
		return box.wle();
	}

	
	public Section SetContentBounds(ElementContext bounds)
	{
		this.SetValue(AttributeKey.aepg, new NodeList(bounds));
		return this;
	}

	
	public Section SetBleedBounds(ElementContext bounds)
	{
		this.SetValue(AttributeKey.aemh, new NodeList(bounds));
		return this;
	}

	
	public ElementContext GetBleedBounds()
	{
		// Falls back to the default bounds when no bleed box is stored.
		ElementContext bounds = lqq().aaha(AttributeKey.aemh);
		if (bounds != null)
		{
			return bounds;
		}
		return this.GetDefaultBounds();
	}

	
	public Section SetTrimBounds(ElementContext bounds)
	{
		// Trim and offset boxes exclude each other: setting one removes the other and logs the
		// removal.
		if (lqq().aaha(AttributeKey.aflk) != null)
		{
			lqq().aagr(AttributeKey.aflk);
			LogFactory.pee(typeof(Section)).hgk(StringTable.qdu(-1702952127));
		}
		SetValue(AttributeKey.aelb, new NodeList(bounds));
		return this;
	}

	
	public ElementContext GetTrimBounds()
	{
		// Falls back to the default bounds when no trim box is stored.
		ElementContext bounds = lqq().aaha(AttributeKey.aelb);
		if (bounds != null)
		{
			return bounds;
		}
		return this.GetDefaultBounds();
	}

	
	public Section SetOffsetBounds(ElementContext bounds)
	{
		// Mirrors SetTrimBounds: an existing aelb box is removed before aflk is stored.
		if (lqq().aaha(AttributeKey.aelb) != null)
		{
			lqq().aagr(AttributeKey.aelb);
			LogFactory.pee(typeof(Section)).hgk(StringTable.qdu(-1702952127));
		}
		SetValue(AttributeKey.aflk, new NodeList(bounds));
		return this;
	}

	
	public ElementContext GetOffsetBounds()
	{
		// Falls back to the default bounds when no offset box is stored.
		ElementContext bounds = lqq().aaha(AttributeKey.aflk);
		if (bounds != null)
		{
			return bounds;
		}
		return this.GetDefaultBounds();
	}

	
	public byte[] SerializeContent()
	{
		try
		{
			// usedBefore is -1 when there is no budget; it is then never compared.
			ResourceBudget budget = this.GetDocument().hvk;
			long usedBefore;
			if (budget != null)
			{
				usedBefore = budget.GetTotalUsed();
			}
			else
			{
				usedBefore = -1L;
			}
			CappedMemoryStream stream = new CappedMemoryStream();
			int count = this.GetChildCount();
			for (int i = 0; i < count; i++)
			{
				byte[] bytes = this.GetChildBytes(i);
				// Once reading the children has raised the budget's total above its starting
				// value, the stream is capped at the budget's soft limit.
				if (budget != null && usedBefore < budget.GetTotalUsed())
				{
					stream.SetCapacityLimit(budget.GetSoftLimit());
				}
				Extensions.WriteAll(stream, bytes);
				// A newline (byte 10) follows any non-empty child whose last byte abv.kla rejects,
				// which keeps the next child's bytes apart from it.
				if (bytes.Length != 0 && !abv.kla((char)bytes[bytes.Length - 1]))
				{
					Extensions.WriteByte(stream, 10);
				}
			}
			return stream.ToArray();
		}
		catch (IOException inner)
		{
			// I/O failures are rethrown wrapped, with this page attached.
			throw new CryptoException4(StringTable.qdu(-1702952150), inner, this);
		}

	}

	
	public byte[] GetChildBytes(int index)
	{
		return this.GetChildAt(index).tiy();
	}

	
	public int GetDocumentIndex()
	{
		// Throws unless the document's hwe check holds. The first call asks the factory's tpv for
		// the value and caches it in documentIndex.
		if (!this.GetDocument().hwe())
		{
			throw new CryptoException4(StringTable.qdu(-1702936323));
		}
		if (this.documentIndex == -1)
		{
			KeyFactory2 factory = this.GetDocument().hwg();
			this.documentIndex = factory.tpv(this);
		}
		int index = this.documentIndex;
		this.documentIndex = index + 1;
		return index;
	}

	
	public int GetColumnSpan()
	{
		// Returns -1 when afjy is absent.
		if (this.lqq().aagw(AttributeKey.afjy) != null)
		{
			return this.lqq().aagw(AttributeKey.afjy).idc();
		}
		return -1;
	}

	
	public Section SetProperty(AttributeKey key, NodeHolder holder)
	{
		NodeHolder.jmx(this, key, holder);
		return this;
	}

	
	public System.Collections.Generic.IList<ElementScope> GetLinks()
	{
		System.Collections.Generic.IList<ElementScope> list = new System.Collections.Generic.List<ElementScope>();
		NodeList links = this.lqq().aags(AttributeKey.aeko);
		if (links != null)
		{
			for (int i = 0; i < links.wlb(); i++)
			{
				AttributeSet entry = links.wlc(i);
				if (entry != null)
				{
					// Entries that are null, or that ElementScope.fui cannot wrap, are skipped.
					ElementScope scope = ElementScope.fui(entry);
					if (scope != null)
					{
						// The condition is evaluated before fuj runs. Only when it holds do icx(8)
						// on the entry's adqh and icx(128) on the entry follow.
						bool flag = entry.adqh() != null && !entry.adqh().idk(8);
						list.Add(scope.fuj(this));
						if (flag)
						{
							entry.adqh().icx(8);
							entry.icx(128);
						}
					}
				}
			}
		}
		return list;
	}

	
	public bool ContainsLink(ElementScope link)
	{
		foreach (ElementScope scope in this.GetLinks())
		{
			// Compares the underlying lqq values against a freshly built link list, so each call
			// rebuilds every scope.
			if (scope.lqq().Equals(link.lqq()))
			{
				return true;
			}
		}
		return false;
	}

	
	public Section AddLink(ElementScope link)
	{
		return this.InsertLink(-1, link, true);
	}

	
	public Section InsertLink(int index, ElementScope link, bool register)
	{
		// With register set, the annotation's wuu is pointed at this page for the link and then
		// restored to its previous page, if it had one.
		if (this.GetDocument().hwe())
		{
			if (register)
			{
				Annotation2 annotation = this.GetDocument().hwh().aeff();
				Section previous = annotation.wuu();
				annotation.wuu(this).wuu(link);
				if (previous != null)
				{
					annotation.wuu(previous);
				}
			}
			// Pages that gain a link get the afhr body key when they have none yet.
			if (this.GetBodyKey() == null)
			{
				this.SetBodyKey(AttributeKey.afhr);
			}
		}
		NodeList links = this.GetLinksArray(true);
		// An index of -1 appends; any other index inserts at that position.
		if (index == -1)
		{
			links.piq(link.fuj(this).lqq());
		}
		else
		{
			links.piq(index, link.fuj(this).lqq());
		}
		// A list with no adqh is marked through the page's ujm; otherwise the list itself is
		// marked through adqm.
		if (links.adqh() == null)
		{
			this.ujm();
		}
		else
		{
			links.adqm();
		}
		return this;
	}

	
	public Section RemoveLink(ElementScope link)
	{
		NodeList links = this.GetLinksArray(false);
		if (links != null)
		{
			links.wld(link.lqq());
			// When the list becomes empty, the whole aeko entry is removed rather than left as an
			// empty list.
			if (links.wlc())
			{
				this.lqq().aagr(AttributeKey.aeko);
				this.ujm();
			}
			else if (links.adqh() == null)
			{
				this.ujm();
			}
		}
		if (this.GetDocument().hwe())
		{
			Annotation2 annotation = this.GetDocument().hwh().aefe(link);
			if (annotation != null)
			{
				// The annotation's wuz runs only when it has no wvd entries left and its wvh
				// matches one of two table strings.
				bool flag = StringTable.qdu(-1702923856).Equals(annotation.wvh()) || StringTable.qdu(-1703359953).Equals(annotation.wvh());
				if (annotation.wvd().Count == 0 & flag)
				{
					annotation.wuz();
				}
			}
		}
		return this;
	}

	
	public int CountChildren()
	{
		NodeList links = this.GetLinksArray(false);
		if (links == null)
		{
			return 0;
		}
		return links.wlb();
	}

	
	public bool IsHidden()
	{
		return this.hidden;
	}

	
	public Section SetHidden(bool value)
	{
		this.hidden = value;
		return this;
	}

	
	public Section SetNumbering(bev? style, string prefix)
	{
		// Defaults the start number to 1.
		return this.SetNumberingWithStart(style, prefix, 1);
	}

	
	public Section SetNumberingWithStart(bev? style, string prefix, int start)
	{
		// A start below 1 throws; a start of exactly 1 is not written into the label.
		if (start < 1)
		{
			throw new CryptoException4(StringTable.qdu(-1702952246));
		}
		AttributeSet label = new AttributeSet();
		if (style.HasValue)
		{
			switch (style.Value)
			{
			case bev.DECIMAL_ARABIC_NUMERALS:
				label.aagt(AttributeKey.afhr, AttributeKey.aepk);
				break;
			case bev.UPPERCASE_ROMAN_NUMERALS:
				label.aagt(AttributeKey.afhr, AttributeKey.afft);
				break;
			case bev.LOWERCASE_ROMAN_NUMERALS:
				label.aagt(AttributeKey.afhr, AttributeKey.affs);
				break;
			case bev.UPPERCASE_LETTERS:
				label.aagt(AttributeKey.afhr, AttributeKey.aejf);
				break;
			case bev.LOWERCASE_LETTERS:
				label.aagt(AttributeKey.afhr, AttributeKey.aeje);
				break;
			}
		}
		if (prefix != null)
		{
			label.aagt(AttributeKey.afdd, new TextValue(prefix));
		}
		if (start != 1)
		{
			label.aagt(AttributeKey.afje, new NumberValue(start));
		}
		// Stored in the label tree at position hvm(this) minus 1.
		this.GetDocument().hwb().ibc(true).pwu(this.GetDocument().hvm(this) - 1, label);
		return this;
	}

	
	public Section SetBodyKey(AttributeKey key)
	{
		this.SetValue(AttributeKey.afkr, key);
		return this;
	}

	
	public AttributeKey GetBodyKey()
	{
		return this.lqq().aagx(AttributeKey.afkr);
	}

	
	public Section SetTitle(ElementWrapper3 title)
	{
		return this.SetValue(AttributeKey.aflf, title.lqq());
	}

	
	public ElementWrapper3 GetTitle()
	{
		AttributeNode title = this.lqq().aagv(AttributeKey.aflf);
		if (title == null)
		{
			return null;
		}
		return new ElementWrapper3(title);
	}

	
	public Section AddAnnotation(ServiceDescriptor annotation)
	{
		if (annotation == null)
		{
			return this;
		}
		NodeList annotations = this.lqq().aags(AttributeKey.afcz);
		if (annotations == null)
		{
			annotations = new NodeList();
			this.SetValue(AttributeKey.afcz, annotations);
		}
		annotations.piq(annotation.lqq());
		return this;
	}

	
	public Section SetValue(AttributeKey key, Value value)
	{
		// Every setter routes through here, so ujm always follows a write made this way.
		this.lqq().aagt(key, value);
		this.ujm();
		return this;
	}

	
	public bool IsSealed()
	{
		return this.isSealed;
	}

	
	public void Seal()
	{
		this.isSealed = true;
	}

	
	public void AddNamedItem(string name, ElementWrapper item)
	{
		// A missing aejy entry is only logged; the item is still added.
		if (item.lqq().tja(AttributeKey.aejy) == null)
		{
			LogFactory.pee(typeof(Section)).hgh(StringTable.qdu(-1702976818));
		}
		// A non-null name also registers the item in the document's name tree under aerw.
		if (name != null)
		{
			this.GetDocument().hwb().ibb(name, item.lqq(), AttributeKey.aerw);
		}
		NodeList items = this.lqq().aags(AttributeKey.aejx);
		if (items == null)
		{
			items = new NodeList();
			this.SetValue(AttributeKey.aejx, items);
		}
		items.piq(item.lqq());
	}

	
	public void AddItem(ElementWrapper item)
	{
		this.AddNamedItem(null, item);
	}

	
	public NodeList GetItems(bool create)
	{
		// With create false, returns null when the page has no items.
		NodeList items = this.lqq().aags(AttributeKey.aejx);
		if (items == null & create)
		{
			items = new NodeList();
			this.SetValue(AttributeKey.aejx, items);
		}
		return items;
	}

	
	internal void RegisterWithDocument()
	{
		try
		{
			// The hwh registration is skipped when huz holds, but tpw always runs. Any failure is
			// rethrown wrapped.
			if (!this.GetDocument().huz)
			{
				this.GetDocument().hwh().aeff(this);
			}
			this.GetDocument().hwg().tpw(this);
		}
		catch (Exception inner)
		{
			throw new CryptoException4(StringTable.qdu(-1702934039), inner);
		}
	}

	
	internal void ClearCaches()
	{
		// Dropping both caches makes the next access rebuild them from the attribute entries.
		this.layoutFrame = null;
		this.templateSource = null;
	}

	
	protected internal override bool IsContainer()
	{
		return true;
	}

	
	private NodeList GetLinksArray(bool create)
	{
		NodeList links = this.lqq().aags(AttributeKey.aeko);
		if (links == null & create)
		{
			links = new NodeList();
			this.SetValue(AttributeKey.aeko, links);
		}
		return links;
	}

	
	private Value GetInheritedValue(AttributeKey key, int type)
	{
		// The template source is resolved once and reused until ClearCaches runs.
		if (this.templateSource == null)
		{
			this.templateSource = this.GetDocument().hwb().ibi().admn(this);
		}
		Value value = Section.FindInheritedValue(this.templateSource, key);
		// A value whose icx differs from the requested type counts as missing, not as an error.
		if (value == null || value.icx() != type)
		{
			return null;
		}
		return value;
	}

	
	/// <summary>
	/// The nearest node in the parent chain that holds the key wins; a null node ends the search
	/// with null.
	/// </summary>
	private static Value FindInheritedValue(ChunkNode node, AttributeKey key)
	{
		if (node != null)
		{
			Value value = node.lqq().tja(key);
			if (value != null)
			{
				return value;
			}
			return Section.FindInheritedValue(node.GetParent(), key);
		}
		return null;
	}

	
	private AttributeNode InsertChild(bool atStart)
	{
		Value content = this.lqq().tja(AttributeKey.aeox);
		NodeList list;
		// A single content node is first promoted to a list. When it has an adqh, that value goes
		// into the list in place of the node itself.
		if (content is AttributeNode)
		{
			list = new NodeList();
			if (content.adqh() != null)
			{
				list.piq(content.adqh());
			}
			else
			{
				list.piq(content);
			}
			this.SetValue(AttributeKey.aeox, list);
		}
		else if (content is NodeList)
		{
			list = (NodeList)content;
		}
		else
		{
			list = null;
		}
		AttributeNode child = new AttributeNode().idk(this.GetDocument());
		if (list != null)
		{
			if (atStart)
			{
				list.piq(0, child);
			}
			else
			{
				list.piq(child);
			}
			if (list.adqh() != null)
			{
				list.adqm();
			}
			else
			{
				this.ujm();
			}
		}
		else
		{
			this.SetValue(AttributeKey.aeox, child);
		}
		return child;
	}

	
	private void ReleaseResources()
	{
		// Resolves or creates the layout frame, releases its style dictionaries, then releases the
		// nested objects of each link's aekt set.
		this.ReleaseResourceDictionary(this.GetLayoutFrame().lqq());
		NodeList links = this.GetLinksArray(false);
		if (links != null)
		{
			if (!links.adqj())
			{
				for (int i = 0; i < links.wlb(); i++)
				{
					AttributeSet appearance = links.wlc(i).aagu(AttributeKey.aekt);
					if (appearance != null)
					{
						this.ReleaseNestedObjects(appearance);
					}
				}
			}
		}
	}

	
	private void ReleaseResourceDictionary(AttributeSet resources)
	{
		// Releases the entries of three sub-dictionaries: afow, afdx and afic.
		if (resources != null && !resources.adqj())
		{
			this.ReleaseDictionaryEntries(resources.aagu(AttributeKey.afow));
			this.ReleaseDictionaryEntries(resources.aagu(AttributeKey.afdx));
			this.ReleaseDictionaryEntries(resources.aagu(AttributeKey.afic));
		}
	}

	
	private void ReleaseDictionaryEntries(AttributeSet dictionary)
	{
		if (dictionary == null || dictionary.adqj())
		{
			return;
		}
		foreach (Value entry in dictionary.aagv())
		{
			if (entry.adqj())
			{
				continue;
			}
			// Each entry's own afgs set is released recursively before the entry itself.
			AttributeSet resources = ((AttributeSet)entry).aagu(AttributeKey.afgs);
			this.ReleaseResourceDictionary(resources);
			this.ReleaseValue(entry);
		}
	}

	
	private void ReleaseNestedObjects(AttributeSet dictionary)
	{
		if (dictionary.adqj())
		{
			return;
		}
		foreach (Value entry in dictionary.aagv())
		{
			// Values that are not sets are skipped. Sets passing adqu are searched recursively,
			// and those passing adqv are released.
			if (!(entry is AttributeSet))
			{
				continue;
			}
			AttributeSet nested = (AttributeSet)entry;
			if (nested.adqu())
			{
				this.ReleaseNestedObjects(nested);
				continue;
			}
			if (nested.adqv())
			{
				this.ReleaseValue(nested);
			}
		}
	}

	
	private void ReleaseValue(Value value)
    {
        // Calls adqg on the value after resolving it with idk against this page's document.
        value.idk(GetDocument()).adqg();
    }

	
	private void CopyInheritedTo(Section target, Context context)
	{
		if (target.lqq().tja(AttributeKey.afgs) == null)
		{
			Value value = context.hvw().syx(this.GetLayoutFrame().lqq(), context, false);
			target.lqq().aagt(AttributeKey.afgs, value);
		}
		if (target.lqq().tja(AttributeKey.afad) == null)
		{
			target.SetFrameBounds(this.ComputeBounds());
		}
		if (target.lqq().tja(AttributeKey.aepg) == null)
		{
			NodeList box = (NodeList)this.GetInheritedValue(AttributeKey.aepg, 1);
			if (box != null)
			{
				target.SetValue(AttributeKey.aepg, box.ijn(context));
			}
		}
		if (target.lqq().tja(AttributeKey.afhf) == null)
		{
			NumberValue rotation = (NumberValue)this.GetInheritedValue(AttributeKey.afhf, 8);
			if (rotation != null)
			{
				target.SetValue(AttributeKey.afhf, rotation.ijn(context));
			}
		}
	}
}
