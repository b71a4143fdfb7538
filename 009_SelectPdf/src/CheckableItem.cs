using System;
using System.Drawing;

/// <summary>
/// Represents one option of a radio group in a PDF form. It keeps a label that serves as its export
/// value, joins or leaves either the group page's annotations or the document's AcroForm array, and
/// draws its circular appearance in checked, unchecked and pressed states. Attach must link it to a
/// group before Initialize, UpdateReadOnly or GetExportValue run, because those read radioGroup
/// directly. Model changes trigger UpdateReadOnly, which rewrites the appearance state names and
/// sets either the export value or Off, depending on whether the group's selected item is this
/// option.
/// </summary>
internal sealed class CheckableItem : MarkerControl, ISource
{
    private RadioGroup radioGroup;
    private string label = string.Empty;

    public CheckableItem()
    {
    }

    public CheckableItem(string label) => this.SetLabel(label);

    /// <summary>
    /// Returns the group's script session, or null while the option belongs to no group.
    /// </summary>
    public override ScriptSession __n5230b0ab818c1e4beeb5a503()
    {
        if (this.radioGroup != null)
        {
            ScriptSession session = this.radioGroup.__n5230b0ab818c1e4beeb5a503();
            return session;
        }

        return null;
    }

    public override RectangleF Bounds()
    {
        RectangleF bounds = base.Bounds();
        return bounds;
    }

    public override void SetBounds(RectangleF bounds) => base.SetBounds(bounds);

    public string GetLabel() => this.label;

    /// <summary>
    /// Null and empty text are rejected, so an empty label remains only when the parameterless
    /// constructor was used and SetLabel was never called; GetExportValue relies on this.
    /// </summary>
    public void SetLabel(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("value");
        }

        if (value.Length == 0)
        {
            throw new ArgumentException("Value can not be empty");
        }

        this.label = value;
    }

    /// <summary>
    /// Base wiring runs first; then model changes are routed to OnModelChanged and the option
    /// defaults to a circle shape.
    /// </summary>
    protected override void WireProperties()
    {
        base.WireProperties();
        this.Model().mzt(new EventHandler(this.OnModelChanged));
        this.Shape(ShapeKind.Circle);
    }

    /// <summary>
    /// A null group detaches the option from its current group, and a non-null group attaches it.
    /// </summary>
    internal void Attach(RadioGroup group)
    {
        PropertyBag3 documentNode;
        ValueReference reference;
        int index;
        this.Model().mzt((PropertyNode)group);
        // When detaching, the page comes from the previous group, which is why radioGroup is
        // replaced only at the very end.
        PdfPage4 page = (group == null ? this.radioGroup.__nbd3c38190abe05eacd06bcb7() : group.__nbd3c38190abe05eacd06bcb7()) as PdfPage4;
        if (page != null)
        {
            if (group == null)
            {
                page.EnsureAnnotations().aesk(page.EnsureAnnotations().aesk((ContentElement)this.Model()));
            }
            else
            {
                page.EnsureAnnotations().__n4d52d0da7f8ced8a9f3b4606((ContentElement)this.Model());
            }
        }
        else
        {
            // Without a PdfPage4, the option is recorded in the AcroForm array of the document
            // node, which starts out empty when that entry is absent.
            PageElement element = (group == null ? this.radioGroup : group).__nbd3c38190abe05eacd06bcb7() as PageElement;
            documentNode = element.GetDocumentNode();
            ObjectArray2 fields = null;
            if (documentNode.ContainsKey2("AcroForm"))
            {
                fields = element.GetDocument().aqnn(documentNode.GetValue("AcroForm")) as ObjectArray2;
            }
            else
            {
                fields = new ObjectArray2();
            }

            reference = new ValueReference(this.Model());
            // Detaching removes the matching reference if there is one; a missing reference is
            // ignored.
            if (group == null)
            {
                index = fields.IndexOf(reference);
                if (index >= 0)
                {
                    fields.RemoveAt(index);
                }
            }
            else
            {
                fields.Add(reference);
                // The model is added to the selection model only when aesj reports it absent, so
                // repeated attaches do not add it twice.
                if (!group.__nbd3c38190abe05eacd06bcb7().GetSelectionModel().aesj((ContentElement)this.Model()))
                {
                    group.__nbd3c38190abe05eacd06bcb7().GetSelectionModel().__n4d52d0da7f8ced8a9f3b4606((ContentElement)this.Model());
                }
            }

            // The array is written back so that a newly created one becomes the AcroForm entry.
            documentNode.SetEntry("AcroForm", fields);
        }

        this.radioGroup = group;
    }

    private void OnModelChanged(object sender, EventArgs e) => this.UpdateReadOnly();

    internal override void UpdateReadOnly()
    {
        base.UpdateReadOnly();
        // Appearance names are refreshed only when a script session exists or the control has
        // changed.
        if (this.__n5230b0ab818c1e4beeb5a503() != null || this.Changed)
        {
            string exportValue = this.GetExportValue();
            this.Model().mzu().hsf().zdf(exportValue);
            this.Model().mzu().hsh().zdf(exportValue);
            // The selected option uses its export value as its state; every other option uses Off,
            // the PDF name for an unchecked button.
            if (this.radioGroup.GetSelectedItem() == this)
            {
                this.Model().mzt(this.GetExportValue());
            }
            else
            {
                this.Model().mzt("Off");
            }
        }
    }

    protected override void OnSpritesRefreshed()
    {
        base.OnSpritesRefreshed();
        // Appearances are drawn at the origin using the control's size; the hsf pair receives the
        // checked and unchecked images and the hsh pair receives the pressed ones.
        RenderState2 state = new RenderState2(new RectangleF(PointF.Empty, this.Size()), this.FillPaint(), this.StrokePaint(), this.DashPattern(), this.BorderStyle(), this.BorderWidth(), this.OutlinePaint(), this.GetDisplayOrder());
        BorderPainter.DrawCheckableButton(this.Model().mzu().hsf().zdf().aemd(), state, this.ShapeName(this.Shape()), ButtonState.Checked);
        BorderPainter.DrawCheckableButton(this.Model().mzu().hsf().zdg().aemd(), state, this.ShapeName(this.Shape()), ButtonState.Unchecked);
        BorderPainter.DrawCheckableButton(this.Model().mzu().hsh().zdf().aemd(), state, this.ShapeName(this.Shape()), ButtonState.PressedChecked);
        BorderPainter.DrawCheckableButton(this.Model().mzu().hsh().zdg().aemd(), state, this.ShapeName(this.Shape()), ButtonState.PressedUnchecked);
    }

    private string GetExportValue()
    {
        // With no label, the export value is the string form of whatever the group's item list
        // returns from sxg for this option.
        if (this.label == string.Empty)
        {
            return this.radioGroup.GetItems().sxg(this).ToString();
        }

        return this.label;
    }

    internal override void Initialize()
    {
        // Unlike OnSpritesRefreshed, this draws once at the full Bounds onto the group's current
        // record, choosing Checked only when a selection exists and its text equals this label,
        // for example a label of Yes with selected text Yes.
        this.AttachAnnotation(this.radioGroup.__nbd3c38190abe05eacd06bcb7(), (ContentElement)this.Model());
        RenderState2 state = new RenderState2(this.Bounds(), this.FillPaint(), this.StrokePaint(), this.DashPattern(), this.BorderStyle(), this.BorderWidth(), this.OutlinePaint(), this.GetDisplayOrder());
        ButtonState buttonState = ButtonState.Unchecked;
        if (this.radioGroup.GetSelectedIndex() >= 0)
        {
            if (this.radioGroup.GetSelectedText() == this.GetLabel())
            {
                buttonState = ButtonState.Checked;
            }
        }

        BorderPainter.DrawCheckableButton(this.radioGroup.__nbd3c38190abe05eacd06bcb7().GetCurrentRecord(), state, this.ShapeName(this.Shape()), buttonState);
    }

    PdfObject2 ISource.Provide()
    {
        // Returns whatever the model's own ISource implementation provides.
        PdfObject2 value = ((ISource)this.Model()).Provide();
        return value;
    }
}
