/*
 * Keeps a list of nodes together with a parallel array holding a ValueReference for each node at
 * the same index; every add, insert, remove and clear updates both so positions stay aligned.
 * Public members reject a null node with ArgumentNullException before reaching the private core
 * methods.
 */
using System;
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

internal sealed class ItemCollection11 : ObjectCollection2
{

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ObjectArray2 references = new ObjectArray2();

	public int AddItem(NodeBase item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75574816));
		}
		return this.AddCore(item);
	}

	public void InsertItem(int index, NodeBase item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75574785));
		}
		this.InsertCore(index, item);
	}

	public int IndexOf4(NodeBase item)
	{
		checked
		{
			if (item == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75574902));
			}
			return this.GetItems().IndexOf(item);
		}
	}

	public bool Contains(NodeBase item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75574911));
		}
		return this.GetItems().Contains(item);
	}

	public void Clear8()
	{
		this.ClearCore();
	}

	/// <summary>
	/// Returns the new node's index, which is the last position after the add.
	/// </summary>
	private int AddCore(NodeBase item)
	{
		this.references.Add(new ValueReference(item));
		checked
		{
			this.GetItems().Add(item);
			return this.GetItems().Count - 1;
		}
	}

	public void Remove6(NodeBase item)
	{
		if (item == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75574884));
		}
		this.RemoveCore(item);
	}

	public void RemoveAt7(int index)
	{
		this.RemoveAtCore(index);
	}

	private void InsertCore(int index, NodeBase item)
	{
		checked
		{
			this.references.Insert(index, new ValueReference(item));
			this.GetItems().Insert(index, item);
		}
	}

	private void ClearCore()
	{
		this.references.Clear();
		checked
		{
			this.GetItems().Clear();
		}
	}

	/// <summary>
	/// The index is looked up before the node is removed so the reference at the matching position
	/// is removed with it.
	/// </summary>
	private void RemoveCore(NodeBase item)
	{
		int index = this.GetItems().IndexOf(item);
		if (index < 0)
		{
			return;
		}
		this.references.RemoveAt(index);
		this.GetItems().Remove(item);
	}

	private void RemoveAtCore(int index)
	{
		checked
		{
			this.references.RemoveAt(index);
			this.GetItems().RemoveAt(index);
		}
	}
}
