/*
 * List of ElementOptions2 whose methods forward straight to List; the new indexer hides the base
 * one without changing its behaviour.
 */
using System;
using System.Collections.Generic;

internal sealed class NodeList : List<ElementOptions2>
{
	/// <summary>
	/// IndexOf finds the first equal element, so adding a node already present returns its earlier
	/// index.
	/// </summary>
	public int AddAndGetIndex(ElementOptions2 node)
	{
		base.Add(node);
		return base.IndexOf(node);
	}

	public bool ContainsNode(ElementOptions2 node)
	{
		return base.Contains(node);
	}

	public int IndexOfNode(ElementOptions2 node)
	{
		return base.IndexOf(node);
	}

	public void InsertNode(int index, ElementOptions2 node)
	{
		base.Insert(index, node);
	}

	public void RemoveNode(ElementOptions2 node)
	{
		base.Remove(node);
	}

	public new ElementOptions2 this[int index]
	{
		get
		{
			return base[index];
		}
		set
		{
			base[index] = value;
		}
	}
}
