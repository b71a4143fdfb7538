/*
 * A page canvas bound to a ShapeContainer, whose node-change events add and remove template layers
 * and raise Rendered. While changing, it inserts front and back template layers taken from the
 * owning PdfDocument2, sets conformance boxes and format entries, and raises Rendered. Once
 * changed, it removes those same layers again. ResolveAnnotations separately deduplicates image
 * and form streams across pages. It hashes each stream's bytes into a key in a shared-object table
 * held by another page's Document3 resources, and redirects repeats to the first registered object
 * by indirect reference.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading;

#pragma warning disable 1591

public sealed class PdfPage4 : DocumentCanvas
{
	/// <summary>
	/// Null until AttachDocument or SetDocument runs, and null again after ReleaseResources;
	/// GetDocument and everything built on it throw while it is null.
	/// </summary>
	internal ShapeContainer Document;

	private AnnotationCollection2 annotations;

	internal bool IsModified;

	private Document3 resources;

	private EventHandler rendered;

	public PdfPage4()
		: base(new PropertyBag3())
	{
		Initialize();
	}

	public ShapeContainer GetDocument()
	{
		if (Document == null)
		{
			throw new FontException(StringResolver.Decode(-75594403));
		}
		return Document;
	}

	internal void SetDocument(ShapeContainer a)
	{
		Document = a;
	}

	[SpecialName]
	public override SizeF GetPageSize()
	{
		return GetDocument().GetBaseFormat().GetSize();
	}

	[SpecialName]
	internal override PointF GetContentOrigin()
	{
		return GetDocument().GetBaseFormat().GetOrigin();
	}

	public AnnotationCollection2 EnsureAnnotations()
	{
		// Created on first call only; later calls return the same collection.
		if (annotations == null)
		{
			annotations = new AnnotationCollection2(this);
			// An array already present in the node is kept, so an existing annotation list is
			// reused rather than replaced.
			if (!GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
			{
				GetDocumentNode()[StringResolver.Decode(-75575491)] = ((ISource)annotations).Provide();
			}
			// The collection is bound to whatever the node holds under the key; a value that is
			// not an ObjectArray2 binds null.
			annotations.SetStore(GetDocumentNode().GetValue(StringResolver.Decode(-75575491)) as ObjectArray2);
		}
		return annotations;
	}

	internal PdfDocument2 GetRootContent()
	{
		// Returns null instead of throwing, so the change handlers can use it as a guard on
		// detached pages.
		if (Document == null || Document.GetParent() == null)
		{
			return null;
		}
		return Document.GetParent().GetOwnerDocument();
	}

	internal DocumentWriter2 GetPageRoot()
	{
		if (Document == null)
		{
			throw new LayoutException(StringResolver.Decode(-75594492));
		}
		// A container without a parent takes its writer from its host; otherwise the owner
		// document's writer is used.
		if (Document.GetParent() == null)
		{
			return Document.GetHost().GetWriter();
		}
		return Document.GetParent().GetOwnerDocument().GetWriter();
	}

	internal Document3 Resources()
	{
		return resources;
	}

	internal void SetResources(Document3 a)
	{
		resources = a;
	}

	public void AddRenderedHandler(EventHandler a)
	{
		// Lock-free add: the swap is retried until no other thread changed the handler between the
		// read and CompareExchange.
		EventHandler c = rendered;
		EventHandler e;
		do
		{
			e = c;
			EventHandler i = (EventHandler)Delegate.Combine(e, a);
			c = Interlocked.CompareExchange(ref rendered, i, e);
		}
		while (c != e);
	}

	public void RemoveRenderedHandler(EventHandler a)
	{
		EventHandler c = rendered;
		EventHandler e;
		do
		{
			e = c;
			EventHandler i = (EventHandler)Delegate.Remove(e, a);
			c = Interlocked.CompareExchange(ref rendered, i, e);
		}
		while (c != e);
	}

	public SizeF GetDisplaySize()
	{
		return GetDocument().GetBounds(this, true).Size;
	}

	protected void OnRendered(EventArgs a)
	{
		EventHandler handler = rendered;
		if (handler != null)
		{
			handler(this, a);
		}
	}

	internal override void ReleaseResources()
	{
		// Annotations are reset but the collection object is kept; clearing Document lets
		// AttachDocument succeed again.
		base.ReleaseResources();
		if (annotations != null)
		{
			annotations.Reset();
		}
		Document = null;
	}

	internal void AttachDocument(ShapeContainer a)
	{
		// A page can be attached only once until ReleaseResources clears it.
		if (Document != null)
		{
			throw new FontException(StringResolver.Decode(-75594462));
		}
		Document = a;
		GetDocumentNode()[StringResolver.Decode(-75609455)] = (PdfObject2)new ValueReference((ISource)a);
	}

	private void Initialize()
	{
		// Sets the node's type entry, then registers the handlers that drive template layers on
		// every change of the node.
		GetDocumentNode()[StringResolver.Decode(-75527449)] = (PdfObject2)new PdfName(StringResolver.Decode(-75619295));
		PropertyBag3 node = GetDocumentNode();
		node.AddChangingHandler(new FrameHandler(HandleChanging));
		GetDocumentNode().AddChangedHandler(new FrameHandler(HandleChanged));
	}

	private void AddTemplateLayers(PdfDocument2 a)
	{
		if (a == null)
		{
			return;
		}
		// A match with false inserts a layer at index 0 and a match with true appends one, so page
		// content stays between them.
		if (GetDocument().HasOverlap(a, this, false))
		{
			Annotation2 c = new Annotation2((DocumentCanvas)this, false);
			GetPageList().Insert(0, c);
			GetDocument().ApplyEffects(this, c, a, false);
		}
		if (GetDocument().HasOverlap(a, this, true))
		{
			Annotation2 e = new Annotation2((DocumentCanvas)this, false);
			GetPageList().Add(e);
			GetDocument().ApplyEffects(this, e, a, true);
		}
	}

	private void RemoveTemplateLayers(PdfDocument2 a)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75595125));
		}
		// Both conditions are evaluated before any removal, matching AddTemplateLayers. For
		// example, [T0, c1, c2, T1] loses index 0 and then the last index, leaving [c1, c2]. This
		// relies on HasOverlap giving the same answers at the changed event as at the changing
		// event.
		bool hasFirst = GetDocument().HasOverlap(a, this, false);
		bool hasLast = GetDocument().HasOverlap(a, this, true);
		if (hasFirst)
		{
			GetPageList().RemoveAt(0);
		}
		if (hasLast)
		{
			GetPageList().RemoveAt(GetPageList().GetCount() - 1);
		}
	}

	private void MarkShared(PropertyBag3 a)
	{
		// Flags the dictionary and, recursively, every nested dictionary, looking through indirect
		// references.
		a.IsShared = true;
		foreach (KeyValuePair<PdfName, PdfObject2> entry in a.GetEntries())
		{
			PdfObject2 value = DocumentWriter2.UnwrapIndirect(entry.Value);
			if (value is PropertyBag3)
			{
				MarkShared(value as PropertyBag3);
			}
		}
	}

	internal void ResolveAnnotations(ImageResourceCache a, PdfPage4 c)
	{
		PropertyBag3 objects = DocumentWriter2.UnwrapIndirect(a.GetValue(StringResolver.Decode(-75517593))) as PropertyBag3;
		PropertyBag3 others = DocumentWriter2.UnwrapIndirect(a.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
		if (objects != null)
		{
			PropertyBag3 e;
			PdfName p;
			PropertyBag3 s;
			// The entries are copied first because ShareStream removes and re-adds keys in
			// objects, which must not happen while objects is being enumerated.
			Dictionary<PdfName, PdfObject2> x = new Dictionary<PdfName, PdfObject2>();
			PdfStream2 y, form;
			foreach (KeyValuePair<PdfName, PdfObject2> cx in objects.GetEntries())
			{
				x.Add(cx.Key, cx.Value);
			}
			foreach (KeyValuePair<PdfName, PdfObject2> cy in x)
			{
				e = DocumentWriter2.UnwrapIndirect(cy.Value) as PropertyBag3;
				if (e != null && e.ContainsKey2(StringResolver.Decode(-75527467)))
				{
					p = DocumentWriter2.UnwrapIndirect(e.GetValue(StringResolver.Decode(-75527467))) as PdfName;
					if (p != (PdfName)null && p.GetName() == StringResolver.Decode(-75517583))
					{
						y = e as PdfStream2;
						if (y != null)
						{
							ShareStream(y, c, e, objects, cy.Key);
						}
					}
					else if (p != (PdfName)null && p.GetName() == StringResolver.Decode(-75759573) && e.ContainsKey2(StringResolver.Decode(-75517609)))
					{
						s = DocumentWriter2.UnwrapIndirect(e.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
						if (s != null)
						{
							// A form whose own resources hold either group is descended into as a
							// new cache, and the form stream itself is then not deduplicated.
							if (s.ContainsKey2(StringResolver.Decode(-75517593)) || s.ContainsKey2(StringResolver.Decode(-75596960)))
							{
								ResolveAnnotations(new ImageResourceCache(s), c);
								continue;
							}
						}
						form = e as PdfStream2;
						if (form != null)
						{
							ShareStream(form, c, e, objects, cy.Key);
						}
					}
				}
			}
		}
		// The second group is always processed; ShareResources ignores a null dictionary.
		ShareResources(others, c);
	}

	/// <summary>
	/// Every entry with a type name and a nested dictionary under the first key is keyed by the
	/// stream found under one of two keys. On a hit, the nested entry is redirected to the shared
	/// dictionary; on a miss, the nested dictionary is registered. Entries lacking the nested
	/// dictionary but holding the array key go to ShareArray.
	/// </summary>
	private void ShareResources(PropertyBag3 a, PdfPage4 c)
	{
		if (a != null)
		{
			PropertyBag3 p;
			string s;
			PdfStream2 x;
			PropertyBag3 shared;
			foreach (KeyValuePair<PdfName, PdfObject2> cx in a.GetEntries())
			{
				PropertyBag3 e = DocumentWriter2.UnwrapIndirect(cx.Value) as PropertyBag3;
				if (e == null)
				{
					continue;
				}
				if (!e.ContainsKey2(StringResolver.Decode(-75527467)))
				{
					continue;
				}
				PdfName y = DocumentWriter2.UnwrapIndirect(e.GetValue(StringResolver.Decode(-75527467))) as PdfName;
				if (y != (PdfName)null && e.ContainsKey2(StringResolver.Decode(-75518369)))
				{
					PropertyBag3 i = DocumentWriter2.UnwrapIndirect(e.GetValue(StringResolver.Decode(-75518369))) as PropertyBag3;
					if (i == null || !i.ContainsKey2(StringResolver.Decode(-75518368)) && !i.ContainsKey2(StringResolver.Decode(-75518968)))
					{
						continue;
					}
					x = null;
					p = DocumentWriter2.UnwrapIndirect(i.GetValue(StringResolver.Decode(-75518368))) as PropertyBag3;
					if (p == null)
					{
						p = DocumentWriter2.UnwrapIndirect(i.GetValue(StringResolver.Decode(-75518968))) as PropertyBag3;
					}
					if (p != null)
					{
						x = p as PdfStream2;
					}
					if (x == null)
					{
						continue;
					}
					s = string.Empty;
					if (TryFindShared(x.GetStream(), c, out s))
					{
						// ShareArray stores arrays in the same table, so a hit holding an
						// ObjectArray2 is skipped here.
						if (!(c.Resources().GetSharedObjects()[s] is PropertyBag3))
						{
							continue;
						}
						shared = c.Resources().GetSharedObjects()[s] as PropertyBag3;
						// When the Priority values differ, the local tree is flagged IsShared
						// before the entry is redirected.
						if (i.Priority() != shared.Priority())
						{
							MarkShared(i);
						}
						// Remove followed by Add replaces the entry in e, not in the dictionary
						// being enumerated.
						e.GetEntries().Remove(new PdfName(StringResolver.Decode(-75518369)));
						e.GetEntries().Add(new PdfName(StringResolver.Decode(-75518369)), (PdfObject2)new ValueReference((PdfObject2)shared));
						continue;
					}
					// An empty key means c or its resources were null, so nothing is registered.
					if (!(s != string.Empty))
					{
						continue;
					}
					c.Resources().GetSharedObjects().Add(s, (PdfObject2)i);
					continue;
				}
				if (y != (PdfName)null && e.ContainsKey2(StringResolver.Decode(-75518283)))
				{
					ShareArray(e, c);
				}
			}
		}
	}

	/// <summary>
	/// Reads the whole stream into a byte array and rewinds to position 0 both before and after, so
	/// callers see the stream unmoved. The key comes from ComputeKey over those bytes. It returns
	/// false with an empty key when c or c.Resources() is null.
	/// </summary>
	private bool TryFindShared(MemoryStream a, PdfPage4 c, out string e)
	{
		bool i = false;
		e = string.Empty;
		if (c != null)
		{
			if (c.Resources() != null)
			{
				a.Position = 0L;
				byte[] p = new byte[(int)a.Length];
				a.Read(p, 0, p.Length);
				a.Position = 0L;
				e = c.Resources().ComputeKey(p);
				return c.Resources().GetSharedObjects().ContainsKey(e);
			}
		}
		return i;
	}

	/// <summary>
	/// The same hit-or-register step as ShareResources, but the replacement is made in i under key
	/// p, which is why ResolveAnnotations enumerates a copy.
	/// </summary>
	private void ShareStream(PdfStream2 a, PdfPage4 c, PropertyBag3 e, PropertyBag3 i, PdfName p)
	{
		string s = string.Empty;
		if (TryFindShared(a.GetStream(), c, out s))
		{
			PropertyBag3 x = c.Resources().GetSharedObjects()[s] as PropertyBag3;
			if (x == null)
			{
				return;
			}
			if (e.Priority() != x.Priority())
			{
				MarkShared(e);
			}
			i.GetEntries().Remove(p);
			i.GetEntries().Add(p, (PdfObject2)new ValueReference((PdfObject2)x));
		}
		else if (s != string.Empty)
		{
			c.Resources().GetSharedObjects().Add(s, (PdfObject2)e);
		}
	}

	/// <summary>
	/// Only the first array element is examined; its nested stream keys the whole array.
	/// </summary>
	private void ShareArray(PropertyBag3 a, PdfPage4 c)
	{
		ObjectArray2 p = DocumentWriter2.UnwrapIndirect(a.GetValue(StringResolver.Decode(-75518283))) as ObjectArray2;
		// A missing or empty array leaves the dictionary unchanged.
		if (p == null || p.GetCount() <= 0)
		{
			return;
		}
		PropertyBag3 e = DocumentWriter2.UnwrapIndirect(p[0]) as PropertyBag3;
		if (e == null || !e.ContainsKey2(StringResolver.Decode(-75518369)))
		{
			return;
		}
		PropertyBag3 i = DocumentWriter2.UnwrapIndirect(e.GetValue(StringResolver.Decode(-75518369))) as PropertyBag3;
		if (i == null)
		{
			return;
		}
		if (i.ContainsKey2(StringResolver.Decode(-75518368)) || i.ContainsKey2(StringResolver.Decode(-75518968)))
		{
			PropertyBag3 s;
			string x;
			PdfStream2 y = null;
			s = DocumentWriter2.UnwrapIndirect(i.GetValue(StringResolver.Decode(-75518368))) as PropertyBag3;
			if (s == null)
			{
				s = DocumentWriter2.UnwrapIndirect(i.GetValue(StringResolver.Decode(-75518968))) as PropertyBag3;
			}
			if (s != null)
			{
				y = s as PdfStream2;
			}
			if (y != null)
			{
				x = string.Empty;
				if (TryFindShared(y.GetStream(), c, out x))
				{
					// Only a stored array is reused; a dictionary registered under the same key is
					// ignored.
					if (c.Resources().GetSharedObjects()[x] is ObjectArray2)
					{
						ObjectArray2 shared = c.Resources().GetSharedObjects()[x] as ObjectArray2;
						PropertyBag3 sharedFirst = DocumentWriter2.UnwrapIndirect(shared[0]) as PropertyBag3;
						if (e.Priority() != sharedFirst.Priority())
						{
							MarkShared(e);
						}
						a.GetEntries().Remove(new PdfName(StringResolver.Decode(-75518283)));
						a.GetEntries().Add(new PdfName(StringResolver.Decode(-75518283)), (PdfObject2)new ValueReference((PdfObject2)shared));
					}
				}
				else if (x != string.Empty)
				{
					// The whole array p is registered, not its first element.
					c.Resources().GetSharedObjects().Add(x, (PdfObject2)p);
				}
			}
		}
	}

	/// <summary>
	/// Template layers and page entries are set only when the owner is a PdfDocument2 and the page
	/// has root content. Otherwise a PdfDocument3 owner is notified. Rendered is raised in both
	/// cases.
	/// </summary>
	private void HandleChanging(object a, ContextEventArgs2 c)
	{
		PdfDocument2 e = c.Context().GetOwner() as PdfDocument2;
		if (e != null && GetRootContent() != null)
		{
			AddTemplateLayers(e);
			// When the inherited isFrozen flag is set, the page is also registered with its
			// container.
			if (isFrozen)
			{
				GetDocument().RegisterChild(this);
			}
			// Under PDF/X-1a:2001, both box entries span from (0,0) to the page size; for example,
			// a 595×842 page gets a 595×842 rectangle at the origin.
			if (PdfDocument2.conformance == PdfConformance.Pdf_X1A2001)
			{
				GetDocumentNode()[StringResolver.Decode(-75623370)] = (PdfObject2)ObjectArray2.FromRectangle(new RectangleF(PointF.Empty, GetPageSize()));
				GetDocumentNode()[StringResolver.Decode(-75594718)] = (PdfObject2)ObjectArray2.FromRectangle(new RectangleF(PointF.Empty, GetPageSize()));
			}
			StyleSettings2 i = GetDocument().ResolveFormat();
			if (i != null)
			{
				GetDocumentNode().SetEntry(StringResolver.Decode(-75595130), (PdfObject2)new NumericValue(i.Offset()));
				GetDocumentNode().SetEntry(StringResolver.Decode(-75595108), ((ISource)i).Provide());
			}
		}
		else
		{
			PdfDocument3 p = c.Context().GetOwner() as PdfDocument3;
			// RaiseItemChanged is called only when the document has a handler attached.
			if (p != null && p.itemChangedHandler != null)
			{
				p.RaiseItemChanged((DocumentCanvas)this);
			}
		}
		OnRendered(new EventArgs());
	}

	private void HandleChanged(object a, ContextEventArgs2 c)
	{
		PdfDocument2 e = c.Context().GetOwner() as PdfDocument2;
		if (e != null && GetRootContent() != null)
		{
			// Uses the same guard as HandleChanging, so each add of layers is paired with a
			// removal.
			RemoveTemplateLayers(e);
		}
	}
}
