/// <summary>
/// Formats the date from a document's info record as text, using the format mask in _format, which
/// starts from a fixed default and can be replaced through SetFormat. GetText chooses a source by
/// the type of the canvas's current target. For a PdfPage4, it uses the owning PdfDocument3's info
/// when the owner is one, and the root content's info otherwise. For a PageElement, it uses the
/// host reached through ReferenceResolver.GetCff. The mask goes unchanged to ToString on the info
/// date, so any mask that date's ToString accepts applies here.
/// </summary>
internal sealed class DateTimeCell : DiagramLayoutBase
{
    /// <summary>
    /// The format mask to use to format the value.
    /// </summary>
    string _format = StringResolver.Decode(-75593005);

    /// <summary>
    /// Creates a new <see cref="DateTimeCell"/>.
    /// </summary>
    public DateTimeCell() { }

    /// <summary>
    /// Creates a new <see cref="DateTimeCell"/> for the given text.
    /// </summary>
    public DateTimeCell(MeasuredText dchtDocument) : base(dchtDocument) {}

    /// <summary>
    /// Creates a new <see cref="DateTimeCell"/> for the given text and node.
    /// </summary>
    public DateTimeCell(MeasuredText dchtDocument, CloneableNode dchtEvent) : base(dchtDocument, dchtEvent) {}

    /// <summary>
    /// Creates a new <see cref="DateTimeCell"/> for the given text and bounds.
    /// </summary>
    public DateTimeCell(MeasuredText dchtDocument, System.Drawing.RectangleF dchtBounds) : base(dchtDocument, dchtBounds) {}

    /// <summary>
    /// Gets the format mask to use to format the value.
    /// </summary>
    public string GetFormat() { return _format; }

    /// <summary>
    /// Sets the format mask to use to format the value.
    /// </summary>
    public void SetFormat(string dchtFormat) { _format = dchtFormat; }
    
    /// <summary>
    /// Gets the target's value formatted as a date.
    /// </summary>
    /// <param name="dchtSource">The target source, typically a <see cref="PdfPage4"/> or a <see cref="PageElement"/>.</param>
    /// <returns>The target's value.</returns>
    protected internal override string GetText(PageCanvas dchtSource) {
        // Stays null when the current target is neither a PdfPage4 nor a PageElement, so callers
        // must allow for a null result.
        string dchtReturnValue = null; // Assume that we won't find an appropriate source.

        // Get the source on which to convert the date.
        if (dchtSource.GetCurrentTarget() is PdfPage4) {    // Widget
            PdfPage4 dchtWidget = ReferenceResolver.GetJv(dchtSource);
            
            // Determine the format.
            if (dchtWidget.GetDocument().Owner is PdfDocument3) {
                // Get the formatting description.
                PdfDocument3 dchtFormatDescription = dchtWidget.GetDocument().Owner as PdfDocument3;

                // Get the formatted date time string.
                dchtReturnValue = dchtFormatDescription.GetInfo().GetDate().ToString(_format);
            }
            else {
                // Used when the widget's owner is not a PdfDocument3: the date comes from the
                // widget's root content info, formatted with the same mask.
                dchtReturnValue = dchtWidget.GetRootContent().GetInfo().GetDate().ToString(_format);
            }
        }
        else if (dchtSource.GetCurrentTarget() is PageElement) {       // Field
            // Get the formatting description.
            PdfDocument3 dchtFormatDescription = ReferenceResolver.GetCff(dchtSource).GetHost() as PdfDocument3;

            // Get the formatted date time string.
            if (dchtFormatDescription != null) {
                dchtReturnValue = dchtFormatDescription.GetInfo().GetDate().ToString(_format);
            }
        }

        // Returns null, or the date text in the current mask's shape.
        return dchtReturnValue;    // Return the target as a date.
    }
}
