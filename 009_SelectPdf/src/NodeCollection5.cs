/*
 * Keeps an ordered list of DocumentNode bookmarks and also keeps a doubly linked chain between
 * neighbours. Each node's Sibling call receives the node before it, its Parent call receives the
 * node after it, and the ends get null. Every insert and removal rewires these links using
 * positions from before the base list changes, then updates the list itself. Child lists are
 * instances of this same class, reached through a node's Store.
 */
using System;

[Serializable]
internal sealed class NodeCollection5 : ImageFrameCollection, IDataSource2
{	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private PageCacheEntry owner;

	public NodeCollection5(PageCacheEntry owner)
	{
		if (owner == null)
		{
			throw new Exception("\u0001");
		}
		this.owner = owner;
	}

	public NativeBookmark AsOwner()
	{
		return owner as NativeBookmark;
	}

	[global::System.Runtime.CompilerServices.IndexerName("Bookmark")]
	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public NativeBookmark this[int index]
	{
		get
		{
			if (index < 0 || index >= Count)
			{
				throw new Exception("\a");
			}
			return (NativeBookmark)base[index];
		}
	}

	/// <summary>
	/// Scans the list in order, comparing each Label by ordinal string equality; the first match
	/// wins, and null is returned when no label matches.
	/// </summary>
	public NativeBookmark FindByName(string name)
	{
		if (name == null)
		{
			throw new Exception("\u0001");
		}
		NativeBookmark result = null;
		int i = 0;
		int count = Count;
		while (i < count)
		{
			if (this[i].Label() == name)
			{
				result = this[i];
				break;
			}
			i++;
		}
		return result;
	}

	protected internal DocumentNode GetFirst()
	{
		return (Count != 0) ? ((DocumentNode)this[0]) : null;
	}

	protected internal DocumentNode GetLast()
	{
		return (Count != 0) ? ((DocumentNode)this[Count - 1]) : null;
	}

	public NativeBookmark AppendNamed(string name, ActionTarget target)
	{
		if (name == null)
		{
			throw new Exception("\u0001");
		}
		if (target == null)
		{
			throw new Exception("\u0001");
		}
		// Appending means inserting at index Count, so the new node becomes the tail and its
		// Parent link is null.
		return InsertNamed(Count, name, target);
	}

	public NativeBookmark AppendNamedWithSource(string name, ActionReference source)
	{
		if (name == null)
		{
			throw new Exception("\u0001");
		}
		if (source == null)
		{
			throw new Exception("\u0001");
		}
		return InsertNamedWithSource(Count, name, source);
	}

	public NativeBookmark AddItem(NativeBookmark bookmark)
	{
		if (bookmark == null)
		{
			throw new Exception("\u0005");
		}
		return Insert(Count, bookmark);
	}

	public bool Contains(NativeBookmark bookmark)
	{
		if (bookmark == null)
		{
			throw new Exception("\u0001");
		}
		// Items added here are always DocumentNode, so any other NativeBookmark is reported absent
		// without a lookup.
		if (!(bookmark is DocumentNode node))
		{
			return false;
		}
		return base.ContainsItem(node);
	}

	public int IndexOf(NativeBookmark bookmark)
	{
		if (bookmark == null)
		{
			throw new Exception("\u0001");
		}
		if (!(bookmark is DocumentNode node))
		{
			return -1;
		}
		return IndexOfItem(node);
	}

	public void Remove(NativeBookmark bookmark)
	{
		if (bookmark == null)
		{
			throw new Exception("\u0001");
		}
		// A bookmark that is not a DocumentNode gives -1 here, which RemoveAt11 rejects with an
		// exception.
		RemoveAt11(IndexOf(bookmark));
	}

	public void RemoveAt11(int index)
	{
		if (index < 0 || index >= Count)
		{
			throw new Exception("\a");
		}
		DocumentNode node = this[index] as DocumentNode;
		// Neighbours are rewired while the node is still listed, because both helpers read index-1
		// and index+1 as they are before removal; removing B from [A, B, C] gives C.Sibling(A) and
		// A.Parent(C).
		UnlinkFromNext(index);
		UnlinkFromPrevious(index);
		node.SetOwner((IDataSource2)null);
		base.RemoveItemAt(index);
	}

	public NativeBookmark InsertNamed(int index, string name, ActionTarget target)
	{
		if (name == null)
		{
			throw new Exception("\u0001");
		}
		if (target == null)
		{
			throw new Exception("\u0001");
		}
		if (index < 0 || index > Count)
		{
			throw new Exception("\a");
		}
		DocumentNode node = new DocumentNode(owner, name, target);
		// All four link calls use pre-insert positions, so they must run before InsertItem;
		// inserting N at 1 into [A, B] gives B.Sibling(N), N.Sibling(A), A.Parent(N), N.Parent(B),
		// then [A, N, B].
		LinkBefore(index, node);
		node.Sibling((index == 0) ? null : ((DocumentNode)this[index - 1]));
		LinkAfter(index, node);
		node.Parent((index == Count) ? null : ((DocumentNode)this[index]));
		base.InsertItem(index, (PdfObject)node);
		return node;
	}

	public NativeBookmark Insert(int index, NativeBookmark bookmark)
	{
		if (bookmark == null)
		{
			throw new Exception("\u0005");
		}
		if (index < 0 || index > Count)
		{
			throw new Exception("\u0018");
		}
		// Other NativeBookmark types are not inserted; the call returns null and leaves the list
		// unchanged.
		if (!(bookmark is DocumentNode node))
		{
			return null;
		}
		LinkBefore(index, node);
		node.Sibling((index == 0) ? null : ((DocumentNode)this[index - 1]));
		LinkAfter(index, node);
		node.Parent((index == Count) ? null : ((DocumentNode)this[index]));
		base.InsertItem(index, (PdfObject)node);
		return node;
	}

	public NativeBookmark InsertNamedWithSource(int index, string name, ActionReference source)
	{
		if (name == null)
		{
			throw new Exception("\u0001");
		}
		if (source == null)
		{
			throw new Exception("\u0001");
		}
		if (index < 0 || index > Count)
		{
			throw new Exception("\a");
		}
		DocumentNode node = new DocumentNode(owner, name, source);
		LinkBefore(index, node);
		node.Sibling((index == 0) ? null : ((DocumentNode)this[index - 1]));
		LinkAfter(index, node);
		node.Parent((index == Count) ? null : ((DocumentNode)this[index]));
		base.InsertItem(index, (PdfObject)node);
		return node;
	}

	public IItemSource GetEnumerator()
	{
		return new ItemEnumerator4(this);
	}

	internal void Accept(Document2 document)
	{
		IItemSource items = GetEnumerator();
		IDisposable disposable = items as IDisposable;
		try
		{
			while (items.MoveNext())
			{
				((DocumentNode)items.CurrentItem()).SetOwner(document);
			}
		}
		finally
		{
			disposable?.Dispose();
		}
	}

	internal int CountDescendants()
	{
		// Starts from the direct items and adds each child list's own recursive total; for two
		// nodes where one has three leaf children, the result is 2 + 3 = 5.
		int count = Count;
		IItemSource items = GetEnumerator();
		IDisposable disposable = items as IDisposable;
		try
		{
			while (items.MoveNext())
			{
				DocumentNode node = (DocumentNode)items.CurrentItem();
				if (node.Store().Count > 0)
				{
					NodeCollection5 children = node.Store() as NodeCollection5;
					count += children.CountDescendants();
				}
			}
		}
		finally
		{
			disposable?.Dispose();
		}
		return count;
	}

	private void UnlinkFromNext(int index)
	{
		if (index < 0 || index >= Count)
		{
			throw new Exception("\a");
		}
		// Only a following node needs a new Sibling link: the node before the removed one, or null
		// when index 0 is removed.
		if (index >= 0 && index < Count - 1)
		{
			((DocumentNode)this[index + 1]).Sibling((index == 0) ? null : ((DocumentNode)this[index - 1]));
		}
	}

	private void UnlinkFromPrevious(int index)
	{
		if (index < 0 || index >= Count)
		{
			throw new Exception("\a");
		}
		// Only a preceding node needs a new Parent link: the node after the removed one, or null
		// when the last node is removed.
		if (index > 0)
		{
			((DocumentNode)this[index - 1]).Parent((index == Count - 1) ? null : ((DocumentNode)this[index + 1]));
		}
	}

	private void LinkBefore(int index, NativeBookmark bookmark)
	{
		if (bookmark == null)
		{
			throw new Exception("\u0001");
		}
		if (index < 0 || index > Count)
		{
			throw new Exception("\a");
		}
		// At index Count there is no existing node to shift right, so no node learns of a new
		// predecessor.
		if (index < Count)
		{
			((DocumentNode)this[index]).Sibling((DocumentNode)bookmark);
		}
	}

	private void LinkAfter(int index, NativeBookmark bookmark)
	{
		if (index < 0 || index > Count)
		{
			throw new Exception("\u0018");
		}
		if (bookmark == null)
		{
			throw new Exception("\u0001");
		}
		// At index 0 there is no preceding node to point forward to the new one.
		if (index > 0)
		{
			((DocumentNode)this[index - 1]).Parent((DocumentNode)bookmark);
		}
	}
}
