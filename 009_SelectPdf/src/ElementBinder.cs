/// <summary>
/// Sets up a signature form field and draws its appearance. The constructor finds the owning
/// document and marks its field store as a signature store. UpdateReadOnly builds a SignatureWriter
/// from the handler given through SetOptions and links it from the widget. On a PageElement canvas
/// with credentials, it also hooks catalog and property change handlers. PaintContent draws a frame
/// that uses the field's own styling only when the handler allows a visible signature.
/// </summary>
internal sealed class ElementBinder : DefaultEntryBase
{
	private SignatureHandler signatureHandler;

	public ElementBinder(DocumentCanvas canvas, string name) : base(canvas, name)
	{
		Document3 document = null;
		if (canvas is PdfPage4)
		{
			// A PdfPage4 canvas gives its root content; a PageElement canvas gives its host.
			document = ((PdfPage4)canvas).GetRootContent();
		}
		else if (canvas is PageElement)
		{
			document = ((PageElement)canvas).GetHost();
		}
		document.GetContentsStore().SetFieldKind(FieldKind2.Signature);
	}

	public ShapeFormat ResolveView()
	{
		return this.GetWidget().GetView();
	}

	public SignatureHandler GetOptions()
	{
		return this.signatureHandler;
	}

	public void SetOptions(SignatureHandler a)
	{
		signatureHandler = a;
	}

	protected override void WireProperties()
	{
		base.WireProperties();
		this.GetWidget().GetProperties().SetEntry(StringResolver.Decode(-75618882), new PdfName(StringResolver.Decode(-75619178)));
	}

	internal override void UpdateReadOnly()
	{
		base.UpdateReadOnly();
		if (signatureHandler != null)
		{
			SignatureWriter writer = default;
			if (this.GetCanvas() is PdfPage4)
			{
				// On a page canvas the writer gets the credentials and is stored in the widget as
				// a reference.
				writer = new SignatureWriter(((PdfPage4)this.GetCanvas()).GetRootContent(), signatureHandler, signatureHandler.GetCredentials());
				GetWidget().GetProperties().SetEntry(StringResolver.Decode(-75685825), new ValueReference(writer));
			}
			else if (this.GetCanvas() is PageElement)
			{
				// Without credentials, nothing is linked from the widget and no change handlers
				// are hooked.
				if (signatureHandler.GetCredentials() == null)
				{
					writer = new SignatureWriter(((PageElement)this.GetCanvas()).GetHost(), signatureHandler);
					return;
				}
				((PageElement)this.GetCanvas()).GetHost().GetCatalog().AddChangingHandler(new FrameHandler(OnCatalogChanging));
				GetProperties().AddChangingHandler(new FrameHandler(OnPropertiesChanging));
				writer = new SignatureWriter(((PageElement)this.GetCanvas()).GetHost(), signatureHandler, signatureHandler.GetCredentials());
				((PageElement)this.GetCanvas()).GetHost().GetObjectList().Register(((ISource)writer).Provide());
				// When the host's writer is not deferred, the object's position is set to -1 at
				// once.
				if (!((PageElement)this.GetCanvas()).GetHost().GetWriter().IsDeferred())
				{
					((ISource)writer).Provide().Position(-1);
				}
				GetWidget().GetProperties().SetEntry(StringResolver.Decode(-75685825), new ValueReference(writer));
				GetWidget().GetProperties().SetEntry(StringResolver.Decode(-75576905), new NumericValue(0));
				writer.SetFlag(false);
			}
		}
	}

	private void OnCatalogChanging(object sender, ContextEventArgs2 args)
	{
		// Only certifying handlers touch the catalog.
		if (!this.signatureHandler.CheckCertified())
		{
			return;
		}
		// The permissions dictionary is read through any indirect reference. If it is missing, a
		// new one is made that holds only the handler's source. If it exists, the entry is added
		// only when absent, so an existing entry is never replaced.
		if (!(DocumentWriter2.UnwrapIndirect(((PageElement)this.GetCanvas()).GetHost().GetCatalog().GetValue(StringResolver.Decode(-75619217))) is PropertyBag3 permissions))
		{
			PropertyBag3 newPermissions = new PropertyBag3();
			newPermissions[StringResolver.Decode(-75564811)] = new ValueReference(this.signatureHandler.Source);
			((PageElement)this.GetCanvas()).GetHost().GetCatalog()[StringResolver.Decode(-75619217)] = newPermissions;
		}
		else if (!permissions.ContainsKey2(StringResolver.Decode(-75564811)))
		{
			permissions.SetEntry(StringResolver.Decode(-75564811), new ValueReference(this.signatureHandler.Source));
		}
	}

	private void OnPropertiesChanging(object sender, ContextEventArgs2 args)
	{
		if (this != null && this.GetCanvas() is PdfPage4)
		{
			// Property events are raised only while the document's security reports that it is
			// locked.
			GetProperties().SetRaiseEvents(((PdfPage4)this.GetCanvas()).GetRootContent().GetSecurity().IsLocked());
		}
		else if (this != null && this.GetCanvas() is PageElement)
		{
			GetProperties().SetRaiseEvents(((PageElement)this.GetCanvas()).GetHost().GetSecurity().IsLocked());
		}
	}

	internal override void Initialize()
	{
		base.Initialize();
		// The view's fill is drawn at the field's location only once the widget has an appearance.
		if (GetWidget().GetAppearance() != null)
		{
			this.GetCanvas().GetCurrentRecord().DrawShape(this.ResolveView().Fill(), this.GetLocation());
		}
	}

	protected override void PaintContent(PdfPage3 a)
	{
		base.PaintContent(a);
		if (signatureHandler != null)
		{
			if (signatureHandler.IsVisibleEnabled())
			{
				// The rectangle starts at the origin and has the field's size, so the frame is
				// drawn in the field's own space.
				RenderState2 state = new RenderState2(new System.Drawing.RectangleF(System.Drawing.PointF.Empty, this.GetSize()), this.GetFillBrush(), null, this.GetPen(), this.GetBorderStyle(), this.GetBorderWidth(), this.GetOutlineBrush(), this.GetDisplayOrder());
				BorderPainter.DrawInnerFrame(a.GetOrCreateWriter(), state);
				return;
			}
		}
		// When the handler is missing or not visible, a frame is still drawn, but from a default
		// state.
		RenderState2 emptyState = new RenderState2();
		BorderPainter.DrawInnerFrame(a.GetOrCreateWriter(), emptyState);
	}
}
