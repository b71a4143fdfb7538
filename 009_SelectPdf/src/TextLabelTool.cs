/*
 * Places text on a page together with a TextLabel annotation whose rectangle is the text's
 * measured size at the given point. AddTextAt adds the label to a page's annotations, styling it
 * as a link when the document is tagged. PlaceTextOn works on a canvas whose target is either a
 * PageElement or a PdfPage4. Both then draw the text at the same point, with the label colored
 * black.
 */
using System;
using System.Drawing;
using System.Text;

internal sealed class TextLabelTool : LabelElement
{
	public string GetText()
	{
		return this.text;
	}

	public void SetText(string a)
	{
		// Null and empty strings are both rejected, so after any SetText call the text is
		// non-empty.
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75634114));
		}
		if (a.Length == 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75564698));
		}
		this.text = a;
	}

	public PlacedItem AddTextAt(PdfPage4 a, PointF c)
	{
		// The label rectangle uses the measured size of the encoded text, so it matches what Draw
		// renders at point c.
		SizeF sizeF = this.Encoding().MeasureText(this.EncodedText());
		RectangleF rect = new RectangleF(c, sizeF);
		this.label = new TextLabel(rect, this.GetText());
		this.label.SetColor(new ColorSource2(0f, 0f, 0f));
		// Only tagged documents get a style. When none is set, a new link-kind style is created.
		if (a.GetRootContent() != null && a.GetRootContent().IsTagged())
		{
			if (this.GetStyle() == null)
			{
				this.SetStyle(new StyleSettings(AnnotationKind.Link));
			}
			this.label.ApplyStyle(this.GetStyle());
		}
		a.EnsureAnnotations().Add(this.label);
		// The style is cleared after use, so a later call on a tagged document starts with no
		// style and creates a new link style.
		base.SetStyle(null);
		return this.Draw(a, c);
	}

	public void PlaceTextOn(PageCanvas a, PointF c)
	{
		// For a PageElement target, the label goes to the target's selection model, and the
		// drawing happens inside a pushed state so the rotation changes are undone afterwards.
		if (a.GetCurrentTarget() is PageElement)
		{
			SizeF sizeF = this.Encoding().MeasureText(this.EncodedText());
			RectangleF rect = new RectangleF(c, sizeF);
			this.label = new TextLabel(rect, this.GetText());
			this.label.SetColor(new ColorSource2(0f, 0f, 0f));
			a.GetCurrentTarget().GetSelectionModel().Add(this.label);
			// This PushState must be paired with the RestoreState below, or the rotation's move
			// and angle stay on the canvas.
			RenderContext renderContext = a.PushState();
			this.ApplyRotation(a);
			this.Draw(a, c);
			a.RestoreState(renderContext);
			return;
		}
		new PdfPage4();
		// On this path the target must be a PdfPage4. For any other type the as-cast below yields
		// null and the call throws.
		SizeF sizeF2 = this.Encoding().MeasureText(this.EncodedText());
		RectangleF rect2 = new RectangleF(c, sizeF2);
		this.label = new TextLabel(rect2, this.GetText());
		this.label.SetColor(new ColorSource2(0f, 0f, 0f));
		(a.GetCurrentTarget() as PdfPage4).EnsureAnnotations().Add(this.label);
		this.Draw(a, c);
	}

	/// <summary>
	/// Moves the canvas origin to the corner matching the page rotation and passes the angle to
	/// SetLeading. For example, a 600 by 800 page rotated 90 degrees moves to (800, 0) with 90.
	/// </summary>
	internal void ApplyRotation(PageCanvas a)
	{
		SizeF sizeF;
		switch (a.GetCurrentTarget().GetRotation())
		{
		// Any other rotation value leaves the canvas unchanged.
		default:
			return;
		case RotationAngle.RotateAngle90:
			sizeF = a.GetCurrentTarget().GetSize();
			a.MoveTo(sizeF.Height, 0f);
			a.SetLeading(90f);
			return;
		case RotationAngle.RotateAngle180:
			sizeF = a.GetCurrentTarget().GetSize();
			a.MoveTo(sizeF.Width, sizeF.Height);
			a.SetLeading(180f);
			return;
		case RotationAngle.RotateAngle270:
			sizeF = a.GetCurrentTarget().GetSize();
			a.MoveTo(0f, sizeF.Width);
			a.SetLeading(270f);
			return;
		}
	}

	private string text;

	private TextLabel label;
}
