/*
 * Ties a signature field to a PDF document. Each constructor places or binds a widget, registers a
 * SignatureWriter as the field's value and subscribes to the catalog and field changing events, so
 * most of the work happens later, when the document is written. On the field event the visible
 * appearance is drawn once into the appearance stream. On the catalog event a certifying signature
 * registers itself in the permissions dictionary. Revocation data is gathered when the certificate
 * chain is loaded or passed to SetAuthorities: for each certificate an OCSP request is posted over
 * HTTP and CRLs are downloaded, and the results are merged into a revocation dictionary kept in
 * the catalog. No constructor sets both widget and field, and every geometry and appearance
 * accessor uses widget when present, otherwise field.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;

/// <summary>
/// Represents a signature field that could be signed by a certificate when the document is
/// closed.
/// </summary>
internal sealed class SignatureHandler
{
    /// <summary>
    /// Its provided object is registered with the document and referenced from the field's
    /// properties; the catalog's permissions entry also points at it when the signature is
    /// certified.
    /// </summary>
    internal SignatureWriter Writer;
    /// <summary>
    /// Set by the constructors that create a new field; null when an existing field is bound, in
    /// which case field is used instead.
    /// </summary>
    private ElementBinder widget;
    /// <summary>
    /// Set only by the constructor that binds an existing field; null for newly created fields.
    /// </summary>
    private SignatureFieldValidator field;
    private Certificate credentials;
    private string location;
    private DocumentCanvas canvas;
    private string reason;
    private string signerName;
    private ObjectArray2 annotation;
    /// <summary>
    /// Once true it stays true: CheckCertified only queries the document while this is false.
    /// </summary>
    private bool certified;
    private HttpPostClient renderer;
    private bool required;
    internal Document3 Document;
    private bool visibleEnabled;
    private bool showAppearance;
    private SizeF appearanceSize;
    internal bool IsExternal;
    /// <summary>
    /// Shared by all collections; reused from the catalog when present so that new responses are
    /// appended, and written back into the catalog by SetAuthorities.
    /// </summary>
    private PropertyBag3 revocationInfo;
    /// <summary>
    /// Set by SetCertificatesLoaded and by the public SetAuthorities; HasSignatureValue returns
    /// true whenever it is set.
    /// </summary>
    private bool certificatesLoaded;
    internal DateTime SigningTime;
    internal string Title;
    /// <summary>
    /// Multicast handler list, updated without locks by AddStateChanged and RemoveStateChanged.
    /// </summary>
    private EventCallback stateChanged;
    private ChangePolicy changePolicy = ChangePolicy.ForbidChanges;
    private SignatureOptions options = new SignatureOptions();

    #region Construiction

    [Obsolete("Please use PdfSignature(PdfPage page, PdfCertificate cert, string signatureName)instead")]
    public SignatureHandler()
    {
        // Only this constructor sets visibleEnabled, so IsVisibleEnabled returns true only for
        // instances made here.
        visibleEnabled = true;
    }

    /// <summary>
    /// Creates a new signature field on the given page, signed with the given certificate.
    /// </summary>
    public SignatureHandler(PdfPage4 page, Certificate c, string signatureName)
    {
        // Both arguments are required; the certificate becomes the credentials and is also handed
        // to the SignatureWriter.
        if (null == page)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923836));
        }
        if (null == c)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923821));
        }
        canvas = page;
        credentials = c;
        // Runs before the widget is created; it drops the canvas's last field entry when that
        // entry's title equals signatureName.
        this.RemoveExistingField(page, signatureName);
        widget = new ElementBinder(page, signatureName);

        PdfDocument2 doc = page.GetRootContent();
        Document = doc;
        // Adds the widget to the document's field collection and makes signature the current field
        // target.
        doc.GetPageContents().GetItems().apwt(widget);
        doc.GetPageContents().SetCurrentTarget(FieldKind2.Signature);
        // Both handlers act only when the catalog or the field is about to change: the catalog
        // handler adds the certification entry and the field handler draws the appearance.
        doc.apoe().AddChangingHandler(new FrameHandler(this.OnCatalogChanging));
        widget.GetProperties().AddChangingHandler(new FrameHandler(OnFieldChanging));
        Writer = new SignatureWriter(doc, this, c);
        // The writer's provided object is handed to the document through apob().afbu; when apod()
        // is not deferred, its position is set to -1 at once.
        doc.apob().afbu(((ISource)Writer).Provide());
        if (!doc.apod().IsDeferred())
        {
            ((ISource)Writer).Provide().Position(-1);
        }
        // Links the field to the writer by an indirect reference, then sets a second entry to
        // zero; the writer's flag is cleared last.
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75685825), new ValueReference((ISource)Writer));
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75576905), new NumericValue(0));
        Writer.SetFlag(false);
    }

    /// <summary>
    /// Creates a new signature field on the given page, without a certificate.
    /// </summary>
    public SignatureHandler(PdfPage4 doc, string signatureName)
    {
        if (null == doc)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923794));
        }
        canvas = doc;
        this.RemoveExistingField(doc, signatureName);
        widget = new ElementBinder(doc, signatureName);
        // No certificate is held here, so credentials stay null, the field is marked external and
        // the writer is built without a certificate.
        IsExternal = true;
        PdfDocument2 dd = doc.GetRootContent();
        Document = dd;
        dd.GetPageContents().GetItems().apwt(widget);
        dd.GetPageContents().SetCurrentTarget(FieldKind2.Signature);
        dd.apoe().AddChangingHandler(new FrameHandler(this.OnCatalogChanging));
        widget.GetProperties().AddChangingHandler(new FrameHandler(OnFieldChanging));
        Writer = new SignatureWriter(dd, this);
        dd.apob().afbu(((ISource)Writer).Provide());
        if (!dd.apod().IsDeferred())
        {
            ((ISource)Writer).Provide().Position(-1);
        }
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75685825), new ValueReference((ISource)Writer));
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75576905), new NumericValue(0));
        Writer.SetFlag(false);
    }

    /// <summary>
    /// Creates a new signature field on the given page element, without a certificate.
    /// </summary>
    public SignatureHandler(PageElement docWriter, string signatureName)
    {
        if (null == docWriter)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923803));
        }
        canvas = docWriter;
        this.RemoveExistingField(docWriter, signatureName);
        widget = new ElementBinder(docWriter, signatureName);
        IsExternal = true;
        // The host is cast to PdfDocument3 and its AcroForm field list receives the widget, unlike
        // the page-based constructors, which use the page contents.
        PdfDocument3 g = docWriter.GetHost() as PdfDocument3;
        Document = g;
        g.GetAcroForm().GetFields().apwt(widget);
        g.GetAcroForm().SetCurrentTarget(FieldKind2.Signature);
        g.apoe().AddChangingHandler(new FrameHandler(this.OnCatalogChanging));
        widget.GetProperties().AddChangingHandler(new FrameHandler(OnFieldChanging));
        Writer = new SignatureWriter(g, this);
        g.apob().afbu(((ISource)Writer).Provide());
        if (!g.apod().IsDeferred())
        {
            ((ISource)Writer).Provide().Position(-1);
        }
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75685825), new ValueReference((ISource)Writer));
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75576905), new NumericValue(0));
        Writer.SetFlag(false);
    }

    /// <summary>
    /// Creates a new signature field in the given document, placed on the given canvas.
    /// </summary>
    public SignatureHandler(Document3 dcs, DocumentCanvas doc, Certificate c, string signatureName)
    {
        if (null == dcs)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923792));
        }
        if (null == doc)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923889));
        }
        canvas = doc;
        credentials = c;
        Document = dcs;

        this.RemoveExistingField(doc, signatureName);
        widget = new ElementBinder(doc, signatureName);
        ScriptSession store = dcs.GetContentsStore();
        FormDataManager manager = store as FormDataManager;
        // The field goes into the form manager's field list when the contents store is a
        // FormDataManager, otherwise into the store's plain items.
        if (manager != null)
        {
            manager.GetFields().apwt(widget);
        }
        else
        {
            store.GetItems().apwt(widget);
        }
        store.SetCurrentTarget(FieldKind2.Signature);
        dcs.apoe().AddChangingHandler(new FrameHandler(this.OnCatalogChanging));
        widget.GetProperties().AddChangingHandler(new FrameHandler(OnFieldChanging));
        Writer = new SignatureWriter(dcs, this, c);
        dcs.apob().afbu(((ISource)Writer).Provide());
        if (!dcs.apod().IsDeferred())
        {
            ((ISource)Writer).Provide().Position(-1);
        }
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75685825), new ValueReference((ISource)Writer));
        widget.GetWidget().rqw().SetEntry(StringResolver.Decode(-75576905), new NumericValue(0));
        Writer.SetFlag(false);
    }

    /// <summary>
    /// Binds an existing signature field of the given document.
    /// </summary>
    public SignatureHandler(Document3 dcs, DocumentCanvas doc, Certificate c, string signatureName, SignatureFieldValidator annot)
    {
        if (null == dcs)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923878));
        }
        if (null == doc)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75923887));
        }
        canvas = doc;
        credentials = c;
        Document = dcs;
        field = annot;
        ScriptSession store = dcs.GetContentsStore();
        FormDataManager manager = store as FormDataManager;
        // An existing field is added to the manager's list only when it has no parent, so a field
        // the form already holds is not listed twice. Nothing is removed by name here.
        if (manager != null)
        {
            if (field.Parent() == null)
            {
                manager.GetFields().apwt(field);
            }
        }
        store.SetCurrentTarget(FieldKind2.Signature);
        dcs.apoe().AddChangingHandler(new FrameHandler(this.OnCatalogChanging));
        field.GetProperties().AddChangingHandler(new FrameHandler(OnFieldChanging));
        Writer = new SignatureWriter(dcs, this, c);
        dcs.apob().afbu(((ISource)Writer).Provide());
        if (!dcs.apod().IsDeferred())
        {
            ((ISource)Writer).Provide().Position(-1);
        }
        // Same two entries as for a new field, but written on the bound field's own properties,
        // since there is no widget.
        field.GetProperties().SetEntry(StringResolver.Decode(-75685825), new ValueReference((ISource)Writer));
        field.Context().__n7baff8b3f8efde746a3d1825(field.Bounds());
        field.GetProperties().SetEntry(StringResolver.Decode(-75576905), new NumericValue(0));
        Writer.SetFlag(false);
    }

    #endregion

    #region Properties

    /// <summary>
    /// Lock-free add: the combined delegate is published only if stateChanged still holds the value
    /// it was built from; otherwise the loop retries with the newer value, so concurrent
    /// subscriptions are not lost.
    /// </summary>
    public void AddStateChanged(EventCallback handler)
    {
        EventCallback current = stateChanged;
        EventCallback previous;
        do
        {
            previous = current;
            EventCallback combined = (EventCallback)Delegate.Combine(previous, handler);
            current = Interlocked.CompareExchange(ref stateChanged, combined, previous);
        }
        while (current != previous);
    }

    /// <summary>
    /// Mirrors AddStateChanged with Delegate.Remove; removing a handler that was never added leaves
    /// the list unchanged.
    /// </summary>
    public void RemoveStateChanged(EventCallback handler)
    {
        EventCallback current = stateChanged;
        EventCallback previous;
        do
        {
            previous = current;
            EventCallback remaining = (EventCallback)Delegate.Remove(previous, handler);
            current = Interlocked.CompareExchange(ref stateChanged, remaining, previous);
        }
        while (current != previous);
    }

    public SignatureOptions GetProperties()
    {
        return options;
    }

    /// <summary>
    /// Both this accessor and GetSessionStream return the same object: the widget's resolved view
    /// for a new field, or the bound field's trust context.
    /// </summary>
    public ShapeFormat GetSessionAppearance()
    {
        if (widget != null)
            return widget.ResolveView();
        return field.GetTrustContext();
    }

    public ShapeFormat GetSessionStream()
    {
        if (widget != null)
            return widget.ResolveView();
        return field.GetTrustContext();
    }

    /// <summary>
    /// Offset and bounds are read from and written to the widget when there is one, otherwise to
    /// the bound field.
    /// </summary>
    public PointF GetOffset()
    {
        if (widget != null)
            return widget.GetLocation();
        return field.Location();
    }

    public void SetOffset(PointF offset)
    {
        if (widget != null)
            widget.SetLocation(offset);
        else
            field.SetLocation(offset);
    }

    public RectangleF GetBounds()
    {
        if (widget != null)
            return widget.GetBounds();
        return field.Bounds();
    }

    public void SetBounds(RectangleF bounds)
    {
        if (widget != null)
            widget.SetBounds(bounds);
        else
            field.SetBounds(bounds);
    }

    public string GetSignerName()
    {
        return signerName;
    }

    public void SetSignerName(string value)
    {
        signerName = value;
    }

    internal ObjectArray2 GetAnnotation()
    {
        return annotation;
    }

    internal void SetAnnotation(ObjectArray2 value)
    {
        annotation = value;
    }

    public string GetLocation()
    {
        return location;
    }

    public void SetLocation(string value)
    {
        location = value;
    }

    public string GetReason()
    {
        return reason;
    }

    public void SetReason(string value)
    {
        reason = value;
    }

    /// <summary>
    /// Returns whether the document carries a certification entry for this signature.
    /// </summary>
    public bool CheckCertified()
    {
        // Only a PdfDocument3 with a catalog is queried; once the permissions entry has been seen,
        // certified stays true and later calls skip the lookup.
        if (!certified
            && Document != null
            && Document is PdfDocument3
            && Document.apoe() != null)
        {
            certified = HasPermissionEntry();
        }
        return certified;
    }

    public void SetCertified(bool value)
    {
        // Throws whenever the permissions entry already exists, even when value is false, so
        // certification cannot be changed here once it is registered.
        if (HasPermissionEntry())
            throw new System.ArgumentException(StringResolver.Decode(-75923860));

        certified = value;
    }

    public ChangePolicy GetChangePolicy()
    {
        return changePolicy;
    }

    public void SetChangePolicy(ChangePolicy value)
    {
        changePolicy = value;
    }

    internal bool IsRequiredField()
    {
        return required;
    }

    internal void SetRequired(bool value)
    {
        required = value;
    }

    public Certificate GetCredentials()
    {
        return credentials;
    }

    public void SetCredentials(Certificate value)
    {
        credentials = value;
    }

    public bool IsCertificateChainLoaded()
    {
        return certificatesLoaded;
    }

    /// <summary>
    /// When set, collects the certificate chain of the credentials and embeds its revocation data.
    /// </summary>
    public void SetCertificatesLoaded(bool value)
    {
        certificatesLoaded = value;
        if (certificatesLoaded)
        {
            // The chain is read from the credentials' aclu container when present, otherwise from
            // the aclx array.
            List<Record> x509 = new List<Record>();
            string str = String.Empty;
            if (GetCredentials().aclu != null)
            {
                // Takes the first key for which both aqlm(key) and aqlk(key).nel().ztq() hold; the
                // chain stored under that key is then copied in order.
                foreach (string key in GetCredentials().aclu.aqll())
                {
                    if (GetCredentials().aclu.aqlm(key) && GetCredentials().aclu.aqlk(key).nel().ztq())
                    {
                        str = key;
                        break;
                    }
                }
                ObjectWrapper[] certificates_ = GetCredentials().aclu.aqlo(str);
                for (int ii = 0; ii < certificates_.Length; ii++)
                {
                    x509.Add(certificates_[ii].GetWrapped());
                }
            }
            else
            {
                for (int ii = 0; ii < GetCredentials().aclx.Length; ii++)
                {
                    x509.Add(GetCredentials().aclx[ii]);
                }
            }

            // SetAuthorities clears the list after use, so x509 is empty afterwards. Passing false
            // only stores the flag.
            this.SetAuthorities(x509);
        }
    }

    /// <summary>
    /// Returns false if the signature appearance has no size, true otherwise.
    /// </summary>
    public bool HasAppearanceSize()
    {
        // The size is recalculated and stored on every call. Only a zero width together with a
        // zero height returns false; a size of 0 by 50, for example, still returns true.
        if (widget != null)
            appearanceSize = widget.GetSize();
        else
            appearanceSize = field.Size();
        if (appearanceSize.Height == 0 && appearanceSize.Width == 0)
            return false;

        return true;
    }

    public HttpPostClient GetRenderer()
    {
        return renderer;
    }

    public void SetRenderer(HttpPostClient value)
    {
        renderer = value;
    }

    internal PropertyNode GetSessionTarget()
    {
        if (widget != null)
            return widget;
        return field;
    }

    internal bool IsVisibleEnabled()
    {
        return visibleEnabled;
    }

    public void SetShowAppearance(bool value)
    {
        showAppearance = value;
        // Also flags the session stream's fill, so that fill must already exist when this is
        // called.
        GetSessionStream().Fill().SetFlagged(value);
    }

    public bool GetShowAppearance()
    {
        return showAppearance;
    }

    public DateTime GetSigningTime()
    {
        return SigningTime;
    }

    public string GetTitle()
    {
        return Title;
    }

    public void SetTitle(string value)
    {
        Title = value;
    }

    internal bool HasSignatureValue()
    {
        // Returns true whenever the chain was loaded, without looking at the catalog; otherwise it
        // reports whether the catalog holds the revocation dictionary key.
        if (certificatesLoaded)
            return certificatesLoaded;
        if (Document != null && Document.apoe() != null)
            return Document.apoe().ContainsKey2(StringResolver.Decode(-75587692));
        return false;
    }

    #endregion

    #region Methods

    internal void RaiseStateChanged(SignatureBlob blob)
    {
        // Calls the current handler list with this handler as sender; nothing happens when there
        // are no subscribers.
        if (stateChanged != null)
            stateChanged(this, blob);
    }

    /// <summary>
    /// Draws the visible appearance of the signature into its appearance stream.
    /// </summary>
    internal void BuildAppearance()
    {
        // Builds a page the size of the field bounds, stacks several layers into it, then replaces
        // the session stream's fill with a new page that holds this composite.
        if (GetShowAppearance())
        {
            // For bounds of 200 by 100, ComputeLayout gives a scale of 0.9 and offsets of 55 and
            // 5, and the text band is 30 high, the top 30 percent of the field.
            SizeF size = GetBounds().Size;
            MeasuredText font = new StandardFontMetrics(Standard14Font.Helvetica, 12f);
            float[] layout = this.ComputeLayout(size.Width, size.Height);
            float textHeight = size.Height * 0.3f;

            PdfPage3 page = new PdfPage3(size, false);
            page.SetTitle(StringResolver.Decode(-75923927));
            RenderContext state = page.GetOrCreateWriter().aoom();
            // The existing scaled fill is drawn first, so it is the bottom layer; each layer is
            // drawn between an aoom call and an aonl call that receives the state aoom returned.
            page.GetOrCreateWriter().aonl(GetSessionStream().GetScaledFill(), new PointF(0f, -size.Height));
            page.GetOrCreateWriter().aonl(state);

            // A 100 by 100 layer with fixed text, drawn unscaled at the origin.
            PdfPage3 first = new PdfPage3(new SizeF(100f, 100f), false);
            first.SetTitle(StringResolver.Decode(-75923929));
            first.WriteText(StringResolver.Decode(-75923908));
            RenderContext firstState = page.GetOrCreateWriter().aoom();
            page.GetOrCreateWriter().aonl(first, new PointF(0f, -100f));
            page.GetOrCreateWriter().aonl(firstState);

            PdfPage3 second = new PdfPage3(new SizeF(100f, 100f), false);
            second.SetTitle(StringResolver.Decode(-75923508));
            second.WriteText(StringResolver.Decode(-75923515));
            RenderContext secondState = page.GetOrCreateWriter().aoom();
            // The next two layers are also 100 by 100; aonm receives layout[0] twice, and each
            // layer is placed at layout[1] horizontally and at minus (100 plus layout[2])
            // vertically.
            page.GetOrCreateWriter().aonm(layout[0], layout[0]);
            page.GetOrCreateWriter().aonl(second, new PointF(layout[1], -(100f + layout[2])));
            page.GetOrCreateWriter().aonl(secondState);

            PdfPage3 third = new PdfPage3(new SizeF(100f, 100f), false);
            third.SetTitle(StringResolver.Decode(-75923480));
            third.WriteText(StringResolver.Decode(-75923487));
            RenderContext thirdState = page.GetOrCreateWriter().aoom();
            page.GetOrCreateWriter().aonm(layout[0], layout[0]);
            page.GetOrCreateWriter().aonl(third, new PointF(layout[1], -(100f + layout[2])));
            page.GetOrCreateWriter().aonl(thirdState);

            // The text layer covers the band from height minus textHeight up to height; autoStart
            // is turned off before text is written into it.
            PdfPage3 text = new PdfPage3(new RectangleF(0f, size.Height - textHeight, size.Width, textHeight));
            text.SetTitle(StringResolver.Decode(-75923466));
            text.autoStart = false;
            // The text uses 12 point Helvetica in black, placed at y 62 inside a rectangle that
            // spans the full bounds.
            text.GetOrCreateWriter().aonl(StringResolver.Decode(-75923569), font, ColorBrushCache.GetBlack(), new RectangleF(0f, 62f, size.Width, size.Height));
            RenderContext textState = page.GetOrCreateWriter().aoom();
            page.GetOrCreateWriter().aonl(text, new PointF(0f, -textHeight));
            page.GetOrCreateWriter().aonl(textState);

            GetSessionStream().alra = true;
            // The fill is replaced by a fresh page before the composite is drawn into it, so the
            // old fill appears once, as the bottom layer of the composite.
            GetSessionStream().Fill(new PdfPage3(size, false));
            GetSessionStream().Fill().GetOrCreateWriter().aonl(page, new PointF(0f, -size.Height));
        }
    }

    private float[] ComputeLayout(float width, float height)
    {
        float[] layout = new float[3];
        // Fits a 100 by 100 layer into the bounds at 90 percent of the shorter side, with offsets
        // that are half the space left over. For 200 by 100: side 90, horizontal offset
        // (200-90)/2=55, vertical offset (100-90)/2=5, scale 90/100=0.9. The division by 100 comes
        // last because the offsets need the side in points.
        layout[0] = Math.Min(width, height) * 0.9f;
        layout[1] = (width - layout[0]) / 2f;
        layout[2] = (height - layout[0]) / 2f;
        layout[0] /= 100f;
        return layout;
    }

    /// <summary>
    /// Removes the last field of the canvas when it carries the same name.
    /// </summary>
    private void RemoveExistingField(DocumentCanvas doc, string signatureName)
    {
        // Only the last entry of the field array is checked; earlier fields with the same name
        // stay in place.
        if (doc.GetDocumentNode() != null && doc.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
        {
            ObjectArray2 fields = DocumentWriter2.UnwrapIndirect(doc.GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
            PropertyBag3 last = null;
            if (fields != null && fields.GetChildren().Count > 0)
            {
                // Entries may be indirect, so each is unwrapped before the type test; a last entry
                // that is not a dictionary ends the check.
                last = DocumentWriter2.UnwrapIndirect(fields[fields.GetChildren().Count - 1]) as PropertyBag3;
            }
            if (last != null && last.ContainsKey2(StringResolver.Decode(-75685771)))
            {
                TextValue title = DocumentWriter2.UnwrapIndirect(last.GetValue(StringResolver.Decode(-75685771))) as TextValue;
                string text = string.Empty;
                if (title != null)
                {
                    // The title bytes are decoded with Encoding.Default, and the comparison with
                    // signatureName is exact and case sensitive.
                    text = Encoding.Default.GetString(title.acle());
                }
                if (text == signatureName && fields.GetChildren().Count > 0)
                {
                    fields.GetChildren().RemoveAt(fields.GetChildren().Count - 1);
                }
            }
        }
    }

    public void SetAuthorities(List<X509Certificate2> authorites)
    {
        certificatesLoaded = true;
        // Each certificate's raw DER bytes are parsed into a Record before collection;
        // certificatesLoaded is set even if nothing is collected.
        BinaryObjectReader bjj = new BinaryObjectReader();
        List<Record> krr_ = new List<Record>();
        foreach (X509Certificate2 cert_ in authorites)
        {
            krr_.Add(bjj.ReadFromBytes(cert_.RawData));
        }
        this.SetAuthorities(krr_);
    }

    private bool SetAuthorities(List<Record> authorities)
    {
        // Fresh fetchers are made for each call; av.OCSP_CRL makes CollectRevocationData request
        // both an OCSP response and the CRLs for every certificate.
        UrlFetcher crlFetcher = new UrlFetcher(authorities);
        HttpSender ocspSender = new HttpSender();
        bool added = this.CollectRevocationData(authorities, ocspSender, crlFetcher, av.OCSP_CRL);
        // revocationInfo is tested rather than the return value, so a dictionary left from an
        // earlier call is written back to the catalog and marked dirty even when this call found
        // nothing.
        if (revocationInfo != null)
        {
            Document.apoe()[StringResolver.Decode(-75587692)] = new ValueReference(revocationInfo);
            revocationInfo.MarkDirty();
        }
        // The caller's list is emptied here.
        authorities.Clear();
        return added;
    }

    private bool HasPermissionEntry()
    {
        // The permissions dictionary may be an indirect object, so it is unwrapped first; a
        // missing or non-dictionary value counts as having no entry.
        PropertyBag3 permissions = DocumentWriter2.UnwrapIndirect(Document.apoe().GetValue(StringResolver.Decode(-75619217))) as PropertyBag3;
        if (permissions != null && permissions.ContainsKey2(StringResolver.Decode(-75564811)))
            return true;
        return false;
    }

    /// <summary>
    /// Gathers OCSP responses and CRLs for the given chain and stores them in the document.
    /// </summary>
    private bool CollectRevocationData(List<Record> authorities, HttpSender ocspSender, UrlFetcher crlFetcher, av revocationType)
    {
        List<byte[]> crlList = new List<byte[]>();
        List<byte[]> ocspList = new List<byte[]>();
        // Walks the chain once, asking for OCSP and CRL data for each certificate, and returns
        // false without touching the document when nothing was obtained.
        for (int i = 0; i < authorities.Count; i++)
        {
            Record certificate = authorities[i];
            byte[] buf = null;
            if (ocspSender != null)
            {
                if (revocationType != av.CRL)
                {
                    // The issuer is the first chain member that SearchIssuer accepts, or null.
                    // Each non-null answer is wrapped into a full response before it is stored.
                    buf = ocspSender.RequestBytes(certificate, this.SearchIssuer(certificate, authorities), null);
                    if (buf != null)
                    {
                        ocspList.Add(WrapOcspResponse(buf));
                    }
                }
            }
            if (crlFetcher != null)
            {
                // CRLs are always fetched for CRL and OCSP_CRL, and for OCSP_OPTIONAL_CRL only
                // when this certificate got no OCSP bytes; buf stays null when ocspSender is null
                // or the type is CRL.
                if (revocationType == av.CRL
                    || revocationType == av.OCSP_CRL
                    || (revocationType == av.OCSP_OPTIONAL_CRL && buf == null))
                {
                    ICollection<byte[]> crl = crlFetcher.DownloadAll(authorities[i], null);
                    if (crl != null)
                    {
                        foreach (byte[] v in crl)
                        {
                            // CRLs are deduplicated by byte comparison across the whole chain, so
                            // a CRL shared by two certificates is stored only once.
                            bool found = false;
                            foreach (byte[] g in crlList)
                            {
                                if (ByteUtilities.ArraysEqual(g, v))
                                {
                                    found = true;
                                    break;
                                }
                            }
                            if (!found)
                                crlList.Add(v);
                        }
                    }
                }
            }
        }

        if (crlList.Count == 0 && ocspList.Count == 0)
            return false;

        // An existing revocation dictionary in the catalog is reused, so responses accumulate
        // across signatures instead of replacing earlier ones.
        if (Document != null
            && Document.apoe() != null
            && Document.apoe().ContainsKey2(StringResolver.Decode(-75587692)))
        {
            revocationInfo = DocumentWriter2.UnwrapIndirect(Document.apoe().GetValue(StringResolver.Decode(-75587692))) as PropertyBag3;
        }

        if (revocationInfo == null)
            revocationInfo = new PropertyBag3();

        // New arrays are used unless the dictionary already holds them; the per-signature map is
        // reused in the same way when present.
        ObjectArray2 ocsp = new ObjectArray2();
        ObjectArray2 crls = new ObjectArray2();

        if (revocationInfo.ContainsKey2(StringResolver.Decode(-75923544)))
        {
            ObjectArray2 existing = DocumentWriter2.UnwrapIndirect(revocationInfo.GetValue(StringResolver.Decode(-75923544))) as ObjectArray2;
            if (existing != null)
                ocsp = existing;
        }

        if (revocationInfo.ContainsKey2(StringResolver.Decode(-75923548)))
        {
            ObjectArray2 existing = DocumentWriter2.UnwrapIndirect(revocationInfo.GetValue(StringResolver.Decode(-75923548))) as ObjectArray2;
            if (existing != null)
                crls = existing;
        }

        PropertyBag3 t = new PropertyBag3();
        if (revocationInfo.ContainsKey2(StringResolver.Decode(-75923533)))
        {
            PropertyBag3 existing = DocumentWriter2.UnwrapIndirect(revocationInfo.GetValue(StringResolver.Decode(-75923533))) as PropertyBag3;
            if (existing != null)
                t = existing;
        }

        for (int i = 0; i < ocspList.Count; ++i)
        {
            // Each response or CRL becomes its own stream with an empty dictionary and is
            // referenced indirectly.
            PdfStream2 v = new PdfStream2(new PropertyBag3(), ocspList[i]);
            ocsp.Add(new ValueReference(v));
        }

        for (int i = 0; i < crlList.Count; ++i)
        {
            PdfStream2 v = new PdfStream2(new PropertyBag3(), crlList[i]);
            crls.Add(new ValueReference(v));
        }

        // The per-signature entry references the same ocsp and crls arrays as the top level, so it
        // lists every stored item, including items added for earlier signatures. Its key is the
        // uppercased ComputeHash value.
        PropertyBag3 j = new PropertyBag3();
        j.GetEntries().Add(new PdfName(StringResolver.Decode(-75923544)), new ValueReference(ocsp));
        j.GetEntries().Add(new PdfName(StringResolver.Decode(-75923548)), new ValueReference(crls));
        t.GetEntries().Add(new PdfName(ComputeHash().ToUpper()), new ValueReference(j));
        t.MarkDirty();

        // Indexer assignment overwrites the three top-level keys, which matters when the arrays or
        // the map were newly created.
        revocationInfo.GetEntries()[new PdfName(StringResolver.Decode(-75923544))] = new ValueReference(ocsp);
        revocationInfo.GetEntries()[new PdfName(StringResolver.Decode(-75923548))] = new ValueReference(crls);
        revocationInfo.GetEntries()[new PdfName(StringResolver.Decode(-75923533))] = new ValueReference(t);
        return true;
    }

    /// <summary>
    /// Returns the hexadecimal SHA-1 hash of a new random identifier.
    /// </summary>
    string ComputeHash()
    {
        // The string form of a new GUID is UTF-8 encoded and hashed, giving 20 bytes; each byte is
        // formatted and appended, so each call gives a new key.
        Guid guid = Guid.NewGuid();

        byte[] src = Encoding.UTF8.GetBytes(guid.ToString());
        byte[] bytes = SHA1.Create().ComputeHash(src);

        StringBuilder sb = new StringBuilder();
        foreach (byte b in bytes)
        {
            sb.AppendFormat(StringResolver.Decode(-75923639), b);
        }
        return sb.ToString();
    }

    /// <summary>
    /// Wraps a basic OCSP response into a complete, successful OCSP response structure.
    /// </summary>
    private static byte[] WrapOcspResponse(byte[] ddr)
    {
        // Builds an inner sequence of the ErrorMessages.AltName identifier and the given bytes
        // wrapped by PayloadWriter, then an outer sequence of a ByteArrayValue of 0 followed by
        // that inner sequence under tag 0 through TaggedEncoder.
        PayloadWriter ddl = new PayloadWriter(ddr);
        ElementList4 edm = new ElementList4(new DerEncodableBase[0]);
        edm.AddRange(new DerEncodableBase[] { ErrorMessages.AltName });
        edm.AddRange(new DerEncodableBase[] { ddl });

        ByteArrayValue ded = new ByteArrayValue(0);
        ElementList4 def = new ElementList4(new DerEncodableBase[0]);
        def.AddRange(new DerEncodableBase[] { ded });
        def.AddRange(new DerEncodableBase[] { new TaggedEncoder(true, 0, new ElementCollection2(edm)) });

        ElementCollection2 ddk = new ElementCollection2(def);
        return ddk.GetEncoded();
    }

    private Record SearchIssuer(Record certificate, List<Record> certs)
    {
        // Candidates are scanned in list order, and a candidate is tried only when the
        // certificate's Algorithm equals the candidate's Scheme.
        for (int i = 0; i < certs.Count; ++i)
        {
            Record issuer = certs[i];
            if (certificate.Algorithm().Equals(issuer.Scheme()))
            {
                try
                {
                    // The candidate is accepted when WriteTo with its handler completes. Any
                    // exception is swallowed and the scan moves on, and null is returned when no
                    // candidate passes.
                    certificate.WriteTo(issuer.CreateHandler());

                    return issuer;
                }
                catch
                {
                }
            }
        }
        return null;
    }

    internal SignedDataReader FetchResponse(Record child, Record issuerCert, string url)
    {
        // A response is used only when its GetCount() is zero; a null raw response or a non-zero
        // count both give null.
        ValueReader resp = GenerateOCSPResponseRaw(child, issuerCert, url);
        if (resp == null)
            return null;
        if (resp.GetCount() != 0)
            return null;
        return (SignedDataReader)resp.ReadValue();
    }

    private ValueReader GenerateOCSPResponseRaw(Record child, Record issuerCert, string url)
    {
        // Without a child or an issuer no request is sent. When no url is passed, it is read from
        // the certificate by PackageReader2.ReadLabel, and a certificate without one also yields
        // null.
        if (child == null || issuerCert == null)
            return null;
        if (url == null)
        {
            PackageReader2 field_ = new PackageReader2();
            url = field_.ReadLabel(child);
        }

        if (url == null)
            return null;

        // The body is the encoded request for the issuer and the child's Format() value;
        // ContentLength is set from it before the request stream is opened.
        byte[] ocspPost = GenerateOCSPRequest(issuerCert, child.Format()).GetBytes();

        var httpClient = (HttpWebRequest)WebRequest.Create(url);
        ValueReader ocspResponse = null;
        httpClient.ContentLength = ocspPost.Length;
        httpClient.ContentType = StringResolver.Decode(-75934326);
        httpClient.Accept = StringResolver.Decode(-75934315);
        httpClient.Method = StringResolver.Decode(-75934283);

        try
        {
            // Failures while writing the body are rethrown as a plain Exception with the same
            // message; failures from GetResponse propagate unchanged.
            Stream os = httpClient.GetRequestStream();

            try
            {
                os.Write(ocspPost, 0, ocspPost.Length);
            }
            finally
            {
                os.Close();
            }
        }
        catch (Exception e)
        {
            throw new Exception(e.Message);
        }

        var response = (HttpWebResponse)httpClient.GetResponse();

        try
        {
            Stream inp = response.GetResponseStream();
            try
            {
                // The response stream is handed to ValueReader, then closed together with the response.
                ocspResponse = new ValueReader(inp);
            }
            finally
            {
                inp.Close();
            }
        }
        finally
        {
            response.Close();
        }

        return ocspResponse;
    }

    /// <summary>
    /// Creates a DER encoded OCSP request for the certificate with the given serial number.
    /// </summary>
    private static RawDataSource GenerateOCSPRequest(Record issuerCert, BigInteger cert2Check)
    {
        // One certificate ID is built from the issuer and the given serial, with an identifier
        // string as the first argument, and added as the only request entry.
        SecureSession certificateID = new SecureSession(StringResolver.Decode(-75933330),
                                 issuerCert,
                                 cert2Check);

        ChainBuilder ocspReqGen = new ChainBuilder();

        ocspReqGen.AddEntry(certificateID);

        Dictionary<ObjectIdentifier, LookupKey> requestExtensions = new Dictionary<ObjectIdentifier, LookupKey>();

        // A single extension under ErrorMessages.BaseNameVariant carries a fresh token from
        // TokenFactory.CreateUniqueToken, encoded once by PayloadWriter and wrapped again by a
        // second one, so each request differs.
        requestExtensions.Add(ErrorMessages.BaseNameVariant, new LookupKey(false,
              new PayloadWriter(
              new PayloadWriter(TokenFactory.CreateUniqueToken()).GetEncoded())));

        ocspReqGen.SetOptions(new ExpressionTable(requestExtensions));

        return ocspReqGen.Build();
    }

    /// <summary>
    /// Registers the certification entry of this signature in the document permissions.
    /// </summary>
    private void OnCatalogChanging(object sender, ContextEventArgs2 e)
    {
        // Acts only for certified signatures. A missing permissions dictionary is created with an
        // entry that points at this writer; an existing one gains the entry only if it lacks it,
        // so an entry already present is never replaced.
        if (certified)
        {
            PropertyBag3 lockRect = DocumentWriter2.UnwrapIndirect(Document.apoe().GetValue(StringResolver.Decode(-75619217))) as PropertyBag3;
            if (lockRect == null)
            {
                lockRect = new PropertyBag3();
                lockRect[StringResolver.Decode(-75564811)] = new ValueReference((ISource)Writer);
                Document.apoe()[StringResolver.Decode(-75619217)] = lockRect;
                return;
            }
            if (!lockRect.ContainsKey2(StringResolver.Decode(-75564811)))
                lockRect.SetEntry(StringResolver.Decode(-75564811), new ValueReference((ISource)Writer));
        }
    }

    /// <summary>
    /// Builds the appearance when requested and updates the field entries before writing.
    /// </summary>
    private void OnFieldChanging(object sender, ContextEventArgs2 e)
    {
        // Draws the appearance once, then clears the flag so that later change events do not draw
        // it again; clearing the flag also unflags the new fill.
        if (GetShowAppearance())
        {
            this.BuildAppearance();
            SetShowAppearance(false);
        }
        // SetRaiseEvents receives Document.apnu().afbk() on whichever of widget or field exists.
        if (widget != null)
            widget.GetProperties().SetRaiseEvents(Document.apnu().afbk());
        else
            field.GetProperties().SetRaiseEvents(Document.apnu().afbk());
        // Only a bound existing field gets its appearance entry replaced by the session stream,
        // and only once that stream has a fill.
        if (field != null && GetSessionStream() != null && GetSessionStream().GetFillInternal() != null)
        {
            field.GetProperties().SetWrapped(StringResolver.Decode(-75574937), (ISource)GetSessionStream());
        }
    }

    #endregion
}
