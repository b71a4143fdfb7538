/*
 * Structure tree node whose setters copy each change into the dictionary from GetProperties(), so
 * the fields and the written entries stay in step. The constructor checks its arguments, records
 * the parent under "Parent", then links the siblings and stores the name. Most setters write only
 * when the value actually changes. Siblings are kept as a doubly linked chain through "A" and
 * "NRef" references.
 */
using System;
using System.Diagnostics;

public class ControlNode : TreeItemCollection {
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdfDestination2 content;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private NamedElement3 border;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DeviceColor fill;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private AlignmentMode alignment;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ControlNode previousSibling;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ControlNode nextSibling;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private TreeItemCollection owner;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private NodeBase image;

	/// <summary>
	/// Both null checks run before any state is touched, so a rejected call leaves no partial
	/// "Parent" entry behind. The owner is recorded before the siblings and the name are applied.
	/// </summary>
	internal ControlNode(string name, TreeItemCollection parent, ControlNode previous, ControlNode next) {
		if ( parent == null ) {
			throw new ArgumentNullException("parent");
		}
		if ( name == null ) {
			throw new ArgumentNullException("name");
		}
		owner = parent;
		GetProperties().SetEntry("Parent", new ValueReference((ISource)parent));
		PreviousSibling(previous);
		NextSibling(next);
		Label(name);
	}

	public virtual PdfDestination2 Content() {
		return content;
	}

	public virtual void Content(PdfDestination2 value) {
		if ( value == null ) {
			throw new ArgumentNullException("value");
		}
		content = value;
		GetProperties().SetWrapped("StructParents", (ISource)value);
	}

	public virtual NamedElement3 Border() {
		return border;
	}

	/// <summary>
	/// On a change, builds a fresh dictionary with "C" set from the border's name and Type set to
	/// MCR, and stores a reference to it under "K", replacing any earlier one.
	/// </summary>
	public virtual void Border(NamedElement3 value) {
		if ( border != value ) {
			border = value;
			if ( border == null ) {
				GetProperties().Remove("K");
				return;
			}
			PropertyBag3 properties = new PropertyBag3();
			properties.SetEntry("C", new TextValue(border.Name()));
			properties.SetEntry("Type", new PdfName("MCR"));
			GetProperties().SetEntry("K", new ValueReference((PdfObject2)properties));
		}
	}

	/// <summary>
	/// Reads the name back from "Lang" and returns null when that entry is missing or is not a
	/// TextValue.
	/// </summary>
	public virtual string Label() {
		TextValue text = GetProperties().GetValue("Lang") as TextValue;
		return (text != null) ? text.acky() : null;
	}

	public virtual void Label(string lang) {
		if ( lang == null ) {
			throw new ArgumentNullException("Lang");
		}
		GetProperties().SetEntry("Lang", lang);
	}

	public virtual DeviceColor Fill() {
		return fill;
	}

	public virtual void Fill(DeviceColor value) {
		if ( fill != value ) {
			fill = value;
			UpdateFill();
		}
	}

	public virtual AlignmentMode Alignment() {
		return alignment;
	}

	public virtual void Alignment(AlignmentMode value) {
		if ( alignment != value ) {
			alignment = value;
			UpdateAlignment();
		}
	}

	public NodeBase Image() {
		return image;
	}

	/// <summary>
	/// Stores under "Alt" a reference to the object returned by the image's GetObservers, and only
	/// when a different image is assigned.
	/// </summary>
	public void Image(NodeBase value) {
		if ( image != value ) {
			image = value;
			if ( image == null ) {
				GetProperties().Remove("Alt");
				return;
			}
			GetProperties().SetEntry("Alt", new ValueReference((PdfObject2)image.GetObservers()));
		}
	}

	/// <summary>
	/// Visibility is not stored here; both accessors pass through to the base collection's
	/// child-index and expanded state.
	/// </summary>
	public bool Visible() {
		return HasChildIndex();
	}

	public void Visible(bool hide) {
		SetExpanded(hide);
	}

	internal virtual ControlNode PreviousSibling() {
		return previousSibling;
	}

	/// <summary>
	/// Writes the "A" reference whenever the value changes, including when it changes to null.
	/// </summary>
	internal virtual void PreviousSibling(ControlNode value) {
		if ( previousSibling != value ) {
			previousSibling = value;
			GetProperties().SetEntry("A", new ValueReference((ISource)value));
		}
	}

	internal virtual TreeItemCollection Owner() {
		return owner;
	}

	internal virtual ControlNode NextSibling() {
		return nextSibling;
	}

	internal virtual void NextSibling(ControlNode value) {
		if ( nextSibling != value ) {
			nextSibling = value;
			GetProperties().SetEntry("NRef", new ValueReference((ISource)value));
		}
	}

	/// <summary>
	/// Only the field changes here; the "Parent" entry written by the constructor keeps pointing at
	/// the first parent.
	/// </summary>
	internal void Owner(TreeItemCollection structureElements) {
		owner = structureElements;
	}

	/// <summary>
	/// The "T" entry is removed only when it already holds an ObjectArray2 and the new fill is
	/// empty. In every other case the RGB components are written, even for an empty fill.
	/// </summary>
	private void UpdateFill() {
		PropertyBag3 properties = GetProperties();
		object value = properties.GetValue("T");
		if ( value is ObjectArray2 ) {
			if ( fill.IsEmpty() ) {
				properties.Remove("T");
			} else {
				properties["T"] = fill.ToRgbComponents();
			}
		} else {
			properties["T"] = fill.ToRgbComponents();
		}
	}

	/// <summary>
	/// AlignmentMode.None removes "Phoneme", and any other mode is stored as its integer value.
	/// </summary>
	private void UpdateAlignment() {
		if ( alignment == AlignmentMode.None ) {
			GetProperties().Remove("Phoneme");
			return;
		}
		GetProperties().SetInt("Phoneme", (int)alignment);
	}
}
