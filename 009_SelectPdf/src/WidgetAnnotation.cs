/// <summary>
/// Serves as the base for widget annotations, built on a DocumentView model that holds bounds,
/// colours, border, highlight and flags; most accessors forward to it. WireProperties creates the
/// model, so no accessor works before it runs. The colour, border and style setters also rebuild
/// cached drawing objects (_pen, _fillPaint, _outlinePaint, _strokePaint, _popup) that the internal
/// getters return. Those caches stay in step only when changes go through these setters.
/// AttachAnnotation and DetachAnnotation link the model either to a page's annotation list or to a
/// field's dictionary.
/// </summary>
internal abstract class WidgetAnnotation : PropertyNode
{
	/// <summary>
	/// Null until WireProperties runs; every forwarding accessor dereferences it.
	/// </summary>
	private DocumentView _model;
	private MeasuredText _action;
	private ParagraphStyle _handler;
	private PdfPage3 _layer;
	private CloneableNode _fillPaint;
	private CloneableNode _strokePaint;
	private Pen2 _pen;
	private Paragraph2 _popup;
	private CloneableNode _outlinePaint;
	private AnnotationVisibility _visibility;
	private DeviceColor _defaultColour = DeviceColor.GetEmpty();
	private bool _displayed = true;
	internal ObjectArray2 ExtraData = new ObjectArray2();

    /// <summary>
    /// Creates a new <see cref="WidgetAnnotation"/> type.
    /// </summary>
    /// <param name="dchtDocument">The annotation's document.</param>
    /// <param name="dchtSubType">The type of annotation.</param>
    public WidgetAnnotation(DocumentCanvas dchtDocument, string dchtSubType) : base(dchtDocument, dchtSubType) { }
    
    internal WidgetAnnotation() { }

    public virtual System.Drawing.RectangleF Bounds() {
        return _model.GetBounds();
    }

    public virtual void SetBounds(System.Drawing.RectangleF dchtBounds) {
        _model.SetBounds(dchtBounds);
    }

    /// <summary>
	/// Gets the visibility.
	/// </summary>
	public AnnotationVisibility Visibility() {
		return _visibility;
	}

    /// <summary>
	/// Sets the visibility.
	/// </summary>
	public void SetVisibility(AnnotationVisibility value) {
		// The enum is kept here and turned into model flags at once through ApplyVisibility.
		_visibility = value;
		ApplyVisibility();
	}
	
	/// <summary>
	/// Gets an annotation's position.
	/// </summary>
    public System.Drawing.PointF Location() {
		return _model.Location();
	}

	/// <summary>
	/// Sets an annotation's position.
	/// </summary>
    public void SetLocation(System.Drawing.PointF value) {
        _model.SetLocation(value);
	}

    /// <summary>
    /// Gets an annotation's size.
    /// </summary>
    public System.Drawing.SizeF Size() {
		return _model.Size();
	}

    /// <summary>
    /// Sets an annotation's size.
    /// </summary>
    public void SetSize(System.Drawing.SizeF value) {
		_model.SetSize(value);
	}
	
	/// <summary>
	/// Gets the border color.
	/// </summary>
	public DeviceColor FillColour() {
		// Reads the model's border colour. SetFillColour writes that same colour and rebuilds the
		// pen, because the pen takes its colour from it.
		return _model.KeyBindings().GetBorderColor();
	}

	/// <summary>
	/// Sets the border color.
	/// </summary>
	public void SetFillColour(DeviceColor value) {
		_model.KeyBindings().SetBorderColor(value);
		UpdateBorderPen();
	}
	
	/// <summary>
	/// Gets the interior color.
	/// </summary>
	public DeviceColor StrokeColour() {
		// Reads the model's background colour. SetStrokeColour writes it and rebuilds both the
		// plain fill paint and the darkened outline paint.
		return _model.KeyBindings().GetBackgroundColor();
	}

	/// <summary>
	/// Sets the interior color.
	/// </summary>
	public void SetStrokeColour(DeviceColor value) {
		_model.KeyBindings().SetBackgroundColor(value);
		UpdateFillPaints();
	}
	
	/// <summary>
	/// Gets the default color.
	/// </summary>
    internal DeviceColor DefaultColour() {
		return _defaultColour;
    }

	/// <summary>
	/// Sets the default color.
	/// </summary>
    internal void SetDefaultColour(DeviceColor value) {
        _defaultColour = value;
    }

    /// <summary>
	/// Gets the color of the page details.
	/// </summary>
	public DeviceColor BorderColour() {
		return _model.GetOrCreatePageDetails().GetColor();
	}

    /// <summary>
	/// Sets the color of the page details.
	/// </summary>
	public void SetBorderColour(DeviceColor value) {
		// Replaces _strokePaint directly, because UpdateFillPaints and UpdateBorderPen do not read
		// this colour.
		_model.GetOrCreatePageDetails().SetColor(value);
		_strokePaint = new ColorStyle(value);
	}
	
	/// <summary>
	/// Gets the border width.
	/// </summary>
    public int BorderWidth() {
		return _model.PageTable().GetWidth();
	}

	/// <summary>
	/// Sets the border width.
	/// </summary>
    public void SetBorderWidth(int value) {
		// An unchanged width does nothing. A change to 0 forces the border colour to white and
		// skips the pen rebuild, so _pen keeps its earlier width and colour. Skipping it also
		// avoids the 3f / width dash term, which would become infinite at 0. Any other width, say
		// 2, rebuilds the pen at 2 units.
		if (_model.PageTable().GetWidth() != value) {
			_model.PageTable().SetWidth(value);

			// Borders without width are drawn in white.
			if (value == 0) {
				_model.KeyBindings().SetBorderColor(new DeviceColor((byte)255, (byte)255, (byte)255));
			}
			else {
				UpdateBorderPen();
			}
		} 
	}

    /// <summary>
    /// Gets the highlight mode.
    /// </summary>
    public HighlightMode HighlightMode() {
		return _model.HighlightKind();
	}

    /// <summary>
    /// Sets the highlight mode.
    /// </summary>
    public void SetHighlightMode(HighlightMode value) {
        _model.HighlightKind(value);
	}
	
	/// <summary>
	/// Gets the text used by this annotation.
	/// </summary>
	public MeasuredText Action() {
		return _action;
	}

	/// <summary>
	/// Sets the text used by this annotation.
	/// </summary>
	public void SetAction(MeasuredText value) {
		// A null value is rejected. The same reference is a no-op. A new value reruns
		// RegisterValidators so the model's font name and size follow it.
		if (value == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75596960));
		
		if (_action != value) {
			_action = value;
            RegisterValidators();
        }
	}

    /// <summary>
    /// Gets the text alignment.
    /// </summary>
    public TextAlignment Font() {
        return Model().ZoomScale();
    }

    /// <summary>
    /// Sets the text alignment.
    /// </summary>
    public void SetFont(TextAlignment value) {
        // The alignment is kept in the model. A change rebuilds _popup with middle vertical
        // alignment, which also drops any bold state Popup() had set.
        if (Model().ZoomScale() != value) {
            Model().ZoomScale(value);
            _popup = new Paragraph2(value, VerticalAlignment.Middle);
        }
    }

    /// <summary>
    /// Gets the appearance generator.
    /// </summary>
    public ParagraphStyle Handler() {
        // Created lazily on first call from the model's spooler and stored once in the properties
        // dictionary under a fixed key; later calls return the same instance.
        if (_handler == null) {
            _handler = new ParagraphStyle(Model().GetOrCreateSpooler());
            GetProperties().SetWrapped(StringResolver.Decode(-75519770), _handler);
        }

        return _handler;
    }

    /// <summary>
	/// Gets the border style of this annotation.
	/// </summary>
	public BorderStyle2 BorderStyle() {
		return Model().PageTable().GetStyle();
	}

    /// <summary>
	/// Sets the border style of this annotation.
	/// </summary>
	public void SetBorderStyle(BorderStyle2 value) {
		// The pen is rebuilt because the Dashed style changes its dash pattern.
		Model().PageTable().SetStyle(value);
		UpdateBorderPen();
	}

    /// <summary>
    /// Gets whether an annotation is displayed on the document.
    /// </summary>
    public bool Hidden() {
        return _displayed;
    }

    /// <summary>
    /// Hides the annotation when set to false.
    /// </summary>
    public void SetHidden(bool value) {
        // Only a change to false has an effect: it records the value and sets the Hidden flag on
        // the model. Passing true later leaves both as they are.
        if (_displayed != value) {
            if (value == false)
            {
                _displayed = value;
                _model.SetFlags(AnnotationFlags.Hidden);
            }
        }
    }

	/// <summary>
	/// Gets the darkened interior paint.
	/// </summary>
	internal CloneableNode OutlinePaint() {
		return _outlinePaint;
	}
	
	/// <summary>
	/// Gets this annotation's model.
	/// </summary>
    internal DocumentView Model() {
        return _model;
    }

    /// <summary>
    /// Gets this annotation's layer.
    /// </summary>
    internal PdfPage3 Layer() {
        return _layer;
    }

    /// <summary>
	/// Gets the interior paint.
	/// </summary>
	internal CloneableNode FillPaint() {
		return _fillPaint;
	}
	
	/// <summary>
	/// Gets the pen used to stroke the border's outline.
	/// </summary>
	internal Pen2 DashPattern() {
		return _pen;
	}
	
	/// <summary>
	/// Gets the page details paint.
	/// </summary>
	internal CloneableNode StrokePaint() {
		return _strokePaint;
	}
	
	/// <summary>
	/// Gets the text paragraph.
	/// </summary>
	internal Paragraph2 Popup() {
		// Turns the paragraph bold when this annotation is dirty or its container is modified. The
		// change stays on the cached object, so bold persists until SetFont or WireProperties
		// replaces _popup.
		if ((_popup != null) && (IsDirty() || ((GetContainer() != null) && GetContainer().IsModified()))) {
			_popup.SetBold(true);
		}

		return _popup;
	}

    /// <summary>
    /// Applies the visibility to the annotation flags.
    /// </summary>
    private void ApplyVisibility()
    {
        // Mapping: Hidden sets Hidden, HiddenPrintable sets Print with NoView, Visible sets Print,
        // and VisibleNotPrintable sets Default. Any other value leaves the flags untouched.
        switch (_visibility)
        {
            case AnnotationVisibility.Hidden:
                _model.SetFlags(AnnotationFlags.Hidden);
                break;

            case AnnotationVisibility.HiddenPrintable:
                _model.SetFlags(AnnotationFlags.Print | AnnotationFlags.NoView);
                break;

            case AnnotationVisibility.Visible:
                _model.SetFlags(AnnotationFlags.Print);
                break;

            case AnnotationVisibility.VisibleNotPrintable:
                _model.SetFlags(AnnotationFlags.Default);
                break;
        }
    }
    
	internal override void Initialize() {
		// Attaches the model to the canvas this annotation belongs to, so Model() must already be
		// set by WireProperties.
		AttachAnnotation(GetCanvas(), Model());
	}
	
	internal void AttachAnnotation(DocumentCanvas dchtDocument, ContentElement dchtAppearance) {
        // On a page, the model goes into the page's annotation list. Any other canvas is treated
        // as a PageElement and handled through the field's dictionary.
        if (dchtDocument is PdfPage4)
        {
            PdfPage4 dchtWidget = (PdfPage4)dchtDocument;
            if (dchtWidget != null)
                dchtWidget.EnsureAnnotations().Add(dchtAppearance);
        }
        else
        {
            PageElement dchtField = dchtDocument as PageElement;

            PropertyBag3 dchtAnnotationDictionary = dchtField.GetDocumentNode();
            ObjectArray2 dchtAppearanceArray = null;
            // The stored value is resolved through the document, so an indirect reference yields
            // the array itself. With no entry, or one that is not an array, a new array is used,
            // and it is stored by the SetEntry call below.
            if (dchtAnnotationDictionary.ContainsKey2(StringResolver.Decode(-75575491)))
                dchtAppearanceArray = dchtField.GetDocument().ResolveObject(dchtAnnotationDictionary.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
            if (dchtAppearanceArray == null)
                dchtAppearanceArray = new ObjectArray2();

            // Link the appearance to the field.
            dchtAppearance.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference(dchtField));

            // Update the list of the field's appearances.
            dchtAppearanceArray.Add((PdfObject2)new ValueReference(dchtAppearance));
            
            // Add the list as a new entry.
            dchtField.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), (PdfObject2)dchtAppearanceArray);
        }
    }

	/// <summary>
	/// On a page this removes the model from the annotation list. On a field it follows the same
	/// dictionary steps as AttachAnnotation: it writes the link to the field, removes the reference
	/// to the model from the field's array, and stores the array.
	/// </summary>
	internal void DetachAnnotation(DocumentCanvas dchtDocument, ContentElement dchtAppearance) {
        if (dchtDocument is PdfPage4)
        {
            PdfPage4 dchtWidget = (PdfPage4)dchtDocument;
            if (dchtWidget != null)
                dchtWidget.EnsureAnnotations().Remove(dchtAppearance);
        }
        else
        {
            PageElement dchtField = dchtDocument as PageElement;

            PropertyBag3 dchtAnnotationDictionary = dchtField.GetDocumentNode();
            ObjectArray2 dchtAppearanceArray = null;
            if (dchtAnnotationDictionary.ContainsKey2(StringResolver.Decode(-75575491)))
                dchtAppearanceArray = dchtField.GetDocument().ResolveObject(dchtAnnotationDictionary.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
            else
                dchtAppearanceArray = new ObjectArray2();

            // Link the appearance to the field.
            dchtAppearance.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference(dchtField));

            // Update the list of the field's appearances.
            dchtAppearanceArray.Remove((PdfObject2)new ValueReference(dchtAppearance));

            // Add the list as a new entry.
            dchtField.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), (PdfObject2)dchtAppearanceArray);
        }
	}

	/// <summary>
	/// Gets the annotation's text, or the default one.
	/// </summary>
	protected MeasuredText GetEffectiveAction() {
        // Falls back to PdfDocument2.GetDefaultFont when no text has been set, so callers always
        // receive a value when that default is non-null.
        if (_action != null)
            return _action;
        return PdfDocument2.GetDefaultFont();
	}
	
	/// <summary>
	/// Order matters here: base wiring first, then the model is created and bound to this
	/// annotation before UpdateBorderPen and UpdateFillPaints read its colours and width.
	/// </summary>
	protected override void WireProperties() {
        base.WireProperties();
		_model = new DocumentView();
		_model.Document(this);
		
		_strokePaint = new ColorStyle(_model.GetOrCreatePageDetails().GetColor());
		_popup = new Paragraph2(Model().ZoomScale(), VerticalAlignment.Middle);
        UpdateBorderPen();
        UpdateFillPaints();

        // Holds a single reference to the model. It is passed to a new ObjectArray2, and that
        // array is stored under a fixed key.
        ObjectArray2 dchtMKDictionary = new ObjectArray2();

        dchtMKDictionary.Add(new ValueReference(_model));

        GetProperties().SetEntry(StringResolver.Decode(-75619268), new ObjectArray2(dchtMKDictionary));
        // Sets a fixed default font name, which RegisterValidators overwrites once a text is set.
        Model().GetOrCreatePageDetails().SetFontName(StringResolver.Decode(-75564922));
    }

    protected override void RegisterValidators()
    {
        // With a container, the text is registered in the container's resources and the returned
        // resource name is used as the font name. Without one, the text's own GetText value is
        // used. Both paths take the size from GetBaseSize, and nothing changes when no text is
        // set.
        if (GetContainer() != null && _action != null)
        {
            PdfName dchtFontName = GetContainer().GetResources().Register(_action);
            _model.GetOrCreatePageDetails().SetFontName(dchtFontName.GetName());
            _model.GetOrCreatePageDetails().SetFontSize(_action.GetBaseSize());
        }
        else if (_action != null)
        {
            Model().GetOrCreatePageDetails().SetFontName(_action.GetText());
            Model().GetOrCreatePageDetails().SetFontSize(_action.GetBaseSize());
        }
    }

    /// <summary>
    /// The appearance's border.
    /// </summary>
    private void UpdateBorderPen() {
        // The width is read as float so the dash division below is done in floating point.
        float dchtLineWidth = _model.PageTable().GetWidth();
        _pen = new Pen2(_model.KeyBindings().GetBorderColor(), dchtLineWidth);
        
        if (Model().PageTable().GetStyle() == BorderStyle2.Dashed)
        {
            _pen.DashStyle(DashKind.Custom);
            // A single dash entry of 3 divided by the width: width 1 gives 3 and width 2 gives
            // 1.5.
            _pen.DashPattern(new float[] { 3f / dchtLineWidth });
        }
    }
	
	/// <summary>
	/// The appearance's interior.
	/// </summary>
    private void UpdateFillPaints() {
        // The outline paint is the background darkened by 64 per channel and clamped at 0. For
        // example, (200, 100, 30) becomes (136, 36, 0).
        _fillPaint = new ColorStyle(_model.KeyBindings().GetBackgroundColor());
        DeviceColor dchtColor = new DeviceColor(_model.KeyBindings().GetBackgroundColor());
        
        // Darken the colors.
        byte major = (byte)((dchtColor.GetRedByte() - 64) >= 0 ? dchtColor.GetRedByte() - 64 : 0);

        dchtColor.SetRedByte(
            major
        );

        dchtColor.SetGreenByte(
            (byte)(dchtColor.GetGreenByte() - 64 >= 0 ? dchtColor.GetGreenByte() - 64 : 0)
        );

        dchtColor.SetBlueByte(
            (byte)(dchtColor.GetBlueByte() - 64 >= 0 ? dchtColor.GetBlueByte() - 64 : 0)
        );

        _outlinePaint = new ColorStyle(dchtColor);
    }
}
