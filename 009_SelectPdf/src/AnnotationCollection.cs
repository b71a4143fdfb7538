/*
 * Builds and keeps a node dictionary with a type name, a kids array of references, a count, an
 * empty sub-dictionary and page-box entries taken from the document's page size. Items live in a
 * parallel list and in the kids array, and both add paths update both. A changing handler on the
 * dictionary recomputes the count from each item's CountItems and reapplies the page layout.
 * Enumeration goes through a struct enumerator built on the indexer. Dispose empties everything
 * and nulls the fields, so no member may be used after it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Runtime.CompilerServices;

public sealed partial class AnnotationCollection : ISource, IEnumerable
{
	/// <summary>
	/// The document is required, because Initialize reads its page size straight away.
	/// </summary>
	internal AnnotationCollection(PdfDocument2 document)
	{
		if (document == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75579922));
		}
		this.document = document;
		this.Initialize();
	}

	[IndexerName("Annotation")]
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ShapeContainer this[int index]
	{
		get
		{
			// Valid indexes run from 0 to GetCount() - 1; any other index throws
			// IndexOutOfRangeException.
			if (index < 0 || index >= this.GetCount())
			{
				throw new IndexOutOfRangeException();
			}
			return this.annotations[index];
		}
	}

	public int GetCount()
	{
		return this.annotations.Count;
	}

	internal PdfDocument2 GetDocument()
	{
		return this.document;
	}

	public ShapeContainer CreateAnnotation()
	{
		// The new item is bound to this collection's document, then appended to both the list and
		// the kids array with its parent set to this collection.
		ShapeContainer annotation = new ShapeContainer(this.document);
		this.AppendAnnotation(annotation);
		return annotation;
	}

	public int IndexOf(ShapeContainer annotation)
	{
		// Searches the kids array with a fresh reference wrapping the item, so the result relies
		// on how references compare. Contains treats any negative result as absent.
		ValueReference reference = new ValueReference(annotation);
		return this.kids.IndexOf(reference);
	}

	public void SetAnnotation(int index, ShapeContainer annotation)
	{
		if (index < 0 || index >= this.GetCount())
		{
			throw new IndexOutOfRangeException();
		}
		// CreateReference throws ArgumentException if the item is already referenced in kids. The
		// reference replaces the entry at the index, and the list entry at the same index is
		// replaced with the item, whose parent becomes this collection.
		ValueReference reference = this.CreateReference(annotation);
		this.kids.Insert(index, reference);
		this.kids.RemoveAt(index + 1);
		this.annotations[index] = annotation;
		annotation.SetParent(this);
	}

	public bool Contains(ShapeContainer annotation)
	{
		if (annotation == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75579931));
		}
		return this.IndexOf(annotation) >= 0;
	}

	public IEnumerator GetEnumerator()
	{
		return new AnnotationCollection.AnnotationEnumerator(this);
	}

	PdfObject2 ISource.Provide()
	{
		// The node dictionary is what gets written out for this collection.
		return this.properties;
	}

	internal void Refresh()
	{
		this.GetDocument().MarkTagsPending();
	}

	internal void HideAll()
	{
		// Calls ActivateChildren on each item in list order.
		IEnumerator enumerator = this.GetEnumerator();
		try
		{
			while (enumerator.MoveNext())
			{
				((ShapeContainer)enumerator.Current).ActivateChildren();
			}
		}
		finally
		{
			IDisposable disposable = enumerator as IDisposable;
			if (disposable != null)
			{
				disposable.Dispose();
			}
		}
	}

	internal void ShowAll()
	{
		// Calls DeactivateChildren on each item in list order.
		IEnumerator enumerator = this.GetEnumerator();
		try
		{
			while (enumerator.MoveNext())
			{
				((ShapeContainer)enumerator.Current).DeactivateChildren();
			}
		}
		finally
		{
			IDisposable disposable = enumerator as IDisposable;
			if (disposable != null)
			{
				disposable.Dispose();
			}
		}
	}

	internal void AddAction(PdfPage4 page)
	{
		this.GetDocument().AddCanvas((DocumentCanvas)page);
	}

	private void ApplyPageLayout(PropertyBag3 target, PageLayout5 layout)
	{
		if (target == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75579920));
		}
		if (layout == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75580017));
		}
		// The box rectangle spans from the origin to the layout size and is skipped under
		// Pdf_X1A2001 conformance.
		RectangleF rectangleF = new RectangleF(PointF.Empty, layout.Size());
		if (PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
		{
			target[StringResolver.Decode(-75623370)] = ObjectArray2.FromRectangle(rectangleF);
		}
		if ((int)layout.PaperSource() != 0)
		{
			// The rotation entry is written only for a nonzero value and is 90 times that value;
			// for example, 1 gives 90 and 3 gives 270.
			NumericValue rotation = new NumericValue(90 * (int)layout.PaperSource());
			target[StringResolver.Decode(-75609468)] = rotation;
		}
		if (layout.Unit() != MeasureUnit2.Point)
		{
			DpiConverter converter = new DpiConverter();
			// The factor written here is the size of one layout unit in points; it is skipped when
			// the unit is already points.
			float value = converter.Convert(1f, layout.Unit(), MeasureUnit2.Point);
			target[StringResolver.Decode(-75579968)] = new NumericValue(value);
		}
	}

	private ValueReference CreateReference(ShapeContainer annotation)
	{
		ValueReference reference = new ValueReference(annotation);
		bool flag = this.kids.Contains(reference);
		// A different non-null parent is replaced with this collection before the duplicate check.
		// A duplicate is therefore still reparented even though the method then throws.
		if (annotation.GetParent() != null)
		{
			if (annotation.GetParent() != this)
			{
				annotation.SetParent(this);
			}
		}
		if (flag)
		{
			throw new ArgumentException(StringResolver.Decode(-75580006), StringResolver.Decode(-75580093));
		}
		return reference;
	}

	private int CountTotalItems()
	{
		int total = 0;
		// Sums each item's own CountItems, so the total counts nested items rather than the number
		// of entries.
		foreach (ShapeContainer annotation in this)
		{
			total += annotation.CountItems();
		}
		return total;
	}

	internal int AddAnnotation(ShapeContainer annotation)
	{
		if (annotation == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75580066));
		}
		ValueReference reference = null;
		// Duplicates are rejected only while the document has a pending signature; otherwise the
		// same item can be added more than once.
		if (this.document.HasPendingSignature())
		{
			reference = this.CreateReference(annotation);
		}
		else
		{
			reference = new ValueReference(annotation);
		}
		this.annotations.Add(annotation);
		annotation.SetParent(this);
		this.kids.Add(reference);
		// IndexOf gives the first occurrence, so a repeated item returns its earlier position
		// rather than the new one.
		return this.annotations.IndexOf(annotation);
	}

	private void AppendAnnotation(ShapeContainer annotation)
	{
		if (annotation == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75580075));
		}
		ValueReference reference = null;
		if (this.document.HasPendingSignature())
		{
			reference = this.CreateReference(annotation);
		}
		else
		{
			reference = new ValueReference(annotation);
		}
		this.annotations.Add(annotation);
		annotation.SetParent(this);
		this.kids.Add(reference);
	}

	private void Initialize()
	{
		// Count and kids are created before the changing handler is attached, because OnChanged
		// sets the count.
		this.count = new NumericValue(0);
		this.kids = new ObjectArray2();
		this.properties = new PropertyBag3();
		this.properties.AddChangingHandler(new FrameHandler(this.OnChanged));
		this.properties[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75619008));
		this.properties[StringResolver.Decode(-75619268)] = this.kids;
		this.properties[StringResolver.Decode(-75619106)] = this.count;
		this.properties[StringResolver.Decode(-75517609)] = new PropertyBag3();
		this.ApplyPageLayout(this.properties, this.document.GetPageSize());
	}

	internal void Dispose()
	{
		// Children are cleared while the list is still intact; the fields are nulled only after
		// that, so later calls throw NullReferenceException.
		IEnumerator enumerator = this.GetEnumerator();
		try
		{
			while (enumerator.MoveNext())
			{
				((ShapeContainer)enumerator.Current).ClearChildren();
			}
		}
		finally
		{
			IDisposable disposable = enumerator as IDisposable;
			if (disposable != null)
			{
				disposable.Dispose();
			}
		}
		if (this.properties != null)
		{
			this.properties.Clear5();
		}
		if (this.kids != null)
		{
			this.kids.Clear();
		}
		if (this.annotations != null)
		{
			this.annotations.Clear();
		}
		this.properties = null;
		this.kids = null;
		this.annotations = null;
		this.document = null;
	}

	private void OnChanged(object sender, ContextEventArgs2 e)
	{
		// The count entry becomes the total item count; for example, two items holding 3 and 4
		// gives 7. The page layout is then rewritten from the document's current page size.
		this.count.SetValue(this.CountTotalItems());
		this.ApplyPageLayout(this.properties, this.document.GetPageSize());
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ObjectArray2 kids;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private List<ShapeContainer> annotations = new List<ShapeContainer>();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PropertyBag3 properties;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private NumericValue count;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdfDocument2 document;

	private partial struct AnnotationEnumerator : IEnumerator
	{
		internal AnnotationEnumerator(AnnotationCollection collection)
		{
			if (collection == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75579949));
			}
			this.collection = collection;
			// Starts before the first item, so the first MoveNext moves to position 0.
			this.position = -1;
		}

		object IEnumerator.Current
		{
			get
			{
				this.CheckPosition();
				return this.collection[this.position];
			}
		}

		bool IEnumerator.MoveNext()
		{
			this.position++;
			// The count is read on every step, so items added during enumeration are visited.
			return this.position < this.collection.GetCount();
		}

		void IEnumerator.Reset()
		{
			this.position = -1;
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private AnnotationCollection collection;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int position;
	}
}
