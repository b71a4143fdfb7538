/*
 * Exposes six boolean flags, two enumerated names and one alignment value that live in the
 * annotation's dictionary. When the annotation belongs to a document, each getter reads through to
 * that dictionary and refreshes a cached field; otherwise it returns the cache. The flags and
 * alignment sit in a nested dictionary that may be held inline or behind an indirect reference,
 * while the two names sit directly on the top-level dictionary. Each setter updates its cache
 * first and then writes to the same place. The settings field starts as an empty bag and points at
 * the annotation only after the first accessor call, and Provide hands out the annotation when there
 * is one and the settings field otherwise.
 */
using System;

public sealed class SettingsPanel : ISource
{
	/// <summary>
	/// Cached flag values; each stays false until set or read from a document, and keeps its last
	/// value whenever its key is absent from the nested dictionary.
	/// </summary>
	private bool flag1;

	private bool flag2;

	private bool flag3;

	private bool flag4;

	private bool flag5;

	private bool flag6;

	/// <summary>
	/// Cached value of the top-level name entry read by Orientation; it stays at the enum's zero
	/// member until set or read.
	/// </summary>
	private PdfPageMode orientation;

	/// <summary>
	/// Cached value of the top-level name entry read by PageMode; it stays at the enum's zero
	/// member until set or read.
	/// </summary>
	private PageLayout pageMode;

	/// <summary>
	/// Dictionary-backed object that every accessor reads and writes; only the second constructor
	/// assigns it, and that constructor rejects null.
	/// </summary>
	private AnnotationObject annotation;

	private ProxyDefault alignment;

	/// <summary>
	/// Starts as an empty bag so Provide returns a non-null object before any accessor runs; every
	/// accessor except Orientation and PageMode setters replaces it with the annotation itself.
	/// </summary>
	private PropertyBag3 settings = new PropertyBag3();

	/// <summary>
	/// Leaves the annotation null and settings as the initial empty bag.
	/// </summary>
	internal SettingsPanel()
	{
	}

	internal SettingsPanel(AnnotationObject annotation)
	{
		if (annotation == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75580775));
		}
		this.annotation = annotation;
	}

	/// <summary>
	/// Reads only when the annotation belongs to a document. A nested entry held as an indirect
	/// reference is resolved first, and an inline dictionary is used directly; any other value
	/// leaves the cache unchanged. If the flag key is missing, the previous cached value is
	/// returned, so a value set on a detached object survives until the document carries its own.
	/// </summary>
	public bool Flag1()
	{
		PropertyBag3 bag = default(PropertyBag3);
		bool flag;
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
			{
				bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580780)))
				{
					// The stored value is read as an AnnotationItem and its IsHidden result
					// becomes the flag; a stored value of another type makes the cast yield null
					// and the call throw.
					flag = (bag.GetValue(StringResolver.Decode(-75580780)) as AnnotationItem).IsHidden();
					this.flag1 = bool.Parse(flag.ToString());
				}
			}
			else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
			{
				bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580780)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580780)) as AnnotationItem).IsHidden();
					this.flag1 = bool.Parse(flag.ToString());
				}
			}
		}
		return this.flag1;
	}

	/// <summary>
	/// Updates the cache unconditionally, then writes the flag only if the nested entry exists as a
	/// reference or an inline dictionary. Without that entry nothing reaches the document and no
	/// entry is created. Unlike the getter, it does not check whether the annotation belongs to a
	/// document.
	/// </summary>
	public void Flag1(bool value)
	{
		this.flag1 = value;
		this.settings = this.annotation;
		if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
		{
			((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3).SetBool(StringResolver.Decode(-75580780), this.flag1);
		}
		else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
		{
			(this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3).SetBool(StringResolver.Decode(-75580780), this.flag1);
		}
	}

	/// <summary>
	/// Same lookup and caching rules as Flag1, against a different key and stored in flag2.
	/// </summary>
	public bool Flag2()
	{
		PropertyBag3 bag = default(PropertyBag3);
		bool flag;
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
			{
				bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580741)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580741)) as AnnotationItem).IsHidden();
					this.flag2 = bool.Parse(flag.ToString());
				}
			}
			else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
			{
				bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580741)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580741)) as AnnotationItem).IsHidden();
					this.flag2 = bool.Parse(flag.ToString());
				}
			}
		}
		return this.flag2;
	}

	/// <summary>
	/// Same write rules as the Flag1 setter, for the flag2 key.
	/// </summary>
	public void Flag2(bool value)
	{
		this.flag2 = value;
		this.settings = this.annotation;
		if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
		{
			((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3).SetBool(StringResolver.Decode(-75580741), this.flag2);
		}
		else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
		{
			(this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3).SetBool(StringResolver.Decode(-75580741), this.flag2);
		}
	}

	/// <summary>
	/// Same lookup and caching rules as Flag1, against a different key and stored in flag3.
	/// </summary>
	public bool Flag3()
	{
		PropertyBag3 bag = default(PropertyBag3);
		bool flag;
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
			{
				bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580851)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580851)) as AnnotationItem).IsHidden();
					this.flag3 = bool.Parse(flag.ToString());
				}
			}
			else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
			{
				bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580851)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580851)) as AnnotationItem).IsHidden();
					this.flag3 = bool.Parse(flag.ToString());
				}
			}
		}
		return this.flag3;
	}

	/// <summary>
	/// Same write rules as the Flag1 setter, for the flag3 key.
	/// </summary>
	public void Flag3(bool value)
	{
		this.flag3 = value;
		this.settings = this.annotation;
		if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
		{
			((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3).SetBool(StringResolver.Decode(-75580851), this.flag3);
		}
		else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
		{
			(this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3).SetBool(StringResolver.Decode(-75580851), this.flag3);
		}
	}

	/// <summary>
	/// Same lookup and caching rules as Flag1, against a different key and stored in flag4.
	/// </summary>
	public bool Flag4()
	{
		PropertyBag3 bag = default(PropertyBag3);
		bool flag;
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
			{
				bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580835)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580835)) as AnnotationItem).IsHidden();
					this.flag4 = bool.Parse(flag.ToString());
				}
			}
			else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
			{
				bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580835)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580835)) as AnnotationItem).IsHidden();
					this.flag4 = bool.Parse(flag.ToString());
				}
			}
		}
		return this.flag4;
	}

	/// <summary>
	/// Same write rules as the Flag1 setter, for the flag4 key.
	/// </summary>
	public void Flag4(bool value)
	{
		this.flag4 = value;
		this.settings = this.annotation;
		if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
		{
			((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3).SetBool(StringResolver.Decode(-75580835), this.flag4);
		}
		else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
		{
			(this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3).SetBool(StringResolver.Decode(-75580835), this.flag4);
		}
	}

	/// <summary>
	/// Same lookup and caching rules as Flag1, against a different key and stored in flag5.
	/// </summary>
	public bool Flag5()
	{
		PropertyBag3 bag = default(PropertyBag3);
		bool flag;
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
			{
				bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580829)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580829)) as AnnotationItem).IsHidden();
					this.flag5 = bool.Parse(flag.ToString());
				}
			}
			else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
			{
				bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580829)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580829)) as AnnotationItem).IsHidden();
					this.flag5 = bool.Parse(flag.ToString());
				}
			}
		}
		return this.flag5;
	}

	/// <summary>
	/// Same write rules as the Flag1 setter, for the flag5 key.
	/// </summary>
	public void Flag5(bool value)
	{
		this.flag5 = value;
		this.settings = this.annotation;
		if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
		{
			((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3).SetBool(StringResolver.Decode(-75580829), this.flag5);
		}
		else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
		{
			(this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3).SetBool(StringResolver.Decode(-75580829), this.flag5);
		}
	}

	/// <summary>
	/// Same lookup and caching rules as Flag1, against a different key and stored in flag6.
	/// </summary>
	public bool Flag6()
	{
		PropertyBag3 bag = default(PropertyBag3);
		bool flag;
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
			{
				bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580815)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580815)) as AnnotationItem).IsHidden();
					this.flag6 = bool.Parse(flag.ToString());
				}
			}
			else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
			{
				bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580815)))
				{
					flag = (bag.GetValue(StringResolver.Decode(-75580815)) as AnnotationItem).IsHidden();
					this.flag6 = bool.Parse(flag.ToString());
				}
			}
		}
		return this.flag6;
	}

	/// <summary>
	/// Same write rules as the Flag1 setter, for the flag6 key.
	/// </summary>
	public void Flag6(bool value)
	{
		this.flag6 = value;
		this.settings = this.annotation;
		if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
		{
			((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3).SetBool(StringResolver.Decode(-75580815), this.flag6);
		}
		else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
		{
			(this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3).SetBool(StringResolver.Decode(-75580815), this.flag6);
		}
	}

	/// <summary>
	/// Reads a name stored directly on the annotation dictionary rather than in the nested one, and
	/// parses it case-insensitively. A name with no matching member makes Enum.Parse throw, and an
	/// entry that is not a name leaves the variable null so GetName throws.
	/// </summary>
	public PdfPageMode Orientation()
	{
		PdfName name = default(PdfName);
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75580924)) != null)
			{
				name = (this.settings.GetValue(StringResolver.Decode(-75580924)) as PdfName);
				this.orientation = (PdfPageMode)Enum.Parse(typeof(PdfPageMode), name.GetName(), true);
			}
		}
		return this.orientation;
	}

	public void Orientation(PdfPageMode value)
	{
		this.orientation = value;
		// Writes the member's ToString text under the top-level key, creating or replacing the
		// entry regardless of whether the annotation belongs to a document; settings is not
		// reassigned here.
		PropertyBag3.SetKey((PropertyBag3)this.annotation, StringResolver.Decode(-75580924), this.orientation.ToString());
	}

	/// <summary>
	/// Unlike Orientation, an unknown name does not throw. Enum.IsDefined compares the stored name
	/// case-sensitively, and any name it rejects falls back to SinglePage, so a name that differs
	/// from a member only in case also becomes SinglePage.
	/// </summary>
	public PageLayout PageMode()
	{
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.ContainsKey2(StringResolver.Decode(-75580905)))
			{
				if (Enum.IsDefined(typeof(PageLayout), (this.settings.GetValue(StringResolver.Decode(-75580905)) as PdfName).GetName().ToString()))
				{
					this.pageMode = (PageLayout)Enum.Parse(typeof(PageLayout), (this.settings.GetValue(StringResolver.Decode(-75580905)) as PdfName).GetName().ToString(), true);
				}
				else
				{
					this.pageMode = PageLayout.SinglePage;
				}
			}
		}
		return this.pageMode;
	}

	public void PageMode(PageLayout value)
	{
		this.pageMode = value;
		PropertyBag3.SetKey((PropertyBag3)this.annotation, StringResolver.Decode(-75580905), this.pageMode.ToString());
	}

	/// <summary>
	/// Reads from the nested dictionary with the same reference-or-inline handling as the flags,
	/// but the value is a name parsed case-insensitively into ProxyDefault; an unmatched name
	/// throws from Enum.Parse.
	/// </summary>
	public ProxyDefault Alignment()
	{
		PropertyBag3 bag = default(PropertyBag3);
		if (this.annotation.GetDocument() != null)
		{
			this.settings = this.annotation;
			if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
			{
				bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580892)))
				{
					this.alignment = (ProxyDefault)Enum.Parse(typeof(ProxyDefault), (bag.GetValue(StringResolver.Decode(-75580892)) as PdfName).GetName().ToString(), true);
				}
			}
			else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
			{
				bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
				if (bag.ContainsKey2(StringResolver.Decode(-75580892)))
				{
					this.alignment = (ProxyDefault)Enum.Parse(typeof(ProxyDefault), (bag.GetValue(StringResolver.Decode(-75580892)) as PdfName).GetName().ToString(), true);
				}
			}
		}
		return this.alignment;
	}

	/// <summary>
	/// The zero value of ProxyDefault is never written: it removes the key if present, so a missing
	/// key and the default member round-trip as the same state. Any other member is written as its
	/// identifier text, and nothing is written when the nested entry is absent.
	/// </summary>
	public void Alignment(ProxyDefault value)
	{
		PropertyBag3 bag = default(PropertyBag3);
		this.alignment = value;
		this.settings = this.annotation;
		if (this.settings.GetValue(StringResolver.Decode(-75592296)) is ValueReference)
		{
			bag = ((this.settings.GetValue(StringResolver.Decode(-75592296)) as ValueReference).GetValue() as PropertyBag3);
			if (this.alignment != default(ProxyDefault))
			{
				bag.SetKeyText(StringResolver.Decode(-75580892), this.alignment.ToString());
			}
			else if (bag.ContainsKey2(StringResolver.Decode(-75580892)))
			{
				bag.Remove(StringResolver.Decode(-75580892));
			}
		}
		else if (this.settings.GetValue(StringResolver.Decode(-75592296)) is PropertyBag3)
		{
			bag = (this.settings.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3);
			if (this.alignment != default(ProxyDefault))
			{
				bag.SetKeyText(StringResolver.Decode(-75580892), this.alignment.ToString());
			}
			else if (bag.ContainsKey2(StringResolver.Decode(-75580892)))
			{
				bag.Remove(StringResolver.Decode(-75580892));
			}
		}
	}

	/// <summary>
	/// Returns the annotation's dictionary when the panel has an annotation, and the empty initial
	/// bag otherwise.
	/// </summary>
	PdfObject2 ISource.Provide()
	{
		return (PropertyBag3)this.annotation ?? this.settings;
	}
}
