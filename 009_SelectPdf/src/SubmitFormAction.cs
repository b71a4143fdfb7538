/// <summary>
/// Builds a form-submission action whose options live both as typed fields and as bits in the
/// SubmitFlags mask _flags. The constructor requires a non-empty URL and stores it as a text entry
/// in the observer dictionary. Initialize writes a fixed name entry and registers
/// OnObserversChanging. Each setter acts only when the value changes, updates its field and sets or
/// clears the matching bit. The setters do not touch the dictionary themselves: the mask is written
/// as a number only when the changing handler runs, so the stored flags follow the state at the
/// latest change notification.
/// </summary>
internal sealed class SubmitFormAction : ObservedOptions
{
    private string _url = string.Empty;

    /// <summary>
    /// Starts at zero, which matches the other defaults: Post leaves the GetMethod bit clear, every
    /// boolean is false, and Fdf needs no format bit.
    /// </summary>
    private SubmitFlags _flags;
    private bool _canonicalFormat;
    private bool _submitCoordinates;
    private bool _includeNoValueFields;
    private bool _includeAppendSaves;
    private bool _includeAnnotations;
    private bool _excludeNonUserAnnotations;
    private bool _embedForm;
    private HttpMethod2 _method = HttpMethod2.Post;
    private ExportFormat _format = global::ExportFormat.Fdf;

    public SubmitFormAction(string dchtUniformResourceLocator) {
        // A null URL throws ArgumentNullException and a zero-length one throws ArgumentException;
        // a URL of only spaces passes both checks.
        if (dchtUniformResourceLocator == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75564591));
        
        if (dchtUniformResourceLocator.Length <= 0)
            throw new System.ArgumentException(StringResolver.Decode(-75564564), StringResolver.Decode(-75564668));

        // The field is set before the dictionary entry, so GetUrl returns the same string that is
        // stored.
        _url = dchtUniformResourceLocator;

        // Set the URL's value.
        GetObservers().SetEntry(StringResolver.Decode(-75684969), new TextValue(_url));
    }

    public string GetUrl() { return _url; }

    public HttpMethod2 GetHttpMethod() { return _method; }

    /// <summary>
    /// Only Get sets the GetMethod bit; every other method clears it, so the mask cannot tell Post
    /// from any other non-Get value.
    /// </summary>
    public void SetHttpMethod(HttpMethod2 value) {
        if (_method != value) {
            _method = value;
            if (_method == HttpMethod2.Get) { // Get
                _flags |= SubmitFlags.GetMethod;
            }
            else {
                _flags &= ~SubmitFlags.GetMethod;
            }
        }
    }

    public bool GetCanonicalFormat() { return _canonicalFormat; }

    /// <summary>
    /// This and the boolean setters below share one pattern: an unchanged value is a no-op, true
    /// ORs the bit in, and false ANDs it out with its complement.
    /// </summary>
    public void SetCanonicalFormat(bool value) {
        if (_canonicalFormat != value) {
            _canonicalFormat = value;
            if (_canonicalFormat) {
                _flags |= SubmitFlags.CanonicalFormat;
            }
            else {
                _flags &= ~SubmitFlags.CanonicalFormat;
            }
        }
    }

    public bool GetSubmitCoordinates() { return _submitCoordinates; }

    public void SetSubmitCoordinates(bool value) {
        if (_submitCoordinates != value) {
            _submitCoordinates = value;
            if (_submitCoordinates) {
                _flags |= SubmitFlags.SubmitCoordinates;
            }
            else {
                _flags &= ~SubmitFlags.SubmitCoordinates;
            }
        }
    }

    public bool GetIncludeNoValueFields() { return _includeNoValueFields; }

    public void SetIncludeNoValueFields(bool value) {
        if (_includeNoValueFields != value) {
            _includeNoValueFields = value;
            if (_includeNoValueFields) {
                _flags |= SubmitFlags.IncludeNoValueFields;
            }
            else {
                _flags &= ~SubmitFlags.IncludeNoValueFields;
            }
        }
    }

    public bool GetIncludeAppendSaves() { return _includeAppendSaves; }

    public void SetIncludeAppendSaves(bool value) {
        if (_includeAppendSaves != value) {
            _includeAppendSaves = value;
            if (_includeAppendSaves) {
                _flags |= SubmitFlags.IncludeAppendSaves;
            }
            else {
                _flags &= ~SubmitFlags.IncludeAppendSaves;
            }
        }
    }

    public bool GetIncludeAnnotations() { return _includeAnnotations; }

    public void SetIncludeAnnotations(bool value) {
        if (_includeAnnotations != value) {
            _includeAnnotations = value;
            if (_includeAnnotations) {
                _flags |= SubmitFlags.IncludeAnnotations;
            }
            else {
                _flags &= ~SubmitFlags.IncludeAnnotations;
            }
        }
    }

    /// <summary>
    /// The getter for this option is named ExcludeNonUserAnnotations, without a Get prefix.
    /// </summary>
    public bool ExcludeNonUserAnnotations() { return _excludeNonUserAnnotations; }

    public void SetExcludeNonUserAnnotations(bool value) {
        if (_excludeNonUserAnnotations != value) {
            _excludeNonUserAnnotations = value;
            if (_excludeNonUserAnnotations) {
                _flags |= SubmitFlags.ExclNonUserAnnots;
            }
            else {
                _flags &= ~SubmitFlags.ExclNonUserAnnots;
            }
        }
    }

    public bool EmbedForm() { return _embedForm; }

    public void SetEmbedForm(bool value) {
        if (_embedForm != value) {
            _embedForm = value;
            if (_embedForm) {    // Embed submission form
                _flags |= SubmitFlags.EmbedForm;
            }
            else {
                _flags &= ~SubmitFlags.EmbedForm;
            }
        }
    }

    public ExportFormat ExportFormat() { return _format; }

    /// <summary>
    /// Each format leaves at most one of the three format bits set. Fdf clears all three. For
    /// example, a switch from Pdf to Xfdf sets Xfdf and clears SubmitPdf, so no stale bit remains.
    /// A value outside the four cases is stored but leaves the mask as it was.
    /// </summary>
    public void SetExportFormat(ExportFormat value) {
        if (_format != value) {
            _format = value;
            switch (_format)
            {
                case global::ExportFormat.Fdf:    // FDF format.
                    _flags &= ~SubmitFlags.SubmitPdf;
                    _flags &= ~SubmitFlags.ExportFormat;
                    _flags &= ~SubmitFlags.Xfdf;
                    break;
                case global::ExportFormat.Pdf:    // PDF format.
                    _flags |= SubmitFlags.SubmitPdf;
                    _flags &= ~SubmitFlags.ExportFormat;
                    _flags &= ~SubmitFlags.Xfdf;
                    break;
                case global::ExportFormat.Xfdf:    // XML format.
                    _flags |= SubmitFlags.Xfdf;
                    _flags &= ~SubmitFlags.ExportFormat;
                    _flags &= ~SubmitFlags.SubmitPdf;
                    break;
                case global::ExportFormat.Html:
                    _flags |= SubmitFlags.ExportFormat; // HTML format.
                    _flags &= ~SubmitFlags.SubmitPdf;
                    _flags &= ~SubmitFlags.Xfdf;
                    break;
            }
        }
    }

    public override bool GetEnabled() {
        return base.GetEnabled();
    }

    /// <summary>
    /// The enabled state is stored inverted in the mask: enabling clears IncludeExclude and
    /// disabling sets it. The comparison with the base value keeps repeated calls from toggling
    /// anything.
    /// </summary>
    public override void SetEnabled(bool value) {
        if (base.GetEnabled() != value) {
            base.SetEnabled(value);
            if (base.GetEnabled())
                _flags &= ~SubmitFlags.IncludeExclude;
            else
                _flags |= SubmitFlags.IncludeExclude;
        }
    }

    /// <summary>
    /// Base initialization runs first, so the observer dictionary exists before the handler is
    /// added and the fixed name entry is written.
    /// </summary>
    protected override void Initialize() {
        base.Initialize();

        GetObservers().AddChangingHandler(new FrameHandler(OnObserversChanging));
        
        GetObservers().SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75564653)));
    }

    private void OnObserversChanging(object dchtSource, ContextEventArgs2 dchtArgs)
    {
        // Stores the whole mask as an int each time the dictionary reports a change, replacing any
        // earlier flags entry.
        GetObservers().SetEntry(StringResolver.Decode(-75605507), new NumericValue((int)_flags));
    }
}
