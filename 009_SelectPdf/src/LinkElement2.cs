/*
 * Represents a link annotation that points to a URL. The URL can never be null or empty. The
 * constructor creates a property table and registers it in the base object under a decoded name.
 * Each WriteTo call first refreshes that table from the current Name, then lets the base class
 * write the annotation.
 */
using System;
using System.Drawing;

/// <summary>
/// Used to render text hyperlink.
/// </summary>
internal sealed class LinkElement2 : OwnerBoundControl, IAnnotation, IHasKind {
	#region Fields
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string _linkUrl;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private NamedObjectTable _properties;
	#endregion

	#region Constructors
	/// <summary>
	/// Initializes a link pointing to the given URL.
	/// </summary>
	public LinkElement2(RectangleF location, PdfPage2 page, string linkUrl) : base(page, location) {
		// Null and empty URLs are rejected here, and the Name setter applies the same checks, so
		// the stored URL is never null or empty.
		if (linkUrl == null) {
			throw new Exception(StringResolver.Decode(-75901179));
		}

		if (linkUrl.Length == 0) {
			throw new Exception(StringResolver.Decode(-75891585));
		}

		_linkUrl = linkUrl;

		// The table is created and registered once, so every later PrepareLinkProperties call adds
		// entries to the same object the base class writes.
		InitializeLinkProperties();
	}
	#endregion

	#region Properties
	/// <summary>
	/// Gets or sets the URL of the link.
	/// </summary>
	public string Name {
		get {
			return _linkUrl;
		}
		set {
			if (value == null) {
				throw new Exception(StringResolver.Decode(-75902555));
			}

			if (value.Length == 0) {
				throw new Exception(StringResolver.Decode(-75891585));
			}

			if (_linkUrl != value) {
				_linkUrl = value;
			}
		}
	}

	/// <summary>
	/// Gets the type of this annotation.
	/// </summary>
	public override AnnotationType Style {
		get {
			return AnnotationType.Link;
		}
	}
	#endregion

	#region Methods
	/// <summary>
	/// Writes this object.
	/// </summary>
	/// <param name="writer"></param>
	public override void WriteTo(CompressingWriter writer) {
		if (writer == null) {
			throw new Exception(StringResolver.Decode(-75901133));
		}

		// prepare link properties before writing
		PrepareLinkProperties();

		// write the parent object
		base.WriteTo(writer);
	}

	/// <summary>
	///  Initializes link properties
	/// </summary>
	private void InitializeLinkProperties() {
		_properties = new NamedObjectTable();

		AddNamedItem(StringResolver.Decode(-75685348), _properties);
	}

	/// <summary>
	/// Prepares link properties.
	/// </summary>
	private void PrepareLinkProperties() {
		// The action type entry is added only on the first write. The link text entry below is
		// added from the current Name on every write, so a Name changed after construction is
		// used.
		if (!_properties.ContainsName(StringResolver.Decode(-75685778))) {
			ObjectUri actionType = new ObjectUri(StringResolver.Decode(-75563713));

			_properties.AddNamedItem(StringResolver.Decode(-75685778), actionType);
		}

		TextString actionLink = new TextString(Name);

		_properties.AddNamedItem(StringResolver.Decode(-75563713), actionLink);
	}
	#endregion
}
