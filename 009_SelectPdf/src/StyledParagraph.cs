/*
 * Represents a note annotation whose tag type, highlight flag, layout and theme live as entries in
 * its property bag, and draws its appearance form onto the owner's page. Each setter stores the
 * value in a field and also writes it to the bag, while the getters go through the Read methods.
 * Draw renders the stored appearance stream, then child annotations, then the content when
 * visible. ArrangeChildren rewrites a child dictionary's rectangle in page coordinates.
 */
using System.Drawing;

internal sealed class StyledParagraph : Annotation3
{
	private DocumentWriter2 writer;

	private bool highlighted = false;

	private NoteTagType tagType;

	private DataStamp layout;

	private Bounds2 theme;

	internal StyledParagraph(PropertyBag3 properties, DocumentWriter2 writer, RectangleF bounds, string contents)
		: base(properties, writer)
	{
		if (contents == null)
		{
			// Contents are required, so a null value is rejected before LoadProperties runs or the
			// writer is stored.
			throw new System.ArgumentNullException(StringResolver.Decode(-75579229));
		}
		LoadProperties(properties);
		this.writer = writer;
		SetContents(contents);
	}

	public SelectionSet ReadOnlyTags()
	{
		// The set is created on the first call and reused afterwards; the true argument marks it
		// as the read-only set, while EditableTags passes false.
		if (readOnlyTagSet == null)
		{
			readOnlyTagSet = new SelectionSet(GetOwner(), GetProperties(), true);
		}
		return readOnlyTagSet;
	}

	public SelectionSet EditableTags()
	{
		if (editableTagSet == null)
		{
			editableTagSet = new SelectionSet(GetOwner(), GetProperties(), false);
		}
		return editableTagSet;
	}

	public DataStamp GetLayout()
	{
		return ReadStatus();
	}

	public void SetLayout(DataStamp value)
	{
		layout = value;
		// The layout is stored in the bag as its ToString text.
		GetProperties().SetEntry(StringResolver.Decode(-75579202), new TextValue(layout.ToString()));
	}

	public Bounds2 GetTheme()
	{
		return ReadReviewState();
	}

	public void SetTheme(Bounds2 value)
	{
		theme = value;
		GetProperties().SetEntry(StringResolver.Decode(-75579318), new TextValue(theme.ToString()));
	}

	public bool IsHighlighted()
	{
		return ReadHighlighted();
	}

	public void SetHighlighted(bool value)
	{
		highlighted = value;
		// This is stored as a boolean entry under the same key that ReadHighlighted checks.
		GetProperties().SetBool(StringResolver.Decode(-75685308), highlighted);
	}

	public NoteTagType TagType()
	{
		return ReadTagType();
	}

	public void SetTagType(NoteTagType value)
	{
		tagType = value;
		// The enum member's name is written as key text under the same key that ReadTagType looks
		// up.
		GetProperties().SetKeyText(StringResolver.Decode(-75528125), tagType.ToString());
	}

	private bool ReadHighlighted()
	{
		bool result = false;
		// A missing entry means not highlighted; when the entry is present, the result comes from
		// IsHidden on the stored AnnotationItem.
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75685308)))
		{
			result = (GetProperties().GetValue(StringResolver.Decode(-75685308)) as AnnotationItem).IsHidden();
		}
		return result;
	}

	private NoteTagType ReadTagType()
	{
		// The result defaults to NewParagraph when the entry is absent.
		NoteTagType result = NoteTagType.NewParagraph;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75528125)))
		{
			PdfName name = GetProperties().GetValue(StringResolver.Decode(-75528125)) as PdfName;
			result = ParseTagType(name.GetName().ToString());
		}
		return result;
	}

	private NoteTagType ParseTagType(string text)
	{
		NoteTagType result = NoteTagType.NewParagraph;
		if (text != null)
		{
			// The switch checks the length first, so each candidate needs at most one string
			// comparison; for four characters the first letter chooses between Note and Help. Null
			// text, an unmatched length, or matching-length text that differs from the constant
			// all give NewParagraph; for example, a five-character name matches no case.
			switch (text.Length)
			{
			case 12:
				if (text == StringResolver.Decode(-75579293))
				{
					result = NoteTagType.NewParagraph;
				}
				break;
			case 4:
				switch (text[0])
				{
				case 'N':
					if (text == StringResolver.Decode(-75759508))
					{
						result = NoteTagType.Note;
					}
					break;
				case 'H':
					if (text == StringResolver.Decode(-75683755))
					{
						result = NoteTagType.Help;
					}
					break;
				}
				break;
			case 3:
				if (text == StringResolver.Decode(-75579307))
				{
					result = NoteTagType.Key;
				}
				break;
			case 9:
				if (text == StringResolver.Decode(-75579274))
				{
					result = NoteTagType.Paragraph;
				}
				break;
			case 7:
				if (text == StringResolver.Decode(-75579301))
				{
					result = NoteTagType.Comment;
				}
				break;
			case 6:
				if (text == StringResolver.Decode(-75683552))
				{
					result = NoteTagType.Insert;
				}
				break;
			}
		}
		return result;
	}

	protected override void Draw()
	{
		// Only a true selection state is copied; when the selection is inactive, the draw state
		// keeps whatever it held before.
		if (GetOwner().GetSelectionModel().IsActive())
		{
			GetOwner().GetDrawState().SetActive(GetOwner().GetSelectionModel().IsActive());
		}
		// Nothing is drawn unless the annotation is locked or the draw state is active.
		if (IsLocked() || GetOwner().GetDrawState().IsActive())
		{
			// flag stays true unless the numeric entry equals 30 while the annotation is not
			// visible; in that case the appearance form is skipped, but the children are still
			// drawn.
			bool flag = true;
			if (GetProperties().ContainsKey2(StringResolver.Decode(-75684969)))
			{
				NumericValue number = GetProperties().GetValue(StringResolver.Decode(-75684969)) as NumericValue;
				if (number != null && number.IntValue() == 30 && !IsVisible())
				{
					flag = false;
				}
			}
			if (GetProperties().GetValue(StringResolver.Decode(-75574937)) != null && flag)
			{
				// Both levels may be indirect references, so each one is unwrapped before the
				// cast; a missing or non-dictionary step silently ends the appearance drawing.
				PropertyBag3 dictionary = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75574937))) as PropertyBag3;
				if (dictionary != null)
				{
					dictionary = (DocumentWriter2.UnwrapIndirect(dictionary.GetValue(StringResolver.Decode(-75685673))) as PropertyBag3);
					if (dictionary != null)
					{
						PdfStream2 stream = dictionary as PdfStream2;
						if (stream != null)
						{
							PdfPage3 form = new PdfPage3(stream);
							if (form != null)
							{
								PageCanvas binding = GetBinding();
								// The graphics state is saved so that the opacity set below
								// applies only to this form and is undone by RestoreState.
								RenderContext state = GetOwner().GetCurrentRecord().PushState();
								if (Opacity() < 1f)
								{
									// An opacity below 1 is passed to the record before drawing;
									// full opacity writes nothing.
									GetOwner().GetCurrentRecord().WriteFontSize(Opacity());
								}
								// A bound canvas, when present, receives the form instead of the
								// owner's current record; both place it at the annotation's
								// bounds.
								if (binding != null)
								{
									binding.DrawFormCore(form, GetBounds().Location, GetBounds().Size);
								}
								else
								{
									GetOwner().GetCurrentRecord().DrawFormCore(form, GetBounds().Location, GetBounds().Size);
								}
								GetOwner().GetCurrentRecord().RestoreState(state);
							}
						}
					}
				}
			}
			// Children are drawn after the appearance form, and the content comes last and only
			// when visible.
			DrawChildren(GetOwner(), this);
			if (IsVisible())
			{
				DrawContent();
			}
		}
	}

	/// <summary>
	/// Converts the top-left-origin rectangle into bottom-up page coordinates (left, bottom, right,
	/// top) by flipping Y against the page height. For page height 800 and a rectangle with X=10,
	/// Y=20, W=100, H=50, the array becomes 10, 730, 110, 780.
	/// </summary>
	internal void ArrangeChildren(RectangleF rectangle)
	{
		if (GetProperties().GetValue(StringResolver.Decode(-75575358)) != null)
		{
			PropertyBag3 dictionary = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75575358))) as PropertyBag3;
			if (dictionary != null)
			{
				// Elements 0 to 3 are read, so the array must hold at least four; each element is
				// resolved through the writer and its value is set in place.
				ObjectArray2 array = DocumentWriter2.UnwrapIndirect(dictionary.GetValue(StringResolver.Decode(-75575781))) as ObjectArray2;
				if (array != null)
				{
					(writer.WriteObject(array[0]) as NumericValue).SetValue(rectangle.X);
					(writer.WriteObject(array[1]) as NumericValue).SetValue(GetOwner().GetPageSize().Height - (rectangle.Y + rectangle.Height));
					(writer.WriteObject(array[2]) as NumericValue).SetValue(rectangle.X + rectangle.Width);
					(writer.WriteObject(array[3]) as NumericValue).SetValue(GetOwner().GetPageSize().Height - rectangle.Y);
				}
				dictionary.SetEntry(StringResolver.Decode(-75575781), array);
			}
		}
	}
}
