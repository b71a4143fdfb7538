/*
 * Builds the appearance of a rubber-stamp annotation that shows one of a fixed set of status
 * texts. The chosen status picks both the text and a nominal text width. CreateAppearance scales a
 * box textWidth+4 by 28 units onto the stamp's bounds, then draws a filled rounded frame and the
 * italic text as a filled path, colored by status group. Draw reuses an overlay's form when one
 * exists and otherwise builds a new form. A locked stamp's form is drawn fixed onto the parent
 * canvas, while an unlocked stamp's form is stored in the overlay. AlignTransform sets a matrix on
 * each form so its contents follow the stamp's rotation.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// A stamp that shows a standard status text inside a colored frame.
/// </summary>
internal sealed class StatusStamp : ContentElement
{
    /// <summary>
    /// The style for this stamp
    /// </summary>
    private StampStatus status = StampStatus.Draft;

    /// <summary>
    /// The overlay used to display the stamp.
    /// </summary>
    private ShapeFormat overlay;

    /// <summary>
    /// The text
    /// </summary>
    private string statusText;

    /// <summary>
    /// Text width
    /// </summary>
    private float textWidth;

    /// <summary>
    ///	Constructor
    /// </summary>
    public StatusStamp()
    {
    }

    /// <summary>
    ///	Constructor
    /// </summary>
    /// <param name="rectangle"></param>
    public StatusStamp(RectangleF rectangle)
        : base(rectangle)
    {
    }

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="rectangle"></param>
    /// <param name="text"></param>
    public StatusStamp(RectangleF rectangle, string text)
        : base(rectangle)
    {
        // Null text is rejected here, before any contents are applied.
        if (text == null)
        {
            throw (new ArgumentNullException(StringResolver.Decode(-75564802)));
        }

        ApplyContents(text);
    }

    /// <summary>
    ///	Gets the style of the stamp.
    /// </summary>
    public StampStatus GetStatus()
    {
        return this.status;
    }

    /// <summary>
    ///	Sets the style of the stamp.
    /// </summary>
    public void SetStatus(StampStatus value)
    {
        this.status = value;

        // Stores the enum's name, not the displayed text, in the annotation's properties under the
        // status key.
        this.GetProperties().SetKeyText(StringResolver.Decode(-75528125), this.status.ToString());
    }

    /// <summary>
    /// The overlay used when displaying the stamp
    /// </summary>
    public ShapeFormat GetOverlay()
    {
        // Created lazily and bound to this stamp. Draw calls this on an unlocked stamp's first
        // draw, so from then on GetAppearanceForm reuses the overlay's form.
        if (this.overlay == null)
        {
            this.overlay = new ShapeFormat(this);
        }

        return this.overlay;
    }

    /// <summary>
    /// The overlay used when displaying the stamp
    /// </summary>
    public void SetOverlay(ShapeFormat value)
    {
        if (this.overlay != value)
        {
            this.overlay = value;

            // A translucent stamp passes its opacity to the new overlay's form writer through
            // WriteFontSize.
            if (this.Opacity() < 1.0F && this.overlay != null && this.overlay.Fill() != null)
            {
                this.overlay.Fill().GetOrCreateWriter().WriteFontSize(this.Opacity());
            }
        }
    }

    /// <summary>
    /// Returns the normal appearance for this stamp.
    /// </summary>
    public NodeCollection GetPrimaryCounterpart()
    {
        // The normal appearance is built once and cached in handleA; later calls return that same
        // object.
        if (this.handleA != null)
        {
            return this.handleA;
        }

        NodeCollection normalAppearance = new NodeCollection(this, true);

        this.handleA = normalAppearance;

        return normalAppearance;
    }

    /// <summary>
    /// Returns the rollover appearance for this stamp.
    /// </summary>
    public NodeCollection GetSecondaryCounterpart()
    {
        // Same caching as the normal appearance, but held in handleB and built with the flag set
        // to false.
        if (this.handleB != null)
        {
            return this.handleB;
        }

        NodeCollection rolloverAppearance = new NodeCollection(this, false);

        this.handleB = rolloverAppearance;

        return rolloverAppearance;
    }

    /// <summary>
    ///	Gets the style string of this instance.
    /// </summary>
    /// <returns>The style string of this instance.</returns>
    private string GetLocalizedStatus()
    {
        // Calling this also updates statusText and textWidth as a side effect, which
        // CreateAppearance and StoreDefaultName rely on.
        return this.GetStatusText(this.GetStatus());
    }

    /// <summary>
    /// Gets the Color for the background of the stamp.
    /// </summary>
    private DeviceColor GetBackgroundColor()
    {
        return this.ComputeBackgroundColor();
    }

    /// <summary>
    /// Gets the Color for the text and the frame.
    /// </summary>
    private DeviceColor GetTextColor()
    {
        return this.ComputeTextColor();
    }

    /// <summary>
    /// Gets the font used to draw the text for stamp.
    /// </summary>
    /// <returns>The font used to draw the text for stamp.</returns>
    private Font GetTextFont()
    {
        return this.CreateTextFont();
    }

    /// <summary>
    /// Sets the default entries of the stamp.
    /// </summary>
    protected override void ApplyContents()
    {
        // The entry is written after the base defaults, so it takes precedence if they set the
        // same key.
        base.ApplyContents();

        this.GetProperties().SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75575469)));
    }

    /// <summary>
    /// Gets the style string of the specified Status.
    /// </summary>
    /// <param name="status">The Status for which to get the string.</param>
    /// <returns>The string of the specified Status.</returns>
    private string GetStatusText(StampStatus status)
    {
        // Each status sets both the text and its width in the unscaled units of the frame drawn
        // around it. A value not listed leaves both fields as they were, so a width never set
        // stays 0.
        switch (status)
        {
            case StampStatus.Approved:

                this.statusText = StringResolver.Decode(-75563131);

                this.textWidth = 126.0F;

                break;

            case StampStatus.AsIs:

                this.statusText = StringResolver.Decode(-75563116);

                this.textWidth = 75.0F;

                break;

            case StampStatus.Confidential:

                this.statusText = StringResolver.Decode(-75563104);

                this.textWidth = 166.0F;

                break;

            case StampStatus.Departmental:

                this.statusText = StringResolver.Decode(-75563081);

                this.textWidth = 186.0F;

                break;

            case StampStatus.Draft:

                this.statusText = StringResolver.Decode(-75563174);

                this.textWidth = 90.0F;

                break;

            case StampStatus.Experimental:

                this.statusText = StringResolver.Decode(-75563178);

                this.textWidth = 176.0F;

                break;

            case StampStatus.Expired:

                this.statusText = StringResolver.Decode(-75563163);

                this.textWidth = 116.0F;

                break;

            case StampStatus.Final:

                this.statusText = StringResolver.Decode(-75563145);

                this.textWidth = 90.0F;

                break;

            case StampStatus.ForComment:

                this.statusText = StringResolver.Decode(-75563261);

                this.textWidth = 166.0F;

                break;

            case StampStatus.ForPublicRelease:

                this.statusText = StringResolver.Decode(-75563247);

                this.textWidth = 240.0F;

                break;

            case StampStatus.NotApproved:

                this.statusText = StringResolver.Decode(-75563202);

                this.textWidth = 186.0F;

                break;

            case StampStatus.NotForPublicRelease:

                this.statusText = StringResolver.Decode(-75563827);

                this.textWidth = 290.0F;

                break;

            case StampStatus.Sold:

                this.statusText = StringResolver.Decode(-75563794);

                this.textWidth = 75.0F;

                break;

            case StampStatus.TopSecret:

                this.statusText = StringResolver.Decode(-75563803);

                this.textWidth = 146.0F;

                break;

            case StampStatus.Completed:

                this.statusText = StringResolver.Decode(-75563850);

                this.textWidth = 136.0F;

                break;

            case StampStatus.Void:

                this.statusText = StringResolver.Decode(-75563894);

                this.textWidth = 75.0F;

                break;

            case StampStatus.InformationOnly:

                this.statusText = StringResolver.Decode(-75563903);

                this.textWidth = 230.0F;

                break;

            case StampStatus.PreliminaryResults:

                this.statusText = StringResolver.Decode(-75563864);

                this.textWidth = 260.0F;

                break;
        }

        return this.statusText;
    }

    /// <summary>
    /// Returns the Color for the background of the stamp.
    /// </summary>
    private DeviceColor ComputeBackgroundColor()
    {
        DeviceColor returnValue;

        // Statuses fall into three color groups: NotApproved and Void; Approved, Final and
        // Completed; and all others. ComputeTextColor uses the same grouping, so background, frame
        // and text always come from one group.
        if (this.GetStatus() == StampStatus.NotApproved || this.GetStatus() == StampStatus.Void)
        {
            returnValue = new DeviceColor((float) 0.98431372549019607, (float) 0.87058823529411766, (float) 0.8666666666666667);
        }
        else if (this.GetStatus() == StampStatus.Approved || this.GetStatus() == StampStatus.Final || this.GetStatus() == StampStatus.Completed)
        {
            returnValue = new DeviceColor((float) 0.89803921568627454, (float) 0.93333333333333335, (float) 0.87058823529411766);
        }
        else
        {
            returnValue = new DeviceColor((float) 0.85882352941176465, (float) 0.89019607843137261, (float) 0.94117647058823528);
        }

        return returnValue;
    }

    /// <summary>
    /// Returns the Color for the text and the frame.
    /// </summary>
    private DeviceColor ComputeTextColor()
    {
        DeviceColor returnValue;

        if (this.GetStatus() == StampStatus.NotApproved || this.GetStatus() == StampStatus.Void)
        {
            returnValue = new DeviceColor((float) 0.59215686274509804, (float) 0.090196078431372548, (float) 0.058823529411764705);
        }
        else if (this.GetStatus() == StampStatus.Approved || this.GetStatus() == StampStatus.Final || this.GetStatus() == StampStatus.Completed)
        {
            returnValue = new DeviceColor((float) 0.28627450980392155, (float) 0.43137254901960786, (float) 0.14901960784313725);
        }
        else
        {
            returnValue = new DeviceColor((float) 0.09411764705882353, (float) 0.14509803921568626, (float) 0.39215686274509803);
        }

        return returnValue;
    }

    /// <summary>
    /// Gets the font used to draw the text
    /// </summary>
    /// <returns>The font used to draw the text.</returns>
    private Font CreateTextFont()
    {
        // A new Font is created on every call, and CreateAppearance calls GetTextFont once for
        // both the family and the size of 21.
        return new Font(StringResolver.Decode(-75563962), 21.0F);
    }

    /// <summary>
    /// Draws the stamp.
    /// </summary>
    protected override void Draw()
    {
        // Order matters: the form is produced first, then it is drawn fixed or attached to the
        // overlay, then the outline is drawn. The base drawing runs only for unlocked stamps.
        this.PrepareDraw();

        PdfPage3 aForm = this.GetAppearanceForm();

        // A locked stamp is drawn onto the parent document's canvas, or onto the parent layout's
        // when there is no document; with neither parent, nothing is drawn for it.
        if (this.IsLocked())
        {
            if (aForm != null)
            {
                if (this.ParentDocument() != null)
                {
                    this.DrawFixedAppearance((DocumentCanvas)this.ParentDocument(), aForm);
                }
                else if (this.ParentLayout() != null)
                {
                    this.DrawFixedAppearance((DocumentCanvas)this.ParentLayout(), aForm);
                }
            }
        }
        else if (aForm != null)
        {
            // An unlocked stamp keeps its form in the overlay and references it from the
            // properties. Because GetOverlay creates the overlay here on first use, the next Draw
            // reuses this form instead of building a new one.
            this.GetOverlay().Fill(aForm);

            this.GetProperties().SetEntry(StringResolver.Decode(-75574937), new ValueReference((ISource)this.GetOverlay()));
        }

        if (this.IsVisible())
        {
            this.DrawOutline();
        }

        if (!this.IsLocked())
        {
            base.Draw();
        }
    }

    /// <summary>
    /// Draws the stamp's fixed appearance.
    /// </summary>
    private void DrawFixedAppearance(DocumentCanvas canvas, PdfPage3 form)
    {
        PageCanvas renderer;

        renderer = this.CreateRenderer();

        // A rotated form is marked locked and hidden before it is placed.
        if (this.Rotation() != Rotation2.RotateAngle0)
        {
            form.SetLocked(true);
            form.SetHidden(true);
        }

        bool isUpright = this.Rotation() == Rotation2.RotateAngle0;

        // State is pushed before the opacity change and popped at the end, so the opacity does not
        // carry over to later drawing on the canvas.
        canvas.GetCurrentRecord().PushState();

        RectangleF rectangle = this.ComputePlacement(this.GetBounds(), canvas, form, isUpright);

        if (this.Opacity() < 1.0F)
        {
            canvas.GetCurrentRecord().WriteFontSize(this.Opacity());
        }

        // The form is drawn through the renderer from CreateRenderer when there is one, otherwise
        // through the canvas's current record.
        if (renderer != null)
        {
            renderer.DrawFormCore(form, rectangle.Location, rectangle.Size);
        }
        else
        {
            canvas.GetCurrentRecord().DrawFormCore(form, rectangle.Location, rectangle.Size);
        }

        this.DrawAttachments(canvas, this);

        canvas.GetCurrentRecord().PopState();
    }

    /// <summary>
    /// Returns the appearance of the stamp, creating it when there is no overlay.
    /// </summary>
    private PdfPage3 GetAppearanceForm()
    {
        PdfPage3 aAppearance = null;

        // With an overlay, its form is reused and its transform realigned, and no new appearance
        // is built.
        if (this.overlay != null)
        {
            aAppearance = this.UseOverlayForm(aAppearance);
        }

        // Only when a new appearance will be built: if the properties lack the status key,
        // StoreDefaultName may write it.
        if (this.overlay == null && !this.GetProperties().ContainsKey2(StringResolver.Decode(-75528125)))
        {
            this.StoreDefaultName();
        }

        if (this.overlay == null)
        {
            aAppearance = this.CreateAppearance(aAppearance);
        }

        return aAppearance;
    }

    /// <summary>
    /// Creates the appearance of this instance.
    /// </summary>
    /// <param name="appearance">The appearance of this instance.</param>
    /// <returns>The appearance of this instance.</returns>
    private PdfPage3 CreateAppearance(PdfPage3 appearance)
    {
        PageCanvas canvas;
        StringFormat format;
        BezierPath path;
        GraphicsPath pGraphPath;
        RectangleF bounds;

        /* Create the background color. */
        CloneableNode background = new ColorStyle(this.GetBackgroundColor());

        /* Create the foreground color. */
        Pen2 bBrush = new Pen2(this.GetTextColor(), this.GetBorderStyle().GetWidth());

        /* Setup the status text to be drawn. */
        this.statusText = this.GetLocalizedStatus();

        /* Setup formating string. */
        format = new StringFormat();
        format.Alignment = StringAlignment.Center;
        format.LineAlignment = StringAlignment.Center;
        format.FormatFlags = StringFormatFlags.FitBlackBox;

        /* Create the form to draw the stamp */
        bounds = this.GetBounds();
        // The form spans the stamp's size with its origin at 0,0, independent of where the stamp
        // sits on the page.
        appearance = new PdfPage3(new RectangleF(0f, 0f, bounds.Width, bounds.Height));

        this.AlignTransform((PropertyBag3)appearance.Properties);

        canvas = appearance.GetOrCreateWriter();

        // Maps a box textWidth+4 units wide and 28 high onto the bounds. For Approved (width 126)
        // on a 260 by 56 stamp, both factors are 2, so the 130 by 28 box fills the stamp exactly.
        canvas.ApplyScale(this.GetBounds().Width / (this.textWidth + 4.0F), this.GetBounds().Height / 28.0F);

        path = null;

        /* create the path of the string */
        pGraphPath = new GraphicsPath();
        // The text is centered at (textWidth/2, 15) in the unscaled box, over the frame drawn from
        // x 2 to textWidth+2. Casting FontStyle.Italic to int selects the italic style for the
        // path.
        using (Font textFont = this.GetTextFont())
        {
            pGraphPath.AddString(this.statusText, textFont.FontFamily, (int) FontStyle.Italic, textFont.Size, new PointF(this.textWidth / 2f, 15.0F), format);
        }

        // The glyph outlines become a BezierPath so they can be filled as vector shapes rather
        // than drawn as text.
        path = new BezierPath(pGraphPath.PathPoints, pGraphPath.PathTypes);

        pGraphPath.Dispose();
        format.Dispose();

        if (path != null)
        {
            // For a translucent stamp the opacity is set inside a pushed state and restored
            // afterwards, so it affects only the frame and text.
            if (this.Opacity() < 1.0F)
            {
                RenderContext alphaState = canvas.PushState();

                canvas.WriteFontSize(this.Opacity());

                DrawStampFrame(canvas, path, bBrush, background);

                canvas.RestoreState(alphaState);
            }
            else
            {
                DrawStampFrame(canvas, path, bBrush, background);
            }
        }

        return appearance;
    }

    /// <summary>
    /// Stores the style name when the stamp shows the draft text.
    /// </summary>
    private void StoreDefaultName()
    {
        // Compares against the same resolved string the Draft case returns, so the status name is
        // stored only for Draft stamps.
        if (this.GetLocalizedStatus() == StringResolver.Decode(-75563174))
        {
            PropertyBag3 dictionary = this.GetProperties();

            dictionary.SetKeyText(StringResolver.Decode(-75528125), this.status.ToString());
        }
    }

    /// <summary>
    /// Uses the appearance of the overlay.
    /// </summary>
    private PdfPage3 UseOverlayForm(PdfPage3 appearance)
    {
        // Returns the passed appearance unchanged when the overlay has no form.
        if (this.overlay != null && this.overlay.Fill() != null)
        {
            this.AlignTransform((PropertyBag3)this.GetOverlay().Fill().Properties);

            appearance = this.overlay.Fill();
        }

        return appearance;
    }

    /// <summary>
    /// Draws the frame and the text path of the stamp.
    /// </summary>
    private void DrawStampFrame(PageCanvas cGraphics, BezierPath textPath, Pen2 framePen, CloneableNode background)
    {
        // The frame is textWidth by 26 at (2, 1), leaving 2 units at each side and 1 at the top
        // and bottom of the textWidth+4 by 28 box that the scale maps onto the bounds. The corners
        // use a radius of 3.
        RectangleF rect1 = new RectangleF(2F, 1F, this.textWidth, 26.0F);

        cGraphics.DrawRoundedRectangle(rect1, 3, framePen, background);

        cGraphics.FillPath(new ColorStyle(this.GetTextColor()), textPath);
    }

    /// <summary>
    /// Aligns the stamp contents relative to rotation.
    /// </summary>
    private void AlignTransform(PropertyBag3 cAppearance)
    {
        ObjectArray2 aTransform;
        ObjectArray2 transMatrix = null;

        // Reads a four-number array from the form's properties. The matrix is built only when that
        // array exists, and each element used must be a NumericValue.
        aTransform = cAppearance.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;

        if (aTransform != null)
        {
            if (this.Rotation() == Rotation2.RotateAngle0)
            {
                // With no rotation the matrix only translates: an array starting 10, 20 gives [1 0
                // 0 1 -10 -20], moving that corner to the origin.
                transMatrix = new ObjectArray2(new float[] { 1F, 0.0F, 0.0F, 1F, -((NumericValue) aTransform[0]).FloatValue(), -((NumericValue) aTransform[1]).FloatValue() });
            }
            else if (this.Rotation() == Rotation2.RotateAngle270)
            {
                // For 270, 180 and 90 degrees, the matrix rotates the contents and translates them
                // by the pair of array values that belongs to that angle.
                transMatrix = new ObjectArray2(new float[] { 0.0F, -1F, 1F, 0.0F, -((NumericValue) aTransform[1]).FloatValue(), ((NumericValue) aTransform[2]).FloatValue() });
            }
            else if (this.Rotation() == Rotation2.RotateAngle180)
            {
                transMatrix = new ObjectArray2(new float[] { -1F, 0.0F, 0.0F, -1F, ((NumericValue) aTransform[2]).FloatValue(), ((NumericValue) aTransform[3]).FloatValue() });
            }
            else if (this.Rotation() == Rotation2.RotateAngle90)
            {
                transMatrix = new ObjectArray2(new float[] { 0.0F, 1F, -1F, 0.0F, ((NumericValue) aTransform[3]).FloatValue(), -((NumericValue) aTransform[0]).FloatValue() });
            }
        }

        // Any other rotation, or a missing array, leaves the form's matrix entry untouched.
        if (transMatrix != null)
        {
            cAppearance[StringResolver.Decode(-75501347)] = transMatrix;
        }
    }
}
