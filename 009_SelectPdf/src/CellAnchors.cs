/*
 * Keeps up to three anchors per page side (left, top, right, bottom) and picks one for a page by
 * its parity. Even pages prefer the secondary slot and odd pages the tertiary one, and both fall
 * back to the primary slot. Every setter goes through AttachToSide, which stamps the slot's side
 * onto the anchor, so assigning the same anchor to a second slot, or again to the same slot,
 * throws.
 */
using System;

public class CellAnchors
{
	private ControlLayout _primaryLeft;

	private ControlLayout _primaryTop;

	private ControlLayout _primaryRight;

	private ControlLayout _primaryBottom;

	private ControlLayout _secondaryLeft;

	private ControlLayout _secondaryTop;

	private ControlLayout _secondaryRight;

	private ControlLayout _secondaryBottom;

	private ControlLayout _tertiaryLeft;

	private ControlLayout _tertiaryTop;

	private ControlLayout _tertiaryRight;

	private ControlLayout _tertiaryBottom;

	/// <summary>
	/// Created on first request by GetOrCreateExtras and never set back to null here.
	/// </summary>
	private RectangleList _extras;

	internal Margins Host;

	public ControlLayout PrimaryLeft() => _primaryLeft;

	/// <summary>
	/// Passing null clears the slot, because AttachToSide lets null through unchanged.
	/// </summary>
	public void PrimaryLeft(ControlLayout value)
	{
		_primaryLeft = AttachToSide(value, EdgeSide.Left);
	}

	public ControlLayout PrimaryTop() => _primaryTop;

	public void PrimaryTop(ControlLayout value)
	{
		_primaryTop = AttachToSide(value, EdgeSide.Top);
	}

	public ControlLayout PrimaryRight() => _primaryRight;

	public void PrimaryRight(ControlLayout value)
	{
		_primaryRight = AttachToSide(value, EdgeSide.Right);
	}

	public ControlLayout PrimaryBottom() => _primaryBottom;

	public void PrimaryBottom(ControlLayout value)
	{
		_primaryBottom = AttachToSide(value, EdgeSide.Bottom);
	}

	public ControlLayout SecondaryLeft() => _secondaryLeft;

	public void SecondaryLeft(ControlLayout value)
	{
		_secondaryLeft = AttachToSide(value, EdgeSide.Left);
	}

	public ControlLayout SecondaryTop() => _secondaryTop;

	public void SecondaryTop(ControlLayout value)
	{
		_secondaryTop = AttachToSide(value, EdgeSide.Top);
	}

	public ControlLayout SecondaryRight() => _secondaryRight;

	public void SecondaryRight(ControlLayout value)
	{
		_secondaryRight = AttachToSide(value, EdgeSide.Right);
	}

	public ControlLayout SecondaryBottom() => _secondaryBottom;

	public void SecondaryBottom(ControlLayout value)
	{
		_secondaryBottom = AttachToSide(value, EdgeSide.Bottom);
	}

	public ControlLayout TertiaryLeft() => _tertiaryLeft;

	public void TertiaryLeft(ControlLayout value)
	{
		_tertiaryLeft = AttachToSide(value, EdgeSide.Left);
	}

	public ControlLayout TertiaryTop() => _tertiaryTop;

	public void TertiaryTop(ControlLayout value)
	{
		_tertiaryTop = AttachToSide(value, EdgeSide.Top);
	}

	public ControlLayout TertiaryRight() => _tertiaryRight;

	public void TertiaryRight(ControlLayout value)
	{
		_tertiaryRight = AttachToSide(value, EdgeSide.Right);
	}

	public ControlLayout TertiaryBottom() => _tertiaryBottom;

	public void TertiaryBottom(ControlLayout value)
	{
		_tertiaryBottom = AttachToSide(value, EdgeSide.Bottom);
	}

	/// <summary>
	/// Creates the list lazily, so every later call returns the same instance.
	/// </summary>
	public RectangleList GetOrCreateExtras()
	{
		if (_extras == null)
		{
			_extras = new RectangleList();
		}
		return _extras;
	}

	/// <summary>
	/// Returns null when the page's root content has no item collection or when no left slot is
	/// set.
	/// </summary>
	internal ControlLayout ResolveLeftAnchor(PdfPage4 page)
	{
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75593923));
		}
		ControlLayout result = null;
		if (page.GetRootContent().GetItems() != null && (SecondaryLeft() != null || TertiaryLeft() != null || PrimaryLeft() != null))
		{
			// Example: with only SecondaryLeft set, an even page gets it, but an odd page falls
			// back to PrimaryLeft, which is null, so the result is null. With only PrimaryLeft
			// set, every page gets it.
			result = ((!IsEvenPage(page)) ? ((TertiaryLeft() == null) ? PrimaryLeft() : TertiaryLeft()) : ((SecondaryLeft() == null) ? PrimaryLeft() : SecondaryLeft()));
		}
		return result;
	}

	/// <summary>
	/// Applies the same rule as ResolveLeftAnchor to the top slots.
	/// </summary>
	internal ControlLayout ResolveTopAnchor(PdfPage4 page)
	{
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75594552));
		}
		ControlLayout result = null;
		if (page.GetRootContent().GetItems() != null && (SecondaryTop() != null || TertiaryTop() != null || PrimaryTop() != null))
		{
			result = ((!IsEvenPage(page)) ? ((TertiaryTop() == null) ? PrimaryTop() : TertiaryTop()) : ((SecondaryTop() == null) ? PrimaryTop() : SecondaryTop()));
		}
		return result;
	}

	internal ControlLayout ResolveRightAnchor(PdfPage4 page)
	{
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75594553));
		}
		ControlLayout result = null;
		if (page.GetRootContent().GetItems() != null && (SecondaryRight() != null || TertiaryRight() != null || PrimaryRight() != null))
		{
			result = ((!IsEvenPage(page)) ? ((TertiaryRight() == null) ? PrimaryRight() : TertiaryRight()) : ((SecondaryRight() == null) ? PrimaryRight() : SecondaryRight()));
		}
		return result;
	}

	internal ControlLayout ResolveBottomAnchor(PdfPage4 page)
	{
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75594542));
		}
		ControlLayout result = null;
		if (page.GetRootContent().GetItems() != null && (SecondaryBottom() != null || TertiaryBottom() != null || PrimaryBottom() != null))
		{
			result = ((!IsEvenPage(page)) ? ((TertiaryBottom() == null) ? PrimaryBottom() : TertiaryBottom()) : ((SecondaryBottom() == null) ? PrimaryBottom() : SecondaryBottom()));
		}
		return result;
	}

	/// <summary>
	/// Uses the page's one-based position in the document body, so the first page is position 1 and
	/// odd, and the second is position 2 and even.
	/// </summary>
	private bool IsEvenPage(PdfPage4 page)
	{
		if (page == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75594519));
		}
		ItemCollection14 items = page.GetDocument().GetBody().GetItems();
		int position = 0;
		// Looks the page up in the collection's Indexes map when it is there, and falls back to
		// the IndexOf scan only otherwise.
		position = (items.Indexes().ContainsKey(page) ? (items.Indexes()[page] + 1) : (items.IndexOf(page) + 1));
		return (position & 1) == 0;
	}

	/// <summary>
	/// Throws NotSupportedException when the anchor already carries a non-default side, then
	/// records the new side on the anchor object itself.
	/// </summary>
	private ControlLayout AttachToSide(ControlLayout anchor, EdgeSide side)
	{
		if (anchor != null)
		{
			if (anchor.Side() != default(EdgeSide))
			{
				throw new NotSupportedException(StringResolver.Decode(-75594524));
			}
			anchor.Side(side);
		}
		return anchor;
	}
}
