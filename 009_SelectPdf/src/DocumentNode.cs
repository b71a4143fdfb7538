/*
 * Holds one outline entry and writes it into its own named-item dictionary when the document is
 * prepared. The entry carries a label, either a destination or an action, links to its parent and
 * neighbours, a color and style flags. The destination and the action exclude each other: setting
 * one clears the other, and Prepare writes the destination when there is one and the action
 * otherwise. Prepare reads the neighbour links only when it runs, so the previous, next and parent
 * entries must be linked before the document is prepared.
 */
using System;
using System.Diagnostics;

/// <summary>
/// An outline entry of a PDF document, linked to its parent and its neighbouring entries.
/// </summary>
internal class DocumentNode : PageCacheEntry, NativeBookmark
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ActionTarget destination;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string label;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DocumentNode previous;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DocumentNode next;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PageCacheEntry parent;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ActionBase target;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ColorValue content;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private LocalBookmarkStyle flags;

	/// <summary>
	/// All three arguments are checked before anything is stored, so a failed check leaves no
	/// partly built entry. The destination goes through its setter, which leaves the action null.
	/// </summary>
	public DocumentNode(PageCacheEntry parent, string label, ActionTarget destination)
	{
		if (destination == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (label == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (parent == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.parent = parent;
		Destination = destination;
		Label = label;
	}

	/// <summary>
	/// Mirrors the destination constructor. The action goes through its setter, which leaves the
	/// destination null.
	/// </summary>
	public DocumentNode(PageCacheEntry parent, string label, ActionReference target)
	{
		if (target == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (label == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (parent == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.parent = parent;
		Target = target;
		Label = label;
	}

	/// <summary>
	/// The destination of the entry. Setting it clears the action.
	/// </summary>
	public virtual ActionTarget Destination
	{
		get { return destination; }
		set
		{
			if (value == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			// The comparison is by reference, so assigning the same instance again keeps the
			// action. Only a different destination clears it.
			if (!ReferenceEquals(destination, value))
			{
				target = null;
				destination = value;
			}
		}
	}

	/// <summary>
	/// The text of the entry.
	/// </summary>
	public virtual string Label
	{
		get { return label; }
		set
		{
			if (value == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			if (label != value)
			{
				label = value;
			}
		}
	}

	public virtual NativeBookmark Parent()
	{
		return parent as NativeBookmark;
	}

	/// <summary>
	/// Only a value that is also a PageCacheEntry is stored. Null, or a NativeBookmark of any other
	/// type, is ignored and the old parent stays.
	/// </summary>
	public virtual void SetParent(NativeBookmark value)
	{
		PageCacheEntry entry = value as PageCacheEntry;
		if (!ReferenceEquals(parent, value) && entry != null)
		{
			parent = entry;
		}
	}

	/// <summary>
	/// The action of the entry. Setting it clears the destination.
	/// </summary>
	public ActionReference Target
	{
		get { return target; }
		set
		{
			if (value == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			if (!ReferenceEquals(target, value))
			{
				destination = null;
				target = value as ActionBase;
			}
		}
	}

	protected internal virtual DocumentNode Previous()
	{
		return previous;
	}

	/// <summary>
	/// This overload sets the previous neighbour, which Previous returns and Prepare writes.
	/// </summary>
	protected internal virtual void Parent(DocumentNode value)
	{
		if (previous != value)
		{
			previous = value;
		}
	}

	protected internal virtual DocumentNode Next()
	{
		return next;
	}

	/// <summary>
	/// Sets the next neighbour, which Next returns and Prepare writes.
	/// </summary>
	protected internal virtual void Sibling(DocumentNode value)
	{
		if (next != value)
		{
			next = value;
		}
	}

	public ColorValue Content
	{
		get { return content; }
		set
		{
			if (content != value)
			{
				content = value;
			}
		}
	}

	public LocalBookmarkStyle Flags
	{
		get { return flags; }
		set
		{
			if (flags != value)
			{
				flags = value;
			}
		}
	}

	/// <summary>
	/// Registers this entry as an object of the document first, then runs the base preparation.
	/// </summary>
	internal override void Prepare(Document2 document)
	{
		document.AddObject(this);
		base.Prepare(document);
	}

	/// <summary>
	/// Writes the dictionary only when IsEnabled2 returns false. The order is label, next,
	/// previous, parent, then the destination or the action, then color and flags.
	/// </summary>
	protected override void Prepare()
	{
		base.Prepare();
		if (!IsEnabled2())
		{
			WriteLabel(Label);
			WriteNext(Next());
			WritePrevious(Previous());
			WriteParent(parent);
			if (Destination != null)
			{
				WriteDestination(Destination);
			}
			else
			{
				WriteTarget();
			}
			WriteContent(Content);
			WriteFlags(Flags);
		}
	}

	private void WriteLabel(string value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		TextString text = new TextString(value);
		SetNamed(StringResolver.Decode(-75526413), text);
	}

	private void WriteContent(ColorValue value)
	{
		// An empty color removes the key, so clearing the color also drops a value written by an
		// earlier Prepare.
		if (value.IsEmpty())
		{
			RemoveNamed(StringResolver.Decode(-75684922));
			return;
		}
		SetNamed(StringResolver.Decode(-75684922), value.ToComponents());
	}

	private void WriteFlags(LocalBookmarkStyle value)
	{
		// Zero flags remove the key instead of writing a 0.
		if (value == 0)
		{
			RemoveNamed(StringResolver.Decode(-75684969));
			return;
		}
		SetNamed(StringResolver.Decode(-75684969), new FixedValue((int)value));
	}

	private void WriteDestination(ActionTarget value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		AddNamedItem(StringResolver.Decode(-75576531), value as PdfDestination3);
	}

	private void WriteNext(DocumentNode value)
	{
		// Links are written as WrappedSource wrappers around the neighbouring entry. A null link
		// removes the key, so unlinking an entry shows on the next Prepare.
		if (value != null)
		{
			WrappedSource source = new WrappedSource(value);
			AddNamedItem(StringResolver.Decode(-75618658), source);
			return;
		}
		RemoveNamed(StringResolver.Decode(-75618658));
	}

	private void WritePrevious(DocumentNode value)
	{
		if (value != null)
		{
			WrappedSource source = new WrappedSource(value);
			AddNamedItem(StringResolver.Decode(-75574824), source);
			return;
		}
		RemoveNamed(StringResolver.Decode(-75574824));
	}

	private void WriteParent(PageCacheEntry value)
	{
		if (value != null)
		{
			WrappedSource source = new WrappedSource(value);
			AddNamedItem(StringResolver.Decode(-75609455), source);
			return;
		}
		RemoveNamed(StringResolver.Decode(-75609455));
	}

	private void WriteTarget()
	{
		// With neither a destination nor an action, nothing is written and no key is removed.
		if (target != null)
		{
			ObjectUri key = ToKey(StringResolver.Decode(-75685348));
			AddItem(key, target);
		}
	}

	/// <summary>
	/// Rejects a null source, then hands it to the Prepare overload that takes an IDataSource2.
	/// </summary>
	protected internal void Traverse(IDataSource2 source)
	{
		if (source == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		Prepare(source);
	}
}
