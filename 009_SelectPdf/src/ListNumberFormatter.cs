/// <summary>
/// Produces numbering text for the canvas's current target, or null when the target is neither a
/// PdfPage4 nor a PageElement. For a page, it formats the document's alpw index for that page plus
/// one in GetMode(), so index 0 becomes 1. For an element, it follows the host dictionary through
/// two decoded keys to an array of entries. It then scans only the entries whose value under
/// another decoded key matches a decoded name, and takes each one's child array. When a child
/// refers to the element, its one-based position is formatted. A later match overwrites an earlier
/// one.
/// </summary>
internal sealed class ListNumberFormatter : NumericModeBase {
    protected internal override string GetText(
        PageCanvas canvas) {
        string text = null;
        if (canvas.GetCurrentTarget() is PdfPage4) {
            PdfPage4 page = ReferenceResolver.GetJv(canvas);
            text = NumberingFormatter.FormatNumber(page.GetDocument().alpw(page) + 1, GetMode());
        } else if (canvas.GetCurrentTarget() is PageElement) {
            ReferenceResolver.GetCff(canvas);
            PageElement element =
                (PageElement)canvas.GetCurrentTarget();
            element.GetHost();
            PropertyBag3 hostDict = element.GetHost().apoe();
            ObjectArray2 entries =
                ((element.GetDocument().WriteObject(
                    hostDict.GetValue(
                        StringResolver.Decode(-75619008))) as PropertyBag3)
                        .GetValue(
                            StringResolver.Decode(-75619268))) as ObjectArray2;
            for (int i = 0; i < entries.GetCount(); i++) {
                ValueReference elementRef =
                    new ValueReference(element);
                PropertyBag3 entry =
                    (
                        (entries[i] as ValueReference)
                        .GetValue()) as PropertyBag3;
                if (entry
                    .GetValue(
                        StringResolver.Decode(-75527449))
                    .ToString()
                    == StringResolver.Decode(-75570385)) {
                    ObjectArray2 children =
                        element.GetDocument().WriteObject(
                            entry.GetValue(
                                StringResolver.Decode(-75619268)))
                                as ObjectArray2;

                    for (int index = 0;
                        index < children.GetCount();
                        index++) {
                        ValueReference childRef =
                            children[index]
                            as ValueReference;

                        if (elementRef.GetValue()
                            .Equals(childRef.GetValue())) {
                            text =
                                NumberingFormatter.FormatNumber(
                                    index + 1,
                                    GetMode());
                        }
                    }
                }
            }
        }

        return text;
    }
}
